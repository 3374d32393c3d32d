' Wraps an optimization add-in, made of an Excel .xla workbook plus a COM library, behind
' IRISKOptimizer. LoadFeature opens or reuses the .xla, asks it for a communication object through
' Application.Run, creates the COM library in or out of process, takes its root object and
' initializes the library with the workbook and callbacks. FeatureIsLoaded depends only on the
' communication object, so UnloadFeature clears that object together with the library, root and
' workbook. Commands load on demand, and most of them delegate to the root's PalUtilities, which
' needs a successful earlier load. Defaults are kept under a registry path built in the
' constructor.
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports Microsoft.Office.Interop
Imports Galvator.DT.Core
Imports Galvator.DT.CoreUI
Imports Galvator.DT.XLUtil
Imports Galvator.Risk.Optimization

Public Class RISKOptimizer
    Implements IRISKOptimizer

    ' class-wide declarations

    Private Const ADDIN_NAME As String = "RISKOPT.XLA"
    ''' <summary>
    ''' Worksheet name checked by HiddenSheetExists and deleted directly when the library is not
    ''' loaded.
    ''' </summary>
    Private Const HIDDEN_SHEET_NAME As String = "ro_HiddenInfo"
    ''' <summary>
    ''' Appended to the persistence path in the constructor to form m_DefaultsRegistryPath.
    ''' </summary>
    Private Const DEFAULTS_REGISTRY_KEY_NAME As String = "Optimization Settings"

    ''' <summary>
    ''' Value of exception code -2147219369 indicates that the exception is a displayable exception and should not be logged.
    ''' </summary>
    Public Const RISKOPTOL_DISPLAYABLE_EXCEPTION_CODE As Integer = &H80040857

    ''' <summary>
    ''' Set by UpdateStatus from the license edition bit; LoadFeature refuses to load while it is
    ''' False.
    ''' </summary>
    Private m_FeatureAvailable As Boolean
    Private m_RiskOptAddin As Excel.Workbook
    ''' <summary>
    ''' Its being non-Nothing is exactly what FeatureIsLoaded reports, so clearing it marks the
    ''' feature as unloaded.
    ''' </summary>
    Private m_XLACommunicationObject As Object
    Private m_VB6Library As RISKOptOL8.OptLibrary
    Private m_VB6Root As RISKOptOL8.RISKOptimizerRoot
    Private m_DefaultsRegistryPath As String
    ''' <summary>
    ''' Cleared before each optimization command and checked in its Finally block, so reports are
    ''' produced only if the property setter turns it on while that command runs.
    ''' </summary>
    Private m_GenerateReportsAfterOptimization As Boolean

    Public Sub New()
        g_DebugLog.WriteText("Initializing RiskOptimizer wrapper.")
        ' The constructor depends on g_Context for both the license check and the registry path,
        ' so it fails early without it.
        If g_Context Is Nothing Then
            Throw New PalException("g_Conext Is Nothing in the RISKOptimizer constructor.")
        End If
        ' Runs before any load, so FeatureIsLoaded is False here and UpdateStatus only records
        ' availability.
        UpdateStatus()
        m_DefaultsRegistryPath = g_Context.SettingDefaults.RegistryPersistencePath(False) & "\" & DEFAULTS_REGISTRY_KEY_NAME
    End Sub

