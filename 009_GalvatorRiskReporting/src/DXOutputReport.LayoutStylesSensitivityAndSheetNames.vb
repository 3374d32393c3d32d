' Fills DevExpress report tables with sensitivity ranks and time-series column headers, works out
' summary band and centerline values from a simulated result, and records Excel worksheet entries
' for the report. The table methods write into fixed row and cell positions of tables the caller
' passes in, so those tables must already have enough rows and cells. The worksheet methods append
' ExcelPage entries to ReportSetup.ExcelPages, and AddWorksheetName also reads that list to keep
' names unique, so the order of calls decides which sheet gets a numeric suffix. Percentile band
' labels are written as text such as "10%" and then parsed back into numbers, so the labels and
' the parsing must stay in step.
Imports DevExpress.XtraReports.UI
Imports System.Drawing
Imports System.Collections.Generic
Imports DevExpress.Utils
Imports Galvator.Risk.Main
Imports Galvator.DT.Core
Imports Galvator.DT.XLUtil
Imports Galvator.DT.Reporting

Partial Public Class DXOutputReport
    Inherits DXReportObject

    ''' <summary>
    ''' The worksheet methods below take Galvator.DT.Reporting.ReportUniversalLayoutStyle, which
    ''' is a separate type from this nested enum even though it has the same name.
    ''' </summary>
    Public Enum ReportUniversalLayoutStyle
        ''' <summary>
        ''' None is the first member, so it is the value an unset variable of this enum holds.
        ''' </summary>
        None
        OutputsLargeGraphs
        OutputsTornadoGraphAndTable
        OutputsLegacyQuickReportV7
        OutputsOverlaidOutputs
        OutputsOverlaidSimulations
        OutputsLargeTables
        InputsLargeGraphs
        InputsDistributionGraphAndTable
        InputsLegacyQuickReportV7
        InputsOverlaidInputs
        InputsOverlaidSimulations
        InputsLargeTablesInputs
        DetailsInputsOutputs
        DetailsOutputs
        DetailsInputs
        DetailsInputsOutputsTable
        SensitivityTable
        SensitivityGraphTable
        SensitivityScatter
        SensitivityGraphScatter
        ScenariosTable
        ScenariosGraphTable
        ScenariosScatter
        ScenariosGraphScatter
        SummaryInputsOutputs
        SummaryOutputs
        SummaryInputs
        SummaryInputsOutputsTable
        WarningReport
    End Enum

#Region " Member variables "
#End Region

#Region " Evaluate Formats "
#End Region

#Region " Data "
#End Region

#Region " Simulation Data Populated by Risk, Not by DX "

#Region " Sensitivity Analysis "
    ''' <summary>
    ''' Writes one row per tornado bar, starting at table row 2, and leaves rows 0 and 1 alone.
    ''' Column 0 gets the 1-based rank and column 1 the input name. ChangeInOutputStatistic puts the
    ''' lower and upper values in cells 2 and 3. Every other listed format puts one signed value in
    ''' cell 2. p_TornadoData is read in list order, so the caller's order becomes the rank order.
    ''' The table must have at least two more rows than the number of bars written.
    ''' </summary>
    Friend Sub SensitivityData(ByRef p_TableSensitivity As TableSensitivity, ByVal p_ReportSensitivityType As SensitivityTornadoFormat, _
                                ByVal p_TornadoData As List(Of TornadoBar), ByVal p_OutputResult As SimulatedResult)
        Dim iCount As Integer
        Dim iNumber As Integer
        ' One formatter, taken from the output result, is used for every value cell in the table.
        Dim dFormatter As DistributionNumberFormatter = p_OutputResult.NumberFormatter

        ' At most 13 bars are written. For example, 20 bars fill rows 2 to 14 and the last 7 are
        ' dropped, while 5 bars fill rows 2 to 6.
        If p_TornadoData.Count > 13 Then
            iNumber = 13
        Else
            iNumber = p_TornadoData.Count
        End If

        'Put data in table cell - but the format depends on the report format
        For iCount = 0 To iNumber - 1

            ' A format that is not listed here writes nothing, so its rows keep whatever text they
            ' already had.
            Select Case p_ReportSensitivityType
                Case SensitivityTornadoFormat.ChangeInOutputStatistic
                    With p_TableSensitivity
                        .Rows(iCount + 2).Cells(0).Text = CStr(iCount + 1)
                        .Rows(iCount + 2).Cells(1).Text = p_TornadoData(iCount).InputName
                        ' Empty text and format strings are passed here, unlike the variance and
                        ' coefficient cases, which pass preformatted text and an Excel format.
                        PutValuesInTableCell(.Rows(iCount + 2).Cells(2), p_TornadoData(iCount).LowerValue, DistributionStatistic.XValueOrVariableValue, dFormatter, "", "")
                        PutValuesInTableCell(.Rows(iCount + 2).Cells(3), p_TornadoData(iCount).UpperValue, DistributionStatistic.XValueOrVariableValue, dFormatter, "", "")
                    End With
                Case SensitivityTornadoFormat.ContributionToVariance
                    With p_TableSensitivity
                        .Rows(iCount + 2).Cells(0).Text = CStr(iCount + 1)
                        .Rows(iCount + 2).Cells(1).Text = p_TornadoData(iCount).InputName
                        ' Bars in these formats seem to be one-sided, so subtracting the absolute
                        ' lower value keeps the sign. For example, Upper 0.35 with Lower 0 gives
                        ' 0.35, and Upper 0 with Lower -0.2 gives -0.2.
                        Dim dTemp As Double = p_TornadoData(iCount).UpperValue - Math.Abs(p_TornadoData(iCount).LowerValue)
                        ' The "0.0%" format multiplies by 100, so 0.25 shows as "25.0%". The same
                        ' pattern is passed as the Excel format so the exported cell matches the
                        ' preview.
                        PutValuesInTableCell(.Rows(iCount + 2).Cells(2), dTemp, DistributionStatistic.XValueOrVariableValue, dFormatter, String.Format("{0:0.0%}", dTemp), "0.0%")
                    End With
                Case SensitivityTornadoFormat.RegressionCoefficients
                    With p_TableSensitivity
                        .Rows(iCount + 2).Cells(0).Text = CStr(iCount + 1)
                        .Rows(iCount + 2).Cells(1).Text = p_TornadoData(iCount).InputName
                        Dim dTemp As Double = p_TornadoData(iCount).UpperValue - Math.Abs(p_TornadoData(iCount).LowerValue)
                        ' Four decimals are used for both the preview text and the Excel format,
                        ' so -0.31234 shows as "-0.3123".
                        PutValuesInTableCell(.Rows(iCount + 2).Cells(2), dTemp, DistributionStatistic.XValueOrVariableValue, dFormatter, String.Format("{0:0.0000}", dTemp), "0.0000")
                    End With
                Case SensitivityTornadoFormat.CorrelationCoefficients
                    With p_TableSensitivity
                        .Rows(iCount + 2).Cells(0).Text = CStr(iCount + 1)
                        .Rows(iCount + 2).Cells(1).Text = p_TornadoData(iCount).InputName
                        Dim dTemp As Double = p_TornadoData(iCount).UpperValue - Math.Abs(p_TornadoData(iCount).LowerValue)
                        PutValuesInTableCell(.Rows(iCount + 2).Cells(2), dTemp, DistributionStatistic.XValueOrVariableValue, dFormatter, String.Format("{0:0.0000}", dTemp), "0.0000")
                    End With
                Case SensitivityTornadoFormat.RegressionMappedValues
                    With p_TableSensitivity
                        .Rows(iCount + 2).Cells(0).Text = CStr(iCount + 1)
                        .Rows(iCount + 2).Cells(1).Text = p_TornadoData(iCount).InputName
                        Dim dTemp As Double = p_TornadoData(iCount).UpperValue - Math.Abs(p_TornadoData(iCount).LowerValue)
                        ' Mapped values are written as plain values with empty text and format
                        ' strings, as in the change-in-output case.
                        PutValuesInTableCell(.Rows(iCount + 2).Cells(2), dTemp, DistributionStatistic.XValueOrVariableValue, dFormatter, "", "")
                    End With
            End Select
        Next
    End Sub
