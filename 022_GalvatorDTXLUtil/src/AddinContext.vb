Imports System.IO
Imports System.Reflection
Imports Galvator.DT.CoreUI
Imports Galvator.DT.Core
Imports Galvator.DT.Native
Imports Microsoft.VisualBasic.CompilerServices
Imports System.Net.NetworkInformation

Public MustInherit Class AddinContext
  Inherits WinFormsProductContext

  ''' <summary>
  ''' Lookup and creation both use this name, so an existing sheet with it is reused.
  ''' </summary>
  Private Const EXCEL4_UTILITY_MACRO_WORKSHEET_NAME As String = "_Utility"

  Private m_ExcelApplication As Microsoft.Office.Interop.Excel.Application
  Private m_ExcelMajorVersion As XLMajorVersion
  Private m_ExcelSupportsDynamicArrays As Boolean
  Private m_AddinWorkbook As Microsoft.Office.Interop.Excel.Workbook
  Private m_AddinCallbacks As Object
  Private m_Excel4UtilityMacroWorksheet As Microsoft.Office.Interop.Excel.Worksheet

  Private m_Localization As AddinLocalization
  Private m_ProtectedSheetMangager As ProtectedSheetManager
  Private m_CellCalloutUpdatingEnabled As Boolean
  Private m_NativeContext As LibContext
  Private m_ProtectedWorkbookManager As ProtectedWorkbookManager
  Private m_RecentlyRunWorkbooks As RecentlyRunWorkbooks
  Private m_NeedRebootAfterLicenseSystemChange As Boolean

  Public Sub New(p_AddinWorkbook As Microsoft.Office.Interop.Excel.Workbook,
                 p_AddinCallbacks As Object,
                 p_Product As Core.Product,
                 p_Version As ProductVersion,
                 p_DebugLog As DebugLog)
    MyBase.New(p_Product, p_Version, p_DebugLog, p_AddinWorkbook.Path)

    m_AddinWorkbook = p_AddinWorkbook
    m_ExcelApplication = p_AddinWorkbook.Application
    m_ExcelMajorVersion = XLApplication.VersionBetter(p_AddinWorkbook)
    ' Must follow the assignment of m_AddinWorkbook, because the probe reads that workbook's
    ' names.
    m_ExcelSupportsDynamicArrays = DetermineInExcelHasDynamicArraySupport()

    p_DebugLog.WriteText("Excel Array Support = " & If(m_ExcelSupportsDynamicArrays, "Dynamic", "Standard"))

    m_AddinCallbacks = p_AddinCallbacks
    m_Localization = New AddinLocalization(Me, p_AddinWorkbook)
    m_ProtectedSheetMangager = New ProtectedSheetManager(Me)
    m_ProtectedWorkbookManager = New ProtectedWorkbookManager(Me)
    m_CellCalloutUpdatingEnabled = True
    p_DebugLog.WriteText("Initializing recently run workbooks")
    m_RecentlyRunWorkbooks = New RecentlyRunWorkbooks(Me)

  End Sub

  ''' <summary>
  ''' Probes Range.SavedAsArray through late binding. Any failure of the get counts as no
  ''' dynamic-array support. The add-in workbook must define the name Formula2TestCell, or
  ''' construction fails.
  ''' </summary>
  Private Function DetermineInExcelHasDynamicArraySupport() As Boolean
    Dim VR As Microsoft.Office.Interop.Excel.Range

    Try
      VR = m_AddinWorkbook.Names.Item("Formula2TestCell").RefersToRange
    Catch ex As Exception
      Throw New System.Exception(m_AddinWorkbook.Name & " is missing the Formula2TestCell.")
    End Try

    Try
      CallByName(VR, "SavedAsArray", CallType.Get)
      Return True
    Catch ex As Exception
      Return False
    End Try
  End Function

  Protected Sub InitializeNativeContext(p_NativeContext As LibContext)
    m_NativeContext = p_NativeContext
  End Sub

  ''' <summary>
  ''' The base checks run first. Each failed check throws a displayable exception and skips the
  ''' rest, except the reference style, which is switched rather than rejected.
  ''' </summary>
  Public Overrides Sub PerformStandardProductChecksAndStartupTasks()

    MyBase.PerformStandardProductChecksAndStartupTasks()

    Dim SS = CreateStringServer(LocalizedStringCategory.Message, "DT_AddinContext")

    ' Check the Excel version (it must be equal to or better than one of the
    ' versions against which we tested this add-in)
    If XLApplication.VersionNaive(m_ExcelApplication) < XLStandardVersion.Office2010 Then
      Throw New PalDisplayableException(SS.ResourceString("Message_ExcelRequirement",
                                                           ProductName))
    End If

    ' Here we are checking for the list separator character used by Excel
    ' Excel itself is asked what the current separator is
    Dim ListSeparator As String = CStr(m_ExcelApplication.International(Microsoft.Office.Interop.Excel.XlApplicationInternational.xlListSeparator))
    If ListSeparator = ":" Or ListSeparator = "|" Then
      Throw New PalDisplayableException(SS.ResourceString("Message_InvalidListSeparator",
                                                          ListSeparator))
    End If

    ' The system separators must be in use

    If m_ExcelApplication.UseSystemSeparators = False Then
      Throw New PalDisplayableException(SS.ResourceString("Message_SystemSeparatorNotUsed"))
    End If

    ' XDK assumes A1 reference style, and has code that (almost) properly handles R1C1 but
    ' in certain dialogs not everything needed is handled plus formulas are input in a way
    ' that expects users to see A1. So just force A1.

    If m_ExcelApplication.ReferenceStyle = Microsoft.Office.Interop.Excel.XlReferenceStyle.xlR1C1 Then
      ' This change to the user's Excel setting stays in effect for the session; nothing here
      ' restores it.
      m_ExcelApplication.ReferenceStyle = Microsoft.Office.Interop.Excel.XlReferenceStyle.xlA1
    End If

    ' The add-in does not work if VBA "Break in Class Modules" is set
    If XLApplication.VBAErrorTrapping(m_ExcelApplication) = VBAErrorTrapping.BreakInClassModules Then
      Throw New PalDisplayableException(SS.ResourceString("Message_VBABreakInClassModules",
                                                          ProductName))
    End If

    Dim ErrorText As String

    ' If the registry check itself throws, the setting is treated as passing. Only a non-Nothing
    ' text blocks startup.
    Try
      ErrorText = ProductInfo.CheckAutomationSecurityRegistrySetting()
    Catch
      ErrorText = Nothing
    End Try

    If ErrorText IsNot Nothing Then
      Throw New PalDisplayableException(SS.ResourceString("Message_BadOfficeSecuritySetting", ErrorText))
    End If

    Try
      ErrorText = ProductInfo.CheckNoExtensibilityCustomizationFromDocumentRegistrySetting(XLApplication.VersionNaive(m_ExcelApplication))
    Catch
      ErrorText = Nothing
    End Try

    If ErrorText IsNot Nothing Then
      Throw New PalDisplayableException(SS.ResourceString("Message_BadExcelSecuritySetting", ErrorText))
    End If

    ' Reseed the random number generator - in case someone somewhere called Randomize instead of using
    ' Galvator's own Generator.SeedWithRandomizeFunction
    Randomize()

    ' Ensure that our add-in is added to the Add-ins list
    ' First we check the registry to see if we have done this
    ' We only do the "add to add-in list" once

    Try
      ' Any stored value other than the string "true", including a missing one, triggers the
      ' attempt. The flag is written only when the add-in was actually put in the list, so a
      ' failed attempt is tried again at the next startup. Any exception here is swallowed and
      ' startup goes on.
      If CType(RegistryUtil.ReadValue(RootRegistryKey(RegistryBranch.CurrentUser),
                                      "AddinAddedToList", ""), String) <> "true" Then

        If XLWorkbook.WorkbookPutInAddinsList(m_AddinWorkbook, False) Then
          RegistryUtil.WriteValue(RootRegistryKey(RegistryBranch.CurrentUser),
                                  "AddinAddedToList", "true")
        End If
      End If
    Catch
    End Try

  End Sub


  Protected Overrides Sub Dispose(disposing As Boolean)
    ' The flag makes a second call a no-op. After this the ExcelApplication, AddinWorkbook and
    ' AddinCallbacks properties return Nothing.
    If m_DisposedValue = False Then
      If m_ExcelApplication IsNot Nothing Then
        Runtime.InteropServices.Marshal.ReleaseComObject(m_ExcelApplication)
        m_ExcelApplication = Nothing
      End If

      If m_AddinWorkbook IsNot Nothing Then
        Runtime.InteropServices.Marshal.ReleaseComObject(m_AddinWorkbook)
        m_AddinWorkbook = Nothing
      End If

      If m_AddinCallbacks IsNot Nothing Then
        Runtime.InteropServices.Marshal.ReleaseComObject(m_AddinCallbacks)
        m_AddinCallbacks = Nothing
      End If

      MyBase.Dispose(disposing)
    End If
    m_DisposedValue = True
  End Sub

  Public ReadOnly Property AddinWorkbook As Microsoft.Office.Interop.Excel.Workbook
    Get
      Return m_AddinWorkbook
    End Get
  End Property

  Public ReadOnly Property ExcelApplication As Microsoft.Office.Interop.Excel.Application
    Get
      Return m_ExcelApplication
    End Get
  End Property

  Public ReadOnly Property ExcelMajorVersion As XLMajorVersion
    Get
      Return m_ExcelMajorVersion
    End Get
  End Property

  Public ReadOnly Property AddinCallbacks As Object
    Get
      Return m_AddinCallbacks
    End Get
  End Property

  Public ReadOnly Property ExcelHwnd As IntPtr
    Get
      Return XLApplication.Hwnd(m_ExcelApplication)
    End Get
  End Property

  Public ReadOnly Property ExcelWin32Window As IWin32Window
    Get
      Return New HwndWrapper(CType(m_ExcelApplication.Hwnd, IntPtr))
    End Get
  End Property

  Public ReadOnly Property ExcelSupportsDynamicArrays As Boolean
    Get
      Return m_ExcelSupportsDynamicArrays
    End Get
  End Property

  Public ReadOnly Property ExcelLocalization As AddinLocalization
    Get
      Return m_Localization
    End Get
  End Property

  Public ReadOnly Property ProtectedSheetManager As ProtectedSheetManager
    Get
      Return m_ProtectedSheetMangager
    End Get
  End Property

  Public ReadOnly Property ProtectedWorkbookManager As ProtectedWorkbookManager
    Get
      Return m_ProtectedWorkbookManager
    End Get
  End Property

  Friend ReadOnly Property NativeContext As LibContext
    Get
      Return m_NativeContext
    End Get
  End Property

  Public Overridable ReadOnly Property OLProcessID As Integer
    Get
      Return Process.GetCurrentProcess.Id
    End Get
  End Property

  ''' <summary>
  ''' *Out of Process*
  ''' </summary>
  Public ReadOnly Property OLIsOutOfProcess As Boolean
    Get
      ' The base OLProcessID is this process's id, so this is False unless a subclass overrides
      ' OLProcessID.
      Return Process.GetCurrentProcess.Id <> Me.OLProcessID
    End Get
  End Property

  Public Property CellCalloutUpdatingEnabled As Boolean
    Get
      Return m_CellCalloutUpdatingEnabled
    End Get
    Set(value As Boolean)
      m_CellCalloutUpdatingEnabled = value
    End Set
  End Property

  ' If we add any or remove any add-ins from the Add-ins list during an Excel session, Excel may need
  ' to restart - in such a running session - as soon as possible. This property is used
  ' to indicate that we think a RESTART is warranted. Our add-ins use this property to 
  ' determine whether DT Dialogs with license information should display a 'Restart' button instead
  ' of the usual 'OK' button.
  ' This property has no effect on our behavior - other places - if it is set to 'False'

  Public Property NeedRebootAfterLicenseSystemChange As Boolean
    Get
      Return m_NeedRebootAfterLicenseSystemChange
    End Get
    Set(value As Boolean)
      m_NeedRebootAfterLicenseSystemChange = value
    End Set
  End Property

  Public ReadOnly Property License As AddinLicense
    Get
      ' The CType throws if the base holds a licence of another type. With none attached it
      ' returns Nothing.
      Return CType(MyBase.License, AddinLicense)
    End Get
  End Property

  Public ReadOnly Property Telemetry As AddinTelemetry
    Get
      Return CType(MyBase.Telemetry, AddinTelemetry)
    End Get
  End Property

  ''' <summary>
  ''' The Static local caches the first successful load for this instance, so a later language
  ''' change is not picked up. The language-specific list is tried before ExampleList.xml. A
  ''' missing file throws each time with the fallback path and is not cached.
  ''' </summary>
  Public ReadOnly Property XDKExamples As ExampleCollection
    Get
      Static I As ExampleCollection = Nothing
      Dim ExmplListPath As String

      If I IsNot Nothing Then
        Return I
      End If

      ExmplListPath = Me.ProgramDirectory & "\XDK\Examples\ExampleList_" & Galvator.DT.Core.Localization.LanguageAbbreviation(Me.Language) & ".xml"

      If Not IO.File.Exists(ExmplListPath) Then
        ExmplListPath = Me.ProgramDirectory & "\XDK\Examples\ExampleList.xml"

        If Not IO.File.Exists(ExmplListPath) Then
          Throw New FileNotFoundException(ExmplListPath)
        End If
      End If

      I = New ExampleCollection(ExmplListPath)

      Return I
    End Get
  End Property

  Public ReadOnly Property RecentlyRunWorkbooks As RecentlyRunWorkbooks
    Get
      Return m_RecentlyRunWorkbooks
    End Get
  End Property

  Public Overrides Property AppEnabledState As AppEnabledState
    Get
      Return MyBase.AppEnabledState
    End Get
    Set(value As AppEnabledState)
      ' The base state is set first. Excel's top-level windows stay enabled only for Enabled and
      ' LimitedEnabled; every other state disables them.
      MyBase.AppEnabledState = value

      Dim EnableWindows As Boolean
      EnableWindows = (value = CoreUI.AppEnabledState.FullyEnabled) OrElse (value = CoreUI.AppEnabledState.HostAppEnabledChildWindowsDisabled)

      Me.EnableExcelWindows(EnableWindows)
    End Set
  End Property

  Private Sub EnableExcelWindows(p_Enabled As Boolean)
    Me.DebugLog.WriteText("AddinContext.EnableExcelWindow - Enabled: " & p_Enabled, True)

    ' Allow any pending messages to be processed first
    Application.DoEvents()

    Dim Win As IntPtr
    For Each Win In XLApplication.TopLevelHwnds(m_ExcelApplication)
      WindowAPI.Enable(Win, p_Enabled)
      Me.DebugLog.WriteText("Window: " & WindowAPI.GetCaption(Win))
    Next Win

    Me.DebugLog.WriteCloseIndent()
  End Sub

  Public Overrides Sub DisplayAppMessage(p_Text As String,
                                         Optional p_IgnoreDisplayAlertsOff As Boolean = False,
                                         Optional p_WindowTitle As String = Nothing)

    ' Shows the box when DisplayAlerts is on, or when the caller asks to ignore it being off.
    ' The text is logged only when shown.
    If Not (Not Me.DisplayAlerts And Not p_IgnoreDisplayAlertsOff) Then
      If p_WindowTitle Is Nothing Then
        p_WindowTitle = ProductInfo.ProductName(Me.Product)
      End If

      Dim msgbox As New ExcelMsgBox
      msgbox.Show(m_ExcelApplication, p_Text, p_WindowTitle, MessageBoxButtons.OK)

      Me.DebugLog?.WriteFramedText(p_Text, True, True, False)
    End If
  End Sub

  ' Shows an OK/Cancel question. The default return value is TRUE if OK, otherwise False.
  Public Overrides Function DisplayAppOKCancelQuery(p_Message As String,
                                                    Optional p_DisplayAlertsOffBehavior As DisplayAlertsOffQueryAction =
                                                      DisplayAlertsOffQueryAction.StillDisplayQuery,
                                                    Optional p_WindowTitle As String = Nothing) As Boolean

    Dim MB As ExcelMsgBox

    ' Under UseDefault, or any value not listed, the box is shown even though DisplayAlerts is
    ' off. GenerateException returns the negative answer here and raises nothing.
    If Not Me.DisplayAlerts Then
      Select Case p_DisplayAlertsOffBehavior
        Case DisplayAlertsOffQueryAction.StillDisplayQuery
          ' Use the code further below
        Case DisplayAlertsOffQueryAction.ReturnTrue
          ' Just return the affirmative response (non-interactive usage)
          Return True
        Case DisplayAlertsOffQueryAction.ReturnFalse
          ' Just return the negative response (non-interactive usage)
          Return False
        Case DisplayAlertsOffQueryAction.ReturnCancel
          ' Default behavior if something is attempted and blocked by the
          ' Application.DisplayAlerts = False setting
          Return False
      End Select
    End If

    If p_WindowTitle Is Nothing Then
      p_WindowTitle = ProductInfo.ProductName(Me.Product)
    End If

    MB = New ExcelMsgBox
    Return (MB.Show(m_ExcelApplication,
                    p_Message,
                    p_WindowTitle,
                    MessageBoxButtons.OKCancel) = DialogResult.OK)

  End Function

  Public Overrides Function DisplayAppYesNoQuery(p_Message As String,
                                                 Optional p_DisplayAlertsOffBehavior As DisplayAlertsOffQueryAction =
                                                   DisplayAlertsOffQueryAction.StillDisplayQuery,
                                                 Optional p_WindowTitle As String = Nothing) As Boolean
    Dim MB As ExcelMsgBox

    If Not Me.DisplayAlerts Then
      Select Case p_DisplayAlertsOffBehavior
        Case DisplayAlertsOffQueryAction.StillDisplayQuery
          ' Use the code further below
        Case DisplayAlertsOffQueryAction.ReturnTrue
          ' Just return the affirmative response (non-interactive usage)
          Return True
        Case DisplayAlertsOffQueryAction.ReturnFalse
          ' Just return the negative response (non-interactive usage)
          Return False
        Case DisplayAlertsOffQueryAction.ReturnCancel
          ' Default behavior if something is attempted and blocked by the
          ' Application.DisplayAlerts = False setting
          Return False
      End Select
    End If

    If p_WindowTitle Is Nothing Then
      p_WindowTitle = ProductInfo.ProductName(Me.Product)
    End If

    MB = New ExcelMsgBox
    Return (MB.Show(m_ExcelApplication,
                    p_Message,
                    p_WindowTitle,
                    MessageBoxButtons.YesNo) = DialogResult.Yes)
  End Function

  Public Overrides Function DisplayAppYesNoCancelQuery(p_Message As String,
                                                       Optional p_DisplayAlertsOffBehavior As DisplayAlertsOffQueryAction =
                                                         DisplayAlertsOffQueryAction.StillDisplayQuery,
                                                       Optional p_WindowTitle As String = Nothing) As DialogResult
    Dim MB As ExcelMsgBox

    ' With DisplayAlerts off, GenerateException maps to Cancel and ReturnNegative to No.
    If Not Me.DisplayAlerts Then
      Select Case p_DisplayAlertsOffBehavior
        Case DisplayAlertsOffQueryAction.StillDisplayQuery
          ' Use the code further below
        Case DisplayAlertsOffQueryAction.ReturnTrue
          ' Just return the affirmative response (non-interactive usage)
          Return DialogResult.Yes
        Case DisplayAlertsOffQueryAction.ReturnFalse
          ' Just return the negative response (non-interactive usage)
          Return DialogResult.No
        Case DisplayAlertsOffQueryAction.ReturnCancel
          ' Default behavior if something is attempted and blocked by the
          ' Application.DisplayAlerts = False setting
          Return DialogResult.Cancel
      End Select
    End If

    If p_WindowTitle Is Nothing Then
      p_WindowTitle = ProductInfo.ProductName(Me.Product)
    End If

    MB = New ExcelMsgBox
    Return MB.Show(m_ExcelApplication,
                   p_Message,
                   p_WindowTitle,
                   MessageBoxButtons.YesNoCancel)
  End Function

  Public Overrides Function DisplayModalDialog(p_Form As Form,
                                               Optional p_ParentForm As Form = Nothing,
                                               Optional p_Position As FormPosition = Nothing) As DialogResult
    Return Me.DisplayModalDialog(p_Form, Nothing, p_ParentForm, p_Position)
  End Function

  Public Overloads Function DisplayModalDialog(p_Controller As AddinModalDialogController,
                                     Optional p_ParentForm As Form = Nothing,
                                     Optional p_Position As FormPosition = Nothing) As DialogResult
    Return Me.DisplayModalDialog(p_Controller.Form, p_Controller, p_ParentForm, p_Position)
  End Function

  ''' <summary>
  ''' Shared body of both public overloads. With no parent form, Excel owns the dialog and an
  ''' ExcelModalDialogTimer is tied to the form's handle for as long as the dialog loop runs. The
  ''' loop shows the form again whenever its result ends up None, so only a real close result
  ''' leaves it.
  ''' </summary>
  Private Overloads Function DisplayModalDialog(p_Form As Form,
                                      p_Controller As AddinModalDialogController,
                                      p_ParentForm As Form,
                                      Optional p_Position As FormPosition = Nothing) As DialogResult
    Dim HWnd As IWin32Window = Nothing
    Dim TimerWindow As ExcelModalDialogTimer = Nothing

    If p_Position IsNot Nothing Then
      p_Position.ApplyToForm(p_Form)
    Else
      p_Form.StartPosition = FormStartPosition.CenterParent
    End If

    If p_ParentForm Is Nothing Then
      HWnd = XLApplication.Win32Window(m_ExcelApplication)
      TimerWindow = New ExcelModalDialogTimer(m_ExcelApplication,
                                              p_Form.Handle,
                                              Me.OLProcessID)
    Else
      HWnd = New HwndWrapper(p_ParentForm)
    End If

    Do
      ' ScreenUpdating is forced on and the cursor reset while the dialog is up. The Finally
      ' puts both back on every pass, even if ShowDialog throws.
      Dim SavedScreenUpdating As Boolean = m_ExcelApplication.ScreenUpdating
      m_ExcelApplication.ScreenUpdating = True

      Dim SavedCursor As Microsoft.Office.Interop.Excel.XlMousePointer = m_ExcelApplication.Cursor
      m_ExcelApplication.Cursor = Microsoft.Office.Interop.Excel.XlMousePointer.xlDefault

      Try
        ' On Excel15 and later the owner window is read again on each pass, so a dialog shown
        ' again is owned by whatever XLApplication.Win32Window returns at that moment.
        If m_ExcelMajorVersion >= XLMajorVersion.Excel15 Then
          If p_ParentForm Is Nothing Then
            HWnd = XLApplication.Win32Window(m_ExcelApplication)
          End If
        End If

        If TimerWindow IsNot Nothing Then
          TimerWindow.UpdateWindowHandle(p_Form.Handle)
        End If

        p_Form.ShowDialog(HWnd)
      Finally
        m_ExcelApplication.ScreenUpdating = SavedScreenUpdating
        m_ExcelApplication.Cursor = SavedCursor
      End Try

      ' Retry means "close for a moment": the result is reset to None and the controller's
      ' callback runs, so the outer loop then shows the same form again. Without a controller,
      ' as in the Form-only overload, the form is simply shown again.
      While p_Form.DialogResult = DialogResult.Retry
        p_Form.DialogResult = DialogResult.None
        If p_Controller IsNot Nothing Then
          p_Controller.CallTemporaryCloseCallback()
        End If
      End While

    Loop While p_Form.DialogResult = DialogResult.None

    If TimerWindow IsNot Nothing Then
      TimerWindow.Dispose()
      TimerWindow = Nothing
    End If

    Return p_Form.DialogResult
  End Function

  ''' <summary>
  ''' 0 means setup and any other value means completion. Calls must alternate. The saved state
  ''' and timer are held in single Static slots per instance, so a second setup before completion
  ''' replaces them.
  ''' </summary>
  Public Sub PrepareForExternalModalDialog(p_SetupOrCompleted As Integer)
    ' For use with external control to set up and then complete disabling Excel.
    Static StoredAppEnabledState As AppEnabledState
    Static TimerWindow As ExcelModalDialogTimer = Nothing

    If p_SetupOrCompleted = 0 Then
      StoredAppEnabledState = Me.AppEnabledState
      ' Disable, the text is irrelevant for now.
      Me.AppEnabledState = CoreUI.AppEnabledState.FullyDisabled
      TimerWindow = New ExcelModalDialogTimer(m_ExcelApplication)
    Else
      If TimerWindow IsNot Nothing Then
        TimerWindow.Dispose()
        TimerWindow = Nothing
      End If
      Me.AppEnabledState = StoredAppEnabledState
    End If
  End Sub

  Public Overrides Function ShowSimpleProgressWindow(p_InitialProgressText As String,
                                                     Optional p_WindowCaption As String = Nothing,
                                                     Optional p_ParentForm As Form = Nothing,
                                                     Optional p_Position As FormPosition = Nothing,
                                                     Optional p_Cancelable As Boolean = False) As CoreUI.ISimpleProgressWindow

    ' Only when neither a parent nor a position is given does the window fall back to a position
    ' based on Excel's main window.
    If p_ParentForm Is Nothing And p_Position Is Nothing Then
      p_Position = New FormPosition(ExcelHwnd, 1.0)
    End If

    Return MyBase.ShowSimpleProgressWindow(p_InitialProgressText, p_WindowCaption,
                                           p_ParentForm, p_Position, p_Cancelable)
  End Function

  Public Overrides Function ShowSimpleLoadingWindow(p_InitialProgressTitle As String,
                                                    p_InitialProgressDescription As String,
                                                    Optional p_WindowCaption As String = Nothing,
                                                    Optional p_ParentForm As Form = Nothing,
                                                    Optional p_Position As FormPosition = Nothing,
                                                    Optional p_Cancelable As Boolean = False) As CoreUI.ISimpleLoadingWindow

    If (p_ParentForm Is Nothing) AndAlso (p_Position Is Nothing) Then
      p_Position = New FormPosition(ExcelHwnd, 1.0)
    End If

    Return MyBase.ShowSimpleLoadingWindow(p_InitialProgressTitle, p_InitialProgressDescription,
                                          p_WindowCaption, p_ParentForm, p_Position, p_Cancelable)
  End Function


  Public Overrides Sub DisplayModelessWindow(p_Form As Form,
                                             Optional p_ParentForm As Form = Nothing,
                                             Optional p_Position As FormPosition = Nothing)
    Dim HWnd As IWin32Window

    ' No position is applied when none is given. The form is owned by Excel's main window unless
    ' a parent form is passed.
    If p_Position IsNot Nothing Then
      p_Position.ApplyToForm(p_Form)
    End If

    If p_ParentForm Is Nothing Then
      HWnd = New HwndWrapper(XLApplication.Hwnd(m_ExcelApplication))
    Else
      HWnd = New HwndWrapper(p_ParentForm)
    End If

    p_Form.Show(HWnd)

  End Sub

  Public Sub CloseAllModelessWindows()
    Dim I As Integer

    Dim Forms As FormCollection = Application.OpenForms
    ' Walks backwards because Close removes the form from OpenForms and shifts the later
    ' indices. Forms tagged with the string "NoAutoClose" stay open. A Close that throws does
    ' not stop the rest.
    For I = Forms.Count - 1 To 0 Step -1
      Dim Form As System.Windows.Forms.Form = Forms(I)

      If Not Form.Modal Then
        Try
          If TypeOf Form.Tag Is String AndAlso CStr(Form.Tag) = "NoAutoClose" Then
            Continue For
          End If

          Form.Close()
        Catch ex As Exception

        End Try
      End If

    Next
  End Sub

  ''' <summary>
  ''' Returns the topmost modeless form whose DesktopBounds contain the point, or Nothing when
  ''' none does.
  ''' </summary>
  Public Function GetWindowUnderPosition(p_Position As Point) As System.Windows.Forms.Form
    Dim Form As System.Windows.Forms.Form = Nothing
    Dim HwndList As New List(Of System.IntPtr)

    For Each NextForm As Form In Application.OpenForms
      If Not NextForm.Modal Then
        If NextForm.DesktopBounds.Contains(p_Position) Then
          HwndList.Add(NextForm.Handle)
        End If
      End If
    Next

    If HwndList.Count > 0 Then
      HwndList = GetZOrderedList(HwndList)
      Form = CType(Control.FromHandle(HwndList(0)), System.Windows.Forms.Form)
    End If

    Return Form
  End Function


  ''' <summary>
  ''' Runs only on Excel15 and later. Windows qualify when they are modeless, visible and have
  ''' their bottom edge below y = 0. For example, Top = -500 and Height = 400 give -100, so that
  ''' window is skipped.
  ''' </summary>
  Public Sub ReparentModelessWindowsIfAppropriate(Optional p_PumpMessageQueue As Boolean = False,
                                                  Optional p_NewParentHwnd As IntPtr = Nothing)
    ' Reparent all modeless windows to the main Excel window to prevent unwanted
    ' preemption of other active windows in other processes (particularly other Excel instances)

    If m_ExcelMajorVersion >= XLMajorVersion.Excel15 Then

      If p_PumpMessageQueue = True Then
        ' Pump the message queue so that all previously executing windows
        ' messages finish
        WindowsMessageUtil.FlushMouseMessages(IntPtr.Zero)

        Dim I As Integer
        ' A fixed 100 passes of DoEvents, after flushing mouse messages, let earlier window
        ' messages finish before parents change.
        For I = 1 To 100
          Application.DoEvents()
        Next I
      End If

      Dim ParentableHwnds As New List(Of IntPtr)

      For Each NextForm As Form In Application.OpenForms
        If Not NextForm.Modal And NextForm.Visible And (NextForm.Top + NextForm.Height > 0) Then
          ParentableHwnds.Add(NextForm.Handle)
        End If
      Next NextForm

      If ParentableHwnds.Count >= 1 Then
        ParentableHwnds = GetZOrderedList(ParentableHwnds)

        Dim WindowToRestore As IntPtr = IntPtr.Zero

        For Each NextHwnd As IntPtr In ParentableHwnds
          If Not WindowAPI.IsMinimized(NextHwnd) Then
            WindowToRestore = NextHwnd
            Exit For
          End If
        Next NextHwnd

        If p_NewParentHwnd = IntPtr.Zero Then
          p_NewParentHwnd = ExcelHwnd
        End If

        Dim DidReparent As Boolean = False

        ' Only windows whose parent differs are moved. If none moved, the show and foreground
        ' steps below are skipped entirely.
        For Each NextHwnd As IntPtr In ParentableHwnds
          If WindowAPI.GetParent(NextHwnd) <> p_NewParentHwnd Then
            WindowAPI.ChangeParent(NextHwnd, p_NewParentHwnd)
            DidReparent = True
          End If
        Next NextHwnd

        If DidReparent Then
          ' Windows are shown again bottom-up, in reverse Z order, and each keeps its minimized
          ' or restored state. The topmost non-minimized window then goes to the foreground, and
          ' Excel's main window follows it last only when Excel is the new parent.
          For I As Integer = ParentableHwnds.Count - 1 To 0 Step -1
            Dim NextHwnd As IntPtr = ParentableHwnds(I)

            If WindowAPI.IsMinimized(NextHwnd) Then
              WindowAPI.ShowWindow(NextHwnd, WindowAPI.ShowWindowCommands.Minimize)
            Else
              WindowAPI.ShowWindow(NextHwnd, WindowAPI.ShowWindowCommands.Restore)
            End If
          Next I

          If WindowToRestore <> IntPtr.Zero Then
            WindowAPI.SetForegroundWindow(WindowToRestore, True)

            If p_NewParentHwnd = ExcelHwnd Then
              ' OK to restore the Excel main window as last foreground window
              WindowAPI.SetForegroundWindow(p_NewParentHwnd, False)
            End If
          End If
        End If
      End If
    End If
  End Sub

  ''' <summary>
  ''' Keeps only the given handles, in the order met when walking from GetTopWindow through
  ''' GetNextWindow, so the first entry is the highest one found. For example, if A lies above B,
  ''' then {B, A} becomes {A, B}. Handles not met on that walk are dropped.
  ''' </summary>
  Private Function GetZOrderedList(p_Hwnds As List(Of IntPtr)) As List(Of IntPtr)
    Dim ZOrderedList As List(Of IntPtr)

    ZOrderedList = New List(Of IntPtr)

    Dim Hwnd As IntPtr = WindowAPI.GetTopWindow(IntPtr.Zero)

    While Hwnd <> IntPtr.Zero
      If p_Hwnds.Contains(Hwnd) Then
        ZOrderedList.Add(Hwnd)
      End If

      Hwnd = WindowAPI.GetNextWindow(Hwnd)
    End While

    Return ZOrderedList
  End Function

  Public Sub CallAsynchronously(p_MacroName As String)
    ' Arguably this should be in a framework support class like XLApplication but it is
    ' used in places that are tied so closely to different add-in instances that it
    ' belongs here for now.

    Me.DebugLog.WriteText("Asynchronous call to " & p_MacroName)

    ' OnTime with Now queues the macro to run once Excel is free, instead of now. The name is
    ' qualified with the add-in workbook so it resolves there.
    m_ExcelApplication.OnTime(Now,
                              m_AddinWorkbook.Name & "!" & p_MacroName,
                              Missing.Value,
                              Missing.Value)
  End Sub

  Public Sub ConfigureExcel4UtilityMacroSheet(p_ParentWorkbook As Microsoft.Office.Interop.Excel.Workbook)
    Me.DebugLog.WriteText("ConfigureExcel4UtilityMacroSheet")
    ' Provides a semi-hidden location for storing macros that need to run in assorted situations
    ' The important thing here is to be able to run without activating any other Excel workbook
    ' (sheets) in a workbook that happens to be "in focus" when a macro is to be run.

    ' If the add-in does not already have a sheet (macro sheet) in the current workbook,
    ' find it

    Try
      ' A missing sheet makes Item throw, and that is read as "not found".
      m_Excel4UtilityMacroWorksheet =
        p_ParentWorkbook.Excel4IntlMacroSheets.Item(EXCEL4_UTILITY_MACRO_WORKSHEET_NAME)
    Catch
      m_Excel4UtilityMacroWorksheet = Nothing
    End Try

    ' Only a newly created sheet gets its formulas. A sheet found by name is used as it stands.
    ' The field keeps only the sheet from the latest call.
    If m_Excel4UtilityMacroWorksheet Is Nothing Then
      ' Not found - create the Excel 4 macro sheet
      m_Excel4UtilityMacroWorksheet =
        p_ParentWorkbook.Excel4IntlMacroSheets.Add()
      m_Excel4UtilityMacroWorksheet.Name = EXCEL4_UTILITY_MACRO_WORKSHEET_NAME

      With m_Excel4UtilityMacroWorksheet
        ' Store some formulas in it
        ' Note: These are formulas not just code. "=" means "code follows"
        CType(.Cells(1, 2), Microsoft.Office.Interop.Excel.Range).Value = "=RiskEvent_WorkbookSpecialBeforeSave()"
        CType(.Cells(2, 2), Microsoft.Office.Interop.Excel.Range).Value = "=RETURN()"
      End With
    End If
  End Sub

  Friend ReadOnly Property Excel4UtilityMacroWorksheet As Microsoft.Office.Interop.Excel.Worksheet
    Get
      Return m_Excel4UtilityMacroWorksheet
    End Get
  End Property

  Public Sub RegisterWorkbookToReceiveSpecialBeforeSaveEvents(ByVal p_Workbook As Microsoft.Office.Interop.Excel.Workbook)
    ' This method describes the process through which we ask Excel to call a macro at a certain time
    ' Everything needed should be in place now based on the ConfigureExcel4UtilityMacroSheet call earlier

    If m_Excel4UtilityMacroWorksheet Is Nothing Then
      ' ConfigureExcel4UtilityMacroSheet must have run before this.
      Throw New InvalidOperationException("This operation has not been configured for this add-in.")
    End If

    ' Setup is complete
    p_Workbook.OnSave = CType(m_Excel4UtilityMacroWorksheet.Cells(1, 2), Microsoft.Office.Interop.Excel.Range).Address(ReferenceStyle:=Microsoft.Office.Interop.Excel.XlReferenceStyle.xlA1, External:=True)
  End Sub

  ''' <summary>
  ''' Default property, so context(product) reads it. Products without a file name here throw.
  ''' Keep this list in step with ProductAddinLauncherPath.
  ''' </summary>
  Default Public ReadOnly Property ProductAddInLoaded(p_Product As Core.Product) As Boolean
    Get
      Dim XlamFileName As String

      Select Case p_Product
        Case Core.Product.Risk : XlamFileName = "Risk.xlam"
        Case Core.Product.PrecisionTree : XlamFileName = "Ptree.xlam"
        Case Core.Product.StatTools : XlamFileName = "StatTools.xlam"
        Case Core.Product.TopRank : XlamFileName = "TopRank.xlam"
        Case Core.Product.Evolver : XlamFileName = "Evolver.xlam"
        Case Core.Product.NeuralTools : XlamFileName = "NeuralTools.xlam"
        Case Else
          Throw New ArgumentOutOfRangeException("Product")
      End Select

      Return XLWorkbook.Exists(m_ExcelApplication, XlamFileName)
    End Get
  End Property

  Public ReadOnly Property ProductAddinAvailable(p_Product As Core.Product) As Boolean
    Get
      Return File.Exists(Me.ProductAddinLauncherPath(p_Product))
    End Get
  End Property

  ''' <summary>
  ''' The relative paths are joined under the base directory with a backslash. Products not listed
  ''' throw.
  ''' </summary>
  Public ReadOnly Property ProductAddinLauncherPath(p_Product As Core.Product) As String
    Get
      Dim Path As String

      Select Case p_Product
        Case Core.Product.Risk : Path = "System\Galvator.Risk.Launcher.exe"
        Case Core.Product.PrecisionTree : Path = "System\Galvator.PrecisionTree.Launcher.exe"
        Case Core.Product.StatTools : Path = "System\Galvator.StatTools.Launcher.exe"
        Case Core.Product.TopRank : Path = "System\Galvator.TopRank.Launcher.exe"
        Case Core.Product.Evolver : Path = "System\Galvator.Evolver.Launcher.exe"
        Case Core.Product.NeuralTools : Path = "System\Galvator.NeuralTools.Launcher.exe"
        Case Else
          Throw New ArgumentOutOfRangeException("Product")
      End Select

      Return GalvatorDirectory & "\" & Path
    End Get
  End Property

  ''' <summary>
  ''' Adds a line such as "  Excel: &lt;name&gt; - &lt;Version&gt; - &lt;Build&gt; 64-bit
  ''' (English)". The bitness is that of this process.
  ''' </summary>
  Protected Overrides Function SupportInformation() As String
    SupportInformation = MyBase.SupportInformation()

    ' Excel Information
    SupportInformation &= vbNewLine & "  Excel: " &
      XLApplication.VersionName(m_ExcelMajorVersion) & " - " &
      m_ExcelApplication.Version & " - " & m_ExcelApplication.Build & " " &
      If(Environment.Is64BitProcess, "64-bit", "32-bit")

    If CBool(m_ExcelApplication.International(Microsoft.Office.Interop.Excel.XlApplicationInternational.xlNonEnglishFunctions)) Then
      SupportInformation = String.Concat(
        SupportInformation, " (Non-English: Country Code = ",
        CStr(m_ExcelApplication.International(Microsoft.Office.Interop.Excel.XlApplicationInternational.xlCountryCode)), ")"
        )
    Else
      SupportInformation &= " (English)"
    End If

  End Function

  ''' <summary>
  ''' Tries until a licence attaches. Only RestartRequired from the dialog retries. Any other
  ''' answer ends with OperationCanceledException, and the loop runs for as long as the dialog
  ''' keeps returning RestartRequired.
  ''' </summary>
  Public Sub CheckOutLicense()
    ' NOTE: This only works with the AddinLicense class (no other product license types)
    Do
      Try
        ' Load and lock the license
        Dim SL As New AddinLicense(Me)
        Me.AttachLicense(SL)
        Exit Do
      Catch ex As PalLicenseCheckoutException
        Dim Response As Galvator.DT.Core.LicenseDialogReturnStatus
        Response = Galvator.DT.Licensing.LicenseDisplayDialogController.Display(Me, Me.ExcelHwnd, ex)

        Select Case Response
          Case Core.LicenseDialogReturnStatus.RestartRequired
            ' Do nothing here - let us loop round and give it another go
          Case Else
            Throw New OperationCanceledException
        End Select
      End Try
    Loop
  End Sub

  Public Function DisplayLicenseManager() As LicenseDialogReturnStatus
    Return Galvator.DT.Licensing.LicenseDisplayDialogController.Display(Me, Me.ExcelHwnd, Nothing)
  End Function

  ''' <summary>
  ''' No licence means False. Professional, Student and Textbook editions are decided by the
  ''' permission flags alone. For other editions only the two features listed are restricted, and
  ''' every other feature returns True.
  ''' </summary>
  Public Overrides Function PackFeatureIsLicensed(p_Feature As PackFeature) As Boolean
    If Me.License Is Nothing Then
      Return False
    End If

    Select Case Me.License.Edition
      Case ProductEdition.Professional, _
           ProductEdition.Student, _
           ProductEdition.Textbook

        Return PackFeatureUtil.FeatureIsAllowedByPermissionFlags(Me.License.ProductPermissions, p_Feature)
    End Select

    Select Case p_Feature
      Case PackFeature.ShowSuitePrefixInTitleBar
        Return Me.License.ProductIsSuite

      Case Core.PackFeature.ShowPackSuffixInTitleBarForCoreFloatingPLEorPackFloatingLicense
        If Me.License.Edition = ProductEdition.Floating Then
          ' For Floating licenses, the suffix is shown when the permissions allow it or the product is a suite
          If PackFeatureUtil.FeatureIsAllowedByPermissionFlags(Me.License.ProductPermissions, p_Feature) Then
            Return True
          ElseIf Me.License.ProductIsSuite Then
            Return True
          Else
            Return False
          End If
        Else
          Return False
        End If

    End Select
    Return True

  End Function

  Public Property UseTestHelp As Boolean
    Get
      ' A missing value reads as False.
      Return RegistryUtil.ReadValue(RootRegistryKey(RegistryBranch.CurrentUser), "Use Test Help",
                                    False)
    End Get
    Set(p_Value As Boolean)
      RegistryUtil.WriteValue(RootRegistryKey(RegistryBranch.CurrentUser), "Use Test Help",
                              p_Value)
    End Set
  End Property

  Public Property UseTelemetrySandbox As Boolean
    Get
      ' If the user is logged in under the company domain, then act
      ' as if we should always use the Sandbox
      If Me.IsUnderGalvatorDomain Then
        Return True
      Else
        Return RegistryUtil.ReadValue(RootRegistryKey(RegistryBranch.CurrentUser),
                                      "Use Telemetry Sandbox", False)
      End If

    End Get
    Set(p_Value As Boolean)
      RegistryUtil.WriteValue(RootRegistryKey(RegistryBranch.CurrentUser),
                              "Use Telemetry Sandbox", p_Value)
    End Set
  End Property

  Public ReadOnly Property IsUnderGalvatorDomain As Boolean
    ' This property returns TRUE under the real company domain
    ' OR just under a special login whereby the user domain name is the company name
    Get
      Dim FlagResult As Boolean = False

      Try
        ' Section for real domain logins
        ' Get the IP global properties
        Dim GlobalProperties As IPGlobalProperties = IPGlobalProperties.GetIPGlobalProperties()
        ' Compare if the machine's domain is equal to the company domain
        FlagResult = GlobalProperties.DomainName.ToUpper().CompareTo("GALVATOR.EXAMPLE") = 0
      Catch ex As Exception
      End Try
      If Not FlagResult Then
        Try
          ' Section for fake domain logins
          ' Compare if the user's domain is equal to the company name
          FlagResult = Environment.UserDomainName.ToUpper().CompareTo("GALVATOR") = 0
        Catch
          FlagResult = False
        End Try
      End If
      Return FlagResult
    End Get
  End Property

  Public Property DisplayLicenseManagerFromCPP As Boolean
    Get
      Return RegistryUtil.ReadValue(RootRegistryKey(RegistryBranch.CurrentUser), "Display License Manager from CPP", False)
    End Get
    Set(p_Value As Boolean)
      RegistryUtil.WriteValue(RootRegistryKey(RegistryBranch.CurrentUser), "Display License Manager from CPP", p_Value)
    End Set
  End Property

  Private m_DisposedValue As Boolean

End Class
