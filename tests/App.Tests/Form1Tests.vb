' The drop-down of Form1, shown as the program shows it, driven by clicks on its grid.
Public Class Form1Tests
    Implements IDisposable

    ''' <summary>
    ''' xUnit builds a new instance of this class for each test and disposes it afterwards, so each
    ''' test gets a freshly shown form with no rows ticked.
    ''' </summary>
    Private ReadOnly form As New DropdownTest.Form1
    Private ReadOnly combo As UltraCombo

    Public Sub New()
        form.Show()
        combo = CType(form.Controls("lstValues"), UltraCombo)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        form.Close()
    End Sub

    ''' <summary>
    ''' This calls the grid's protected OnCellClick through reflection, or OnColumnHeaderMouseClick
    ''' when row is negative, since row -1 is the header row. The combo's handlers then run as they
    ''' would for a real click, without the drop-down being opened.
    ''' </summary>
    Private Sub Click(column As Integer, row As Integer)
        Dim grid = combo.Rows(0).DataGridView
        Dim e As EventArgs = New DataGridViewCellEventArgs(column, row)
        Dim name = "OnCellClick"
        If row < 0 Then
            e = New DataGridViewCellMouseEventArgs(column, row, 5, 5, New MouseEventArgs(MouseButtons.Left, 1, 5, 5, 0))
            name = "OnColumnHeaderMouseClick"
        End If
        GetType(DataGridView).GetMethod(name, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(grid, {e})
    End Sub

    <Fact>
    Public Sub OpeningTheWindowListsTheRowsAfterAnEmptyCheckColumn()
        ' The check column is inserted ahead of the bound columns, so ordering by DisplayIndex
        ' gives the order the user sees.
        Dim columns = combo.Rows(0).DataGridView.Columns.Cast(Of DataGridViewColumn).OrderBy(Function(c) c.DisplayIndex)
        Assert.True(combo.Visible)
        Assert.Equal(5000, combo.Rows.Count)
        Assert.Equal({"_VIS_COMBO_SELECTED_", "ItemNo", "ItemName"}, columns.Select(Function(c) c.Name))
        Assert.Equal("", columns(0).HeaderText)
        Assert.Equal("Item 5000", combo.Rows(4999).Cells("ItemName").Value)
    End Sub

    <Fact>
    Public Sub ClickingRowsTicksAndClearsThem()
        ' Row 2 is ticked before row 0, yet the text reads "Item 1, Item 3" because the text
        ' follows row order. The click on column 2 ticks a row only when ItemCheckArea is Item.
        Click(2, 2)
        Click(1, 0)
        Assert.Equal("Item 1, Item 3", combo.Text)
        Click(0, 0)
        Click(2, 2)
        Assert.Equal("", combo.Text)
    End Sub

    <Fact>
    Public Sub TheHeaderBoxTicksAllRowsThenClearsThem()
        ' With only row 1 ticked, not every row is ticked, so the first header click ticks all
        ' 5000 rows. The second header click finds them all ticked and clears every one.
        Click(1, 1)
        Click(0, -1)
        Assert.Equal(5000, combo.Text.Split(","c).Length)
        Assert.StartsWith("Item 1, Item 2, Item 3", combo.Text)
        Click(0, -1)
        Assert.Equal("", combo.Text)
    End Sub
End Class