#Region " Loading and Unloading "

    Public Sub LoadFeature() Implements IRISKOptimizer.LoadFeature

        ' Makes repeated calls cheap: a loaded feature is never reloaded.
        If FeatureIsLoaded Then Return

        ' Sits outside the Try, so this displayable error reaches the caller instead of being
        ' swallowed by the Catch below.
        If Not m_FeatureAvailable Then
            Throw New PalDisplayableException(g_Context.CommonString(CommonString.OptimizerAddin_Error_NotAvailable))
        End If

        Dim xlAppStateRestorer As xlApplicationStateRestorer = Nothing
        Dim addinPath As String = Nothing

        ' Declared before the Try so the Finally block can compare against it and put the enabled
        ' state back.
        Dim originalAddinState As AppEnabledState
        Try
            g_DebugLog.WriteText("Loading RISKOptimizer Feature")

            xlAppStateRestorer = XLApplication.SetInterfaceState( _
                g_Context.ExcelApplication, _
                g_Context.ResourceString(LocalizedStringCategory.Message, "RiskOptimizer_Message_LoadingOptimizer"))

            ' Disable all commands while loading
            originalAddinState = g_Context.AppEnabledState
            ' Disabling commands keeps user actions from reaching the add-in while its parts are
            ' only half set up.
            If g_Context.AppEnabledState <> AppEnabledState.Disabled Then
                g_Context.AppEnabledState = AppEnabledState.Disabled
            End If

            ' The full path is used so that LoadXLA's Open call targets one specific file.
            addinPath = g_Context.ProgramDirectory & "\" & ADDIN_NAME
            LoadXLA(addinPath)
            If m_RiskOptAddin Is Nothing Then Throw New PalDisplayableException(g_Context.CommonString(CommonString.Images_Error_FileCouldNotBeOpened, ADDIN_NAME))

            GetXLACommunicationObject()
            If m_XLACommunicationObject Is Nothing Then Throw New PalException("Failed to obtain communication object from RISKOpt.xla.")

            'Debug log
            If g_Context.DebugLog.Enabled Then
                m_XLACommunicationObject.SetDebugMode(g_Context.DebugLog.LogFilePath)
            End If

            CreateOptLibraryReference()
            If m_VB6Library Is Nothing Then Throw New PalException("Failed to attach to the RISKOptimizer COM library.")
            ' Tells the library whether Excel shares its process, which matches the branch
            ' CreateOptLibraryReference took.
            m_VB6Library.ExcelIsInProcessWithOL = Not g_Context.OLIsOutOfProcess

            ' Every PalUtilities call later in this class goes through this root object.
            m_VB6Root = m_VB6Library.EvolverOrRISKOptimizer
            If m_VB6Root Is Nothing Then Throw New PalException("Failed to RISKOptimizer COM library root object.")

            ' Get VB functions from RISKOptimizer.xla via m_XLACommunicationObject
            m_VB6Library.Initialize(g_Application, m_RiskOptAddin, m_XLACommunicationObject.GetDtoolsCallbacks(), _
                g_Context.AddinWorkbook, g_Context.AddinCallbacks)

        Catch e As Exception
            ' Partial state is torn down and the exception is not rethrown, so callers learn of a
            ' failure only through FeatureIsLoaded, as ExecuteCommand does.
            UnloadFeature()

        Finally
            ' Runs whether or not loading succeeded, so commands are enabled again with their
            ' earlier state.
            If g_Context.AppEnabledState <> originalAddinState Then
                g_Context.AppEnabledState = originalAddinState
            End If

            ' Undoes the interface changes made by SetInterfaceState, including the loading
            ' message.
            If xlAppStateRestorer IsNot Nothing Then
                xlAppStateRestorer.Restore(g_Context.ExcelApplication, False)
                xlAppStateRestorer = Nothing
            End If
        End Try
    End Sub

    ''' <summary>
    ''' First looks for an already open workbook with the add-in name, then opens it from
    ''' p_AddinPath; both failures are swallowed and leave m_RiskOptAddin Nothing, which the caller
    ''' checks.
    ''' </summary>
    Private Sub LoadXLA(ByVal p_AddinPath As String)
        ' Will just return w/o throwing if it can't be loaded.
        Try
            ' See if it's already loaded
            m_RiskOptAddin = g_Context.ExcelApplication.Workbooks.Item(ADDIN_NAME)
        Catch ex As Exception
            'Next Step...
        End Try

        ' Not loaded already, try to load it
        If m_RiskOptAddin Is Nothing Then
            ' Note that Excel has extreme annoyances with loading the same add-in twice.
            ' To avoid this, always try to load the .xla via its full path to get
            ' this exception as early as possible in development.

            Try
                ' Opening the .xla is supposed to make it invisible.
                m_RiskOptAddin = g_Context.ExcelApplication.Workbooks.Open(p_AddinPath)
            Catch e As Exception
                'Next Step...
            End Try
        End If

    End Sub

    ''' <summary>
    ''' Runs a macro inside the add-in, qualified by the workbook name as in
    ''' "RISKOPT.XLA!GetCommunicationObjectForAtRisk"; any failure leaves the field Nothing for the
    ''' caller to check.
    ''' </summary>
    Private Sub GetXLACommunicationObject()
        ' Will just return w/o throwing if it can't be retrieved.
        Try
            Dim tempObj As Object = CType(g_ExcelApplication, Microsoft.Office.Interop.Excel._Application).Run(m_RiskOptAddin.Name + "!GetCommunicationObjectForAtRisk")
            m_XLACommunicationObject = tempObj
        Catch e As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Out of process, a server object creates the library inside the server process; in process,
    ''' CreateObject makes it directly in Excel's process.
    ''' </summary>
    Private Sub CreateOptLibraryReference()
        If g_Context.OLIsOutOfProcess Then
            Dim tempObj As Object
            tempObj = CreateObject("RiskOutOfProcessServer8.ObjectCreator")
            m_VB6Library = tempObj.CreateCOMObject("RISKOptOL8.OptLibrary")
        Else
            ' Again, "new" isn't used so memory can be freed
            m_VB6Library = CreateObject("RISKOptOL8.OptLibrary")
        End If
    End Sub

    ''' <summary>
    ''' Every release is guarded by a Nothing check, so this can follow a partial load from
    ''' LoadFeature's Catch. The library is disposed before the add-in workbook is closed.
    ''' </summary>
    Public Sub UnloadFeature() Implements IRISKOptimizer.UnloadFeature
        ' Called anytime RISKOptimizer is unloading
        If m_VB6Library IsNot Nothing Then m_VB6Library.Dispose()
        m_VB6Library = Nothing
        m_VB6Root = Nothing
        m_XLACommunicationObject = Nothing
        If m_RiskOptAddin IsNot Nothing Then
            Galvator.DT.XLUtil.XLWorkbook.CloseSilently(m_RiskOptAddin)
        End If
        m_RiskOptAddin = Nothing
    End Sub

