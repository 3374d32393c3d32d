' Copies drawing data from graph curve objects into PXGCurve chart curves, turning each drawing's
' two-dimensional Data array (rows are series such as X and Y, columns are points) into
' one-dimensional arrays passed to the curve's Put methods. GraphInExcelCurveProperties handles
' one curve and picks the rows to copy by drawing type. GraphInExcelSummaryCurveProperties builds
' a single summary curve from the first three curves, stacking their drawings into flat arrays,
' then adds overlay curves for the curves from index 3 on. For the curve at index 5,
' GetNumberOfSubCurves first splits drawing 1 at NaN X values, and its start and stop index arrays
' are then handed to GraphInExcelSummaryOverlaySubCurveProperties once per piece. Each public
' function returns a drawing count rather than a point count.
Option Strict Off
Option Explicit On

Imports System.Math
Imports Galvator.DT.Core.Collections

Module Risk_5_Curves

#Region "PolyXGraph - Graph In Excel Data"

    ''' <summary>
    ''' Walks every drawing of p_GraphCurve in order. Several branches assign the same curve
    ''' properties, so a later drawing overwrites what an earlier one set. The exception is scatter
    ''' and line graphs, where drawing 0 fills the primary arrays and later drawings fill the
    ''' secondary ones. Colour, line and point styling are copied after the loop even when there are
    ''' no drawings. The return value is DrawingCount, so it is zero for a curve with nothing to
    ''' draw.
    ''' </summary>
    Public Function GraphInExcelCurveProperties(p_GraphType As GraphType,
                              p_GraphCurve As GraphCurve,
                              p_Curve As PXGCurve) As Integer

        Dim x_TotalNumberOfDrawings, x_NumberOfDrawings As Integer
        Dim x_DrawingInfoObject As DrawingInfo
        Dim x_Data(,) As Double

        Dim x_Points, ub_points, x_Index1 As Integer
        Dim x_X() As Double
        Dim x_Y() As Double

        Dim x_DataInfo(,) As String
        Dim x_Tick() As Integer
        Dim x_LeftData() As Double
        Dim x_RightData() As Double

        Dim x_HighOutlier() As Double
        Dim x_LowOutlier() As Double

        Dim x_BoxTop() As Double
        Dim x_BoxCenter() As Double
        Dim x_BoxBottom() As Double

        Dim x_Shading() As Double

        ' Captured before the loop so it can both be returned and gate the mean label at the end.
        x_TotalNumberOfDrawings = p_GraphCurve.DrawingCount

        If p_GraphCurve.DrawingCount > 0 Then

            For x_NumberOfDrawings = 0 To p_GraphCurve.DrawingCount - 1

                x_DrawingInfoObject = p_GraphCurve.DrawingGetInfo(x_NumberOfDrawings)

                Select Case x_DrawingInfoObject.DrawingType

                    ' Drawing type and style are copied for every graph type, but the X row is
                    ' passed only for distribution graphs.
                    Case DrawingType.DeltaFunction
                        p_Curve.DrawingType = x_DrawingInfoObject.DrawingType
                        p_Curve.DrawingStyle = x_DrawingInfoObject.DrawingStyle

                        If p_GraphType = GraphType.DistributionGraph Then
                            x_Data = x_DrawingInfoObject.Data
                            ' Here x_Points is the last column index and ReDim takes an upper
                            ' bound, so the arrays hold exactly one slot per column. Five columns
                            ' give an upper bound of 4 and arrays indexed 0 to 4.
                            x_Points = x_Data.GetUpperBound(1)
                            ReDim x_X(x_Points)
                            ReDim x_Y(x_Points)
                            For x_Index1 = 0 To x_Points
                                x_X(x_Index1) = x_Data(0, x_Index1)
                            Next

                            p_Curve.PutXArray(x_X)

                        End If

                    ' For any graph type other than distribution, scatter or line, these drawing
                    ' types copy nothing at all.
                    Case DrawingType.Line, DrawingType.XY, DrawingType.DiscreteLine, DrawingType.Staircase, DrawingType.ScatterPoints, DrawingType.Histogram
                        If (p_GraphType = GraphType.DistributionGraph) Or (p_GraphType = GraphType.ScatterGraph) Or (p_GraphType = GraphType.LineGraph) Then
                            x_Data = x_DrawingInfoObject.Data
                            x_Points = x_Data.GetUpperBound(1)
                            ' GetUpperBound(1) is the last column index, so the column count is one
                            ' more; 9 gives 10 columns.
                            p_Curve.ActualNumberOfPoints = x_Points + 1
                            ' With zero columns, two zero points are passed instead. The curve
                            ' then reports no points and is drawn as a discrete line.
                            If (x_Points < 0) Then
                                ' Upper bound 1 makes two zero-valued elements.
                                x_Points = 1
                                ReDim x_X(x_Points)
                                ReDim x_Y(x_Points)
                                For x_Index1 = 0 To x_Points
                                    x_X(x_Index1) = 0.0
                                    x_Y(x_Index1) = 0.0
                                Next
                                p_Curve.ActualNumberOfPoints = 0
                            Else
                                ReDim x_X(x_Points)
                                ReDim x_Y(x_Points)
                                For x_Index1 = 0 To x_Points
                                    x_X(x_Index1) = x_Data(0, x_Index1)
                                    x_Y(x_Index1) = x_Data(1, x_Index1)
                                Next
                            End If

                            ' ActualNumberOfPoints is reset by each drawing, so the branch tests
                            ' the current drawing's count. With three drawings, drawing 0 owns the
                            ' X and Y arrays, and drawing 2 overwrites what drawing 1 put into X2
                            ' and Y2.
                            If (p_GraphType = GraphType.ScatterGraph OrElse p_GraphType = GraphType.LineGraph) Then
                                If (x_NumberOfDrawings = 0) Then
                                    If p_Curve.ActualNumberOfPoints = 0 Then
                                        p_Curve.DrawingType = DrawingType.DiscreteLine
                                        p_Curve.DrawingStyle = DrawingStyle.Line
                                    Else
                                        p_Curve.DrawingType = x_DrawingInfoObject.DrawingType
                                        p_Curve.DrawingStyle = x_DrawingInfoObject.DrawingStyle
                                    End If
                                    p_Curve.PutXArray(x_X)
                                    p_Curve.PutYArray(x_Y)
                                Else
                                    If p_Curve.ActualNumberOfPoints = 0 Then
                                        p_Curve.DrawingTypeSecondary = DrawingType.DiscreteLine
                                        p_Curve.DrawingStyleSecondary = DrawingStyle.Line
                                    Else
                                        p_Curve.DrawingTypeSecondary = x_DrawingInfoObject.DrawingType
                                        p_Curve.DrawingStyleSecondary = x_DrawingInfoObject.DrawingStyle
                                    End If
                                    p_Curve.PutX2Array(x_X)
                                    p_Curve.PutY2Array(x_Y)
                                End If

                            ElseIf p_GraphType = GraphType.DistributionGraph Then
                                If p_Curve.ActualNumberOfPoints = 0 Then
                                    p_Curve.DrawingType = DrawingType.DiscreteLine
                                    p_Curve.DrawingStyle = DrawingStyle.Line
                                Else
                                    p_Curve.DrawingType = x_DrawingInfoObject.DrawingType
                                    p_Curve.DrawingStyle = x_DrawingInfoObject.DrawingStyle
                                End If
                                p_Curve.PutXArray(x_X)
                                p_Curve.PutYArray(x_Y)

                            End If

                            ' The Or keeps any display flags already set, such as the ellipse flag
                            ' from an earlier Ellipse drawing.
                            If p_GraphType = GraphType.ScatterGraph Then
                                p_Curve.ScatterDisplayType = p_Curve.ScatterDisplayType Or PXGScatterDisplayType.PXGScatterDisplayData
                            End If

                        End If

                    ' Runs for every graph type and writes the secondary X2 and Y2 arrays. A later
                    ' Line or XY drawing past index 0 in a scatter or line graph would replace
                    ' them, so drawing order matters.
                    Case DrawingType.Ellipse
                        p_Curve.DrawingType = x_DrawingInfoObject.DrawingType
                        p_Curve.DrawingStyle = x_DrawingInfoObject.DrawingStyle
                        x_Data = x_DrawingInfoObject.Data
                        x_Points = x_Data.GetUpperBound(1)
                        ReDim x_X(x_Points)
                        ReDim x_Y(x_Points)
                        For x_Index1 = 0 To x_Points
                            x_X(x_Index1) = x_Data(0, x_Index1)
                            x_Y(x_Index1) = x_Data(1, x_Index1)
                        Next
                        p_Curve.PutX2Array(x_X)
                        p_Curve.PutY2Array(x_Y)
                        p_Curve.ScatterDisplayType = p_Curve.ScatterDisplayType Or PXGScatterDisplayType.PXGScatterDisplayEllipse

                    Case DrawingType.Tornado
                        p_Curve.DrawingType = x_DrawingInfoObject.DrawingType
                        p_Curve.DrawingStyle = x_DrawingInfoObject.DrawingStyle

                        x_Data = x_DrawingInfoObject.Data
                        ' Here the count is the column count, not the upper bound. Data rows are
                        ' tick, left value, right value and shading; DataLabels needs two rows and
                        ' at least as many columns.
                        ub_points = x_Data.GetUpperBound(1) + 1
                        x_DataInfo = x_DrawingInfoObject.DataLabels
                        Dim x_UB_DataInfo As Integer = x_DataInfo.GetUpperBound(1) + 1
                        ' With zero columns no tornado Put calls are made, so the curve keeps
                        ' whatever tornado arrays it already had.
                        If ub_points > 0 Then
                            ReDim x_Y(ub_points - 1)
                            ReDim x_Tick(ub_points - 1)
                            ReDim x_LeftData(ub_points - 1)
                            ReDim x_RightData(ub_points - 1)
                            ReDim x_Shading(ub_points)
                            For x_Index1 = 0 To ub_points - 1
                                ' Under Option Strict Off the Double tick value is narrowed to
                                ' Integer by rounding to nearest even, so 2.5 becomes 2 and 3.5
                                ' becomes 4.
                                x_Tick(x_Index1) = x_Data(0, x_Index1)
                                x_Y(x_Index1) = x_Data(1, x_Index1)
                                x_LeftData(x_Index1) = x_Data(2, x_Index1)
                                x_RightData(x_Index1) = x_Data(2, x_Index1)
                                x_Shading(x_Index1) = x_Data(3, x_Index1)
                            Next
                            p_Curve.PutTornadoTickPositionArray(x_Tick)
                            ' The left values passed are row 1, held in x_Y. The right values come
                            ' from row 2.
                            p_Curve.PutTornadoDataLeftArray(x_Y)
                            p_Curve.PutTornadoDataRightArray(x_RightData)
                            p_Curve.PutTornadoDataLeftRightArray(x_Y, x_RightData)
                            p_Curve.PutTornadoShadingArray(x_Shading)

                            ' Label row 0 feeds the left labels and row 1 the right labels. The
                            ' column loop runs over Data's column count, not DataLabels', so
                            ' DataLabels must have at least that many columns.
                            Dim x_dataInfoLeft(ub_points - 1) As String
                            Dim x_dataInfoRight(ub_points - 1) As String
                            For x_Index1 = 0 To ub_points - 1
                                x_dataInfoLeft(x_Index1) = x_DataInfo(0, x_Index1)
                                x_dataInfoRight(x_Index1) = x_DataInfo(1, x_Index1)
                            Next
                            p_Curve.PutTornadoDataLabelsLeftArray(x_dataInfoLeft)
                            p_Curve.PutTornadoDataLabelsRightArray(x_dataInfoRight)
                            p_Curve.PutTornadoDataLabelsLeftRightArray(x_dataInfoLeft, x_dataInfoRight)
                        Else
                            ReDim x_Y(0)
                            ReDim x_Tick(0)
                            ReDim x_LeftData(0)
                            ReDim x_Shading(0)
                        End If
                        ' Fill and hatch are copied whether or not any tornado data was passed.
                        p_Curve.FillStyle = p_GraphCurve.FillStyle
                        p_Curve.HatchStyle = p_GraphCurve.HatchStyle_Int

                    ' Data needs six rows per column: tick, top whisker, box top, box centre, box
                    ' bottom and bottom whisker.
                    Case DrawingType.BoxWhisker
                        p_Curve.DrawingType = x_DrawingInfoObject.DrawingType
                        p_Curve.DrawingStyle = x_DrawingInfoObject.DrawingStyle
                        x_Data = x_DrawingInfoObject.Data
                        x_Points = x_Data.GetUpperBound(1)
                        ReDim x_Tick(x_Points)
                        ReDim x_HighOutlier(x_Points)
                        ReDim x_BoxTop(x_Points)
                        ReDim x_BoxCenter(x_Points)
                        ReDim x_BoxBottom(x_Points)
                        ReDim x_LowOutlier(x_Points)

                        For x_Index1 = 0 To x_Points
                            x_Tick(x_Index1) = x_Data(0, x_Index1)
                            x_HighOutlier(x_Index1) = x_Data(1, x_Index1)
                            x_BoxTop(x_Index1) = x_Data(2, x_Index1)
                            x_BoxCenter(x_Index1) = x_Data(3, x_Index1)
                            x_BoxBottom(x_Index1) = x_Data(4, x_Index1)
                            x_LowOutlier(x_Index1) = x_Data(5, x_Index1)
                        Next
                        ' These are first set to the last column index before the Put calls.
                        ' Afterwards they are replaced by the last tick value, so ticks 1, 2, 3
                        ' give 2 during the Put calls and 3 after them.
                        p_Curve.NumberOfElements = x_Points
                        p_Curve.NumberOfPoints = x_Points
                        ' Every box-whisker array is passed together with the same tick array,
                        ' pairing each value with its tick position by index.
                        p_Curve.PutTickPositionArray(x_Tick, x_Tick)
                        p_Curve.PutBoxWhiskerTopValuesArray(x_HighOutlier, x_Tick)
                        p_Curve.PutBoxWhiskerBoxTopValuesArray(x_BoxTop, x_Tick)
                        p_Curve.PutBoxWhiskerBoxCenterValuesArray(x_BoxCenter, x_Tick)
                        p_Curve.PutBoxWhiskerBoxBottomValuesArray(x_BoxBottom, x_Tick)
                        p_Curve.PutBoxWhiskerBottomValuesArray(x_LowOutlier, x_Tick)
                        p_Curve.NumberOfElements = x_Tick(UBound(x_Tick))
                        p_Curve.NumberOfPoints = x_Tick(UBound(x_Tick))
                        p_Curve.FillStyle = p_GraphCurve.FillStyle
                        p_Curve.HatchStyle = p_GraphCurve.HatchStyle_Int
                        ' Only label row 0 is used. Labels are passed only when the upper bound is
                        ' above zero, so a DataLabels array with a single column is not passed.
                        Dim x_DataInfo1(,) As String = x_DrawingInfoObject.DataLabels
                        x_Points = x_DataInfo1.GetUpperBound(1)
                        If x_Points > 0 Then
                            Dim x_DataInfo2(x_Points) As String
                            For x_Index1 = 0 To x_Points
                                x_DataInfo2(x_Index1) = x_DataInfo1(0, x_Index1)
                            Next
                            p_Curve.PutDataLabelsArray(x_DataInfo2, x_Tick)
                        End If

                End Select
            Next
        End If

        ' Runs even when the loop did nothing, so styling is always taken from p_GraphCurve.
        p_Curve.Color = p_GraphCurve.Color
        ' If reading OverlayColor or setting SecondaryOverlayColor raises an error, the statement
        ' is skipped and execution continues. On Error GoTo 0 restores normal error raising for
        ' the lines after it.
        On Error Resume Next
        If p_GraphCurve.DrawingCount > 1 Then
            p_Curve.SecondaryOverlayColor = p_GraphCurve.OverlayColor
        Else
            p_Curve.SecondaryOverlayColor = p_GraphCurve.Color
        End If
        On Error GoTo 0

        p_Curve.LineStyle = p_GraphCurve.LineStyle
        p_Curve.LineWidth = p_GraphCurve.LineWidth
        p_Curve.PointStyle = p_GraphCurve.PointStyle

        ' The label is set only when the curve had at least one drawing.
        If x_TotalNumberOfDrawings > 0 Then
            p_Curve.MeanLabelString = String.Format("Mean={0}", -150000)
        End If

        Return x_TotalNumberOfDrawings

    End Function

    ''' <summary>
    ''' Appends one new curve to p_Curves and fills it from curves 0, 1 and 2. Names and colours are
    ''' read from p_GraphObject.Curves, while data is read from p_GraphCurves.Item, so both must
    ''' hold at least three curves. The result is Item(2)'s drawing count when Item(0) has drawings,
    ''' and zero otherwise.
    ''' </summary>
    Public Function GraphInExcelSummaryCurveProperties(p_GraphType As GraphType,
                              p_GraphObject As Graph,
                              p_GraphCurves As CurveCollection,
                              p_Curves As PXGCurves,
                              p_SummaryOverlayCurves As PXGCurves) As Integer

        Dim x_DrawingInfoObject As DrawingInfo
        Dim x_Data(,) As Double
        Dim x_Points, x_TotalNumberOfDrawings, x_NumberOfDrawings, x_Index1 As Integer
        Dim x_X() As Double
        Dim x_Y() As Double
        Dim x_SummaryXValues() As Double = Nothing
        Dim x_SummaryYMinusOneValues() As Double = Nothing
        Dim x_SummaryYPlusOneValues() As Double = Nothing

        Dim x_TotalNumberOfCurves As Integer = p_GraphCurves.Count

        ' The added curve is always last, so every later p_Curves(p_Curves.Count - 1) refers to
        ' it.
        p_Curves.Add(p_GraphObject.Curves(0).Description, 0, 0.0, "", 0)

        p_Curves(p_Curves.Count - 1).SummaryName = p_GraphObject.Curves(0).Description
        p_Curves(p_Curves.Count - 1).SummaryOneName = p_GraphObject.Curves(1).Description
        p_Curves(p_Curves.Count - 1).SummaryTwoName = p_GraphObject.Curves(2).Description

        p_Curves(p_Curves.Count - 1).SummaryColor = p_GraphObject.Curves(0).Color
        p_Curves(p_Curves.Count - 1).SummaryOneColor = p_GraphObject.Curves(1).Color
        p_Curves(p_Curves.Count - 1).SummaryTwoColor = p_GraphObject.Curves(2).Color

        Dim x_CurveNumber As Integer
        Dim x_CurrentCurveNumber As Integer

        Dim x_TotalNumberOfSubCurves, x_SubCurveIndex As Integer

        x_TotalNumberOfDrawings = 0

        Dim x_NpointsOnCurve As Integer
        Dim x_Number As Integer

        ' When curve 0 has no drawings all summary arrays are skipped, and the point counts below
        ' are set to zero.
        If p_GraphCurves.Item(0).DrawingCount > 0 Then

            x_TotalNumberOfDrawings = p_GraphCurves.Item(0).DrawingCount
            p_Curves(p_Curves.Count - 1).NumberOfSimulations = x_TotalNumberOfDrawings

            ' Drawing d's points go to flat positions d*N through d*N+N-1, where N is the current
            ' drawing's column count. Three drawings of 4 points give 12-slot arrays, with drawing
            ' 1 in slots 4 to 7. ReDim Preserve keeps the blocks already written.
            For x_NumberOfDrawings = 0 To x_TotalNumberOfDrawings - 1
                x_DrawingInfoObject = p_GraphCurves.Item(0).DrawingGetInfo(x_NumberOfDrawings)
                p_Curves(p_Curves.Count - 1).DrawingType = x_DrawingInfoObject.DrawingType
                p_Curves(p_Curves.Count - 1).DrawingStyle = x_DrawingInfoObject.DrawingStyle
                x_Data = x_DrawingInfoObject.Data
                x_Points = x_Data.GetUpperBound(1) + 1
                x_NpointsOnCurve = x_Points
                x_Number = x_Points
                ' Reassigned on each drawing, so the last drawing's count remains.
                p_Curves(p_Curves.Count - 1).NumberOfPointsPerSimulations = x_Number

                ReDim x_X(x_NpointsOnCurve - 1)
                ReDim x_Y(x_NpointsOnCurve - 1)
                For x_Index1 = 0 To x_NpointsOnCurve - 1
                    x_X(x_Index1) = x_Data(0, x_Index1)
                    x_Y(x_Index1) = x_Data(1, x_Index1)
                Next
                ReDim Preserve x_SummaryXValues(x_TotalNumberOfDrawings * x_Number - 1)
                ReDim Preserve x_SummaryYMinusOneValues(x_TotalNumberOfDrawings * x_Number - 1)
                For x_Index1 = 0 To x_NpointsOnCurve - 1
                    x_SummaryXValues(x_Index1 + x_NumberOfDrawings * x_Number) = x_X(x_Index1)
                Next
                For x_Index1 = 0 To x_NpointsOnCurve - 1
                    x_SummaryYMinusOneValues(x_Index1 + x_NumberOfDrawings * x_Number) = x_Y(x_Index1)
                Next
            Next

            ' The Y buffer passed here is reused below for the minus-one band, and the X buffer is
            ' reused for the plus-two band.
            p_Curves(p_Curves.Count - 1).PutSummaryXArray(x_SummaryXValues)
            p_Curves(p_Curves.Count - 1).PutSummaryYArray(x_SummaryYMinusOneValues)

            ' Curve 1's drawings are split in half. The first N columns of Y become the plus-one
            ' band, and the minus-one band takes the next N columns in reverse. With N = 4, slots
            ' 0 to 3 take y(7), y(6), y(5), y(4), so each drawing needs at least 2N columns. N and
            ' the stride come from curve 0's last drawing.
            x_TotalNumberOfDrawings = p_GraphCurves.Item(1).DrawingCount
            For x_NumberOfDrawings = 0 To x_TotalNumberOfDrawings - 1
                x_DrawingInfoObject = p_GraphCurves.Item(1).DrawingGetInfo(x_NumberOfDrawings)
                x_Data = x_DrawingInfoObject.Data
                x_Points = x_Data.GetUpperBound(1) + 1
                ReDim x_X(x_Points - 1)
                ReDim x_Y(x_Points - 1)
                For x_Index1 = 0 To x_Points - 1
                    x_X(x_Index1) = x_Data(0, x_Index1)
                    x_Y(x_Index1) = x_Data(1, x_Index1)
                Next
                ' Sized by curve 1's drawing count times curve 0's point count.
                ReDim Preserve x_SummaryYPlusOneValues(x_TotalNumberOfDrawings * x_Number - 1)
                For x_Index1 = 0 To x_NpointsOnCurve - 1
                    x_SummaryYPlusOneValues(x_Index1 + x_NumberOfDrawings * x_Number) = x_Y(x_Index1)
                Next
                For x_Index1 = 0 To x_NpointsOnCurve - 1
                    x_SummaryYMinusOneValues(x_Index1 + x_NumberOfDrawings * x_Number) = x_Y(x_NpointsOnCurve * 2 - (x_Index1 + 1))
                Next
            Next

            p_Curves(p_Curves.Count - 1).PutSummaryYPlusOneArray(x_SummaryYPlusOneValues)
            p_Curves(p_Curves.Count - 1).PutSummaryYMinusOneArray(x_SummaryYMinusOneValues)

            ' Same half split as curve 1, but the buffers are not resized. The X buffer keeps
            ' curve 0's size and the minus-one buffer keeps curve 1's, so curve 2 must not have
            ' more drawings than either.
            x_TotalNumberOfDrawings = p_GraphCurves.Item(2).DrawingCount
            For x_NumberOfDrawings = 0 To x_TotalNumberOfDrawings - 1
                x_DrawingInfoObject = p_GraphCurves.Item(2).DrawingGetInfo(x_NumberOfDrawings)
                x_Data = x_DrawingInfoObject.Data
                x_Points = x_Data.GetUpperBound(1) + 1
                ReDim x_X(x_Points - 1)
                ReDim x_Y(x_Points - 1)
                For x_Index1 = 0 To x_Points - 1
                    x_X(x_Index1) = x_Data(0, x_Index1)
                    x_Y(x_Index1) = x_Data(1, x_Index1)
                Next

                For x_Index1 = 0 To x_NpointsOnCurve - 1
                    x_SummaryXValues(x_Index1 + x_NumberOfDrawings * x_Number) = x_Y(x_Index1)
                Next
                For x_Index1 = 0 To x_NpointsOnCurve - 1
                    x_SummaryYMinusOneValues(x_Index1 + x_NumberOfDrawings * x_Number) = x_Y(x_NpointsOnCurve * 2 - (x_Index1 + 1))
                Next
            Next

            p_Curves(p_Curves.Count - 1).PutSummaryYPlusTwoArray(x_SummaryXValues)
            p_Curves(p_Curves.Count - 1).PutSummaryYMinusTwoArray(x_SummaryYMinusOneValues)

        End If

        ' Taken from curve 0's last drawing, or zero when it has none.
        p_Curves(p_Curves.Count - 1).NumberOfElements = x_NpointsOnCurve
        p_Curves(p_Curves.Count - 1).NumberOfPoints = x_NpointsOnCurve

        Dim x_StartIndex_04() As Integer
        Dim x_StopIndex_04() As Integer
        Dim x_OverlaysMade As Integer
        Dim x_SummaryStartIndex As Integer
        x_StartIndex_04 = Nothing
        x_StopIndex_04 = Nothing

        ' Each existing curve from index 3 on that has drawings becomes one overlay in
        ' p_SummaryOverlayCurves. The loop bound comes from p_GraphCurves.Count, while the curves
        ' are read from p_GraphObject.Curves.
        If (x_TotalNumberOfCurves > 3) Then
            For x_CurrentCurveNumber = 3 To x_TotalNumberOfCurves - 1
                If Not (p_GraphObject.Curves(x_CurrentCurveNumber) Is Nothing) Then
                    If p_GraphObject.Curves(x_CurrentCurveNumber).DrawingCount > 0 Then
                        If x_CurrentCurveNumber = 5 Then
                            ' Fills the start and stop arrays ByRef. Each sub-curve call then
                            ' reads its own range from them by index, giving one overlay curve per
                            ' NaN-separated run.
                            x_TotalNumberOfSubCurves = GetNumberOfSubCurves(p_GraphObject.Curves(x_CurrentCurveNumber), x_StartIndex_04, x_StopIndex_04)
                            For x_SubCurveIndex = 0 To x_TotalNumberOfSubCurves - 1
                                p_SummaryOverlayCurves.Add(p_GraphObject.Curves(x_CurrentCurveNumber).Description, 0, 0.0, "", 0)
                                p_SummaryOverlayCurves(p_SummaryOverlayCurves.Count - 1).CurveName = p_GraphObject.Curves(x_CurrentCurveNumber).Description
                                p_SummaryOverlayCurves(p_SummaryOverlayCurves.Count - 1).SummaryColor = p_GraphObject.Curves(x_CurrentCurveNumber).Color
                                x_CurveNumber = x_CurrentCurveNumber
                                ' If the fill raises an error it is skipped. The overlay stays in
                                ' the collection with only its name and colour, and x_OverlaysMade
                                ' keeps its previous value.
                                On Error Resume Next
                                x_OverlaysMade = GraphInExcelSummaryOverlaySubCurveProperties(GraphType.LineGraph, p_GraphObject.Curves(x_CurveNumber), p_SummaryOverlayCurves(p_SummaryOverlayCurves.Count - 1), x_SubCurveIndex, x_StartIndex_04, x_StopIndex_04)
                                On Error GoTo 0
                                x_SummaryStartIndex = x_SummaryStartIndex + x_OverlaysMade
                            Next
                        Else
                            p_SummaryOverlayCurves.Add(p_GraphObject.Curves(x_CurrentCurveNumber).Description, 0, 0.0, "", 0)
                            p_SummaryOverlayCurves(p_SummaryOverlayCurves.Count - 1).CurveName = p_GraphObject.Curves(x_CurrentCurveNumber).Description
                            p_SummaryOverlayCurves(p_SummaryOverlayCurves.Count - 1).SummaryColor = p_GraphObject.Curves(x_CurrentCurveNumber).Color
                            x_CurveNumber = x_CurrentCurveNumber
                            On Error Resume Next
                            x_OverlaysMade = GraphInExcelSummaryOverlayCurveProperties(GraphType.LineGraph, p_GraphObject.Curves(x_CurveNumber), p_SummaryOverlayCurves(p_SummaryOverlayCurves.Count - 1))
                            On Error GoTo 0
                            x_SummaryStartIndex = x_SummaryStartIndex + x_OverlaysMade
                            ' Set only on this branch, so a graph whose only overlay is curve 5
                            ' leaves GraphSummaryType unchanged.
                            p_Curves.GraphSummaryType = SummaryGraphSpecialType.SummaryGraphSpecialOvelays
                        End If
                    End If

                End If

            Next


        End If

        Return x_TotalNumberOfDrawings
    End Function

    ''' <summary>
    ''' Splits drawing 1 of the curve into runs of columns separated by NaN in the X row, and
    ''' returns the run count. For X = 1, 2, NaN, 4, 5 the result is two runs, columns 0 to 1 and 3
    ''' to 4. A NaN in the last column opens no new run. A leading NaN or two adjacent NaNs leave a
    ''' run with a stop one below its start.
    ''' </summary>
    Private Function GetNumberOfSubCurves(p_GraphCurve As GraphCurve, ByRef p_StartIndex() As Integer, ByRef p_StopIndex() As Integer) As Integer
        Dim x_Data(,) As Double

        Dim ub_points, x_Index1, x_SubCurves As Integer
        Dim x_StartIndex() As Integer = Nothing
        Dim x_StopIndex() As Integer = Nothing
        Dim x_X() As Object
        Dim x_Y() As Object

        x_Data = p_GraphCurve.DrawingGetInfo(1).Data
        ub_points = x_Data.GetUpperBound(1) + 1

        ' With no columns the count is zero and both arrays become Nothing, so the caller's
        ' sub-curve loop does not run.
        If (ub_points < 1) Then
            x_SubCurves = 0
            x_StartIndex = Nothing
            x_StopIndex = Nothing
        Else
            ' Sub-curve k covers columns x_StartIndex(k) to x_StopIndex(k); a stop one below its
            ' start means no points yet.
            ReDim x_StartIndex(0)
            ReDim x_StopIndex(0)
            x_StopIndex(0) = -1
            x_SubCurves = 1
            ReDim x_X(ub_points)
            ReDim x_Y(ub_points)
            For x_Index1 = 0 To ub_points - 1
                ' A NaN opens the next run at the following column. Its stop is set one below that
                ' start until a real point arrives.
                If Double.IsNaN(x_Data(0, x_Index1)) Then
                    If Not (x_Index1 = ub_points - 1) Then
                        ReDim Preserve x_StartIndex(x_SubCurves)
                        x_StartIndex(x_SubCurves) = x_Index1 + 1
                        ReDim Preserve x_StopIndex(x_SubCurves)
                        x_StopIndex(x_SubCurves) = x_Index1
                        x_SubCurves = x_SubCurves + 1
                    End If
                Else
                    ' A non-NaN column always extends the newest run.
                    x_StopIndex(x_SubCurves - 1) = x_Index1
                End If
            Next
        End If
        ' The computed index lists replace the caller's arrays.
        p_StartIndex = x_StartIndex
        p_StopIndex = x_StopIndex

        Return x_SubCurves
    End Function

    ''' <summary>
    ''' Uses only drawing 0 of the curve. An empty drawing is replaced by one zero point drawn as a
    ''' discrete line. When the curve has no drawings, p_Curve is left untouched and zero is
    ''' returned.
    ''' </summary>
    Public Function GraphInExcelSummaryOverlayCurveProperties(p_GraphType As GraphType,
                              p_GraphCurve As GraphCurve,
                              p_Curve As PXGCurve) As Integer

        Dim x_NumberOfDrawings As Integer
        Dim x_DrawingInfoObject As DrawingInfo
        Dim x_Data(,) As Double
        Dim x_Points, x_Index1 As Integer
        Dim x_X() As Double
        Dim x_Y() As Double

        x_NumberOfDrawings = p_GraphCurve.DrawingCount

        If p_GraphCurve.DrawingCount > 0 Then
            x_DrawingInfoObject = p_GraphCurve.DrawingGetInfo(0)
            x_Data = x_DrawingInfoObject.Data
            ' Unlike GraphInExcelCurveProperties, x_Points here is the column count, so the arrays
            ' are sized count minus one and the empty fallback holds a single element.
            x_Points = x_Data.GetUpperBound(1) + 1
            p_Curve.ActualNumberOfPoints = x_Points
            If (x_Points < 1) Then
                x_Points = 1
                ReDim x_X(x_Points - 1)
                ReDim x_Y(x_Points - 1)
                For x_Index1 = 0 To x_Points - 1
                    x_X(x_Index1) = 0.0
                    x_Y(x_Index1) = 0.0
                Next
                p_Curve.ActualNumberOfPoints = 0
            Else
                ReDim x_X(x_Points - 1)
                ReDim x_Y(x_Points - 1)
                For x_Index1 = 0 To x_Points - 1
                    x_X(x_Index1) = x_Data(0, x_Index1)
                    x_Y(x_Index1) = x_Data(1, x_Index1)
                Next
            End If

            If p_Curve.ActualNumberOfPoints = 0 Then
                p_Curve.DrawingType = DrawingType.DiscreteLine
                p_Curve.DrawingStyle = DrawingStyle.Line
            Else
                p_Curve.DrawingType = x_DrawingInfoObject.DrawingType
                p_Curve.DrawingStyle = x_DrawingInfoObject.DrawingStyle
            End If

            p_Curve.PutXArray(x_X)
            p_Curve.PutYArray(x_Y)

            p_Curve.Color = p_GraphCurve.Color

            p_Curve.LineStyle = p_GraphCurve.LineStyle
            p_Curve.LineWidth = p_GraphCurve.LineWidth
            p_Curve.PointStyle = p_GraphCurve.PointStyle

        End If

        Return x_NumberOfDrawings

    End Function

    ''' <summary>
    ''' Reads drawing 1, the same drawing that GetNumberOfSubCurves split, and copies only the
    ''' columns of run p_SubCurveIndex. The index arrays must come from that split of this same
    ''' curve. The return value is the curve's drawing count, not the run length.
    ''' </summary>
    Public Function GraphInExcelSummaryOverlaySubCurveProperties(p_GraphType As GraphType,
                              p_GraphCurve As GraphCurve,
                              p_Curve As PXGCurve,
                              p_SubCurveIndex As Integer, p_StartIndex() As Integer, ByRef p_StopIndex() As Integer) As Integer

        Dim x_NumberOfDrawings As Integer
        Dim x_DrawingInfoObject As DrawingInfo
        Dim x_Data(,) As Double
        Dim x_Points, x_Index1 As Integer
        Dim x_X() As Double
        Dim x_Y() As Double

        x_NumberOfDrawings = p_GraphCurve.DrawingCount

        If p_GraphCurve.DrawingCount > 0 Then
            x_DrawingInfoObject = p_GraphCurve.DrawingGetInfo(1)
            x_Data = x_DrawingInfoObject.Data
            x_Points = x_Data.GetUpperBound(1) + 1
            ' This is the whole drawing's column count, not the run's length. It only chooses
            ' between the empty fallback and the drawing's own type and style.
            p_Curve.ActualNumberOfPoints = x_Points
            If (x_Points < 1) Then
                x_Points = 1
                ReDim x_X(x_Points)
                ReDim x_Y(x_Points)
                For x_Index1 = 0 To x_Points - 1
                    x_X(x_Index1) = 0.0
                    x_Y(x_Index1) = 0.0
                Next
                p_Curve.ActualNumberOfPoints = 0
            Else
                ' Start 3 and stop 4 give 2 points. An empty run, whose stop is one below its
                ' start, gives 0 and the copy loop does not run.
                Dim x_SubCurvePts As Integer = p_StopIndex(p_SubCurveIndex) - p_StartIndex(p_SubCurveIndex) + 1
                ReDim x_X(x_SubCurvePts)
                ReDim x_Y(x_SubCurvePts)
                For x_Index1 = 0 To x_SubCurvePts - 1
                    ' The column offset is the start index, so start 3 reads columns 3 to 7.
                    x_X(x_Index1) = x_Data(0, p_StartIndex(p_SubCurveIndex) + x_Index1)
                    x_Y(x_Index1) = x_Data(1, p_StartIndex(p_SubCurveIndex) + x_Index1)
                Next
            End If

            If p_Curve.ActualNumberOfPoints = 0 Then
                p_Curve.DrawingType = DrawingType.DiscreteLine
                p_Curve.DrawingStyle = DrawingStyle.Line
            Else
                p_Curve.DrawingType = x_DrawingInfoObject.DrawingType
                p_Curve.DrawingStyle = x_DrawingInfoObject.DrawingStyle
            End If

            p_Curve.PutXArray(x_X)
            p_Curve.PutYArray(x_Y)

            ' Styling is copied from the whole curve, so every run of curve 5 shares one colour
            ' and line style.
            p_Curve.Color = p_GraphCurve.Color

            p_Curve.LineStyle = p_GraphCurve.LineStyle
            p_Curve.LineWidth = p_GraphCurve.LineWidth
            p_Curve.PointStyle = p_GraphCurve.PointStyle

        End If

        Return x_NumberOfDrawings

    End Function

#End Region
End Module