#End Region

    ''' <summary>
    ''' Writes three things to the cell: a display label from FormatUtil, a numeric value and an
    ''' Excel format built for the same percentile. With descending cumulative percentiles the
    ''' stored value is the complement, so 0.1 is stored as 0.9. Both callers in this file pass
    ''' False.
    ''' </summary>
    Private Sub PutPercentileValueInCell(ByVal p_TableCell As XRTableCell, ByVal p_PercentileValue As Double, _
        ByVal p_cumulativeDescendingPercentiles As Boolean)
        p_TableCell.Text = FormatUtil.FormatPercentileLabel(p_PercentileValue, p_cumulativeDescendingPercentiles)
        p_TableCell.Value = If(p_cumulativeDescendingPercentiles, 1.0 - p_PercentileValue, p_PercentileValue)
        p_TableCell.XlsxFormatString = Global.Galvator.DT.XLUtil.Utilities.DefinePercentileXLFormat(p_PercentileValue, p_cumulativeDescendingPercentiles)
    End Sub

#Region " Time Series "
    ''' <summary>
    ''' Row 0 holds the caption. Row 1 holds the headers: time in cell 0, the outer band in cells 1
    ''' and 5, the inner band in cells 2 and 4, and the centerline in cell 3. Read left to right,
    ''' the columns run outer-left, inner-left, center, inner-right, outer-right.
    ''' </summary>
    Private Sub StatisticLabelsTimeSeriesTable(ByVal p_TableStatistics As TableTSStatistics, ByVal p_Reportsetup As Main.ReportSetup)
        With p_TableStatistics
            .Rows(0).Cells(0).Text = m_StringServer.ResourceString("TableTimeSeries_TableCaption", Nothing, Nothing, Nothing)
            .Rows(1).Cells(0).Text = m_StringServer.ResourceString("TableTimeSeries_ColumnHeader_Time", Nothing, Nothing, Nothing)

            Dim sInnerLeftText As String = String.Empty
            Dim sInnerRightText As String = String.Empty
            Dim sOuterLeftText As String = String.Empty
            Dim sOuterRightText As String = String.Empty
            Dim sCenterlineText As String = EnumText.SummaryGraphCenterlineStatistic(p_Reportsetup.Context, p_Reportsetup.TimeSeries_CenterlineStatistic)
            GetSummaryGraphRangeLabel(p_Reportsetup.TimeSeries_OuterBandStatistic, sOuterLeftText, sOuterRightText)
            GetSummaryGraphRangeLabel(p_Reportsetup.TimeSeries_InnerBandStatistic, sInnerLeftText, sInnerRightText)

            ' Min/max and standard-deviation bands have text labels, so they go in as plain text.
            ' Percentile bands go in as numeric percentile cells so the Excel export carries real
            ' numbers.
            Select Case p_Reportsetup.TimeSeries_OuterBandStatistic
                Case SummaryGraphRange.MinMax, SummaryGraphRange.SD1, _
                    SummaryGraphRange.SD2, SummaryGraphRange.SD3
                    .Rows(1).Cells(1).Text = sOuterLeftText
                    .Rows(1).Cells(5).Text = sOuterRightText
                Case Else
                    ' The label built by GetSummaryGraphRangeLabel is turned back into a fraction.
                    ' For example, "10%" becomes "10" and then 0.1.
                    Dim dValue As Double = CDbl(StringUtil.RemoveTrailingString(sOuterLeftText, "%")) / 100
                    Dim dValue2 As Double = CDbl(StringUtil.RemoveTrailingString(sOuterRightText, "%")) / 100
                    PutPercentileValueInCell(.Rows(1).Cells(1), dValue, False)
                    PutPercentileValueInCell(.Rows(1).Cells(5), dValue2, False)
            End Select

            .Rows(1).Cells(3).Text = sCenterlineText

            ' This uses the same split as the outer band, but writes to the inner cells 2 and 4.
            Select Case p_Reportsetup.TimeSeries_InnerBandStatistic
                Case SummaryGraphRange.MinMax, SummaryGraphRange.SD1, _
                    SummaryGraphRange.SD2, SummaryGraphRange.SD3
                    .Rows(1).Cells(2).Text = sInnerLeftText
                    .Rows(1).Cells(4).Text = sInnerRightText
                Case Else
                    Dim dValue As Double = CDbl(StringUtil.RemoveTrailingString(sInnerLeftText, "%")) / 100
                    Dim dValue2 As Double = CDbl(StringUtil.RemoveTrailingString(sInnerRightText, "%")) / 100
                    PutPercentileValueInCell(.Rows(1).Cells(2), dValue, False)
                    PutPercentileValueInCell(.Rows(1).Cells(4), dValue2, False)
            End Select
        End With
    End Sub
    ''' <summary>
    ''' Returns the left and right column labels for a band statistic through the ByRef arguments.
    ''' Percentile bands get literal "n%" strings, which StatisticLabelsTimeSeriesTable parses. The
    ''' other bands get resource strings, and standard-deviation bands pass "- k" and "+ k" as the
    ''' first argument. A value that is not listed leaves both arguments unchanged.
    ''' </summary>
    Private Sub GetSummaryGraphRangeLabel(ByVal p_BandStatistic As Main.SummaryGraphRange, ByRef p_LeftIndicator As String, ByRef p_RightIndicator As String)
        Select Case p_BandStatistic
            Case SummaryGraphRange.MinMax
                p_LeftIndicator = m_StringServer.ResourceString("TableTimeSeries_ColumnHeader_Min", Nothing, Nothing, Nothing)
                p_RightIndicator = m_StringServer.ResourceString("TableTimeSeries_ColumnHeader_Max", Nothing, Nothing, Nothing)
            Case SummaryGraphRange.P25P75
                p_LeftIndicator = "25%"
                p_RightIndicator = "75%"
            Case SummaryGraphRange.P10P90
                p_LeftIndicator = "10%"
                p_RightIndicator = "90%"
            Case SummaryGraphRange.P5P95
                p_LeftIndicator = "5%"
                p_RightIndicator = "95%"
            Case SummaryGraphRange.P1P99
                p_LeftIndicator = "1%"
                p_RightIndicator = "99%"
            Case SummaryGraphRange.SD1
                p_LeftIndicator = m_StringServer.ResourceString("TableTimeSeries_ColumnHeader_StdDev", "- 1", Nothing, Nothing)
                p_RightIndicator = m_StringServer.ResourceString("TableTimeSeries_ColumnHeader_StdDev", "+ 1", Nothing, Nothing)
            Case SummaryGraphRange.SD2
                p_LeftIndicator = m_StringServer.ResourceString("TableTimeSeries_ColumnHeader_StdDev", "- 2", Nothing, Nothing)
                p_RightIndicator = m_StringServer.ResourceString("TableTimeSeries_ColumnHeader_StdDev", "+ 2", Nothing, Nothing)
            Case SummaryGraphRange.SD3
                p_LeftIndicator = m_StringServer.ResourceString("TableTimeSeries_ColumnHeader_StdDev", "- 3", Nothing, Nothing)
                p_RightIndicator = m_StringServer.ResourceString("TableTimeSeries_ColumnHeader_StdDev", "+ 3", Nothing, Nothing)
            Case Else
                Exit Select
        End Select
        Return
    End Sub

#End Region

    ''' <summary>
    ''' This is the numeric counterpart of GetSummaryGraphRangeLabel. Each band uses the same
    ''' probabilities as its label, for example P5P95 gives PtoX(0.05) and PtoX(0.95). A statistic
    ''' that is not listed leaves both ByRef values as the caller passed them.
    ''' </summary>
    Private Sub GetSummaryTrendRangeValues(ByVal p_SimulatedResult As SimulatedResult, ByRef p_LeftValue As Double, _
                                           ByRef p_RightValue As Double, ByVal p_RangeStatistic As Main.SummaryGraphRange)
        Select Case p_RangeStatistic
            Case SummaryGraphRange.MinMax
                p_LeftValue = p_SimulatedResult.Statistics.Minimum
                p_RightValue = p_SimulatedResult.Statistics.Maximum
            Case SummaryGraphRange.P10P90
                p_LeftValue = p_SimulatedResult.PtoX(0.1)
                p_RightValue = p_SimulatedResult.PtoX(0.9)
            Case SummaryGraphRange.P1P99
                p_LeftValue = p_SimulatedResult.PtoX(0.01)
                p_RightValue = p_SimulatedResult.PtoX(0.99)
            Case SummaryGraphRange.P25P75
                p_LeftValue = p_SimulatedResult.PtoX(0.25)
                p_RightValue = p_SimulatedResult.PtoX(0.75)
            Case SummaryGraphRange.P5P95
                p_LeftValue = p_SimulatedResult.PtoX(0.05)
                p_RightValue = p_SimulatedResult.PtoX(0.95)
            Case SummaryGraphRange.SD1
                p_LeftValue = GetNumberNumberStdDeviations(p_SimulatedResult, 1, True)
                p_RightValue = GetNumberNumberStdDeviations(p_SimulatedResult, 1, False)
            Case SummaryGraphRange.SD2
                p_LeftValue = GetNumberNumberStdDeviations(p_SimulatedResult, 2, True)
                p_RightValue = GetNumberNumberStdDeviations(p_SimulatedResult, 2, False)
            Case SummaryGraphRange.SD3
                p_LeftValue = GetNumberNumberStdDeviations(p_SimulatedResult, 3, True)
                p_RightValue = GetNumberNumberStdDeviations(p_SimulatedResult, 3, False)
        End Select
        Return
    End Sub
    ''' <summary>
    ''' Returns the mean minus or plus k standard deviations. For example, a mean of 100, a standard
    ''' deviation of 15 and k = 2 give 70 on the left and 130 on the right.
    ''' </summary>
    Private Function GetNumberNumberStdDeviations(ByVal p_SimulatedResult As SimulatedResult, ByVal p_NumberOfStdDeviations As Integer, _
                                                  ByVal p_IsLeftSide As Boolean) As Double
        ' p_IsLeftSide is there for left and right side of the mean
        Dim dReturnValue As Double = 0.0
        Dim dStDev As Double = p_SimulatedResult.Statistics.StandardDeviation
        Dim dAverage As Double = p_SimulatedResult.Statistics.Mean
        If p_IsLeftSide = True Then
            dReturnValue = (dAverage - (dStDev * p_NumberOfStdDeviations))
        Else
            dReturnValue = (dAverage + (dStDev * p_NumberOfStdDeviations))
        End If
        Return dReturnValue
    End Function
    ''' <summary>
    ''' Returns NaN for a centerline statistic that is not listed. The median is read through
    ''' Statistic, with NaN passed as its fallback argument.
    ''' </summary>
    Private Function GetSummaryTrendCenterlineValue(ByVal p_SimulatedResult As SimulatedResult, ByVal p_CenterlineStatistic As Main.SummaryGraphCenterlineStatistic) As Double
        Dim dValue As Double = Double.NaN
        Select Case p_CenterlineStatistic
            Case SummaryGraphCenterlineStatistic.Mean
                dValue = p_SimulatedResult.Statistics.Mean
            Case SummaryGraphCenterlineStatistic.Median
                dValue = p_SimulatedResult.Statistic(DistributionStatistic.Median, Double.NaN)
            Case SummaryGraphCenterlineStatistic.Mode
                dValue = p_SimulatedResult.Statistics.Mode
        End Select
        Return dValue
    End Function

    ''' <summary>
    ''' Adds a new DevExpress parameter with a string value to this report's own Parameters
    ''' collection. p_Visible controls whether the parameter is shown.
    ''' </summary>
    Private Sub AddReportParameter(ByVal p_ReportParameterName As String, ByVal p_Value As String, ByVal p_Visible As Boolean)
        Dim p As New DevExpress.XtraReports.Parameters.Parameter
        p.Name = p_ReportParameterName
        p.Value = p_Value
        p.Visible = p_Visible
        Me.Parameters.Add(p)
    End Sub

    ''' <summary>
    ''' Builds the sheet name from the caller's suggested name, or from the default name for the
    ''' layout style. The result's cell address is appended only when no name was suggested. The
    ''' name is then made unique against pages already registered and, when writing into the current
    ''' workbook, against sheets in the active workbook. Finally it is shortened to 30 characters or
    ''' fewer and recorded together with orientation and report flags.
    ''' </summary>
    Private Sub AddWorksheetName(ByVal p_ReportUniversalLayoutStyle As Global.Galvator.DT.Reporting.ReportUniversalLayoutStyle, ByVal p_ReportingInCurrentWorkbook As Boolean, Optional ByVal p_SimulatedResult As SimulatedResult = Nothing, Optional ByVal p_SuggestedName As String = Nothing, Optional ByVal p_SimulationIndex As Integer = -1, Optional ByVal p_IsOutputsReport As Boolean = False)
        Dim sSuggestedName As String
        Dim sName As String = String.Empty
        Dim bHasSimulatedResult As Boolean = Not (p_SimulatedResult Is Nothing)
        Dim bIsLandscape As Boolean = Utilities.GetReportSheetOrientation(p_ReportUniversalLayoutStyle)
        If p_SuggestedName IsNot Nothing Then
            sSuggestedName = p_SuggestedName
        Else
            sSuggestedName = Utilities.GetReportSheetName(Context, p_ReportUniversalLayoutStyle)
        End If
        sName = sSuggestedName
        If bHasSimulatedResult And p_SuggestedName Is Nothing Then
            sName = sSuggestedName & " " & p_SimulatedResult.ExcelCellAddressDisplayText(ExcelCellAddressQualification.Cell)
        End If
        Dim sUniqueName As String = sName
        Dim iNumber As Integer = 1
        ' Suffixes start at " (2)" and count up until neither the registered pages nor, if
        ' checked, the workbook has the name.
        While ReportSetup.ExcelPages.Exists(Function(x) x.ExcelSheetName.CompareTo(sUniqueName) = 0) OrElse (p_ReportingInCurrentWorkbook And XLWorksheet.Exists(Context.ExcelApplication.ActiveWorkbook, sUniqueName))
            Dim sOriginalName As String = sUniqueName
            iNumber += 1
            sUniqueName = sName & " (" & iNumber.ToString() & ")"
            'test if going back to original (and truncated) name is OK. It may have truncated names in place.
            If p_ReportingInCurrentWorkbook AndAlso XLWorksheet.Exists(Context.ExcelApplication.ActiveWorkbook, sUniqueName) Then
                sUniqueName = sOriginalName
            End If
        End While
        ' Truncation runs after the uniqueness loop and rebuilds the name from the suggested
        ' name, the cell address and the number already chosen. For example, a 40-character
        ' name gives iDiff = 13, so a 25-character suggested name is cut to its first 12
        ' characters before "... ", the address and " (n)" are appended.
        If sUniqueName.Length > 30 Then
            Dim iDiff As Integer = sUniqueName.Length - 27 '30 less 3 for the trailing "..."
            sUniqueName = Mid(sSuggestedName, 1, sSuggestedName.Length - iDiff)
            ' The ellipsis and address are added only when the address was part of the name. A
            ' caller-supplied name is simply cut short.
            If bHasSimulatedResult And p_SuggestedName Is Nothing Then
                sUniqueName &= "... " & p_SimulatedResult.ExcelCellAddressDisplayText(ExcelCellAddressQualification.Cell)
            End If
            ' The suffix is put back only if the uniqueness loop moved past 1, so the shortened
            ' name keeps the number it was given.
            If iNumber > 1 Then
                sUniqueName &= " (" & iNumber.ToString() & ")"
            End If
        End If
        sName = sUniqueName
        ' ExcelPage is used as a value type here: Nothing gives a default instance, its fields are
        ' set, and the filled copy is what Add stores.
        Dim newReportSheet As ReportSetup.ExcelPage = Nothing
        newReportSheet.ExcelSheetName = sName
        newReportSheet.ExcelSheetIsLandscape = bIsLandscape
        ' RequirePostDevExUpdate is set only for OutputsLargeGraphs, SummaryOutputs and
        ' SummaryInputs, and is False for every other layout style.
        newReportSheet.RequirePostDevExUpdate = (p_ReportUniversalLayoutStyle = Global.Galvator.DT.Reporting.ReportUniversalLayoutStyle.OutputsLargeGraphs) Or (p_ReportUniversalLayoutStyle = Global.Galvator.DT.Reporting.ReportUniversalLayoutStyle.SummaryOutputs) Or (p_ReportUniversalLayoutStyle = Global.Galvator.DT.Reporting.ReportUniversalLayoutStyle.SummaryInputs)
        ' SimulationIndex stays -1 unless the caller gives one. The optimization fields below are
        ' always reset for these sheets.
        newReportSheet.SimulationIndex = p_SimulationIndex
        newReportSheet.IsOutputReport = p_IsOutputsReport
        newReportSheet.IsOptimizationReport = False
        newReportSheet.OptIsLogReport = False
        newReportSheet.OptIsEFResult = False
        newReportSheet.OptIDForEvLogReadRecordVB = -1
        ReportSetup.ExcelPages.Add(newReportSheet)
    End Sub
    ''' <summary>
    ''' Unlike AddWorksheetName, this does no uniqueness check and no shortening. The name is the
    ''' style's default name, a space and p_Name, and the orientation comes from the caller. The
    ''' remaining ExcelPage fields keep their default values.
    ''' </summary>
    Private Sub AddWorksheetNameForExcelRange(ByVal p_ReportUniversalLayoutStyle As Global.Galvator.DT.Reporting.ReportUniversalLayoutStyle, ByVal p_Name As String, ByVal p_PageIsLanscape As Boolean)
        ' the below logic is in other AddWorksheetName() calls also, but here we are adding a name appendage to 'DX Report' when Excel Range is selected
        Dim sSuggestedName As String = Utilities.GetReportSheetName(Context, p_ReportUniversalLayoutStyle)
        Dim newReportSheet As ReportSetup.ExcelPage = Nothing
        sSuggestedName &= " " & p_Name
        newReportSheet.ExcelSheetName = sSuggestedName
        newReportSheet.ExcelSheetIsLandscape = p_PageIsLanscape
        ReportSetup.ExcelPages.Add(newReportSheet)
    End Sub

    ' this "reset" method adds a name for all new excel reports for a given report layout style
    ' this is used when a report (or reports) are appended to end of a existing DXReport pages
    Private Sub AddWorksheetNameForReportType(ByVal p_ReportUniversalLayoutStyle As Global.Galvator.DT.Reporting.ReportUniversalLayoutStyle, Optional ByVal p_DefaultOrientation As Object = Nothing)
        ' Registers the style's default name without checking for duplicates. When
        ' p_DefaultOrientation is given it is converted with CBool; otherwise the style's own
        ' orientation is used.
        Dim newReportSheet As ReportSetup.ExcelPage = Nothing
        newReportSheet.ExcelSheetName = Utilities.GetReportSheetName(Context, p_ReportUniversalLayoutStyle)
        If p_DefaultOrientation IsNot Nothing Then
            newReportSheet.ExcelSheetIsLandscape = CBool(p_DefaultOrientation)
        Else
            newReportSheet.ExcelSheetIsLandscape = Utilities.GetReportSheetOrientation(p_ReportUniversalLayoutStyle)
        End If
        ReportSetup.ExcelPages.Add(newReportSheet)
    End Sub

    ''' <summary>
    ''' Writes row headers into column 0 from the top. iCount always points at the next free row, so
    ''' which rows exist depends on the flags, and the table must match that layout. For example, an
    ''' output report outside preview mode with no graphs and no filter rows gives: caption 0,
    ''' Outputs 1, cell placeholder 2, Iterations 3, data placeholder 4.
    ''' </summary>
    Private Sub SimulationDataLabels(ByVal p_SimulationDataTable As TableSimulationData, ByVal p_IsOutputReport As Boolean, ByVal p_IncludeFiltersErrorsSummary As Boolean, ByVal p_IncludeGraphs As Boolean)
        Dim iCount As Integer = 0
        With p_SimulationDataTable
            .Rows(iCount).Cells(0).Text = m_StringServer.ResourceString("TableSimulationData_TableCaption", Nothing, Nothing, Nothing)
            iCount += 1

            If p_IsOutputReport Then
                .Rows(iCount).Cells(0).Text = m_StringServer.ResourceString("TableSimulationData_RowHeader_Outputs", Nothing, Nothing, Nothing)
                iCount += 1

            Else
                .Rows(iCount).Cells(0).Text = m_StringServer.ResourceString("TableSimulationData_RowHeader_Inputs", Nothing, Nothing, Nothing)
                iCount += 1
            End If

            ' Outside preview mode a placeholder marker is written instead of the cell-reference
            ' label.
            If Not ReportSetup.PreviewMode Then
                .Rows(iCount).Cells(0).Text = "|CellRefPlaceholder"
                iCount += 1
            Else
                .Rows(iCount).Cells(0).Text = m_StringServer.ResourceString("TableSimulationData_RowHeader_CellReference", Nothing, Nothing, Nothing)
                iCount += 1
            End If

            If p_IncludeGraphs Then
                .Rows(iCount).Cells(0).Text = m_StringServer.ResourceString("TableSimulationData_RowHeader_Graph", Nothing, Nothing, Nothing)
                iCount += 1
            End If

            ' Filtered and error values are added as a pair, so this flag adds two rows.
            If p_IncludeFiltersErrorsSummary Then
                .Rows(iCount).Cells(0).Text = m_StringServer.ResourceString("TableSimulationData_RowHeader_FilteredValues", Nothing, Nothing, Nothing)
                iCount += 1
                .Rows(iCount).Cells(0).Text = m_StringServer.ResourceString("TableSimulationData_RowHeader_ErrorValues", Nothing, Nothing, Nothing)
                iCount += 1
            End If

            .Rows(iCount).Cells(0).Text = m_StringServer.ResourceString("TableSimulationData_RowHeader_Iterations", Nothing, Nothing, Nothing)
            iCount += 1

            ' The simulation-data placeholder row exists only outside preview mode. In preview
            ' mode the table ends with the Iterations row.
            If Not ReportSetup.PreviewMode Then
                .Rows(iCount).Cells(0).Text = "|SimDataPlaceholder"
                ' "#,##0" shows the exported value as a whole number with thousands separators.
                .Rows(iCount).Cells(0).XlsxFormatString = "#,##0"
                iCount += 1
            End If

        End With
    End Sub
#End Region

#Region " Dispose "
    ''' <summary>
    ''' Adds nothing of its own and hands disposal straight to the base report.
    ''' </summary>
    Protected Overrides Overloads Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub
#End Region
End Class
