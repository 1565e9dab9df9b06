' Stand-in for the Infragistics UltraCombo control, which no registry serves: only the members that
' DropdownTest calls. A box whose drop-down is a DataGridView of the bound rows; ticking rows in
' the column that CheckedListSettings.CheckStateMember names makes the text. Layout settings are kept.
Namespace Infragistics.Win
    Public Class Appearance
        Public Property BorderColor As Color
    End Class

    ''' <summary>
    ''' DefaultableBoolean has only True in this stub, while the Infragistics enum also has Default
    ''' and False.
    ''' </summary>
    Public Enum DefaultableBoolean
        [True]
    End Enum

    Public Enum EditorWithComboValueSource
        SelectedItem
        CheckedItems
    End Enum

    Public Enum ItemCheckArea
        CheckBox
        Item
    End Enum
End Namespace

Namespace Infragistics.Win.UltraWinGrid
    Public Enum AutoFitStyle
        ExtendLastColumn
    End Enum

    Public Enum HeaderClickAction
        SortMulti
    End Enum

    Public Enum ScrollBounds
        ScrollToFill
    End Enum

    Public Enum ScrollStyle
        Immediate
    End Enum

    Public Enum UltraComboStyle
        DropDownList
    End Enum

    Public Enum HeaderCheckBoxVisibility
        [Default]
        Always
    End Enum

    Public Enum HeaderCheckBoxSynchronization
        RowsCollection
    End Enum

    Public Class CheckedListSettings
        Public Property CheckStateMember As String = ""
        Public Property EditorValueSource As EditorWithComboValueSource
        Public Property ListSeparator As String
        Public Property ItemCheckArea As ItemCheckArea
    End Class

    Public Class UltraGridLayout
        Public Property AutoFitStyle As AutoFitStyle
        Public Property ScrollBounds As ScrollBounds
        Public Property ScrollStyle As ScrollStyle
        Public ReadOnly Property Override As New UltraGridOverride
        Public ReadOnly Property Bands As New List(Of UltraGridBand)
    End Class

    Public Class UltraGridOverride
        Public Property HeaderClickAction As HeaderClickAction
        Public Property RowAppearance As Appearance
        Public Property RowSelectors As DefaultableBoolean
    End Class

    Public Class UltraGridBand
        Public Property Columns As ColumnsCollection
    End Class

    Public Class ColumnsCollection
        Inherits List(Of UltraGridColumn)
        Friend Grid As DataGridView

        ' Adds an unbound column to the drop-down's grid.
        Public Overloads Function Insert(index As Integer, key As String) As UltraGridColumn
            Dim column As New UltraGridColumn With {.Column = New DataGridViewTextBoxColumn With {.Name = key}}
            column.Header.Owner = column
            Grid.Columns.Insert(index, column.Column)
            Add(column)
            Return column
        End Function
    End Class

    Public Class UltraGridColumn
        Friend Column As DataGridViewColumn
        Public ReadOnly Property Header As New ColumnHeader

        ' A Boolean column shows check boxes: the grid column is swapped for one of that kind.
        Public Property DataType As Type
            Get
                Return Column.ValueType
            End Get
            Set(value As Type)
                Dim grid = Column.DataGridView, index = Column.Index
                Dim swapped As DataGridViewColumn = If(value Is GetType(Boolean), New DataGridViewCheckBoxColumn, New DataGridViewTextBoxColumn)
                swapped.Name = Column.Name
                swapped.HeaderText = Column.HeaderText
                swapped.ValueType = value
                grid.Columns.Remove(Column)
                grid.Columns.Insert(index, swapped)
                Column = swapped
            End Set
        End Property
    End Class

    Public Class ColumnHeader
        Friend Owner As UltraGridColumn
        Public Property CheckBoxVisibility As HeaderCheckBoxVisibility
        Public Property CheckBoxSynchronization As HeaderCheckBoxSynchronization

        Public Property Caption As String
            Get
                Return Owner.Column.HeaderText
            End Get
            Set(value As String)
                Owner.Column.HeaderText = value
            End Set
        End Property
    End Class

    Public Class UltraCombo
        Inherits UserControl
        Implements ISupportInitialize

        Private WithEvents button As New Button With {.Dock = DockStyle.Right, .Width = 20, .Text = "v"}
        Private WithEvents grid As New DataGridView With {.ReadOnly = True, .AllowUserToAddRows = False, .BindingContext = New BindingContext}
        Private ReadOnly host As New ToolStripControlHost(grid) With {.AutoSize = False}
        Private ReadOnly dropDown As New ToolStripDropDown
        Private updating As Boolean

        Public ReadOnly Property CheckedListSettings As New CheckedListSettings
        Public ReadOnly Property DisplayLayout As New UltraGridLayout
        Public Property DropDownWidth As Integer
        Public Property PreferredDropDownSize As Size
        Public Property DropDownStyle As UltraComboStyle
        Public Property ValueMember As String
        Public Property DisplayMember As String

        Public Sub New()
            DisplayLayout.Bands.Add(New UltraGridBand With {.Columns = New ColumnsCollection With {.Grid = grid}})
            dropDown.Items.Add(host)
            BorderStyle = BorderStyle.FixedSingle
            BackColor = SystemColors.Window
            Controls.Add(button)
        End Sub

        Public Property DataSource As Object
            Get
                Return grid.DataSource
            End Get
            Set(value As Object)
                grid.DataSource = value
            End Set
        End Property

        ''' <summary>
        ''' Rows here is the drop-down grid's DataGridViewRowCollection, unlike the real UltraCombo,
        ''' whose Rows is an Infragistics collection of UltraGridRow objects; the tests reach the
        ''' grid through this, by way of Rows(0).DataGridView.
        ''' </summary>
        Public ReadOnly Property Rows As DataGridViewRowCollection
            Get
                Return grid.Rows
            End Get
        End Property

        Public Sub ToggleDropdown() Handles button.Click
            If dropDown.Visible Then
                dropDown.Close()
            Else
                host.Size = New Size(If(DropDownWidth > 0, DropDownWidth, Width), If(PreferredDropDownSize.Height > 0, PreferredDropDownSize.Height, 200))
                dropDown.Show(Me, 0, Height)
            End If
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub

        Protected Overrides Sub OnTextChanged(e As EventArgs)
            MyBase.OnTextChanged(e)
            Invalidate()
        End Sub

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            MyBase.OnPaint(e)
            TextRenderer.DrawText(e.Graphics, Text, Font, New Rectangle(0, 0, Width - button.Width, Height), ForeColor, TextFormatFlags.VerticalCenter Or TextFormatFlags.SingleLine)
        End Sub

        Private Function CheckColumn() As DataGridViewColumn
            Return grid.Columns(CheckedListSettings.CheckStateMember)
        End Function

        Private Function HasHeaderBox(column As DataGridViewColumn) As Boolean
            Return DisplayLayout.Bands(0).Columns.Exists(Function(c) c.Column Is column AndAlso c.Header.CheckBoxVisibility = HeaderCheckBoxVisibility.Always)
        End Function

        Private Function Checked(row As DataGridViewRow) As Boolean
            Return True.Equals(row.Cells(CheckColumn.Index).Value)
        End Function

        ' Sorting would drop the ticks of the unbound column, so HeaderClickAction is only kept.
        Private Sub grid_ColumnAdded(sender As Object, e As DataGridViewColumnEventArgs) Handles grid.ColumnAdded
            e.Column.SortMode = DataGridViewColumnSortMode.NotSortable
        End Sub

        Private Sub grid_CellClick(sender As Object, e As DataGridViewCellEventArgs) Handles grid.CellClick
            Dim check = CheckColumn()
            If check IsNot Nothing AndAlso e.RowIndex >= 0 AndAlso (CheckedListSettings.ItemCheckArea = ItemCheckArea.Item OrElse e.ColumnIndex = check.Index) Then
                grid.Rows(e.RowIndex).Cells(check.Index).Value = Not Checked(grid.Rows(e.RowIndex))
            End If
        End Sub

        ' The header box ticks every row when any is clear, else clears them all.
        Private Sub grid_ColumnHeaderMouseClick(sender As Object, e As DataGridViewCellMouseEventArgs) Handles grid.ColumnHeaderMouseClick
            Dim check = CheckColumn()
            If check Is Nothing OrElse e.ColumnIndex <> check.Index OrElse Not HasHeaderBox(check) Then Return
            Dim tick = Not grid.Rows.Cast(Of DataGridViewRow).All(AddressOf Checked)
            updating = True
            For Each row As DataGridViewRow In grid.Rows
                row.Cells(check.Index).Value = tick
            Next
            updating = False
            UpdateText()
        End Sub

        Private Sub grid_CellPainting(sender As Object, e As DataGridViewCellPaintingEventArgs) Handles grid.CellPainting
            Dim check = CheckColumn()
            If e.RowIndex <> -1 OrElse check Is Nothing OrElse e.ColumnIndex <> check.Index OrElse Not HasHeaderBox(check) Then Return
            e.PaintBackground(e.ClipBounds, False)
            Dim state = If(grid.Rows.Cast(Of DataGridViewRow).All(AddressOf Checked), ButtonState.Checked, ButtonState.Normal)
            ControlPaint.DrawCheckBox(e.Graphics, e.CellBounds.X + (e.CellBounds.Width - 13) \ 2, e.CellBounds.Y + (e.CellBounds.Height - 13) \ 2, 13, 13, state)
            e.Handled = True
        End Sub

        ' The text is the ticked rows' DisplayMember, in row order, joined by ListSeparator.
        Private Sub UpdateText() Handles grid.CellValueChanged
            Dim check = CheckColumn()
            If updating OrElse check Is Nothing OrElse CheckedListSettings.EditorValueSource <> EditorWithComboValueSource.CheckedItems Then Return
            Text = String.Join(CheckedListSettings.ListSeparator, From row In grid.Rows.Cast(Of DataGridViewRow) Where Checked(row) Select row.Cells(DisplayMember).Value)
            grid.InvalidateCell(check.Index, -1)
        End Sub
    End Class
End Namespace
