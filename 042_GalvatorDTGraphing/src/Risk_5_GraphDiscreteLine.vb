' Writes a curve's points into worksheet cells, builds outline tables from them and adds those
' tables to an Excel chart as scatter series so that discrete values show as vertical strokes or
' bars. Both routines first copy X and Y into a two-column line table under a header row at offset
' (32, 4 + 2n) from the data range's top-left cell, where n is the series number. They then build
' a fill table at row offset 2500, with four columns per series. Its Y cells are formulas pointing
' back at the line table, so editing a Y value there moves the drawn shape. After each AddSeries5
' call, the series just added is reached as the last item of SeriesCollection.
Option Strict Off
Option Explicit On

Imports Galvator.DT.XLUtil.XLRange
Imports Excel = Microsoft.Office.Interop.Excel

Module Risk_5_GraphDiscreteLine

	''' <summary>
	''' Draws one curve as thin spikes or narrow rectangles, with a baseline of 1e-200 instead of
	''' zero so a logarithmic Y axis can still show it. For log axes the rectangle width is a ratio,
	''' so every bar looks equally wide. It adds a single chart series plus one visible legend
	''' entry.
	''' </summary>
	Public Sub DiscreteLineLog(ByVal p_ExcelChart As Excel.Chart, ByVal p_DataRange As Excel.Range, ByVal p_Graph As PXGGraph, ByVal p_Curves As PXGCurves, ByVal p_SeriesNumber As Integer, Optional ByVal p_IsLogXScale As Boolean = False, Optional ByVal p_IsLogYScale As Boolean = False)

		'
		' Draw LimitLines as series in spreadsheet
		'
		Dim l_Excel_Range As Excel.Range
		Dim l_Ranges_XLine, l_Ranges_YLine As Excel.Range
		Dim l_Ranges_XFill, l_Ranges_YFill As Excel.Range

		Dim KKK, l_ThisSeries As Integer
		Dim l_dX As Double
		Dim l_L1 As Double

		Const StartColumn As Integer = 4
		Const StartRow As Integer = 32
		Const FirstXColumn As Integer = 0
		Const FirstXRow As Integer = 2500
		Const arraysize As Integer = 250 + 1
		Dim l_XValue As Double
		Dim l_XLow, l_XHigh, l_YLow, l_YHigh, l_dXFill, l_XMin, l_XMax, l_YMin, l_YMax, l_dLogX, l_dLogY As Double
		Dim l_LX, l_LY As Double
		Dim l_Log10Fill As Double
		Dim l_LogXMin, l_LogXMax, l_LogYMin, l_LogYMax, l_LogXFill, l_LogYFill As Double
		Dim l_SeriesMode As Integer

		' Every later Offset is measured from this single top-left cell, so the tables of
		' different series land side by side without overlapping.
		l_Excel_Range = p_DataRange.Resize(1, 1)

		'************************************************************
		'* Begin printing first time series (upper #)
		'************************************************************
		l_Ranges_XLine = l_Excel_Range.Offset(StartRow, StartColumn + 2 * p_SeriesNumber + 0) : l_Ranges_YLine = l_Excel_Range.Offset(StartRow, StartColumn + 2 * p_SeriesNumber + 1)
		' Header cells for the line table. For series 1 they land at column offsets 6 and 7 from
		' the anchor, for series 2 at 8 and 9.
		l_Ranges_XLine.Value = String.Format("X{0}", p_SeriesNumber) : l_Ranges_YLine.Value = String.Format("Y{0}", p_SeriesNumber)
		l_Ranges_XLine = l_Excel_Range.Offset(StartRow + 1, StartColumn + 2 * p_SeriesNumber + 0)
		l_Ranges_YLine = l_Excel_Range.Offset(StartRow + 1, StartColumn + 2 * p_SeriesNumber + 1)

		Dim dX_Fill_plus, dX_Fill_minus As Double
		For KKK = 1 To p_Curves(p_SeriesNumber).NumberOfPoints
			If Not p_IsLogXScale Then
				l_Ranges_XLine.Offset(KKK - 1).Value = p_Curves(p_SeriesNumber).X(KKK - 1)
			Else
				' A log axis cannot place zero or negative values, so they are stored as 1e-200
				' and sit far below any visible decade.
				l_Ranges_XLine.Offset(KKK - 1).Value = If(p_Curves(p_SeriesNumber).X(KKK - 1) > 0, p_Curves(p_SeriesNumber).X(KKK - 1), 1.0E-200)
			End If
			If Not p_IsLogYScale Then
				l_Ranges_YLine.Offset(KKK - 1).Value = p_Curves(p_SeriesNumber).Y(KKK - 1)
			Else
				l_Ranges_YLine.Offset(KKK - 1).Value = If(p_Curves(p_SeriesNumber).Y(KKK - 1) > 0, p_Curves(p_SeriesNumber).Y(KKK - 1), 1.0E-200)
			End If
		Next KKK
		' Frames the header plus the NumberOfPoints data rows, two columns wide.
		SimpleTableFormat(l_Ranges_XLine.Offset(-1), p_Curves(p_SeriesNumber).NumberOfPoints + 1, 2, 1)

		' The names are swapped relative to the usual meaning: l_XMin holds the last X of the
		' curve and l_XMax holds the first.
		l_XMin = p_Curves(p_SeriesNumber).X(p_Curves(p_SeriesNumber).NumberOfPoints - 1)
		l_XMax = p_Curves(p_SeriesNumber).X(0)
		If Not p_IsLogXScale Then
			' On a linear axis each rectangle is one hundredth of the visible X-axis span wide, so
			' l_dXFill is half of that. An axis from 0 to 50 gives a half-width of 0.25.
			l_dLogX = (l_XMin - l_XMax) / (arraysize - 1)

			'the categories column width in the DistribGraph is very small, so we have to arbitrarily modify these factors
			'the best fix would of course be to automatically measure the width of the respective region and
			'adjust the x-fraction automaticaly.
			l_dXFill = (p_Graph.XAxis.Max - p_Graph.XAxis.Min) / 100 / 2
		Else
			' On a log axis the width is measured in decades of the X-axis range. An axis from 1
			' to 1000 spans 3 decades, so l_Log10Fill is 0.03.
			l_LogXMin = System.Math.Log10(l_XMax) : l_LogXMax = System.Math.Log10(l_XMin) : l_LogYMin = System.Math.Log10(p_Graph.XAxis.Min) : l_LogYMax = System.Math.Log10(p_Graph.XAxis.Max)
			l_dLogX = (l_LogXMax - l_LogXMin) / (arraysize - 1) : l_Log10Fill = (l_LogYMax - l_LogYMin) / 100
		End If

		l_ThisSeries = 0

		' Fill table columns are 4n+1 and 4n+2 below row 2500. The 4n+3 and 4n+4 columns of the
		' same block are used by DiscreteLine's outline series.
		l_Ranges_XFill = l_Excel_Range.Offset(FirstXRow, FirstXColumn + p_SeriesNumber * 4 + 1)
		l_Ranges_YFill = l_Excel_Range.Offset(FirstXRow, FirstXColumn + p_SeriesNumber * 4 + 2)
		l_Ranges_XFill.Value = String.Format("XFill{0}", p_SeriesNumber)
		l_Ranges_YFill.Value = p_Curves(p_SeriesNumber).CurveName
		l_Ranges_XFill = l_Excel_Range.Offset(FirstXRow + 1, FirstXColumn + p_SeriesNumber * 4 + 1)
		l_Ranges_YFill = l_Excel_Range.Offset(FirstXRow + 1, FirstXColumn + p_SeriesNumber * 4 + 2)

		For KKK = 1 To p_Curves(p_SeriesNumber).NumberOfPoints

			' X is read back from the sheet, so on a log axis the clamped value of 1e-200 is used
			' rather than the raw curve value.
			l_XValue = CDbl(l_Ranges_XLine.Offset(KKK - 1, 0).Value)

			If Not p_IsLogXScale Then
				' start with LimitLine
				'x_fill
				dX_Fill_minus = l_XValue - l_dXFill : dX_Fill_plus = l_XValue + l_dXFill
			Else
				' Multiplying by 10 to the power of plus or minus half the decade width keeps the
				' bar symmetric on a log scale. With l_Log10Fill 0.03 and x = 10, the edges are
				' about 9.66 and 10.35.
				dX_Fill_minus = l_XValue * 10 ^ (-l_Log10Fill / 2) 'remember l_log10fill is already a log (vs. a power)
				dX_Fill_plus = l_XValue * 10 ^ (l_Log10Fill / 2)
				' Edges are clamped the same way as the data, so a log axis never receives a
				' non-positive X.
				dX_Fill_minus = If(dX_Fill_minus > 0, dX_Fill_minus, 1.0E-200) : dX_Fill_plus = If(dX_Fill_plus > 0, dX_Fill_plus, 1.0E-200)
			End If
			' A Line style collapses both edges onto X and uses three rows per point. Any other
			' style uses five rows and forms a rectangle.
			If p_Curves(p_SeriesNumber).DrawingStyle = DrawingStyle.Line Then
				l_XValue = CDbl(l_Ranges_XLine.Offset(KKK - 1, 0).Value) : dX_Fill_minus = l_XValue : dX_Fill_plus = l_XValue : l_SeriesMode = 3
			Else
				l_XValue = CDbl(l_Ranges_XLine.Offset(KKK - 1, 0).Value) : l_SeriesMode = 5
			End If
			' Three rows trace baseline, value, baseline at the same X, which is a vertical spike.
			' Rows start at (KKK-1)*3, so point 2 uses rows 3 to 5.
			If l_SeriesMode = 3 Then
				'Step 1
				l_Ranges_XFill.Offset((KKK - 1) * l_SeriesMode, 0).Value = l_XValue : SetFormulaXLocal(g_Context, l_Ranges_YFill.Offset((KKK - 1) * l_SeriesMode, 0), String.Format("={0}", 1.0E-200))
				'Step 2
				l_Ranges_XFill.Offset((KKK - 1) * l_SeriesMode + 1, 0).Value = l_XValue
				' A formula rather than a copied number keeps the spike tied to the line-table Y
				' cell.
				SetFormulaXLocal(g_Context, l_Ranges_YFill.Offset((KKK - 1) * l_SeriesMode + 1, 0), String.Format("={0}", l_Ranges_YLine.Offset(KKK - 1, 0).Address(, , Excel.XlReferenceStyle.xlA1)))
				'Step 3
				l_Ranges_XFill.Offset((KKK - 1) * l_SeriesMode + 2, 0).Value = l_XValue
				SetFormulaXLocal(g_Context, l_Ranges_YFill.Offset((KKK - 1) * l_SeriesMode + 2, 0), String.Format("={0}", 1.0E-200))
			End If
			' Five rows trace left-bottom, left-top, centre-top, right-top and right-bottom. Point
			' 2 (KKK = 2) fills rows 5 to 9.
			If l_SeriesMode = 5 Then
				'Step 1
				l_Ranges_XFill.Offset((KKK - 1) * l_SeriesMode, 0).Value = dX_Fill_minus
				SetFormulaXLocal(g_Context, l_Ranges_YFill.Offset((KKK - 1) * l_SeriesMode, 0), String.Format("={0}", 1.0E-200))
				'Step 2
				l_Ranges_XFill.Offset((KKK - 1) * l_SeriesMode + 1, 0).Value = dX_Fill_minus
				SetFormulaXLocal(g_Context, l_Ranges_YFill.Offset((KKK - 1) * l_SeriesMode + 1, 0), String.Format("={0}", l_Ranges_YLine.Offset(KKK - 1, 0).Address(, , Excel.XlReferenceStyle.xlA1)))
				'Step 3
				l_Ranges_XFill.Offset((KKK - 1) * l_SeriesMode + 2, 0).Value = l_XValue
				SetFormulaXLocal(g_Context, l_Ranges_YFill.Offset((KKK - 1) * l_SeriesMode + 2, 0), String.Format("={0}", l_Ranges_YLine.Offset(KKK - 1, 0).Address(, , Excel.XlReferenceStyle.xlA1)))
				'Step 4
				l_Ranges_XFill.Offset((KKK - 1) * l_SeriesMode + 3, 0).Value = dX_Fill_plus
				SetFormulaXLocal(g_Context, l_Ranges_YFill.Offset((KKK - 1) * l_SeriesMode + 3, 0), String.Format("={0}", l_Ranges_YLine.Offset(KKK - 1, 0).Address(, , Excel.XlReferenceStyle.xlA1)))
				'Step 5
				l_Ranges_XFill.Offset((KKK - 1) * l_SeriesMode + 4, 0).Value = dX_Fill_plus
				SetFormulaXLocal(g_Context, l_Ranges_YFill.Offset((KKK - 1) * l_SeriesMode + 4, 0), String.Format("={0}", 1.0E-200))
			End If
			' After the loop l_ThisSeries equals NumberOfPoints times the rows per point.
			l_ThisSeries = l_ThisSeries + l_SeriesMode
		Next KKK

		Dim l_Ranges_YFill2 As Excel.Range
		Dim l_Ranges_XFill2 As Excel.Range

		' The series length is l_ThisSeries - 1 + NumberOfPoints. For 3 points drawn as
		' rectangles, that is 15 - 1 + 3 = 17 rows from the first data row.
		l_Ranges_YFill2 = l_Ranges_YFill.Resize(l_ThisSeries - 1 + p_Curves(p_SeriesNumber).NumberOfPoints, 1)
		l_Ranges_XFill2 = l_Ranges_XFill.Resize(l_ThisSeries - 1 + p_Curves(p_SeriesNumber).NumberOfPoints, 1)

		'Assume the default color before overwritting it.

		Dim l_LegendType As PXGLegendEntryStatusType
		l_LegendType = PXGLegendEntryStatusType.PXGLegendEntryStatusVisible

		' AddSeries5 appends the series, so the following lines address it as
		' SeriesCollection(Count). Adding any other series in between would redirect them.
		AddSeries5(0, l_Ranges_YFill2, l_Ranges_XFill2, p_Graph, p_Curves, p_SeriesNumber, p_ExcelChart, "")
		' A minus-only Y error bar of 99.9 percent runs from each value down to almost zero,
		' drawing the vertical stroke without a log axis ever reaching zero.
		p_ExcelChart.SeriesCollection(p_ExcelChart.SeriesCollection.Count).ErrorBar(Excel.XlErrorBarDirection.xlY, Excel.XlErrorBarInclude.xlErrorBarIncludeMinusValues, Excel.XlErrorBarType.xlErrorBarTypePercent, 99.9)
		p_ExcelChart.SeriesCollection(p_ExcelChart.SeriesCollection.Count).Name = p_Curves(p_SeriesNumber).CurveName
		p_Graph.PXGLegend.LegendEntryIn(p_Graph.PXGLegend.LegendEntryCount(), l_LegendType, String.Format("DiscreteLine 1 {0}", p_Curves(p_SeriesNumber).CurveName))

		With p_ExcelChart.SeriesCollection(p_ExcelChart.SeriesCollection.Count).ErrorBars

			.Border.LineStyle = Excel.XlLineStyle.xlContinuous
			.Border.Color = p_Curves(p_SeriesNumber).Color
			.Border.Weight = Excel.XlBorderWeight.xlThick
			' l_SeriesMode keeps the value from the last point. DrawingStyle is read from the
			' curve, not per point, so every point shares it and spikes get thin strokes.
			If l_SeriesMode = 3 Then .Border.Weight = Excel.XlBorderWeight.xlThin
			.EndStyle = Excel.XlEndStyleCap.xlNoCap
		End With
		' Plot order 1 puts this series first among the chart's series.
		p_ExcelChart.SeriesCollection(p_ExcelChart.SeriesCollection.Count).PlotOrder = 1

	End Sub 'DiscreteLineLog

	''' <summary>
	''' Draws one curve in up to two chart series. For Bars and Solid styles it first builds a dense
	''' filled shape sampled at a fine step. It then always builds an outline series whose row
	''' pattern depends on the graph type, drawing type and drawing style. Only one of the two
	''' series carries a visible legend entry.
	''' </summary>
	Public Sub DiscreteLine(ByVal p_ExcelChart As Excel.Chart, ByVal p_DataRange As Excel.Range, ByVal p_Graph As PXGGraph, ByVal p_Curves As PXGCurves, ByVal p_SeriesNumber As Short, Optional ByVal p_IsLogXScale As Boolean = False, Optional ByVal p_IsLogYScale As Boolean = False)

		'
		' Draw LimitLines as series in spreadsheet
		'
		Dim l_NumberOfBins As Integer
		Dim l_Excel_Range, l_Ranges_Bars, l_Ranges_XLine, l_Ranges_YLine, l_Ranges_XFill, l_Ranges_YFill As Excel.Range

		' **************************************************************************************
		' * ...Calculate Constants
		' **************************************************************************************
		Dim l_Points As Integer = p_Curves(p_SeriesNumber).NumberOfPoints
		Dim l_Curve As Integer
		Dim l_DrawingType As Integer
		Dim l_DrawingStyle As Integer
		For l_Curve = 1 To p_Curves.Count : l_DrawingType = p_Curves(l_Curve).DrawingType : l_DrawingStyle = p_Curves(l_Curve).DrawingStyle : Next l_Curve
		Const StartRow As Integer = 32
		Const StartColumn As Integer = 4
		Const FirstXRow As Integer = 2500
		Const FirstXColumn As Integer = 0
		Dim KKK, l_ThisSeries As Integer
		Dim l_dX As Double
		Dim l_XMax As Double
		Dim l_XMin As Double
		Dim l_XValue As Double
		Dim l_XLow As Double, l_XHigh As Double, l_YLow As Double, l_YHigh As Double, l_dXFill As Double, l_dXBar As Double, l_XMin2 As Double, l_XMax2 As Double, l_YMin2 As Double, l_YMax2 As Double
		Dim l_LX As Integer
		Dim l_LegendType As PXGLegendEntryStatusType

		l_Excel_Range = p_DataRange.Resize(1, 1)

		'************************************************************
		'* Begin printing first time series (upper X,Y)
		'************************************************************
		l_Ranges_XLine = l_Excel_Range.Offset(StartRow, StartColumn + 2 * p_SeriesNumber + 0)
		l_Ranges_YLine = l_Excel_Range.Offset(StartRow, StartColumn + 2 * p_SeriesNumber + 1)
		' Same line-table layout as DiscreteLineLog, but without the log-axis clamping differences
		' beyond the 1e-200 replacement.
		l_Ranges_XLine.Value = String.Format("X{0}", p_SeriesNumber) : l_Ranges_YLine.Value = String.Format("Y{0}", p_SeriesNumber)
		l_Ranges_XLine = l_Excel_Range.Offset(StartRow + 1, StartColumn + 2 * p_SeriesNumber + 0)
		l_Ranges_YLine = l_Excel_Range.Offset(StartRow + 1, StartColumn + 2 * p_SeriesNumber + 1)

		For KKK = 1 To p_Curves(p_SeriesNumber).NumberOfPoints
			If Not p_IsLogXScale Then
				l_Ranges_XLine.Offset(KKK - 1).Value = p_Curves(p_SeriesNumber).X(KKK - 1)
			Else
				l_Ranges_XLine.Offset(KKK - 1).Value = If(p_Curves(p_SeriesNumber).X(KKK - 1) > 0, p_Curves(p_SeriesNumber).X(KKK - 1), 1.0E-200)
			End If
			If Not p_IsLogYScale Then
				l_Ranges_YLine.Offset(KKK - 1).Value = p_Curves(p_SeriesNumber).Y(KKK - 1)
			Else
				l_Ranges_YLine.Offset(KKK - 1).Value = If(p_Curves(p_SeriesNumber).Y(KKK - 1) > 0, p_Curves(p_SeriesNumber).Y(KKK - 1), 1.0E-200)
			End If
		Next KKK
		' Frames the header plus the data rows, two columns wide.
		SimpleTableFormat(l_Ranges_XLine.Offset(-1), p_Curves(p_SeriesNumber).NumberOfPoints + 1, 2, 1)

		l_NumberOfBins = p_Curves(p_SeriesNumber).NumberOfPoints
		Const arraysize As Integer = 250 + 1

		' The X range is taken as last X minus first X, so the step below is positive only when
		' the curve's X values ascend.
		l_XMax = p_Curves(p_SeriesNumber).X(p_Curves(p_SeriesNumber).NumberOfPoints - 1)
		l_XMin = p_Curves(p_SeriesNumber).X(0)

		' The sampling step splits the X range into 250 parts. A zero range, such as a single
		' point or equal X values, falls back to 0.004 so the divisions below do not divide by
		' zero.
		l_dX = (l_XMax - l_XMin) / (arraysize - 1)
		If (l_dX = 0) Then l_dX = 0.004

		'   distribution, make bar width small in [min,max] dimension
		If p_Graph.GraphType = GraphType.DistributionGraph And
				 p_Curves(p_SeriesNumber).DrawingType = DrawingType.DiscreteLine And
				 p_Curves(p_SeriesNumber).DrawingStyle = DrawingStyle.Bars Then
			'the categories column width in the DistribGraph is very small, so we have to arbitrarily modify these factors
			'the best fix would of course be to automatically measure the width of the respective region and
			'adjust the x-fraction automaticaly.
			l_dXBar = (p_Graph.XAxis.Max - p_Graph.XAxis.Min) / 100
			' l_dXFill is set only here, so in every other case bars are not shifted and their
			' half-width term is zero.
			l_dXFill = l_dXBar / 2
		ElseIf l_NumberOfBins > 1 Then
			' Average point spacing. X from 0 to 10 over 11 points gives a bar width of 1.
			l_dXBar = (l_XMax - l_XMin) / (l_NumberOfBins - 1)
		Else
			' ...Only one bar, so we use the (data range) width
			l_dXBar = l_XMax - l_XMin
		End If

		' N1 is the number of fine steps across one bar. CInt rounds halves to even, so with X
		' from 0 to 10 over 11 points the ratio is exactly 25, 25.5 is passed in and N1 becomes
		' 26.
		Dim N1 As Integer = CInt((l_dXBar / l_dX) + 0.5)
		Dim KK As Integer
		Dim l_Ranges_YLine2 As Excel.Range
		Dim l_Ranges_XLine2 As Excel.Range
		Dim Loop2 As Integer
		Dim l_ThisSeries2 As Integer
		l_ThisSeries = 0
		'For the Bars, Solid, we have an extra column to define the same X value.
		If p_Curves(p_SeriesNumber).DrawingStyle = DrawingStyle.Bars Or p_Curves(p_SeriesNumber).DrawingStyle = DrawingStyle.Solid Then

			l_Ranges_XFill = l_Excel_Range.Offset(FirstXRow, FirstXColumn + p_SeriesNumber * 4 + 1)
			l_Ranges_YFill = l_Excel_Range.Offset(FirstXRow, FirstXColumn + p_SeriesNumber * 4 + 2)
			l_Ranges_XFill.Value = String.Format("XFill{0}", p_SeriesNumber)
			l_Ranges_YFill.Value = p_Curves(p_SeriesNumber).CurveName
			l_Ranges_XFill = l_Excel_Range.Offset(FirstXRow + 1, FirstXColumn + p_SeriesNumber * 4 + 1)
			l_Ranges_YFill = l_Excel_Range.Offset(FirstXRow + 1, FirstXColumn + p_SeriesNumber * 4 + 2)
			Dim dLoops As Integer
			' Discrete lines draw one block per point. The other types draw one block per interval
			' between consecutive points, hence one fewer.
			If p_Curves(p_SeriesNumber).DrawingType = DrawingType.DiscreteLine Then
				dLoops = p_Curves(p_SeriesNumber).NumberOfPoints
			Else
				dLoops = p_Curves(p_SeriesNumber).NumberOfPoints - 1
			End If
			' Loop1 stays 1, so multiplying by it leaves every offset unchanged.
			Dim Loop1, LastN1 As Integer : Loop1 = 1
			For KKK = 1 To dLoops
				If p_Curves(p_SeriesNumber).DrawingType = DrawingType.DiscreteLine Then
					N1 = CInt((l_dXBar / l_dX) + 0.5)
				Else
					' For interval types the step count comes from the gap to the next X. A gap of
					' 0.4 with dX 0.04 gives N1 = 10 (CInt of 10.5 rounds to even).
					N1 = CInt(((CDbl(l_Ranges_XLine.Offset(KKK, 0).Value) - CDbl(l_Ranges_XLine.Offset(KKK - 1, 0).Value)) / l_dX) + 0.5)
				End If
				LastN1 = N1
				For Loop2 = 1 To N1
					' Each block opens with a baseline row at offset l_ThisSeries + (KKK - 1), so
					' the shape starts on Y = 0.
					If Loop2 = 1 Then
						If p_Curves(p_SeriesNumber).DrawingType = DrawingType.DiscreteLine Then
							l_Ranges_XFill.Offset(l_ThisSeries * Loop1 + ((Loop2 - 1) * Loop1) + 0 + (KKK - 1), 0).Value = CDbl(l_Ranges_XLine.Offset(KKK - 1, 0).Value) + ((Loop2 - 1) * l_dX) - (l_dXFill)
							SetFormulaXLocal(g_Context, l_Ranges_YFill.Offset(l_ThisSeries * Loop1 + ((Loop2 - 1) * Loop1) + 0 + (KKK - 1), 0), String.Format("={0}", 0))
						Else
							l_Ranges_XFill.Offset(l_ThisSeries * Loop1 + ((Loop2 - 1) * Loop1) + 0 + (KKK - 1), 0).Value = CDbl(l_Ranges_XLine.Offset(KKK - 1, 0).Value) + ((Loop2 - 1) * l_dX)
							SetFormulaXLocal(g_Context, l_Ranges_YFill.Offset(l_ThisSeries * Loop1 + ((Loop2 - 1) * Loop1) + 0 + (KKK - 1), 0), String.Format("={0}", 0))
						End If
					End If
					' N1 sample rows follow, stepping X by dX. Discrete lines and
					' Histogram/Staircase repeat the point's Y, giving a flat top.
					If p_Curves(p_SeriesNumber).DrawingType = DrawingType.DiscreteLine Then
						l_Ranges_XFill.Offset(l_ThisSeries * Loop1 + ((Loop2 - 1) * Loop1) + 0 + KKK, 0).Value = CDbl(l_Ranges_XLine.Offset(KKK - 1, 0).Value) + ((Loop2 - 1) * l_dX) - (l_dXFill)
						SetFormulaXLocal(g_Context, l_Ranges_YFill.Offset(l_ThisSeries * Loop1 + ((Loop2 - 1) * Loop1) + 0 + KKK, 0), String.Format("={0}", l_Ranges_YLine.Offset(KKK - 1, 0).Address(, , Excel.XlReferenceStyle.xlA1)))
					Else
						l_Ranges_XFill.Offset(l_ThisSeries * Loop1 + ((Loop2 - 1) * Loop1) + 0 + KKK, 0).Value = CDbl(l_Ranges_XLine.Offset(KKK - 1, 0).Value) + ((Loop2 - 1) * l_dX)
						If p_Curves(p_SeriesNumber).DrawingType = DrawingType.Histogram Or p_Curves(p_SeriesNumber).DrawingType = DrawingType.Staircase Then
							SetFormulaXLocal(g_Context, l_Ranges_YFill.Offset(l_ThisSeries * Loop1 + ((Loop2 - 1) * Loop1) + 0 + KKK, 0), String.Format("={0}", l_Ranges_YLine.Offset(KKK - 1, 0).Address(, , Excel.XlReferenceStyle.xlA1)))
						ElseIf p_Curves(p_SeriesNumber).DrawingType = DrawingType.HorizontalBarChart Then
							' HorizontalBarChart interpolates linearly toward the next Y. With a
							' 0.4 gap and dX 0.04, sample 3 uses the fraction 0.08 / 0.4 = 0.2 of
							' the difference.
							SetFormulaXLocal(g_Context, l_Ranges_YFill.Offset(l_ThisSeries * Loop1 + ((Loop2 - 1) * Loop1) + 0 + KKK, 0), String.Format("={0}+ ({1} - {2}) * {3}", l_Ranges_YLine.Offset(KKK - 1, 0).Address(, , Excel.XlReferenceStyle.xlA1), l_Ranges_YLine.Offset(KKK, 0).Address(, , Excel.XlReferenceStyle.xlA1), l_Ranges_YLine.Offset(KKK - 1, 0).Address(, , Excel.XlReferenceStyle.xlA1), (((Loop2 - 1) * l_dX) / (p_Curves(p_SeriesNumber).X(KKK) - p_Curves(p_SeriesNumber).X(KKK - 1)))))
						End If
					End If
				Next Loop2
				' After Next, Loop2 equals N1 + 1, so the Y formula row below matches the X row
				' written on the first line of this branch. Two closing rows finish the block: the
				' top right corner, then the drop to zero.
				If p_Curves(p_SeriesNumber).DrawingType = DrawingType.DiscreteLine Then
					l_Ranges_XFill.Offset(l_ThisSeries * Loop1 + (N1 * Loop1) + 0 + KKK, 0).Value = CDbl(l_Ranges_XLine.Offset(KKK - 1, 0).Value) + (l_dXFill)
					l_Ranges_XFill.Offset(l_ThisSeries * Loop1 + (N1 * Loop1) + 1 + KKK, 0).Value = CDbl(l_Ranges_XLine.Offset(KKK - 1, 0).Value) + (l_dXFill)
					SetFormulaXLocal(g_Context, l_Ranges_YFill.Offset(l_ThisSeries * Loop1 + ((Loop2 - 1) * Loop1) + 0 + KKK, 0), String.Format("={0}", l_Ranges_YLine.Offset(KKK - 1, 0).Address(, , Excel.XlReferenceStyle.xlA1)))
					l_Ranges_YFill.Offset(l_ThisSeries * Loop1 + ((Loop2 - 1) * Loop1) + 1 + KKK, 0).Value = 0
					l_ThisSeries = l_ThisSeries + 2
				Else
					l_Ranges_XFill.Offset(l_ThisSeries * Loop1 + (N1 * Loop1) + 0 + KKK, 0).Value = l_Ranges_XLine.Offset(KKK, 0)
					l_Ranges_XFill.Offset(l_ThisSeries * Loop1 + (N1 * Loop1) + 1 + KKK, 0).Value = l_Ranges_XLine.Offset(KKK, 0)
					SetFormulaXLocal(g_Context, l_Ranges_YFill.Offset(l_ThisSeries * Loop1 + ((Loop2 - 1) * Loop1) + 0 + KKK, 0), String.Format("={0}", l_Ranges_YLine.Offset(KKK - 1, 0).Address(, , Excel.XlReferenceStyle.xlA1)))
					l_Ranges_YFill.Offset(l_ThisSeries * Loop1 + ((Loop2 - 1) * Loop1) + 1 + KKK, 0).Value = 0
					l_ThisSeries = l_ThisSeries + 2
				End If
				' Each block spans N1 + 3 rows. With N1 = 2 and l_ThisSeries = 0, point 1 uses
				' rows 0 to 4, l_ThisSeries becomes 4 and point 2 starts at 4 + 1 = 5.
				l_ThisSeries = l_ThisSeries + N1
			Next KKK

			' The total row count is l_ThisSeries + dLoops, which is the sum of N1 + 3 over all
			' blocks.
			l_Ranges_YLine2 = l_Ranges_YFill.Resize(l_ThisSeries * Loop1 + dLoops, 1)
			l_Ranges_XLine2 = l_Ranges_XFill.Resize(l_ThisSeries * Loop1 + dLoops, 1)

			'Assume the default color before overwritting it.
			AddSeries5(0, l_Ranges_YLine2, l_Ranges_XLine2, p_Graph, p_Curves, p_SeriesNumber, p_ExcelChart, "")
			' Find the index of the new series: use p_ExcelChart.SeriesCollection.Count.
			p_ExcelChart.SeriesCollection(p_ExcelChart.SeriesCollection.Count).ErrorBar(Excel.XlErrorBarDirection.xlY, Excel.XlErrorBarInclude.xlErrorBarIncludeMinusValues, Excel.XlErrorBarType.xlErrorBarTypePercent, 100)
			' A full 100 percent minus error bar drops each sample to zero, and the dense samples
			' merge into a filled area.
			p_ExcelChart.SeriesCollection(p_ExcelChart.SeriesCollection.Count).Name = p_Curves(p_SeriesNumber).CurveName

			l_LegendType = PXGLegendEntryStatusType.PXGLegendEntryStatusVisible
			p_Graph.PXGLegend.LegendEntryIn(p_Graph.PXGLegend.LegendEntryCount(), l_LegendType, String.Format("DiscreteLine 1 {0}", p_Curves(p_SeriesNumber).CurveName))

			With p_ExcelChart.SeriesCollection(p_ExcelChart.SeriesCollection.Count).ErrorBars
				.Border.LineStyle = Excel.XlLineStyle.xlContinuous
				.Border.Color = p_Curves(p_SeriesNumber).Color
				.Border.Weight = Excel.XlBorderWeight.xlThick
				.EndStyle = Excel.XlEndStyleCap.xlCap
			End With

		End If

		'**************************************************************************
		'*          End Of Printing Main Time Series
		'**************************************************************************
		'************************************************************
		'* Begin printing extra dimension series
		'************************************************************
		If p_Graph.GraphType = GraphType.DistributionGraph And
				 p_Curves(p_SeriesNumber).DrawingType = DrawingType.DiscreteLine And
				 p_Curves(p_SeriesNumber).DrawingStyle = DrawingStyle.Bars Then
			' Rows per point in the outline series. Distribution bars need four corners.
			l_LX = 4    'we need 4 X-series
		ElseIf p_Curves(p_SeriesNumber).DrawingStyle = DrawingStyle.Bars Or (p_Curves(p_SeriesNumber).DrawingStyle = DrawingStyle.Line And
																					  p_Curves(p_SeriesNumber).DrawingType = DrawingType.DiscreteLine) Then
			' Three rows give either a spike (bottom, top, bottom) or a step (bottom, top,
			' across).
			l_LX = 3    'distribution and WithinTimeSeries Y-Value curve or a BarOfChart
		Else
			l_LX = 2
		End If
		' Horizontal bar charts plot only the points themselves, one row each.
		If p_Curves(p_SeriesNumber).DrawingType = DrawingType.HorizontalBarChart Then l_LX = 1

		'COL 4 - Setup Series Value X Value
		l_Ranges_XFill = l_Excel_Range.Offset(FirstXRow, FirstXColumn + p_SeriesNumber * 4 + 3)
		l_Ranges_YFill = l_Excel_Range.Offset(FirstXRow, FirstXColumn + p_SeriesNumber * 4 + 4)
		' Outline table headers sit in columns 4n+3 and 4n+4, beside the fill table.
		l_Ranges_XFill.Value = String.Format("XLine{0}", p_SeriesNumber) : l_Ranges_YFill.Value = p_Curves(p_SeriesNumber).CurveName
		l_Ranges_XFill = l_Excel_Range.Offset(FirstXRow + 1, FirstXColumn + p_SeriesNumber * 4 + 3)
		l_Ranges_YFill = l_Excel_Range.Offset(FirstXRow + 1, FirstXColumn + p_SeriesNumber * 4 + 4)

		' An opening row at the first X with Y = 0 starts the outline on the baseline. Point rows
		' then begin at offset 1.
		l_Ranges_XFill.Value = l_Ranges_XLine.Offset(0, 0)
		l_Ranges_YFill.Value = 0

		For KKK = 1 To p_Curves(p_SeriesNumber).NumberOfPoints
			If p_Curves(p_SeriesNumber).DrawingStyle = DrawingStyle.Bars Then
				If p_Curves(p_SeriesNumber).DrawingType = DrawingType.DiscreteLine Then
					' Rectangle corners at X minus and plus the half-width. With LX = 4, point 2
					' fills rows 5 to 8.
					l_Ranges_XFill.Offset(((KKK - 1) * l_LX) + 1, 0).Value = CDbl(l_Ranges_XLine.Offset(KKK - 1, 0).Value) - (l_dXFill)
					l_Ranges_XFill.Offset(((KKK - 1) * l_LX) + 2, 0).Value = CDbl(l_Ranges_XLine.Offset(KKK - 1, 0).Value) - (l_dXFill)
					l_Ranges_XFill.Offset(((KKK - 1) * l_LX) + 3, 0).Value = CDbl(l_Ranges_XLine.Offset(KKK - 1, 0).Value) + (l_dXFill)
					l_Ranges_XFill.Offset(((KKK - 1) * l_LX) + 4, 0).Value = CDbl(l_Ranges_XLine.Offset(KKK - 1, 0).Value) + (l_dXFill)
				Else
					' A step goes up at this X and across to the next X.
					l_Ranges_XFill.Offset(((KKK - 1) * l_LX) + 1, 0).Value = l_Ranges_XLine.Offset(KKK - 1, 0)
					l_Ranges_XFill.Offset(((KKK - 1) * l_LX) + 2, 0).Value = l_Ranges_XLine.Offset(KKK - 1, 0)
					l_Ranges_XFill.Offset((KKK - 1) * l_LX + 3, 0).Value = l_Ranges_XLine.Offset(KKK, 0)
				End If
			ElseIf p_Curves(p_SeriesNumber).DrawingType = DrawingType.DiscreteLine And p_Curves(p_SeriesNumber).DrawingStyle = DrawingStyle.Line Then
				' All three rows share one X, so only Y changes: a vertical spike.
				l_Ranges_XFill.Offset((KKK - 1) * l_LX + 1, 0).Value = l_Ranges_XLine.Offset(KKK - 1, 0)
				l_Ranges_XFill.Offset((KKK - 1) * l_LX + 2, 0).Value = l_Ranges_XLine.Offset(KKK - 1, 0)
				l_Ranges_XFill.Offset((KKK - 1) * l_LX + 3, 0).Value = l_Ranges_XLine.Offset(KKK - 1, 0)
			Else
				If l_LX = 1 Then
					l_Ranges_XFill.Offset((KKK - 1) * l_LX + 1, 0).Value = l_Ranges_XLine.Offset(KKK - 1, 0)
				Else
					l_Ranges_XFill.Offset((KKK - 1) * l_LX + 1, 0).Value = l_Ranges_XLine.Offset(KKK - 1, 0)
					' Clamping with Min stops the last point from reading past the end of the
					' curve, so it steps across to itself.
					l_Ranges_XFill.Offset((KKK - 1) * l_LX + 2, 0).Value = l_Ranges_XLine.Offset(System.Math.Min(KKK, l_Points - 1), 0)
				End If
			End If

			' Y rows mirror the X pattern above: zero at the corners that touch the baseline, and
			' a formula to the line-table Y everywhere else.
			If p_Curves(p_SeriesNumber).DrawingStyle = DrawingStyle.Bars Then
				If p_Curves(p_SeriesNumber).DrawingType = DrawingType.DiscreteLine Then
					l_Ranges_YFill.Offset(((KKK - 1) * l_LX) + 1, 0).Value = 0
					SetFormulaXLocal(g_Context, l_Ranges_YFill.Offset(((KKK - 1) * l_LX) + 2, 0), String.Format("={0}", l_Ranges_YLine.Offset(KKK - 1, 0).Address(, , Excel.XlReferenceStyle.xlA1)))
					SetFormulaXLocal(g_Context, l_Ranges_YFill.Offset(((KKK - 1) * l_LX) + 3, 0), String.Format("={0}", l_Ranges_YLine.Offset(KKK - 1, 0).Address(, , Excel.XlReferenceStyle.xlA1)))
					l_Ranges_YFill.Offset((KKK - 1) * l_LX + 4, 0).Value = 0
				Else
					l_Ranges_YFill.Offset(((KKK - 1) * l_LX) + 1, 0).Value = 0
					SetFormulaXLocal(g_Context, l_Ranges_YFill.Offset(((KKK - 1) * l_LX) + 2, 0), String.Format("={0}", l_Ranges_YLine.Offset(KKK - 1, 0).Address(, , Excel.XlReferenceStyle.xlA1)))
					SetFormulaXLocal(g_Context, l_Ranges_YFill.Offset(((KKK - 1) * l_LX) + 3, 0), String.Format("={0}", l_Ranges_YLine.Offset(KKK - 1, 0).Address(, , Excel.XlReferenceStyle.xlA1)))
				End If
			ElseIf p_Curves(p_SeriesNumber).DrawingType = DrawingType.DiscreteLine And p_Curves(p_SeriesNumber).DrawingStyle = DrawingStyle.Line Then
				l_Ranges_YFill.Offset(((KKK - 1) * l_LX) + 1, 0).Value = 0
				SetFormulaXLocal(g_Context, l_Ranges_YFill.Offset(((KKK - 1) * l_LX) + 2, 0), String.Format("={0}", l_Ranges_YLine.Offset(KKK - 1, 0).Address(, , Excel.XlReferenceStyle.xlA1)))
				l_Ranges_YFill.Offset((KKK - 1) * l_LX + 3, 0).Value = 0
			Else
				If l_LX = 1 Then
					SetFormulaXLocal(g_Context, l_Ranges_YFill.Offset(((KKK - 1) * l_LX) + 1, 0), String.Format("={0}", l_Ranges_YLine.Offset(KKK - 1, 0).Address(, , Excel.XlReferenceStyle.xlA1)))
				Else
					SetFormulaXLocal(g_Context, l_Ranges_YFill.Offset(((KKK - 1) * l_LX) + 1, 0), String.Format("={0}", l_Ranges_YLine.Offset(KKK - 1, 0).Address(, , Excel.XlReferenceStyle.xlA1)))
					SetFormulaXLocal(g_Context, l_Ranges_YFill.Offset(((KKK - 1) * l_LX) + 2, 0), String.Format("={0}", l_Ranges_YLine.Offset(KKK - 1, 0).Address(, , Excel.XlReferenceStyle.xlA1)))
				End If
			End If

		Next KKK
		' This point done outside of loop
		' These three are necessary for the limitline series to trace the lines properly
		If p_Curves(p_SeriesNumber).DrawingStyle = DrawingStyle.Bars Then
			' Closing row at Y = 0, so the last bar or spike ends on the baseline.
			If p_Curves(p_SeriesNumber).DrawingType = DrawingType.DiscreteLine Then
				l_Ranges_XFill.Offset((l_Points - 1) * l_LX + 4, 0).Value = CDbl(l_Ranges_XLine.Offset(l_Points - 1, 0).Value) + (l_dXFill)
			Else
				l_Ranges_XFill.Offset((l_Points - 1) * l_LX + 4, 0).Value = l_Ranges_XLine.Offset(l_Points, 0)
			End If
			l_Ranges_YFill.Offset((l_Points - 1) * l_LX + 4, 0).Value = 0
		Else
			l_Ranges_XFill.Offset((l_Points - 1) * l_LX + 3, 0).Value = l_Ranges_XLine.Offset(l_Points - 1, 0)
			l_Ranges_YFill.Offset((l_Points - 1) * l_LX + 3, 0).Value = 0
		End If

		' The length is NumberOfPoints * LX + 2 rows counted from the opening row. For 4 points
		' with LX = 3, that is 14 rows.
		l_Ranges_YLine2 = l_Ranges_YFill.Resize((l_Points * l_LX) + 2, 1)
		l_Ranges_XLine2 = l_Ranges_XFill.Resize((l_Points * l_LX) + 2, 1)
		AddSeries5(1, l_Ranges_YLine2, l_Ranges_XLine2, p_Graph, p_Curves, p_SeriesNumber, p_ExcelChart, "")

		'Assume the default color before overwritting it.

		If p_Curves(p_SeriesNumber).DrawingStyle = DrawingStyle.Bars Or p_Curves(p_SeriesNumber).DrawingStyle = DrawingStyle.Solid Then
			' For Bars and Solid the fill series already carries the visible legend entry, so the
			' outline's entry is hidden and its series name is left as set by AddSeries5.
			l_LegendType = PXGLegendEntryStatusType.PXGLegendEntryStatusInvisible
		Else
			l_LegendType = PXGLegendEntryStatusType.PXGLegendEntryStatusVisible
			p_ExcelChart.SeriesCollection(p_ExcelChart.SeriesCollection.Count).Name = p_Curves(p_SeriesNumber).CurveName
		End If
		' A legend entry is recorded either way, so entries stay counted one per added series.
		p_Graph.PXGLegend.LegendEntryIn(p_Graph.PXGLegend.LegendEntryCount(), l_LegendType, String.Format("DiscreteLine 2 {0}", p_Curves(p_SeriesNumber).CurveName))

	End Sub 'DiscreteLine

End Module
