' Shared helpers that turn loosely typed COM arguments into typed arrays, check report
' preconditions and fill a ReportSetup from external enum values, plus two COM-visible structures
' that copy values to and from internal types. SharedReportSetup uses the simulation results held
' on g_Context, whose presence CheckSimulationResults verifies. It takes a ReportSetup such as the
' one CheckInitializeReportSetup builds, and it accepts range and index arrays in the zero-based
' form that the ComObjectTo functions produce. Simulation and input indices cross the boundary
' offset by g_BaseIndex: outward values are shifted up and inward values are shifted down.
Option Strict On

Imports Galvator.DT.Core
Imports System.IO
Imports MainNS = Galvator.Risk.Main
Imports XlNS = Microsoft.Office.Interop.Excel
Imports SimNS = Galvator.DT.Simulation
Imports Galvator.DT.Reporting

Public Class Utilities

#Region "Friend Methods"

    ''' <summary>
    ''' COM callers can pass arrays whose lower bound is not zero. The array is rebuilt through
    ''' ArrayUtil.ArrayChangeBaseIndex with element type Range and base 0. Nothing or an empty array
    ''' gives Nothing, and a non-array object makes the cast to Array throw InvalidCastException.
    ''' </summary>
    Friend Shared Function ComObjectToRangeArray(ByVal p_Object As Object) As XlNS.Range()
        ' convert Object to Range array, assuming base index of the object's array is 0
        Dim irToReturn As XlNS.Range() = Nothing
        If Not p_Object Is Nothing Then
            Dim aRange As Array = CType(p_Object, Array)
            If aRange.Length > 0 Then
                irToReturn = CType(ArrayUtil.ArrayChangeBaseIndex(aRange, GetType(XlNS.Range), 0), XlNS.Range())
            End If
        End If

        Return irToReturn
    End Function

    ''' <summary>
    ''' When p_IncludeAllSimulations is True the result is Nothing whatever p_Object holds, because
    ''' SharedReportSetup then builds the full list itself. Otherwise the result is a zero-based
    ''' Integer array, or Nothing for a null or empty input. The values are copied as given, with no
    ''' base-index shift.
    ''' </summary>
    Friend Shared Function ComObjectToSimIndexArray(ByVal p_Object As Object, ByVal p_IncludeAllSimulations As Boolean) As Integer()
        ' convert Object to Interesting Simulations array
        Dim vToReturn As Integer()
        If p_IncludeAllSimulations Then
            vToReturn = Nothing
        Else
            vToReturn = Nothing
            If Not p_Object Is Nothing Then
                Dim aRange As Array = CType(p_Object, Array)
                If aRange.Length > 0 Then
                    vToReturn = CType(ArrayUtil.ArrayChangeBaseIndex(aRange, GetType(Integer), 0), Integer())
                End If
            End If
        End If

        Return vToReturn
    End Function

    ''' <summary>
    ''' Validates the arguments, writes them onto p_ReportSetup and returns the report file path
    ''' that was chosen. The path is empty when both the destination and the workbook placement are
    ''' ActiveWorkbook. Several exceptions can leave the setup partly filled, because properties are
    ''' assigned before later checks run.
    ''' </summary>
    Friend Shared Function SharedReportSetup(ByVal p_ReportSetup As MainNS.ReportSetup, ByVal p_ReportType As MainNS.ReportType, ByVal p_DistributionDisplayFormat As RiskDistributionDisplayFormat,
                                             ByVal p_Destination As RiskReportDestinationType, Optional ByVal p_ReportFilePath As String = "", Optional ByVal p_OpenGeneratedReport As Boolean = False,
                                             Optional ByVal p_ExcelPlacement As RiskExcelReportPlacement = RiskExcelReportPlacement.NewWorkbook, Optional ByVal p_CellSelectionMode As RiskReportSelectionMode = RiskReportSelectionMode.All,
                                             Optional ByVal p_ArrayOfSelectedRanges As XlNS.Range() = Nothing, Optional ByVal p_IncludeAllSimulations As Boolean = True, Optional ByVal p_SelectedSimIndicesArray As Integer() = Nothing,
                                             Optional ByVal p_CumulativeOverlayFormat As RiskDistributionSecondaryAxisOverlay = RiskDistributionSecondaryAxisOverlay.None,
                                             Optional ByVal p_SensitivitySettings As RiskSensitivitySettings = Nothing) As String

        ' initialize and return the report setup
        Dim toReturn As String = String.Empty

        ' This check runs before any property is assigned, so a workbook without results leaves
        ' the setup untouched.
        If Not g_Context.SimulationResults.WorkbookHasResults(p_ReportSetup.SourceWorkbook) Then
            Throw New InvalidOperationException("The source file doesn't have simulation results.")
        End If

        ' create report based on the provided report setup
        With p_ReportSetup
            p_ReportSetup.ReportType = p_ReportType
            .SetDistributionFormatForReportType(p_ReportType, CType(p_DistributionDisplayFormat, MainNS.DistDisplayFormat))
            .ReportDestination = CType(p_Destination, ReportDestinationType)

            ' Only the NewWorkbook and ActiveWorkbook placements are accepted, and any other value
            ' raises ArgumentException.
            Select Case p_ExcelPlacement
                Case RiskExcelReportPlacement.ActiveWorkbook
                    .ReportWhichExcelWorkbook = ReportExcelWorkbookType.ActiveWorkbook
                Case RiskExcelReportPlacement.NewWorkbook
                    .ReportWhichExcelWorkbook = ReportExcelWorkbookType.NewWorkbook
                Case Else
                    Throw New ArgumentException("Unsupported argument value.", "p_ExcelPlacement")
            End Select

            ' Do not modify ReportFileName if ReportDestination property is set to ReportDestinationType.ActiveWorkbook.
            If Not (.ReportDestination = ReportDestinationType.ActiveWorkbook And .ReportWhichExcelWorkbook = ReportExcelWorkbookType.ActiveWorkbook) Then
                ' With no path given, the name is built from the valid report directory plus a
                ' default file name for the destination and the source workbook's name. The result
                ' of CheckFileAvailability is then used as the final name.
                If String.IsNullOrEmpty(p_ReportFilePath) Then
                    toReturn = Galvator.DT.Reporting.Utilities.GetValidReportDirectory(g_Context)
                    toReturn = toReturn & Galvator.DT.Reporting.Utilities.GetDefaultReportFileName(g_Context, .ReportDestination, p_ReportSetup.SourceWorkbook.Name)
                    toReturn = Galvator.DT.Reporting.Utilities.CheckFileAvailability(toReturn)
                Else
                    ' Check the passed report file path
                    Try
                        Dim fileInfo As FileInfo = New FileInfo(p_ReportFilePath)

                        If Not fileInfo.Directory.Exists Then
                            Throw New ArgumentException("The destination directory doesn't exist.", "p_ReportFilePath")
                        End If

                        If Not Galvator.DT.Reporting.Utilities.CheckDirectoryAvailability(fileInfo.DirectoryName) Then
                            Throw New ArgumentException("The report couldn't be generated in the specified folder.", "p_ReportFilePath")
                        End If

                        toReturn = p_ReportFilePath
                        Dim extension As String = Galvator.DT.Reporting.Utilities.GetFileExtensionForReportDestinationType(.ReportDestination)

                        ' This comparison is case-sensitive. If the destination extension is
                        ' ".xyz" and the path is "report.abc" with ".abc" known, InStrRev finds
                        ' position 7 and Mid returns ".abc", which becomes ".xyz", so the result
                        ' is "report.xyz". An unknown extension is kept and ".xyz" is appended, so
                        ' "report.q" becomes "report.q.xyz".
                        If fileInfo.Extension <> extension Then
                            If Galvator.DT.Reporting.Utilities.IsKnownFileExtension(fileInfo.Extension) Then
                                Dim pos As Integer = InStrRev(toReturn, fileInfo.Extension)
                                Dim oldExtension As String = Mid(toReturn, pos)
                                Dim newExtension As String = oldExtension.Replace(fileInfo.Extension, extension)
                                toReturn = Mid(toReturn, 1, pos - 1) & newExtension
                            Else
                                toReturn = toReturn & extension
                            End If
                        End If

                        ' Existence is checked again on the adjusted path, because changing the
                        ' extension can point at a different file.
                        fileInfo = New FileInfo(toReturn)

                        If fileInfo.Exists Then
                            Throw New ArgumentException("The destination file already exist.", "p_ReportFilePath")
                        End If
                    Catch ex As Exception
                        Throw ex ' Re-throw the exception
                    End Try
                End If
            End If

            .ReportFileName = toReturn

            ' A report placed in the active workbook is always opened, whatever
            ' p_OpenGeneratedReport says.
            If .ReportDestination = ReportDestinationType.ActiveWorkbook Then
                .OpenGeneratedReport = True
            Else
                .OpenGeneratedReport = p_OpenGeneratedReport
            End If

            ' In All mode any ranges passed in are discarded. Every other mode requires at least
            ' one range.
            If p_CellSelectionMode = RiskReportSelectionMode.All Then
                p_ArrayOfSelectedRanges = Nothing
            ElseIf p_ArrayOfSelectedRanges Is Nothing OrElse p_ArrayOfSelectedRanges.Count = 0 Then
                Throw New ArgumentException("Selected ranges must be specified with p_OutputSelectionMode set to RiskReportSelectionMode.Selected.")
            End If

            ' The same selection mode is stored on the property that belongs to the report type.
            ' Report types not listed here leave every mode property unchanged.
            Select Case p_ReportType
                Case MainNS.ReportType.OutputsV8
                    .SelectedOutputMode = CType(p_CellSelectionMode, MainNS.ReportSelectionMode)
                Case MainNS.ReportType.InputsV8
                    .SelectedInputMode = CType(p_CellSelectionMode, MainNS.ReportSelectionMode)
                Case MainNS.ReportType.SummaryStatisticsV8
                    .SelectedSummaryMode = CType(p_CellSelectionMode, MainNS.ReportSelectionMode)
                Case MainNS.ReportType.DetailedStatisticsV8
                    .SelectedDetailsMode = CType(p_CellSelectionMode, MainNS.ReportSelectionMode)
                Case MainNS.ReportType.SensitivitiesV8
                    .SelectedSensitivityMode = CType(p_CellSelectionMode, MainNS.ReportSelectionMode)
                Case MainNS.ReportType.ScenariosV8
                    .SelectedScenariosMode = CType(p_CellSelectionMode, MainNS.ReportSelectionMode)
                Case MainNS.ReportType.SimulationData
                    .SelectedSimulationDataMode = CType(p_CellSelectionMode, MainNS.ReportSelectionMode)
            End Select

            Dim sWbk As String = Nothing
            Dim sWs As String = Nothing

            Dim uReturn As XlNS.Range = Nothing
            ' Output data selection region
            If p_CellSelectionMode = RiskReportSelectionMode.Selection Then
                ' Make sure all ranges are on the same worksheet in the same book
                For Each r As XlNS.Range In p_ArrayOfSelectedRanges
                    ' get the worksheet name and workbook name for this range
                    Dim uCell As XlNS.Range = CType(r(1, 1), XlNS.Range)
                    If sWbk Is Nothing Then
                        Dim ws As XlNS.Worksheet = CType(uCell.Parent, XlNS.Worksheet)
                        sWs = ws.Name
                        sWbk = CType(ws.Parent, XlNS.Workbook).Name
                    Else
                        Dim ws As XlNS.Worksheet = CType(uCell.Parent, XlNS.Worksheet)
                        Dim sWsName As String = ws.Name
                        Dim sWbkName As String = (CType(ws.Parent, XlNS.Workbook)).Name
                        If String.Compare(sWbkName, sWbk, True) <> 0 Then
                            Throw New InvalidOperationException("Cells selected for report must be in the same workbook.")
                        ElseIf String.Compare(sWsName, sWs, True) <> 0 Then
                            Throw New InvalidOperationException("Cells selected for report must be on the same worksheet.")
                        End If
                    End If

                    ' Ranges are merged into one with Excel's Application.Union, and the merged
                    ' range is stored as a one-element array.
                    If uReturn Is Nothing Then
                        uReturn = r
                    Else
                        uReturn = g_Context.ExcelApplication.Union(uReturn, r)
                    End If
                Next

                Dim ir As XlNS.Range() = New XlNS.Range(0) {}
                ir(0) = uReturn

                .SelectedExcelRange = ir

            End If

            ' Indices are external and must not be below g_BaseIndex, and their count may not
            ' exceed MaximumAllowedSimulations. Only the lower bound is checked here.
            If Not p_IncludeAllSimulations Then
                If p_SelectedSimIndicesArray Is Nothing OrElse p_SelectedSimIndicesArray.Count = 0 Then
                    Throw New ArgumentException("Simulation indices must be specified with p_IncludeAllSimulations set to False.")
                ElseIf p_SelectedSimIndicesArray.Count > Galvator.Risk.Reporting.Utilities.MaximumAllowedSimulations Then
                    Throw New InvalidOperationException("Too many simulation indexes were included. Maximum of " + Galvator.Risk.Reporting.Utilities.MaximumAllowedSimulations.ToString() + " are allowed.")
                ElseIf p_SelectedSimIndicesArray.Count(Function(x) x < g_BaseIndex) > 0 Then
                    Throw New ArgumentException("Invalid indexes defined, the base index is:" + g_BaseIndex.ToString())
                End If
            End If

            ' Get the range info and store it on the report setup object
            Dim iColumnCount As Integer
            Dim iRowCount As Integer
            Galvator.Risk.Reporting.Utilities.StoreInfoAboutSelectedRangeInReportSetupObject(p_ReportSetup, uReturn, g_Context.SimulationResults, iColumnCount, iRowCount, p_ReportType, CType(p_CellSelectionMode, MainNS.ReportSelectionMode))

            ' Only the four distribution-style report types take a cumulative overlay, and each
            ' has its own property. The overlay argument is ignored for the other types.
            Select Case p_ReportType
                Case MainNS.ReportType.OutputsV8
                    .CumulativeOverlayFormat = CType(p_CumulativeOverlayFormat, MainNS.DistSecondaryAxisOverlay)
                Case MainNS.ReportType.InputsV8
                    .CumulativeOverlayInputsFormat = CType(p_CumulativeOverlayFormat, MainNS.DistSecondaryAxisOverlay)
                Case MainNS.ReportType.SummaryStatisticsV8
                    .CumulativeOverlaySummaryFormat = CType(p_CumulativeOverlayFormat, MainNS.DistSecondaryAxisOverlay)
                Case MainNS.ReportType.DetailedStatisticsV8
                    .CumulativeOverlayDetailsFormat = CType(p_CumulativeOverlayFormat, MainNS.DistSecondaryAxisOverlay)
            End Select

            ' Sensitivity settings apply to the Outputs and Sensitivities reports only, each
            ' through its own property.
            If Not p_SensitivitySettings Is Nothing Then
                Select Case p_ReportType
                    Case MainNS.ReportType.OutputsV8
                        .SensitivitySettingsOutputs = p_SensitivitySettings.ToSensitivitySettings()
                    Case MainNS.ReportType.SensitivitiesV8
                        .SensitivitySettings = p_SensitivitySettings.ToSensitivitySettings
                End Select
            End If

            ' Stored simulation indices are zero-based. If all are included, the list is 0 through
            ' NumSimulations - 1. Otherwise each external index is shifted down by g_BaseIndex, so
            ' with a base of 1 the input {1, 3} is stored as {0, 2}.
            Dim mSimulations As New List(Of Integer)
            If p_IncludeAllSimulations Then
                For index = 0 To g_Context.SimulationResults.NumSimulations - 1
                    mSimulations.Add(index)
                Next
            Else
                If p_SelectedSimIndicesArray Is Nothing OrElse p_SelectedSimIndicesArray.Count = 0 Then
                    mSimulations.Add(0)
                Else
                    For index = LBound(p_SelectedSimIndicesArray) To UBound(p_SelectedSimIndicesArray)
                        mSimulations.Add(p_SelectedSimIndicesArray(index) - g_BaseIndex)
                    Next
                End If
            End If

            .SelectedSimulations = mSimulations
        End With

        Return toReturn
    End Function

    ''' <summary>
    ''' Bounds are checked only in percentile mode, and both must lie between 0 and 1 inclusive.
    ''' Values outside that range throw, and in non-percentile mode any values pass.
    ''' </summary>
    Friend Shared Sub CheckPercentileParameters(ByVal p_IsPercentile As Boolean, ByVal p_LowerBound As Double, ByVal p_UpperBound As Double)
        If p_IsPercentile Then
            If p_LowerBound < 0 OrElse p_LowerBound > 1 OrElse p_UpperBound < 0 OrElse p_UpperBound > 1 Then
                Throw New ArgumentException("Scenario percentile values must be specified as numbers between 0 and 1.")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Report building depends on g_Context.SimulationResults, so this check has to run before
    ''' SharedReportSetup reads it.
    ''' </summary>
    Friend Shared Sub CheckSimulationResults()
        If g_Context.SimulationResults Is Nothing Then
            Throw New InvalidOperationException("Simulation must be run before creating reports.")
        End If
    End Sub

    ''' <summary>
    ''' Builds a new ReportSetup on g_Context for the requested report type. It uses the active
    ''' Excel workbook unless a source workbook object is supplied.
    ''' </summary>
    Friend Shared Function CheckInitializeReportSetup(ByVal p_SourceWorkbook As Object, ByVal p_ReportType As MainNS.ReportType) As MainNS.ReportSetup
        Dim workbook As XlNS.Workbook = g_Context.ExcelApplication.ActiveWorkbook

        If Not p_SourceWorkbook Is Nothing Then
            Try
                ' A non-null object that is not a Workbook makes this cast throw
                ' InvalidCastException, which reaches the caller.
                workbook = CType(p_SourceWorkbook, XlNS.Workbook)
            Catch ex As InvalidCastException
                Throw ex
            End Try
        End If

        Return New MainNS.ReportSetup(g_Context, "XDK Reporting", p_ReportType, workbook, True)
    End Function

#End Region

End Class

''' <summary>
''' A COM-visible copy of a predefined fit. The marshalling attributes make Enabled a VARIANT_BOOL
''' and the two strings BSTRs for COM clients. The constructor and MakeInnerStructure copy the same
''' three fields in opposite directions, so a round trip gives the same values.
''' </summary>
<System.Runtime.InteropServices.ComVisible(True)>
Public Structure RiskPredefinedFit
    <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.VariantBool)>
    Public Enabled As Boolean
    <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)>
    Public Name As String
    <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)>
    Public DistributionFunction As String

