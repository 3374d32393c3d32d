' Each method wraps one Excel chart property or call from the Office interop library, taking the
' chart as its first argument, so callers can change legend and plot area layout without touching
' the interop objects themselves. No state is kept between calls; every method works directly on
' the chart passed in. The two legend entry methods ask Legend_CheckValidLegendEntryIndex first,
' so they never index a missing legend or an entry out of range. GetParentWorkbook climbs the
' Parent chain from chart to chart object to sheet to workbook and returns Nothing when any step
' fails.
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Core

''' <summary>
   ''' Class to hold functionality in common for DT products. 
''' </summary>
Public Class XLChartInExcelHelper

	''' <summary>
	''' When True, Excel shrinks the plot area to leave room for the legend; when False, the legend
	''' may overlap the plot.
	''' </summary>
	Public Shared Sub Legend_IncludeInLayout(p_ExcelChart As Excel.Chart, p_Value As Boolean)
		p_ExcelChart.Legend.IncludeInLayout = p_Value
	End Sub


	''' <summary>
	''' Left, top, width and height are in points, as Excel's chart layout properties are.
	''' </summary>
	Public Shared Sub Legend_SetLeft(p_ExcelChart As Excel.Chart, p_Left As Double)
		p_ExcelChart.Legend.Left = p_Left
	End Sub

	Public Shared Sub Legend_SetWidth(p_ExcelChart As Excel.Chart, p_Width As Double)
		p_ExcelChart.Legend.Width = p_Width
	End Sub

	Public Shared Sub Legend_SetHeight(p_ExcelChart As Excel.Chart, p_Height As Double)
		p_ExcelChart.Legend.Height = p_Height
	End Sub

	Public Shared Sub Legend_SetTop(p_ExcelChart As Excel.Chart, p_Top As Double)
		p_ExcelChart.Legend.Top = p_Top
	End Sub

	Public Shared Sub Legend_SetPosition(p_ExcelChart As Excel.Chart, p_Position As Excel.XlLegendPosition)
		p_ExcelChart.Legend.Position = p_Position
	End Sub

	Public Shared Sub Legend_DeleteLegendEntry(p_ExcelChart As Excel.Chart, p_Position As Integer)
		' An index below 1 or past the last entry, or a chart without a legend, is ignored silently and
		' nothing is deleted.
		If Legend_CheckValidLegendEntryIndex(p_ExcelChart, p_Position) Then
			' LegendEntries returns an untyped Object, so it is cast before Delete; later entries
			' then move down one index, so a caller deleting several should go from the highest
			' index down.
			CType(p_ExcelChart.Legend.LegendEntries(p_Position), Excel.LegendEntry).Delete()
		End If
	End Sub

	''' <summary>
	''' Sets the size through the newer TextFrame2 font, which takes a Single;
	''' Legend_SetLegend_FontSize sets the older Font object instead.
	''' </summary>
	Public Shared Sub Legend_SetLegend_TextFrame_FontSize(p_ExcelChart As Excel.Chart, p_Size As Single)
		p_ExcelChart.Legend.Format.TextFrame2.TextRange.Font.Size = p_Size
	End Sub

       Public Shared Function Legend_CountLegendEntries(p_ExcelChart As Excel.Chart) As Integer
           ' Reading Legend on a chart with no legend raises an error, so this returns 0 before
           ' touching it.
           If Not p_ExcelChart.HasLegend Then Return 0
           Dim tmpLegend As Excel.Legend = p_ExcelChart.Legend
           ' Called with no index, LegendEntries returns the whole collection, typed Object, which
           ' is cast to read Count.
           Return CType(tmpLegend.LegendEntries(), Excel.LegendEntries).Count
       End Function

	Public Shared Sub Legend_SetBorderLinestyle(p_ExcelChart As Excel.Chart, p_LineStyle As Excel.Constants)
           p_ExcelChart.Legend.Border.LineStyle = p_LineStyle
       End Sub

	Public Shared Sub Legend_SetFontColor(p_ExcelChart As Excel.Chart, p_ForegroundColor As System.Drawing.Color)
		p_ExcelChart.Legend.Font.Color = p_ForegroundColor
       End Sub

	Public Shared Sub Legend_LegendEntry_SetForeColor(p_ExcelChart As Excel.Chart, p_LegendEntryIndex As Integer, p_Color As System.Drawing.Color)
		' Does nothing for an index below 1 or past the last entry or for a chart without a legend.
		If Legend_CheckValidLegendEntryIndex(p_ExcelChart, p_LegendEntryIndex) Then
			CType(p_ExcelChart.Legend.LegendEntries(p_LegendEntryIndex), Excel.LegendEntry).Font.Color = p_Color
           End If
       End Sub

	''' <summary>
	''' Entries are 1-based: with three entries, indexes 1 to 3 pass and 0 or 4 fail. HasLegend is
	''' tested first so Legend is never read on a chart without one.
	''' </summary>
	Private Shared Function Legend_CheckValidLegendEntryIndex(p_ExcelChart As Excel.Chart, p_Position As Integer) As Boolean
           If Not p_ExcelChart.HasLegend Then Return False
           Dim tmpLegend As Excel.Legend = p_ExcelChart.Legend
           Return p_Position >= 1 AndAlso CType(tmpLegend.LegendEntries(), Excel.LegendEntries).Count >= p_Position
       End Function

	Public Shared Sub Legend_SetLegend_FontSize(p_ExcelChart As Excel.Chart, p_Size As Integer)
           p_ExcelChart.Legend.Font.Size = p_Size
       End Sub

       Public Shared Sub Legend_Fill_SetVisible(p_ExcelChart As Excel.Chart, p_VisibilityState As MsoTriState)
           p_ExcelChart.Legend.Fill.Visible = p_VisibilityState
       End Sub

	Public Shared Sub Legend_Fill_SetUserPicture(p_ExcelChart As Excel.Chart, p_FileName As String)
           ' Fills the legend background with the picture loaded from the given file path.
           p_ExcelChart.Legend.Fill.UserPicture(p_FileName)
       End Sub

	Public Shared Function PlotArea_GetWidth(p_ExcelChart As Excel.Chart) As Double
           Return p_ExcelChart.PlotArea.Width
       End Function

	Public Shared Function PlotArea_GetHeight(p_ExcelChart As Excel.Chart) As Double
           Return p_ExcelChart.PlotArea.Height
       End Function

	Public Shared Function PlotArea_GetTop(p_ExcelChart As Excel.Chart) As Double
           Return p_ExcelChart.PlotArea.Top
       End Function

	Public Shared Function PlotArea_GetLeft(p_ExcelChart As Excel.Chart) As Double
           Return p_ExcelChart.PlotArea.Left
       End Function

	''' <summary>
	''' The Inside values describe the plot area inside its axis labels, so they are at most the
	''' outer Width, Height, Top and Left values above.
	''' </summary>
	Public Shared Function PlotArea_GetInsideWidth(p_ExcelChart As Excel.Chart) As Double
           Return p_ExcelChart.PlotArea.InsideWidth
       End Function

	Public Shared Function PlotArea_GetInsideHeight(p_ExcelChart As Excel.Chart) As Double
           Return p_ExcelChart.PlotArea.InsideHeight
       End Function

	Public Shared Function PlotArea_GetInsideTop(p_ExcelChart As Excel.Chart) As Double
           Return p_ExcelChart.PlotArea.InsideTop
       End Function

	Public Shared Function PlotArea_GetInsideLeft(p_ExcelChart As Excel.Chart) As Double
           Return p_ExcelChart.PlotArea.InsideLeft
       End Function

       Public Shared Sub PlotArea_SetHeight(p_ExcelChart As Excel.Chart, p_Height As Double)
           p_ExcelChart.PlotArea.Height = p_Height
       End Sub

       Public Shared Sub PlotArea_SetWidth(p_ExcelChart As Excel.Chart, p_Width As Double)
           p_ExcelChart.PlotArea.Width = p_Width
       End Sub

       Public Shared Sub PlotArea_SetTop(p_ExcelChart As Excel.Chart, p_Top As Double)
           p_ExcelChart.PlotArea.Top = p_Top
       End Sub

       Public Shared Sub PlotArea_SetLeft(p_ExcelChart As Excel.Chart, p_Left As Double)
           p_ExcelChart.PlotArea.Left = p_Left
       End Sub

       ''' <summary>
       ''' Takes Object so a caller can pass either an XlLineStyle value or an Excel constant.
       ''' </summary>
       Public Shared Sub PlotArea_Border_SetLineStyle(p_ExcelChart As Excel.Chart, p_LineStyle As Object)
		p_ExcelChart.PlotArea.Border.LineStyle = p_LineStyle
       End Sub

	''' <summary>
	''' Takes Object so a caller can pass a palette index or an Excel constant.
	''' </summary>
	Public Shared Sub PlotArea_Interior_SetColorIndex(p_ExcelChart As Excel.Chart, p_ColorIndex As Object)
           p_ExcelChart.PlotArea.Interior.ColorIndex = p_ColorIndex
       End Sub

       'This method clears all the format -- font, alignment , border, interior, etc
	Public Shared Sub PlotArea_ClearFormats(p_ExcelChart As Excel.Chart)
		p_ExcelChart.PlotArea.ClearFormats()
       End Sub

       Public Shared Sub PlotArea_Interior_SetColor(p_ExcelChart As Excel.Chart, p_ChartPlotAreaColor As System.Drawing.Color)
           p_ExcelChart.PlotArea.Interior.Color = p_ChartPlotAreaColor
       End Sub

	Public Shared Sub PlotArea_Format_SetLineVisiblility(p_ExcelChart As Excel.Chart, p_Visible As MsoTriState)
		p_ExcelChart.PlotArea.Format.Line.Visible = p_Visible
       End Sub

	''' <summary>
	''' Returns the workbook that holds a chart.
	''' </summary>
       ''' <param name="p_Chart">A Risk-Aware Chart.</param>
	''' <returns>An Excel Workbook</returns>
	Public Shared Function GetParentWorkbook(p_Chart As Object) As Excel.Workbook

		' Stays Nothing if any cast below fails or the chart object's parent is neither a
		' worksheet nor a workbook.
		Dim workbookOut As Excel.Workbook = Nothing

		Try

			' Expects a chart embedded in a ChartObject; any other object makes the cast throw,
			' and the Catch leaves Nothing.
			Dim chartObject As Excel.ChartObject = CType(CType(p_Chart, Microsoft.Office.Interop.Excel.Chart).Parent, Microsoft.Office.Interop.Excel.ChartObject)

			If TypeOf chartObject.Parent Is Microsoft.Office.Interop.Excel.Worksheet Then
				' For a worksheet the workbook is one more Parent step up.
				workbookOut = CType(CType(chartObject.Parent, Microsoft.Office.Interop.Excel.Worksheet).Parent, Microsoft.Office.Interop.Excel.Workbook)
			ElseIf TypeOf chartObject.Parent Is Microsoft.Office.Interop.Excel.Workbook Then
				workbookOut = CType(chartObject.Parent, Microsoft.Office.Interop.Excel.Workbook)
			End If

		Catch
			'squelch this
		End Try

		' Callers must handle Nothing, because every failure above is swallowed rather than
		' raised.
		Return workbookOut

	End Function

End Class
