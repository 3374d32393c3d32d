' Builds an Excel box-and-whisker chart for one curve by writing two worksheet tables below a
' given cell and binding a stacked column chart to the second table. BoxWhisker2 first writes each
' point's label, whisker and box values. It then writes formulas that turn those values into
' stacked segment heights, all shifted up by the absolute Y-axis minimum, with separate layouts
' when the center lies below or above the box. Seven series on the secondary axis group draw
' invisible spacers, the two box halves and dashed center markers, and error bars on two of them
' draw the whiskers. Five empty series named through GetLegendKeys and GetRangeTopAndBottom supply
' the legend text, and a generated picture fills the legend background.
Option Explicit On
Option Strict On

Imports Galvator.DT.Core
Imports Galvator.DT.XLUtil
Imports Excel = Microsoft.Office.Interop.Excel

Friend Module Risk_5_GraphBoxWhisker

    ''' <summary>
    ''' Only the top-left cell of p_DataRange is used, as the anchor for both tables, and cells at
    ''' those offsets are overwritten. p_SeriesNumber must index p_Curves. The chart's type, series,
    ''' axes and legend are all reset here. p_IsLogYScale only changes how non-positive values are
    ''' written.
    ''' </summary>
    Public Sub BoxWhisker2(ByVal p_ExcelChart As Microsoft.Office.Interop.Excel.Chart, ByVal p_DataRange As Microsoft.Office.Interop.Excel.Range, ByVal p_Graph As PXGGraph, ByVal p_Curves As PXGCurves, ByVal p_SeriesNumber As Integer, Optional ByVal p_IsLogYScale As Boolean = False)
        Dim rFirstCell As Excel.Range
        Dim dYAxisMin As Double
        Dim RowOffSetForFirstCell As Integer
        Dim ColOffSetForFirstCell As Integer
        Dim RowOffSetForSecondCell As Integer
        Dim ColOffSetForSecondCell As Integer

        ' Offset of the data table
        RowOffSetForFirstCell = 0
        ' This value is passed as the first argument of Range.Offset, which is the row shift, so
        ' the data table starts 32 rows below the anchor. The small 0 to 5 added to the other
        ' offset picks the column.
        ColOffSetForFirstCell = 32

        ' Offset of the compute table
        RowOffSetForSecondCell = 0
        ' Also used as a row shift, so the compute table starts 2500 rows below the anchor, in
        ' columns 0 to 9.
        ColOffSetForSecondCell = 2500

        ' Height of the thin slab that marks a center lying outside the box, as 1/500 of the
        ' Y-axis span. For example, an axis from 0 to 100 gives 0.2.
        Dim CenterMarkerHeight As Double = (p_Graph.YAxis.Max - p_Graph.YAxis.Min) / 500
        Dim z As Integer
        Dim NumberOfPoints As Integer = p_Curves(p_SeriesNumber).NumberOfPoints
        Dim NumberOfSeries As Integer = p_Curves.Count

        ' Data table
        Dim rLabelRange As Excel.Range
        Dim rTopWhiskerRange As Excel.Range
        Dim rTopBoxRange As Excel.Range
        Dim rCenterRange As Excel.Range
        Dim rBottomBoxRange As Excel.Range
        Dim rBottomWhiskerRange As Excel.Range

        ' Compute table
        Dim ChartRange As Excel.Range
        Dim rMeanRange As Excel.Range
        Dim rMeanSizeRange As Excel.Range
        Dim rBaseRange As Excel.Range
        Dim rLowerBoxRange As Excel.Range
        Dim rUpperBoxRange As Excel.Range
        Dim rTopMeanRange As Excel.Range
        Dim rTopMeanSizeRange As Excel.Range
        Dim rV2Range As Excel.Range
        Dim rV1Range As Excel.Range

        ' Get first cell of the data range
        rFirstCell = p_DataRange.Resize(1, 1)

        rLabelRange = rFirstCell.Offset(ColOffSetForFirstCell, 0 + RowOffSetForFirstCell)
        rTopWhiskerRange = rFirstCell.Offset(ColOffSetForFirstCell, 1 + RowOffSetForFirstCell)
        rTopBoxRange = rFirstCell.Offset(ColOffSetForFirstCell, 2 + RowOffSetForFirstCell)
        rCenterRange = rFirstCell.Offset(ColOffSetForFirstCell, 3 + RowOffSetForFirstCell)
        rBottomBoxRange = rFirstCell.Offset(ColOffSetForFirstCell, 4 + RowOffSetForFirstCell)
        rBottomWhiskerRange = rFirstCell.Offset(ColOffSetForFirstCell, 5 + RowOffSetForFirstCell)

        ' Put in the names of the ranges
        rLabelRange.Value = "Labels"
        rTopWhiskerRange.Value = "TW"
        rTopBoxRange.Value = "TB"
        rCenterRange.Value = "C"
        rBottomBoxRange.Value = "BB"
        rBottomWhiskerRange.Value = "BW"

        ' move down one to start of data
        rLabelRange = rLabelRange.Offset(1)
        rTopWhiskerRange = rTopWhiskerRange.Offset(1)
        rTopBoxRange = rTopBoxRange.Offset(1)
        rCenterRange = rCenterRange.Offset(1)
        rBottomBoxRange = rBottomBoxRange.Offset(1)
        rBottomWhiskerRange = rBottomWhiskerRange.Offset(1)

        ' Compute table
        ChartRange = rFirstCell.Offset(ColOffSetForSecondCell, 0 + RowOffSetForSecondCell)
        rMeanRange = rFirstCell.Offset(ColOffSetForSecondCell, 1 + RowOffSetForSecondCell)
        rMeanSizeRange = rFirstCell.Offset(ColOffSetForSecondCell, 2 + RowOffSetForSecondCell)
        rBaseRange = rFirstCell.Offset(ColOffSetForSecondCell, 3 + RowOffSetForSecondCell)
        rLowerBoxRange = rFirstCell.Offset(ColOffSetForSecondCell, 4 + RowOffSetForSecondCell)
        rUpperBoxRange = rFirstCell.Offset(ColOffSetForSecondCell, 5 + RowOffSetForSecondCell)
        rTopMeanRange = rFirstCell.Offset(ColOffSetForSecondCell, 6 + RowOffSetForSecondCell)
        rTopMeanSizeRange = rFirstCell.Offset(ColOffSetForSecondCell, 7 + RowOffSetForSecondCell)
        rV2Range = rFirstCell.Offset(ColOffSetForSecondCell, 8 + RowOffSetForSecondCell)
        rV1Range = rFirstCell.Offset(ColOffSetForSecondCell, 9 + RowOffSetForSecondCell)

        rV2Range.Value = "T Whisker"
        rUpperBoxRange.Value = "T Box"
        rLowerBoxRange.Value = "Center"
        rBaseRange.Value = "B Box"
        rV1Range.Value = "B Whisker"

        rMeanRange.Value = "B Mean"
        rMeanSizeRange.Value = "B Mean Size"
        rTopMeanRange.Value = "T Mean"
        rTopMeanSizeRange.Value = "T Mean Size"

        ' move down 2 to start of data
        ChartRange = ChartRange.Offset(2)
        rV2Range = rV2Range.Offset(2)
        rUpperBoxRange = rUpperBoxRange.Offset(2)
        rLowerBoxRange = rLowerBoxRange.Offset(2)
        rBaseRange = rBaseRange.Offset(2)
        rV1Range = rV1Range.Offset(2)

        rMeanRange = rMeanRange.Offset(2)
        rMeanSizeRange = rMeanSizeRange.Offset(2)
        rTopMeanRange = rTopMeanRange.Offset(2)
        rTopMeanSizeRange = rTopMeanSizeRange.Offset(2)

        ' Base position for the boxes
        dYAxisMin = p_Graph.YAxis.Min

        ' Writes raw values into the data table, one row per point. These are the values the
        ' formulas reference and the values the branch tests in the next loop read.
        For z = 1 To p_Curves.Item(p_SeriesNumber).NumberOfPoints
            If p_IsLogYScale = False Then
                ' The tick label comes from the curve's tick position taken relative to the X-axis
                ' minimum, converted to Integer.
                rLabelRange.Offset(z - 1).Value = p_Graph.XAxis.TickLabel(p_Curves.Item(p_SeriesNumber).TickPosition(z) - CInt(p_Graph.XAxis.Min))
                rTopWhiskerRange.Offset(z - 1).Value = p_Curves.Item(p_SeriesNumber).BoxWhiskerTopValues(z)
                rTopBoxRange.Offset(z - 1).Value = p_Curves.Item(p_SeriesNumber).BoxWhiskerBoxTopValues(z)
                rCenterRange.Offset(z - 1).Value = p_Curves.Item(p_SeriesNumber).BoxWhiskerBoxCenterValues(z)
                rBottomBoxRange.Offset(z - 1).Value = p_Curves.Item(p_SeriesNumber).BoxWhiskerBoxBottomValues(z)
                rBottomWhiskerRange.Offset(z - 1).Value = p_Curves.Item(p_SeriesNumber).BoxWhiskerBottomValues(z)
            Else
                rLabelRange.Offset(z - 1).Value = p_Graph.XAxis.TickLabel(p_Curves.Item(p_SeriesNumber).TickPosition(z) - CInt(p_Graph.XAxis.Min))
                ' A log axis cannot plot zero or negative values, so each of the five values is
                ' replaced by 1.0E-200 when it is not above 0. The formulas below then work on
                ' these clamped cells.
                rTopWhiskerRange.Offset(z - 1).Value = If(p_Curves.Item(p_SeriesNumber).BoxWhiskerTopValues(z) > 0, p_Curves.Item(p_SeriesNumber).BoxWhiskerTopValues(z), 1.0E-200)
                rTopBoxRange.Offset(z - 1).Value = If(p_Curves.Item(p_SeriesNumber).BoxWhiskerBoxTopValues(z) > 0, p_Curves.Item(p_SeriesNumber).BoxWhiskerBoxTopValues(z), 1.0E-200)
                rCenterRange.Offset(z - 1).Value = If(p_Curves.Item(p_SeriesNumber).BoxWhiskerBoxCenterValues(z) > 0, p_Curves.Item(p_SeriesNumber).BoxWhiskerBoxCenterValues(z), 1.0E-200)
                rBottomBoxRange.Offset(z - 1).Value = If(p_Curves.Item(p_SeriesNumber).BoxWhiskerBoxBottomValues(z) > 0, p_Curves.Item(p_SeriesNumber).BoxWhiskerBoxBottomValues(z), 1.0E-200)
                rBottomWhiskerRange.Offset(z - 1).Value = If(p_Curves.Item(p_SeriesNumber).BoxWhiskerBottomValues(z) > 0, p_Curves.Item(p_SeriesNumber).BoxWhiskerBottomValues(z), 1.0E-200)
            End If
        Next

        ' Starts one row up so the header row is formatted together with the NumberOfPoints data
        ' rows across the six columns.
        SimpleTableFormat(rLabelRange.Offset(-1), p_Curves.Item(p_SeriesNumber).NumberOfPoints + 1, 6, 1)

        For z = 1 To p_Curves.Item(p_SeriesNumber).NumberOfPoints
            ' A blank label leaves the category cell empty instead of writing a formula that would
            ' show 0.
            If CStr(rLabelRange.Offset(z - 1).Value) <> String.Empty Then
                XLRange.SetFormulaXLocal(g_Context, ChartRange.Offset(z - 1), String.Format("={0}", rLabelRange.Offset(z - 1).Address))
            End If
            ' Default layout: Base is an invisible column up to the box bottom, the lower box runs
            ' from the box bottom to the center, and the upper box runs from the center to the box
            ' top. The stack therefore ends at the box top plus the shift.
            XLRange.SetFormulaXLocal(g_Context, rBaseRange.Offset(z - 1), String.Format("={0}+{1}", rBottomBoxRange.Offset(z - 1).Address, Math.Abs(dYAxisMin)))
            XLRange.SetFormulaXLocal(g_Context, rLowerBoxRange.Offset(z - 1), String.Format("={0}-{1}", rCenterRange.Offset(z - 1).Address, rBottomBoxRange.Offset(z - 1).Address))
            XLRange.SetFormulaXLocal(g_Context, rUpperBoxRange.Offset(z - 1), String.Format("={0}-{1}", rTopBoxRange.Offset(z - 1).Address, rCenterRange.Offset(z - 1).Address))
            ' Top whisker length above the box, used as the plus amount of the error bar on series
            ' 5, whose stack ends at the box top.
            XLRange.SetFormulaXLocal(g_Context, rV2Range.Offset(z - 1), String.Format("={0}-{1}", rTopWhiskerRange.Offset(z - 1).Address, rTopBoxRange.Offset(z - 1).Address))
            ' Bottom whisker length below the box, used as the minus amount of the error bar on
            ' series 3, whose stack ends at the box bottom.
            XLRange.SetFormulaXLocal(g_Context, rV1Range.Offset(z - 1), String.Format("={0}-{1}", rBottomBoxRange.Offset(z - 1).Address, rBottomWhiskerRange.Offset(z - 1).Address))
            ' The marker columns default to zero height so they add nothing to the stack. The
            ' top-mean column is written only in the center-above-box case and stays empty
            ' otherwise.
            XLRange.SetFormulaXLocal(g_Context, rMeanRange.Offset(z - 1), "=0")
            XLRange.SetFormulaXLocal(g_Context, rMeanSizeRange.Offset(z - 1), "=0")
            XLRange.SetFormulaXLocal(g_Context, rTopMeanSizeRange.Offset(z - 1), "=0")
            ' Center below the box: the box becomes one undivided fill from bottom to top. Series
            ' 1 is an invisible spacer up to the center, and series 2 places a slab CenterMarkerHeight high
            ' with a dashed outline on top of it as the center marker.
            If CDbl(rCenterRange.Offset(z - 1).Value) < CDbl(rBottomBoxRange.Offset(z - 1)._Default) Then

                XLRange.SetFormulaXLocal(g_Context, rMeanRange.Offset(z - 1), String.Format("={0}+{1}", rCenterRange.Offset(z - 1).Address, Math.Abs(dYAxisMin)))
                XLRange.SetFormulaXLocal(g_Context, rMeanSizeRange.Offset(z - 1), String.Format("={0}", CenterMarkerHeight))
                ' The mean and marker columns sit below Base in the stack, so Base subtracts both.
                ' This keeps its top at the box bottom plus the shift, where the bottom whisker
                ' error bar hangs.
                XLRange.SetFormulaXLocal(g_Context, rBaseRange.Offset(z - 1), String.Format("={0}-{1}-{2}+{3}", rBottomBoxRange.Offset(z - 1).Address, rMeanSizeRange.Offset(z - 1).Address, rMeanRange.Offset(z - 1).Address, Math.Abs(dYAxisMin)))
                XLRange.SetFormulaXLocal(g_Context, rLowerBoxRange.Offset(z - 1), "=0")
                XLRange.SetFormulaXLocal(g_Context, rUpperBoxRange.Offset(z - 1), String.Format("={0}-{1}", rTopBoxRange.Offset(z - 1).Address, rBottomBoxRange.Offset(z - 1).Address))
            End If

            ' Center above the box: the box is one fill from bottom to top, series 6 is an
            ' invisible spacer from the box top up to the center, and series 7 is the dashed slab.
            ' For example, with box 20 to 40 and center 50, the top mean is 10 and the slab
            ' reaches 50.2.
            If CDbl(rCenterRange.Offset(z - 1).Value) > CDbl(rTopBoxRange.Offset(z - 1)._Default) Then

                XLRange.SetFormulaXLocal(g_Context, rTopMeanRange.Offset(z - 1), String.Format("={0}-{1}", rCenterRange.Offset(z - 1).Address, rTopBoxRange.Offset(z - 1).Address))
                XLRange.SetFormulaXLocal(g_Context, rTopMeanSizeRange.Offset(z - 1), String.Format("={0}", CenterMarkerHeight))
                XLRange.SetFormulaXLocal(g_Context, rLowerBoxRange.Offset(z - 1), "=0")
                XLRange.SetFormulaXLocal(g_Context, rUpperBoxRange.Offset(z - 1), String.Format("={0}-{1}", rTopBoxRange.Offset(z - 1).Address, rBottomBoxRange.Offset(z - 1).Address))
            End If
        Next

        Dim nPoints As Integer = p_Curves.Item(p_SeriesNumber).NumberOfPoints
        ' Block bound to the chart: the header row, the blank row, the data rows and one extra
        ' row, across the label column and the seven height columns.
        Dim rDataRange As Excel.Range = ChartRange.Offset(-2, 0).Resize(nPoints + 3, 8)

        ' The chart is stacked columns. Each series' values are then rebound below to start at the
        ' blank row, which skips the header row.
        p_ExcelChart.ChartType = Excel.XlChartType.xlColumnStacked
        p_ExcelChart.SetSourceData(rDataRange, Excel.XlRowCol.xlColumns)
        ' Each series gets the blank row, the data rows and one trailing row, so an empty category
        ' pads each end of the axis.
        CType(p_ExcelChart.SeriesCollection(CShort(1)), Excel.Series).XValues = ChartRange.Offset(-1, 0).Resize(nPoints + 2, 1)
        CType(p_ExcelChart.SeriesCollection(CShort(1)), Excel.Series).Values = rMeanRange.Offset(-1, 0).Resize(nPoints + 2, 1)
        CType(p_ExcelChart.SeriesCollection(CShort(2)), Excel.Series).XValues = ChartRange.Offset(-1, 0).Resize(nPoints + 2, 1)
        CType(p_ExcelChart.SeriesCollection(CShort(2)), Excel.Series).Values = rMeanSizeRange.Offset(-1, 0).Resize(nPoints + 2, 1)
        CType(p_ExcelChart.SeriesCollection(CShort(3)), Excel.Series).XValues = ChartRange.Offset(-1, 0).Resize(nPoints + 2, 1)
        CType(p_ExcelChart.SeriesCollection(CShort(3)), Excel.Series).Values = rBaseRange.Offset(-1, 0).Resize(nPoints + 2, 1)
        CType(p_ExcelChart.SeriesCollection(CShort(4)), Excel.Series).XValues = ChartRange.Offset(-1, 0).Resize(nPoints + 2, 1)
        CType(p_ExcelChart.SeriesCollection(CShort(4)), Excel.Series).Values = rLowerBoxRange.Offset(-1, 0).Resize(nPoints + 2, 1)
        CType(p_ExcelChart.SeriesCollection(CShort(5)), Excel.Series).XValues = ChartRange.Offset(-1, 0).Resize(nPoints + 2, 1)
        CType(p_ExcelChart.SeriesCollection(CShort(5)), Excel.Series).Values = rUpperBoxRange.Offset(-1, 0).Resize(nPoints + 2, 1)
        CType(p_ExcelChart.SeriesCollection(CShort(6)), Excel.Series).XValues = ChartRange.Offset(-1, 0).Resize(nPoints + 2, 1)
        CType(p_ExcelChart.SeriesCollection(CShort(6)), Excel.Series).Values = rTopMeanRange.Offset(-1, 0).Resize(nPoints + 2, 1)
        CType(p_ExcelChart.SeriesCollection(CShort(7)), Excel.Series).XValues = ChartRange.Offset(-1, 0).Resize(nPoints + 2, 1)
        CType(p_ExcelChart.SeriesCollection(CShort(7)), Excel.Series).Values = rTopMeanSizeRange.Offset(-1, 0).Resize(nPoints + 2, 1)
        ' The eighth series repeats the mean column and stays on the primary axis group, where it
        ' is later given no border or fill.
        CType(p_ExcelChart.SeriesCollection(), Excel.SeriesCollection).NewSeries()
        CType(p_ExcelChart.SeriesCollection(8), Excel.Series).Values = rMeanRange.Offset(-1, 0).Resize(nPoints + 2, 1)
        CType(p_ExcelChart.SeriesCollection(8), Excel.Series).XValues = ChartRange.Offset(-1, 0).Resize(nPoints + 2, 1)

        ' Series 1 to 7 stack on the secondary axis group, whose value axis is rescaled by the
        ' shift further down.
        CType(p_ExcelChart.SeriesCollection(CShort(1)), Excel.Series).AxisGroup = Excel.XlAxisGroup.xlSecondary
        CType(p_ExcelChart.SeriesCollection(CShort(2)), Excel.Series).AxisGroup = Excel.XlAxisGroup.xlSecondary
        CType(p_ExcelChart.SeriesCollection(CShort(3)), Excel.Series).AxisGroup = Excel.XlAxisGroup.xlSecondary
        CType(p_ExcelChart.SeriesCollection(CShort(4)), Excel.Series).AxisGroup = Excel.XlAxisGroup.xlSecondary
        CType(p_ExcelChart.SeriesCollection(CShort(5)), Excel.Series).AxisGroup = Excel.XlAxisGroup.xlSecondary
        CType(p_ExcelChart.SeriesCollection(CShort(6)), Excel.Series).AxisGroup = Excel.XlAxisGroup.xlSecondary
        CType(p_ExcelChart.SeriesCollection(CShort(7)), Excel.Series).AxisGroup = Excel.XlAxisGroup.xlSecondary

        CType(p_ExcelChart.SeriesCollection(CShort(3)), Excel.Series).ChartType = Excel.XlChartType.xlColumnStacked

        ' Only minus values are drawn from series 3, so the bottom whisker hangs from the top of
        ' Base, which is the box bottom. The Amount range is passed but not included.
        CType(p_ExcelChart.SeriesCollection(CShort(3)), Excel.Series).ErrorBar(Direction:=Excel.XlErrorBarDirection.xlY, Include:=Excel.XlErrorBarInclude.xlErrorBarIncludeMinusValues, Type:=Excel.XlErrorBarType.xlErrorBarTypeCustom, Amount:=rV2Range.Offset(-1, 0).Resize(nPoints + 2, 1), MinusValues:=rV1Range.Offset(-1, 0).Resize(nPoints + 2, 1))
        ' Only plus values are drawn from series 5, whose stack top is the box top, so this bar
        ' forms the top whisker.
        CType(p_ExcelChart.SeriesCollection(CShort(5)), Excel.Series).ErrorBar(Direction:=Excel.XlErrorBarDirection.xlY, Include:=Excel.XlErrorBarInclude.xlErrorBarIncludePlusValues, Type:=Excel.XlErrorBarType.xlErrorBarTypeCustom, Amount:=rV2Range.Offset(-1, 0).Resize(nPoints + 2, 1), MinusValues:=rV1Range.Offset(-1, 0).Resize(nPoints + 2, 1))

        With CType(p_ExcelChart.SeriesCollection(CShort(3)), Excel.Series).ErrorBars.Border
            .LineStyle = Excel.XlLineStyle.xlContinuous
            .Weight = Excel.XlBorderWeight.xlThin
            .Color = p_Graph.ChartForegroundColor
        End With
        With CType(p_ExcelChart.SeriesCollection(CShort(3)), Excel.Series).ErrorBars
            .EndStyle = Excel.XlEndStyleCap.xlNoCap
        End With
        With CType(p_ExcelChart.SeriesCollection(CShort(5)), Excel.Series).ErrorBars.Border
            .LineStyle = Excel.XlLineStyle.xlContinuous
            .Weight = Excel.XlBorderWeight.xlThin
            .Color = p_Graph.ChartForegroundColor
        End With
        With CType(p_ExcelChart.SeriesCollection(CShort(5)), Excel.Series).ErrorBars
            .EndStyle = Excel.XlEndStyleCap.xlNoCap
        End With

        ' Series 1, 3 and 6 are invisible spacers: no border and no fill.
        CType(p_ExcelChart.SeriesCollection(CShort(1)), Excel.Series).Border.LineStyle = Excel.Constants.xlNone
        CType(p_ExcelChart.SeriesCollection(CShort(1)), Excel.Series).Interior.ColorIndex = Excel.Constants.xlNone

        CType(p_ExcelChart.SeriesCollection(CShort(3)), Excel.Series).Border.LineStyle = Excel.Constants.xlNone
        CType(p_ExcelChart.SeriesCollection(CShort(3)), Excel.Series).Interior.ColorIndex = Excel.Constants.xlNone
        CType(p_ExcelChart.SeriesCollection(CShort(6)), Excel.Series).Border.LineStyle = Excel.Constants.xlNone
        CType(p_ExcelChart.SeriesCollection(CShort(6)), Excel.Series).Interior.ColorIndex = Excel.Constants.xlNone
        ' Series 2 and 7 are the center-marker slabs: a dashed outline with no fill. They have
        ' zero height unless the center is outside the box.
        CType(p_ExcelChart.SeriesCollection(CShort(2)), Excel.Series).Border.LineStyle = Excel.XlLineStyle.xlDash
        CType(p_ExcelChart.SeriesCollection(CShort(2)), Excel.Series).Interior.ColorIndex = Excel.Constants.xlNone
        CType(p_ExcelChart.SeriesCollection(CShort(7)), Excel.Series).Border.LineStyle = Excel.XlLineStyle.xlDash
        CType(p_ExcelChart.SeriesCollection(CShort(7)), Excel.Series).Interior.ColorIndex = Excel.Constants.xlNone

        ' Both box halves get the curve's own color, fill and hatch, so the default layout shows
        ' one box with the center where series 4 meets series 5.
        SetSeriesToFillOrTheme(CType(p_ExcelChart.SeriesCollection(CShort(4)), Excel.Series), GraphType.TornadoGraph, 1, p_Curves.Item(p_SeriesNumber).Color, p_Curves.Item(p_SeriesNumber).FillStyle, p_Curves.Item(p_SeriesNumber).HatchStyle, 1)
        SetSeriesToFillOrTheme(CType(p_ExcelChart.SeriesCollection(CShort(5)), Excel.Series), GraphType.TornadoGraph, 1, p_Curves.Item(p_SeriesNumber).Color, p_Curves.Item(p_SeriesNumber).FillStyle, p_Curves.Item(p_SeriesNumber).HatchStyle, 1)

        If p_Graph.BoxWhiskerDisplayCenterlineValues Then
            ' In the default layout series 5 starts at the center, so labels at the inside base
            ' sit on the center line.
            CType(p_ExcelChart.SeriesCollection(CShort(5)), Excel.Series).ApplyDataLabels()

            With CType(CType(p_ExcelChart.SeriesCollection(CShort(5)), Excel.Series).DataLabels(), Excel.DataLabels)
                .AutoScaleFont = True
                .HorizontalAlignment = Excel.Constants.xlCenter
                .VerticalAlignment = Excel.Constants.xlBottom
                .ReadingOrder = -5002
                .Position = Excel.XlDataLabelPosition.xlLabelPositionInsideBase
                .Orientation = Excel.XlOrientation.xlHorizontal
            End With

            With CType(CType(p_ExcelChart.SeriesCollection(CShort(5)), Excel.Series).DataLabels(), Excel.DataLabels).Font
                .Size = 8
                .Color = p_Graph.ChartForegroundColor
            End With

            ' Errors are ignored here so that a point whose label cannot be set does not stop the
            ' chart. Point z + 1 is used because point 1 is the padding category.
            On Error Resume Next
            For z = 1 To p_Curves.Item(p_SeriesNumber).NumberOfPoints
                ' The text is set by selecting the label and writing through the application's
                ' Selection.
                CType(CType(p_ExcelChart.SeriesCollection(CShort(5)), Excel.Series).Points(z + 1), Excel.Point).DataLabel.Select()
                With CType(g_ExcelApplication.Selection, Excel.DataLabel)
                    .Text = p_Curves.Item(p_SeriesNumber).DataLabels(z)
                End With
            Next z
            On Error GoTo 0
        End If

        ' Errors are ignored in case the chart has no second chart group.
        On Error Resume Next
        With CType(p_ExcelChart.ChartGroups(2), Excel.ChartGroup)
            .Overlap = 100
            .GapWidth = 20
        End With
        On Error GoTo 0

        With CType(p_ExcelChart.Axes(Excel.XlAxisType.xlCategory, Excel.XlAxisGroup.xlPrimary), Excel.Axis)
            .AxisBetweenCategories = False
        End With

        CType(p_ExcelChart.SeriesCollection(CShort(1)), Excel.Series).ChartType = Excel.XlChartType.xlColumnStacked

        With CType(p_ExcelChart.Axes(Excel.XlAxisType.xlValue, Excel.XlAxisGroup.xlSecondary), Excel.Axis)
            ' The rescale is skipped when the axis range is empty or inverted. Otherwise both ends
            ' move by the same shift as the stacked heights, so they show at their true positions,
            ' and this axis is hidden.
            If p_Graph.YAxis.Min < p_Graph.YAxis.Max Then
                .MinimumScale = p_Graph.YAxis.Min + Math.Abs(dYAxisMin)
                .MaximumScale = p_Graph.YAxis.Max + Math.Abs(dYAxisMin)
                With .Border
                    .Weight = Excel.XlBorderWeight.xlHairline
                    .LineStyle = Excel.Constants.xlNone
                End With
                .MajorTickMark = Excel.XlTickMark.xlTickMarkNone
                .MinorTickMark = Excel.XlTickMark.xlTickMarkNone
                .TickLabelPosition = Excel.XlTickLabelPosition.xlTickLabelPositionNone
            End If
        End With

        ' Series 8 draws nothing visible.
        CType(p_ExcelChart.SeriesCollection(8), Excel.Series).Border.LineStyle = Excel.Constants.xlNone
        CType(p_ExcelChart.SeriesCollection(8), Excel.Series).Interior.ColorIndex = Excel.Constants.xlNone

        Dim strWhiskerTop, strBoxTop, strCenterline, strBoxBottom, strWhiskerBottom As String
        strWhiskerTop = String.Empty
        strBoxTop = String.Empty
        strCenterline = String.Empty
        strBoxBottom = String.Empty
        strWhiskerBottom = String.Empty

        ' The caller's empty strings are filled with the legend captions for each part of the box.
        GetLegendKeys(p_Graph, strWhiskerTop, strBoxTop, strCenterline, strBoxBottom, strWhiskerBottom)

        ' Each of the five series added here has no values and is used only as a named legend
        ' entry with no border or fill. They are added from the bottom whisker up to the top
        ' whisker.
        CType(p_ExcelChart.SeriesCollection(), Excel.SeriesCollection).NewSeries()
        ' Reads the current series count. Right after NewSeries, that count indexes the series
        ' just added.
        Dim GetSeriesCount As Func(Of Object, Integer) = Function(x) CType(x, Excel.SeriesCollection).Count
        'Bottom whisker
        CType(p_ExcelChart.SeriesCollection(GetSeriesCount(p_ExcelChart.SeriesCollection())), Excel.Series).Name = strWhiskerBottom
        CType(p_ExcelChart.SeriesCollection(GetSeriesCount(p_ExcelChart.SeriesCollection())), Excel.Series).Border.LineStyle = Excel.Constants.xlNone
        CType(p_ExcelChart.SeriesCollection(GetSeriesCount(p_ExcelChart.SeriesCollection())), Excel.Series).Interior.ColorIndex = Excel.Constants.xlNone

        CType(p_ExcelChart.SeriesCollection(), Excel.SeriesCollection).NewSeries()
        'Bottom box
        CType(p_ExcelChart.SeriesCollection(GetSeriesCount(p_ExcelChart.SeriesCollection())), Excel.Series).Name = strBoxBottom
        CType(p_ExcelChart.SeriesCollection(GetSeriesCount(p_ExcelChart.SeriesCollection())), Excel.Series).Border.LineStyle = Excel.Constants.xlNone
        CType(p_ExcelChart.SeriesCollection(GetSeriesCount(p_ExcelChart.SeriesCollection())), Excel.Series).Interior.ColorIndex = Excel.Constants.xlNone

        CType(p_ExcelChart.SeriesCollection(), Excel.SeriesCollection).NewSeries()
        'Center line
        CType(p_ExcelChart.SeriesCollection(GetSeriesCount(p_ExcelChart.SeriesCollection())), Excel.Series).Name = strCenterline
        CType(p_ExcelChart.SeriesCollection(GetSeriesCount(p_ExcelChart.SeriesCollection())), Excel.Series).Border.LineStyle = Excel.Constants.xlNone
        CType(p_ExcelChart.SeriesCollection(GetSeriesCount(p_ExcelChart.SeriesCollection())), Excel.Series).Interior.ColorIndex = Excel.Constants.xlNone

        CType(p_ExcelChart.SeriesCollection(), Excel.SeriesCollection).NewSeries()
        'Top box
        CType(p_ExcelChart.SeriesCollection(GetSeriesCount(p_ExcelChart.SeriesCollection())), Excel.Series).Name = strBoxTop
        CType(p_ExcelChart.SeriesCollection(GetSeriesCount(p_ExcelChart.SeriesCollection())), Excel.Series).Border.LineStyle = Excel.Constants.xlNone
        CType(p_ExcelChart.SeriesCollection(GetSeriesCount(p_ExcelChart.SeriesCollection())), Excel.Series).Interior.ColorIndex = Excel.Constants.xlNone

        CType(p_ExcelChart.SeriesCollection(), Excel.SeriesCollection).NewSeries()
        'Top whisker
        CType(p_ExcelChart.SeriesCollection(GetSeriesCount(p_ExcelChart.SeriesCollection())), Excel.Series).Name = strWhiskerTop
        CType(p_ExcelChart.SeriesCollection(GetSeriesCount(p_ExcelChart.SeriesCollection())), Excel.Series).Border.LineStyle = Excel.Constants.xlNone
        CType(p_ExcelChart.SeriesCollection(GetSeriesCount(p_ExcelChart.SeriesCollection())), Excel.Series).Interior.ColorIndex = Excel.Constants.xlNone

        p_ExcelChart.HasLegend = True
        XLChartInExcelHelper.Legend_SetFontColor(p_ExcelChart, p_Graph.ChartForegroundColor)
        XLChartInExcelHelper.Legend_SetPosition(p_ExcelChart, Excel.XlLegendPosition.xlLegendPositionRight)

        ' Lets pending Windows messages be processed before the legend entries are deleted.
        System.Windows.Forms.Application.DoEvents()
        System.Windows.Forms.Application.DoEvents()
        System.Windows.Forms.Application.DoEvents()
        System.Windows.Forms.Application.DoEvents()
        System.Windows.Forms.Application.DoEvents()
        System.Windows.Forms.Application.DoEvents()

        ' Entries are deleted from 13 down to 6. Going from the highest index down means each
        ' deletion does not shift the indices still to be deleted, and entries 1 to 5 remain.
        XLChartInExcelHelper.Legend_DeleteLegendEntry(p_ExcelChart, 13)
        XLChartInExcelHelper.Legend_DeleteLegendEntry(p_ExcelChart, 12)
        XLChartInExcelHelper.Legend_DeleteLegendEntry(p_ExcelChart, 11)
        XLChartInExcelHelper.Legend_DeleteLegendEntry(p_ExcelChart, 10)
        XLChartInExcelHelper.Legend_DeleteLegendEntry(p_ExcelChart, 9)
        XLChartInExcelHelper.Legend_DeleteLegendEntry(p_ExcelChart, 8)
        XLChartInExcelHelper.Legend_DeleteLegendEntry(p_ExcelChart, 7)
        XLChartInExcelHelper.Legend_DeleteLegendEntry(p_ExcelChart, 6)

        Dim iIndex As Integer
        ' The count is read after the deletions, so only the remaining entries are recolored.
        For iIndex = 1 To XLChartInExcelHelper.Legend_CountLegendEntries(p_ExcelChart)

            XLChartInExcelHelper.Legend_LegendEntry_SetForeColor(p_ExcelChart, iIndex, p_Graph.ChartForegroundColor)

        Next
        XLChartInExcelHelper.Legend_SetBorderLinestyle(p_ExcelChart, Excel.Constants.xlNone)

        ' The picture file is made from the foreground, curve and background colors and is set as
        ' the legend's background fill.
        Dim strFileName As String = String.Empty
        ' create the box/whisker image
        strFileName = BoxWhiskerToImageFile(p_Graph.ChartForegroundColor, p_Curves.Item(p_SeriesNumber).Color, p_Graph.ChartBackgroundColor)

        XLChartInExcelHelper.Legend_Fill_SetVisible(p_ExcelChart, Global.Microsoft.Office.Core.MsoTriState.msoTrue)
        XLChartInExcelHelper.Legend_Fill_SetUserPicture(p_ExcelChart, strFileName)
        ' The temporary picture is deleted once the legend uses it. A failed delete is ignored.
        On Error Resume Next
        Kill(strFileName)
        On Error GoTo 0

        ' This should appear last below the above !
        If p_Graph.PXGLegend.Display = False Then p_ExcelChart.HasLegend = False

    End Sub

    ''' <summary>
    ''' Fills the five legend captions used by BoxWhisker2. The center caption depends on the
    ''' centerline statistic; any other statistic leaves the caller's value unchanged. The box and
    ''' whisker captions come from GetRangeTopAndBottom with the graph's box and whisker ranges.
    ''' </summary>
    Private Sub GetLegendKeys(ByVal p_Graph As PXGGraph, ByRef p_WhiskerTop As String, ByRef p_BoxTop As String, ByRef p_CenterLine As String, ByRef p_BoxBottom As String, ByRef p_WhiskerBottom As String)
        Select Case p_Graph.CenterlineStatistic

            Case SummaryCenterlineStatistic.Mean
                p_CenterLine = CType(g_Context, ProductContext).EnumString(DistributionStatistic.Mean, False, Nothing, Nothing, Nothing, Nothing, Nothing)


            Case SummaryCenterlineStatistic.Median
                p_CenterLine = CType(g_Context, ProductContext).EnumString(DistributionStatistic.Median, False, Nothing, Nothing, Nothing, Nothing, Nothing)


            Case SummaryCenterlineStatistic.Mode
                p_CenterLine = CType(g_Context, ProductContext).EnumString(DistributionStatistic.Mode, False, Nothing, Nothing, Nothing, Nothing, Nothing)

        End Select

        ' Seven leading spaces shift each caption to the right inside the legend, whose background
        ' holds the box/whisker picture.
        p_CenterLine = String.Format("       {0}", p_CenterLine)

        GetRangeTopAndBottom(p_Graph.GraphObject, p_Graph.BoxRange, p_Graph.CumulativeDescendingPercentiles, p_BoxTop, p_BoxBottom)
        p_BoxTop = String.Format("       {0}", p_BoxTop)
        p_BoxBottom = String.Format("       {0}", p_BoxBottom)

        GetRangeTopAndBottom(p_Graph.GraphObject, p_Graph.WhiskerRange, p_Graph.CumulativeDescendingPercentiles, p_WhiskerTop, p_WhiskerBottom)
        p_WhiskerTop = String.Format("       {0}", p_WhiskerTop)
        p_WhiskerBottom = String.Format("       {0}", p_WhiskerBottom)

    End Sub

    ''' <summary>
    ''' Maps a percentile range to its top and bottom captions. MinMax uses localized resource
    ''' strings, and the others use fixed percentages, such as P10P90 giving 90% on top and 10% at
    ''' the bottom. With descending cumulative percentiles the two are swapped. A range not listed
    ''' leaves both outputs unchanged.
    ''' </summary>
    Private Sub GetRangeTopAndBottom(ByVal p_Graph As Graph, ByVal p_Range As SummaryPercentileRange, ByVal p_CumulativeDescendingPercentiles As Boolean, ByRef p_Top As String, ByRef p_Bottom As String)
        Select Case p_Range
            Case SummaryPercentileRange.MinMax
                p_Top = GetResourceString("BoxWhisker_Max", p_Graph, Nothing, Nothing)
                p_Bottom = GetResourceString("BoxWhisker_Min", p_Graph, Nothing, Nothing)
                ' With descending percentiles the lower percentile plots at the top, so the top
                ' and bottom captions trade places.
                If p_CumulativeDescendingPercentiles Then
                    p_Top = GetResourceString("BoxWhisker_Min", p_Graph, Nothing, Nothing)
                    p_Bottom = GetResourceString("BoxWhisker_Max", p_Graph, Nothing, Nothing)
                End If
            Case SummaryPercentileRange.P10P90
                p_Top = "90%"
                p_Bottom = "10%"
                If p_CumulativeDescendingPercentiles Then
                    p_Top = "10%"
                    p_Bottom = "90%"
                End If
            Case SummaryPercentileRange.P1P99
                p_Top = "99%"
                p_Bottom = "1%"
                If p_CumulativeDescendingPercentiles Then
                    p_Top = "1%"
                    p_Bottom = "99%"
                End If
            Case SummaryPercentileRange.P25P75
                p_Top = "75%"
                p_Bottom = "25%"
                If p_CumulativeDescendingPercentiles Then
                    p_Top = "25%"
                    p_Bottom = "75%"
                End If
            Case SummaryPercentileRange.P5P95
                p_Top = "95%"
                p_Bottom = "5%"
                If p_CumulativeDescendingPercentiles Then
                    p_Top = "5%"
                    p_Bottom = "95%"
                End If
        End Select


    End Sub

End Module