#End Region

#Region " Properties "

    ''' <summary>
    ''' Masks the license edition with the optimization flag; an edition without that bit gives 0
    ''' and makes the feature unavailable. If the license changes while the feature is loaded, the
    ''' feature is unloaded at once.
    ''' </summary>
    Friend Sub UpdateStatus()
        m_FeatureAvailable = (g_Context.License.Edition And ProductEdition.OptimizationAutomation) > 0
        If Not m_FeatureAvailable And FeatureIsLoaded Then UnloadFeature()
    End Sub

    Public ReadOnly Property FeatureAvailable() As Boolean Implements IRISKOptimizer.FeatureAvailable
        Get
            Return m_FeatureAvailable
        End Get
    End Property

    Public ReadOnly Property FeatureIsLoaded() As Boolean Implements IRISKOptimizer.FeatureIsLoaded
        Get
            Return m_XLACommunicationObject IsNot Nothing
        End Get
    End Property

    Public Property GenerateReportsAfterOptimization() As Boolean Implements IRISKOptimizer.GenerateReportsAfterOptimization
        Get
            Return m_GenerateReportsAfterOptimization
        End Get
        Set(ByVal value As Boolean)
            m_GenerateReportsAfterOptimization = value
        End Set
    End Property

    Public ReadOnly Property VB6Root() As RISKOptOL8.RISKOptimizerRoot Implements IRISKOptimizer.VB6Root
        Get
            Return m_VB6Root
        End Get
    End Property

#End Region

#Region " Commands "

    ''' <summary>
    ''' Loads the feature on demand and then chooses a route from the end of the command name: names
    ''' ending in "Start" or "ConstraintSolver", in any case, go through the reporting path, and all
    ''' other names go straight to the library.
    ''' </summary>
    Public Sub ExecuteCommand(ByVal p_CommandName As String) Implements IRISKOptimizer.ExecuteCommand
        LoadFeature()
        If Not FeatureIsLoaded Then Throw New PalException("Failed to load RISKOptimizer.")

        ' This EndsWith has no comparison argument, so it is case-sensitive under the current
        ' culture, unlike the two checks below.
        If p_CommandName.EndsWith("ModelDefinition") Then
            RunTestingOrOtherDebugStartupTasks()
        End If

        If p_CommandName.EndsWith("Start", StringComparison.CurrentCultureIgnoreCase) _
            OrElse p_CommandName.EndsWith("ConstraintSolver", StringComparison.CurrentCultureIgnoreCase) Then
            ExecuteOptimizationCommandAndGenerateReports(p_CommandName)
        Else
            m_VB6Library.ExecuteOptLibCommand(p_CommandName, Nothing, True)
        End If

    End Sub

    Private Sub ExecuteOptimizationCommandAndGenerateReports(ByVal p_CommandName As String)
        ' Reset first, so a flag left set by an earlier run cannot produce reports for this one.
        m_GenerateReportsAfterOptimization = False
        Try
            m_VB6Library.ExecuteOptLibCommand(p_CommandName, Nothing, True)
        Catch ex As System.Runtime.InteropServices.COMException
            ' Turns COM errors into host exceptions: a message containing "Operation Canceled"
            ' becomes OperationCanceledException, a matching error code becomes a displayable
            ' exception carrying the COM message, and anything else is rethrown unchanged.
            If ex.Message.Contains("Operation Canceled") Then
                Throw New OperationCanceledException
            ElseIf ex.ErrorCode = RISKOPTOL_DISPLAYABLE_EXCEPTION_CODE Then
                Throw New PalDisplayableException(ex.Message)
            Else
                Throw
            End If
        Catch ex As Exception
            Throw
        Finally
            ' Sits in Finally, so reports are also produced after a cancel or an error, as long as
            ' the flag was set during the run.
            If m_GenerateReportsAfterOptimization Then
                m_VB6Root.PalUtilities.GenerateOptimizationReports()
            End If
        End Try
    End Sub

    Public Sub HandleWorkbookBeforeCloseEvent(ByVal Wb As Excel.Workbook, ByVal Cancel As Boolean) Implements IRISKOptimizer.HandleWorkbookBeforeCloseEvent
        ' Without a loaded library there is no root to forward the event to, so nothing is done.
        If Not FeatureIsLoaded Then Exit Sub
        m_VB6Root.PalUtilities.HandleWorkbookBeforeCloseEvent(Wb, Cancel)
    End Sub

    ''' <summary>
    ''' Returns p_DefaultValue when the registry value is not present, according to RegistryUtil's
    ''' fallback argument.
    ''' </summary>
    Public Function ReadDefault(ByVal p_ItemName As String, ByVal p_DefaultValue As Object) As Object Implements IRISKOptimizer.ReadDefault
        Return RegistryUtil.ReadValue(m_DefaultsRegistryPath, p_ItemName, p_DefaultValue)
    End Function

    Public Sub WriteDefault(ByVal p_ItemName As String, ByVal p_Value As Object) Implements IRISKOptimizer.WriteDefault
        RegistryUtil.WriteValue(m_DefaultsRegistryPath, p_ItemName, p_Value)
    End Sub

    ''' <summary>
    ''' Failures here are shown in a message box and not propagated, so the command that follows
    ''' still runs.
    ''' </summary>
    Private Sub RunTestingOrOtherDebugStartupTasks()
        Try
            m_VB6Library.ExecuteOptLibCommand("TestingOrOtherDebugStartupTasks", Nothing, True)
        Catch ex As Exception
            MsgBox("Error while running tests: " & ex.ToString)
        End Try
    End Sub

    Public Sub RemoveOutputBoxesFromPreviousOptimization() Implements IRISKOptimizer.RemoveOutputBoxesFromPreviousOptimization
        ' With Resume Next, a workbook that raises an error is skipped and the loop moves on to
        ' the next one; add-ins are left out entirely.
        On Error Resume Next
        Dim tmpWb As Microsoft.Office.Interop.Excel.Workbook
        For Each tmpWb In g_ExcelApplication.Workbooks
            If Not tmpWb.IsAddin Then
                DeleteOutputBox(tmpWb)
            End If
        Next
        On Error GoTo 0
    End Sub

    Private Sub DeleteOutputBox(ByVal wb As Microsoft.Office.Interop.Excel.Workbook)
        Dim ws As Microsoft.Office.Interop.Excel.Worksheet = Nothing
        On Error Resume Next
        For Each ws In wb.Worksheets
            Dim tb As Object = Nothing
            ' Under Resume Next a missing "roOutput" shape makes this lookup fail and leaves tb
            ' Nothing, so Delete is skipped; the arrow line is handled the same way.
            tb = ws.TextBoxes("roOutput")
            If tb IsNot Nothing Then tb.Delete()
            Dim linee As Object = Nothing
            linee = ws.Lines("roArrow")
            If linee IsNot Nothing Then linee.Delete()
        Next
        On Error GoTo 0
    End Sub

    Public Function HiddenSheetExists(ByVal p_Workbook As Excel.Workbook) As Boolean Implements IRISKOptimizer.HiddenSheetExists
        Return XLWorksheet.Exists(p_Workbook, HIDDEN_SHEET_NAME)
    End Function

    ''' <summary>
    ''' When the library is loaded it removes its own settings; otherwise only the hidden sheet is
    ''' deleted, if it exists.
    ''' </summary>
    Public Sub DeleteRISKOptimizerSettingsInActiveWorkbook() Implements IRISKOptimizer.DeleteRISKOptimizerSettingsInActiveWorkbook
        If FeatureIsLoaded Then
            m_VB6Root.PalUtilities.DeleteRISKOptimizerSettingsInWorkbook(g_ExcelApplication.ActiveWorkbook)
            Exit Sub
        End If
        If HiddenSheetExists(g_ExcelApplication.ActiveWorkbook) Then
            XLWorksheet.DeleteSilently(CType(g_ExcelApplication.ActiveWorkbook.Worksheets(HIDDEN_SHEET_NAME), Excel.Worksheet))
        End If
    End Sub

    Public Function ResetCommandShouldBeShown() As Boolean Implements IRISKOptimizer.ResetCommandShouldBeShown
        If Not FeatureIsLoaded Then Return False
        Return m_VB6Root.PalUtilities.ResetCommandShouldBeShown()
    End Function

    Public Function EfficientFrontierSolutionsDialogCanBeShown(ByVal p_Interactive As Boolean) As Boolean Implements IRISKOptimizer.EfficientFrontierSolutionsDialogCanBeShown
        If Not FeatureIsLoaded Then Return False
        Return m_VB6Root.PalUtilities.EfficientFrontierSolutionsDialogCanBeShown(p_Interactive)
    End Function

    ''' <summary>
    ''' This call and the phase, run and cleanup calls below use m_VB6Root without checking for a
    ''' load, so LoadFeature must have succeeded first or they fail on a Nothing reference.
    ''' </summary>
    Public Sub SetupOptimizationPhase1(ByRef p_MainOutputCell As Excel.Range, ByRef p_OptimizationMode As Integer) Implements IRISKOptimizer.SetupOptimizationPhase1
        m_VB6Root.PalUtilities.SetupOptimizationPhase1(p_MainOutputCell, p_OptimizationMode)
    End Sub

    Public Sub SetupOptimizationPhase2() Implements IRISKOptimizer.SetupOptimizationPhase2
        m_VB6Root.PalUtilities.SetupOptimizationPhase2()
    End Sub

    Public Function RunOptimization(ByRef p_ReportsWillBeGenerated As Boolean, ByRef p_AfterOptimizationShowSimulationResults As Boolean) As Integer Implements IRISKOptimizer.RunOptimization
        Return m_VB6Root.PalUtilities.RunOptimization(p_ReportsWillBeGenerated, p_AfterOptimizationShowSimulationResults)
    End Function

    Public Sub RISKOptimizerCleanup(ByVal p_ErrorOrCanceledMessage As String) Implements IRISKOptimizer.RISKOptimizerCleanup
        m_VB6Root.PalUtilities.RISKOptimizerCleanup(p_ErrorOrCanceledMessage)
    End Sub

    Public Sub RISKOptimizerModelDefinitionChanged(ByVal p_Workbook As Microsoft.Office.Interop.Excel.Workbook) Implements IRISKOptimizer.RISKOptimizerModelDefinitionChanged
        'Empty Method, not needed in Candelabra
    End Sub

#End Region

End Class
