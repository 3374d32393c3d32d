Imports DevExpress.Data
Imports DevExpress.Utils
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Grid

' Grid columns and selections as DXGridUtil makes and reads them.
Public Class DXGridUtilTests

    ' A column made for a view to take later: wrapping follows the flags, and a width is kept although the column has
    ' no view yet.
    <Fact>
    Public Sub UnboundColumnWrapsAsAskedAndKeepsItsWidthBeforeItHasAView()
        Dim l_Notes As GridColumn = DXGridUtil.CreateUnboundGridColumn("Notes", "Notes", UnboundColumnType.String, p_CellWrap:=True)
        Assert.Equal(WordWrap.Wrap, l_Notes.AppearanceCell.TextOptions.WordWrap)
        Assert.Equal(WordWrap.NoWrap, l_Notes.AppearanceHeader.TextOptions.WordWrap)
        Dim l_Name As GridColumn = DXGridUtil.CreateUnboundGridColumn("Name", "Name", UnboundColumnType.String, 100)
        Assert.Equal(100, l_Name.Width)
        Assert.True(l_Name.OptionsColumn.FixedWidth)
    End Sub

    ' A cell selected far down a long grid (row 25,001) is returned, in screen order with one above it.
    <Fact>
    Public Sub SelectedCellsOfALongGridComeBackInScreenOrder()
        Using l_Grid As New GridControl()
            Dim l_View As New GridView(l_Grid)
            l_Grid.MainView = l_View
            DXGridUtil.AttachUnboundSource(l_View, 30000)
            Dim l_Column As GridColumn = l_View.Columns.AddVisible("Value", "Value")
            l_View.OptionsSelection.MultiSelect = True
            l_View.OptionsSelection.MultiSelectMode = GridMultiSelectMode.CellSelect
            l_View.SelectCell(25000, l_Column)
            l_View.SelectCell(3, l_Column)
            Dim l_Cells As GridCell() = DXGridUtil.GetSelectedCells(l_View)
            Assert.Equal({3, 25000}, l_Cells.Select(Function(c) c.RowHandle).ToArray())
        End Using
    End Sub

End Class