#Region "Friend Methods"

    Friend Sub New(ByVal p_InnerStructure As MainNS.PredefinedFit)
        Enabled = p_InnerStructure.Enabled
        Name = p_InnerStructure.Name
        DistributionFunction = p_InnerStructure.DistributionFunction
    End Sub

    Friend Function MakeInnerStructure() As MainNS.PredefinedFit
        Dim pd As New MainNS.PredefinedFit
        pd.Enabled = Enabled
        pd.Name = Name
        pd.DistributionFunction = DistributionFunction
        Return pd
    End Function

#End Region

End Structure

''' <summary>
''' A COM-visible snapshot of one scenario coefficient. The input index is shifted by g_BaseIndex
''' into the external numbering, so an internal index of 0 with a base of 1 is exposed as 1.
''' SubsetPercentile is filled from the inner SubsetMedianPercentile value.
''' </summary>
<System.Runtime.InteropServices.ComVisible(True)>
Public Structure RiskScenarioData

    Friend Sub New(ByVal p_InnerStructure As SimNS.OutputSimResults.ScenarioResults.ScenarioCoeffs)
        InputIndex = p_InnerStructure.InputIndex + g_BaseIndex
        Significance = p_InnerStructure.Significance
        SubsetMedian = p_InnerStructure.SubsetMedian
        SubsetPercentile = p_InnerStructure.SubsetMedianPercentile
    End Sub

    Public InputIndex As Integer
    Public Significance As Double
    Public SubsetMedian As Double
    Public SubsetPercentile As Double

End Structure
