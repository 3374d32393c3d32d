' Gives a host add-in workbook a COM-visible entry point for starting, using and shutting down the
' library. Initialize must run first: it starts the native, UI and graphing libraries, stores the
' Excel application and the g_StatTools object, and builds the shared g_Context that later members
' read. License, telemetry and update members forward to g_Context or to its License and Telemetry
' objects. ShowDataViewer builds a data set from the host's variables and opens either a
' single-graph window or a summary viewer. Free undoes Initialize in reverse order, and
' StatToolsTelemetry adjusts network settings before telemetry starts.
Imports System.Runtime.InteropServices

Imports Galvator.DT.CoreUI
Imports Galvator.DT.Core
Imports Galvator.DT.DataViewer
Imports Galvator.DT.XLUtil

Imports Microsoft.Office.Interop

''' <summary>
''' Visual Basic wrapper class around the egis library.
''' </summary>
<ComVisible(True), ClassInterface(ClassInterfaceType.AutoDual)>
Public Class Library

  Public Sub Initialize(
                           p_AddinWorkbook As Excel.Workbook,
                           p_AddinCallbacks As Object,
                           p_DebugLogFilePath As String,
                           p_DebugLogFileEnabled As Boolean,
                           p_VersionMajor As Integer,
                           p_VersionMinor As Integer,
                           p_VersionRevision As Integer,
                           p_RegistryPersistencePath As String,
                           p_StatTools As Object
                          )

    ' The native, UI and graphing libraries start in this order, and Free releases them in the
    ' opposite order.
    DT.Native.Library.Initialize()

    DT.CoreUI.Library.Initialize()

    DT.Graphing.GraphLibrary.InitializeLibrary()

    ' Kept globally so later status-bar calls can reach the host Excel instance.
    g_ExcelApplication = p_AddinWorkbook.Application

    g_StatTools = p_StatTools

    ' The log is created before the context because the context constructor receives it.
    g_DebugLog = New DebugLog(p_DebugLogFilePath, If(p_DebugLogFileEnabled, LogEnabledState.Enabled, LogEnabledState.Disabled))

    ' Reads the build number from the local-machine registry key for this major version, passing 0
    ' as the default value; the result becomes the fourth part of the ProductVersion.
    Dim productBuild = RegistryUtil.ReadValue(ProductInfo.RootRegistryKey(Product.StatTools, p_VersionMajor, RegistryBranch.LocalMachine), "Product Build", 0)

    ' g_Context is used by almost every other member here and by the window controllers, so
    ' Initialize must complete before any of them is called.
    g_Context = New StatToolsContext(
                                        p_AddinWorkbook,
                                        p_AddinCallbacks,
                                        g_DebugLog,
                                        New ProductVersion(p_VersionMajor, p_VersionMinor, p_VersionRevision, productBuild),
                                        p_RegistryPersistencePath
                                      )

  End Sub

  Public Sub SetStatToolsProcessID(p_StatToolsProcessID As Integer)
    g_Context.SetOLProcessID(p_StatToolsProcessID)
  End Sub


#Region "License Wrapper"
  Public Sub CheckOutLicense()
    g_Context.CheckOutLicense()
  End Sub

  Public ReadOnly Property License As AddinLicense
    Get
      Return g_Context.License
    End Get
  End Property

  Public Function DisplayLicenseManager() As DT.Core.LicenseDialogReturnStatus
    Return g_Context.DisplayLicenseManager()
  End Function


#End Region


#Region "Legacy Telemetry Wrapper"
  Public Sub LegacyTelemetry_IncrementUsageCount(
                                                    p_FeatureName As String,
                                                    p_Increment As Integer
                                                  )

    g_Context.License.LegacyTelemetry_IncrementUsageCount(p_FeatureName, p_Increment)

  End Sub
  Public Function LegacyTelemetry_GetSendUsageInfoState() As Integer
    Return GetSendUsageInfoState()
  End Function
  Public Sub LegacyTelemetry_SetSendUsageInfoState(p_State As Integer)
    SetSendUsageInfoState(p_State)
  End Sub

#End Region

#Region "Lagacy Update Wrapper"
  Public Sub LegacyUpdate_ReadUpdateInfo(
                                          p_ExplicitCallingMode As Boolean,
                                          ByRef p_Product As Integer,
                                          ByRef p_InstalledProduct As Integer,
                                          ByRef p_ProductType As Integer,
                                          ByRef p_IsNetworkVersion As Integer,
                                          ByRef p_CurrentVersion As String,
                                          ByRef p_CurrentBuildNumber As Integer,
                                          ByRef p_Result As Integer,
                                          ByRef p_UpdateVersion As String,
                                          ByRef p_InternalUpdate As Integer,
                                          ByRef p_UpdateBuildNUmber As Integer,
                                          ByRef p_ReleaseDate As Date,
                                          ByRef p_MaintenanceStatus As Integer,
                                          ByRef p_UpdateURL As String,
                                          ByRef p_UpdateUsesFullUI As Integer)

    ' The License object fills every ByRef output, and the values flow straight back to the COM
    ' caller.
    g_Context.License.LegacyUpdate_ReadUpdateInfo(
                                                    p_ExplicitCallingMode,
                                                    p_Product,
                                                    p_InstalledProduct,
                                                    p_ProductType,
                                                    p_IsNetworkVersion,
                                                    p_CurrentVersion,
                                                    p_CurrentBuildNumber,
                                                    p_Result,
                                                    p_UpdateVersion,
                                                    p_InternalUpdate,
                                                    p_UpdateBuildNUmber,
                                                    p_ReleaseDate,
                                                    p_MaintenanceStatus,
                                                    p_UpdateURL,
                                                    p_UpdateUsesFullUI
                                                   )

  End Sub
#End Region
  Public Sub Free()

    ' Telemetry stops first, while its context still exists; the null-conditional skips this step
    ' when no telemetry object is present.
    g_Context.Telemetry?.StopTelemetryAtProductShutdown()

    g_StatTools = Nothing

    ' The context is disposed before the Excel reference and the libraries are released, mirroring
    ' its creation after them in Initialize.
    g_Context.Dispose()
    g_Context = Nothing

    g_ExcelApplication = Nothing

    DT.Graphing.GraphLibrary.FreeLibrary()

    DT.CoreUI.Library.Free()

    DT.Native.Library.Free()

    ' Forces a collection and finalizer run so the finalizers of objects released above run now
    ' rather than at some later point.
    GCUtil.CollectAndRunFinalizers()

  End Sub

  Public Sub ShowDataViewer(
                             p_VariableList As Object,
                             p_ListwiseExclusion As Boolean,
                             p_SpearmanCorrelationCalculationMethod As Boolean
                           )

    ' The COM caller's flags map to enums: True selects listwise exclusion and Spearman
    ' rank-order, while False selects simple exclusion and Pearson.
    Dim exclusionMode = If(p_ListwiseExclusion, DataExclusionMode.ListwiseExclusion, DataExclusionMode.SimpleExclusion)
    Dim corrMethod = If(p_SpearmanCorrelationCalculationMethod, CorrelationCalculationMethod.SpearmanRankOrder, CorrelationCalculationMethod.Pearson)

    Dim variableDataSet As New StatToolsDataSet(p_VariableList, exclusionMode, corrMethod, 25)

    ' Exactly one variable gets a standalone graph window; any other count takes the summary
    ' viewer branch, anchored at a worksheet cell.
    If variableDataSet.Count = 1 Then

      Dim singleGraph = SingleGraphWindow.MakeSingleVariableGraph(variableDataSet(0), g_Context)
      Dim graphController As New DataViewerSingleGraphWindowController(singleGraph)
      graphController.Display(Nothing)
    Else
      Dim corner As Excel.Range = Nothing
      ' For stacked data the anchor is the top-left cell of the first variable's category range;
      ' otherwise it is the top-left cell of the first variable's own range. Item(1) is resolved
      ' late-bound on the Object argument.
      If variableDataSet.Stacked Then
        corner = p_VariableList.Item(1).StackedCategoryVariable.ExcelRange.Cells(1, 1)
      Else
        corner = p_VariableList.Item(1).ExcelRange.Cells(1, 1)
      End If
      Dim viewerSettings = New Settings(Globals.g_Context, variableDataSet, corner, "X", DataViewerSummaryWindowController.DefaultSettingsBlob)
      Dim swc As New DataViewerSummaryWindowController(viewerSettings)
      swc.Display(Nothing)

    End If

  End Sub

  Public Function GetSendUsageInfoState() As Integer

    ' Maps the permission to the legacy integer code: Granted gives 1, Refused gives 0 and
    ' NotYetAsked gives -1. An unexpected value asserts in debug builds and reports 0.
    Dim pref = g_Context.Telemetry.Permission

    Select Case pref
      Case PrisalinTelemetryPermission.Granted
        GetSendUsageInfoState = 1
      Case PrisalinTelemetryPermission.Refused
        GetSendUsageInfoState = 0
      Case PrisalinTelemetryPermission.NotYetAsked
        GetSendUsageInfoState = -1
      Case Else
        Debug.Assert(False)
        GetSendUsageInfoState = 0
    End Select

  End Function

  Public Sub SetSendUsageInfoState(p_State As Integer)

    Dim currentPreference = g_context.Telemetry?.Permission
    ' Only 1 yields Granted; 0 and any other value, such as -1, request Refused.
    Dim requestedPreference As PrisalinTelemetryPermission = PrisalinTelemetryPermission.Refused  'force to an init state
    Select Case p_State
      Case 0
        requestedPreference = PrisalinTelemetryPermission.Refused
      Case 1
        requestedPreference = PrisalinTelemetryPermission.Granted
    End Select

    ' Nothing changes when the permission already matches. If Telemetry is Nothing, the lifted
    ' comparison gives Nothing, which If treats as False.
    If currentPreference <> requestedPreference Then
      ' The new permission is applied before the status is refreshed, so the refresh sees it.
      g_Context.Telemetry?.ChangePermission(requestedPreference)
      g_Context.Telemetry?.UpdateTelemetryStatus()
    End If

  End Sub

  Private Sub StartTelemetryAtProductBootup()

    ' The status-bar notice appears only when telemetry may run, that is, unless permission is
    ' Refused.
    If g_Context.Telemetry.Permission <> PrisalinTelemetryPermission.Refused Then
      XLApplication.SetStatusBar(g_ExcelApplication, g_Context.CommonString(CommonString.SetStatusBarTelemetry, g_Context.ProductName))
    End If

    g_Context.Telemetry.StartTelemetryAtProductBootup()

    XLApplication.ClearStatusBar(g_ExcelApplication)

  End Sub


  Public Sub DisplayTelemetryDialog()

    g_Context.Telemetry.DisplayTelemetryDialog()

  End Sub

  Public Sub InitializationCallback()

    ' Telemetry startup happens in this callback rather than in Initialize.
    StartTelemetryAtProductBootup()

  End Sub

End Class

Public Class StatToolsTelemetry
  Inherits AddinTelemetry

  Public Sub New(p_Context As StatToolsContext)
    MyBase.New(p_Context)
  End Sub

  Protected Overrides Sub RecordProductProperties()

    MyBase.RecordProductProperties()

  End Sub

  ''' <summary>
  ''' Hides the base Context behind a typed view; the cast holds because the constructor accepts
  ''' only a StatToolsContext.
  ''' </summary>
  Public Shadows ReadOnly Property Context As StatToolsContext
    Get
      Return DirectCast(MyBase.Context, StatToolsContext)
    End Get

  End Property

  Overrides Sub StartTelemetryAtProductBootup()

    ' These process-wide ServicePointManager settings are applied before the base startup runs, so
    ' any HTTPS connection it makes afterwards is restricted to TLS 1.2.
    System.Net.ServicePointManager.Expect100Continue = True
    System.Net.ServicePointManager.SecurityProtocol = System.Net.SecurityProtocolType.Tls12

    MyBase.StartTelemetryAtProductBootup()

  End Sub

End Class
