' On load, fills the lstValues combo with 5000 generated rows and makes it a multi-select checked
' list.
Namespace DropdownTest
Public Class Form1

    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim dt As New DataTable

        dt.Columns.Add("ItemNo", GetType(String))
        dt.Columns.Add("ItemName", GetType(String))

        ' Builds rows 1 through 5000, storing each number as text, so row 7 gets ItemNo "7" and
        ' ItemName "Item 7".
        For i As Int64 = 1 To 5000
            Dim dr As DataRow = dt.NewRow
            dr("ItemNo") = i.ToString
            dr("ItemName") = "Item " & i.ToString
            dt.Rows.Add(dr)
        Next

        Me.lstValues.ValueMember = "ItemNo"
        Me.lstValues.DisplayMember = "ItemName"

        Me.lstValues.DataSource = dt

        Dim col As Infragistics.Win.UltraWinGrid.UltraGridColumn
        ' Runs after DataSource is set because band 0 comes from the binding; the inserted column
        ' is unbound, and its key must match CheckStateMember below.
        col = Me.lstValues.DisplayLayout.Bands(0).Columns.Insert(0, "_VIS_COMBO_SELECTED_")
        col.DataType = GetType(Boolean)
        col.Header.Caption = String.Empty
        col.Header.CheckBoxVisibility = Infragistics.Win.UltraWinGrid.HeaderCheckBoxVisibility.Always
        ' Ties the header checkbox to the rows collection so that ticking it checks or unchecks
        ' the rows together.
        col.Header.CheckBoxSynchronization = Infragistics.Win.UltraWinGrid.HeaderCheckBoxSynchronization.RowsCollection

        Me.lstValues.DropDownStyle = Infragistics.Win.UltraWinGrid.UltraComboStyle.DropDownList

        Me.lstValues.CheckedListSettings.CheckStateMember = "_VIS_COMBO_SELECTED_"
        ' The editor value is the checked items, shown joined by ", ", and a click on the item
        ' itself toggles its check.
        Me.lstValues.CheckedListSettings.EditorValueSource = Infragistics.Win.EditorWithComboValueSource.CheckedItems
        Me.lstValues.CheckedListSettings.ListSeparator = ", "
        Me.lstValues.CheckedListSettings.ItemCheckArea = Infragistics.Win.ItemCheckArea.Item

    End Sub
End Class
End Namespace
