Imports Galvator.Risk.MainUI
Imports Galvator.DT.XLUtil
Imports Microsoft.Office.Interop

''' <summary>The distribution panel's grid rows: the text typed into a row and the spinner's step.</summary>
Public Class DistPanelItemTests

    Private Shared Function NewCell() As Excel.Range
        Return CType(Context().ExcelApplication.Workbooks.Add().Worksheets(1), Excel.Worksheet).Range("B2")
    End Function

    ' Text typed into a new row, before the grid has read it, is what the row then shows.
    <Fact>
    Public Sub ComboRowShowsTheTextTypedBeforeItsFirstRead()
        Using l_Grid As New DevExpress.XtraVerticalGrid.VGridControl
            Dim l_Item As New DistPanelComboValueItem(Context(), NewCell(), l_Grid, "Trend", "Trend", Nothing,
                                                      PalDistributionPanel.RowEditorStyle.ComboEdit, {"None", "First", "Second"},
                                                      New FlexibleValue(Context(), 0))
            l_Item.GridValue = "Second"
            Assert.Equal("Second", l_Item.GridValue)
            l_Item.FlexValue = New FlexibleValue(Context(), 0)
            l_Item.GridValue = "7"
            Assert.Equal("7", l_Item.GridValue)
        End Using
    End Sub

    ' A decimal steps by one power of ten below its own order: 0.5 moves up to 0.51, a date by whole days.
    <Fact>
    Public Sub SpinnerStepsADecimalByItsMagnitudeAndADateByDays()
        Using l_Grid As New DevExpress.XtraVerticalGrid.VGridControl
            Dim l_Decimal As New DistPanelValueItem(Context(), NewCell(), l_Grid, "Mean", "Mean", Nothing,
                                                    DistPanelValueItem.ValueType.DoubleValue, New FlexibleValue(Context(), 0.5))
            l_Decimal.EditorActivated()
            l_Decimal.ApplySpinnerIncrement(0)
            Assert.Equal(0.51, l_Decimal.FlexValue.ValueAsDouble, 10)

            Dim l_Date As New DistPanelValueItem(Context(), NewCell(), l_Grid, "Start", "Start", Nothing,
                                                 DistPanelValueItem.ValueType.DateValue, New FlexibleValue(Context(), 45000.0))
            l_Date.EditorActivated()
            l_Date.ApplySpinnerIncrement(0)
            Assert.Equal(45001.0, l_Date.FlexValue.ValueAsDouble, 10)
        End Using
    End Sub

End Class
