' Extends the core product context with Windows Forms behaviour: message boxes, queries, progress
' and loading windows, modal and modeless form display, registry-backed settings and app-wide
' enabling of windows. Each display routine picks an owner window in the same order: an explicit
' form, then the host handle from AppHwnd when it is non-zero, then no owner. App-level routines
' first consult DisplayAlerts and either show nothing, return a preset answer or carry on to the
' dialog. The feature-code field is shared by all instances and is read from the registry once,
' when the type is first used.
Option Explicit On
Option Strict On
Option Infer Off

Imports System.Windows.Forms
Imports DevExpress.Skins
Imports DevExpress.UserSkins
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Views.Grid

Imports Galvator.DT.Core
Imports Galvator.DT.Skins

Public Class WinFormsProductContext
    Inherits ProductContext

    ''' <summary>
    ''' Starts fully enabled; only the AppEnabledState setter changes it, after it has enabled or
    ''' disabled the open forms.
    ''' </summary>
    Private m_AppEnabledState As AppEnabledState = AppEnabledState.FullyEnabled
    ''' <summary>
    ''' Read once from the local-machine registry, defaulting to 0 when the value is absent; later
    ''' changes go through the DTSFeatureCodes setter, which updates this field and the registry
    ''' together.
    ''' </summary>
    Private Shared s_FeatureCodes As Integer = RegistryUtil.ReadValue(RegistryUtil.GalvatorRootKey(RegistryBranch.LocalMachine), "Feature Codes", 0)

    Public Sub New(p_Product As Product, p_Version As ProductVersion, p_DebugLog As DebugLog, p_ProgramDirectory As String)
        MyBase.New(p_Product, p_Version, p_DebugLog, p_ProgramDirectory)
        ' Runs after the base constructor, so Language already holds the value the base class
        ' settled on before the DevExpress language preference is applied.
        WinFormUtil.ApplyDXLanguagePreference(Me.Language)
    End Sub

    Protected Sub New(
        p_Language As Language,
        Optional p_Version As ProductVersion = Nothing,
        Optional p_DebugLog As DebugLog = Nothing,
        Optional p_RegistrySubKeyPath As String = Nothing,
        Optional p_ProgramDirectory As String = Nothing)

        MyBase.New(p_Language, p_Version, p_DebugLog, p_RegistrySubKeyPath, p_ProgramDirectory)
        ' Same language step as the public constructor, for subclasses that start from a language
        ' rather than a product.
        WinFormUtil.ApplyDXLanguagePreference(Me.Language)
    End Sub

    Public Overrides Sub PerformStandardProductChecksAndStartupTasks()
        ' Base checks run first; the visual-styles call below only adds to them.
        MyBase.PerformStandardProductChecksAndStartupTasks()

        Me.DebugLog.WriteText("PerformStandardProductChecksAndStartupTasks", False)
        ' Windows Forms requires EnableVisualStyles before any window is created, so this must run
        ' before the first form is shown.
        Windows.Forms.Application.EnableVisualStyles()
    End Sub

    Public ReadOnly Property Copyright As String
        Get
            ' The year comes from the clock on each read, so the text follows the current year
            ' rather than a fixed one.
            Return "Copyright © " & DateTime.Now.Year & " Cydavio LLC"
        End Get
    End Property

#Region "Host Window Handle"

    'By default there is no host operating environment handle (IntPtr.Zero)
    Protected Overridable ReadOnly Property AppHwnd As IntPtr
        Get
            ' Every app-level display and form routine compares this with IntPtr.Zero to decide
            ' whether to parent windows to a host; subclasses return a real handle to get that
            ' parenting.
            Return IntPtr.Zero
        End Get
    End Property

#End Region

#Region "WinForms-specific methods for displaying messages to users"

    Public Overridable Sub DisplayFormMessage(p_OwnerForm As Form, p_Text As String, Optional p_WindowTitle As String = Nothing)
        ' A Nothing title falls back to the product name; an empty string is kept as given.
        If p_WindowTitle Is Nothing Then p_WindowTitle = ProductInfo.ProductName(Product)
        XtraMessageBox.Show(New HwndWrapper(p_OwnerForm), p_Text, p_WindowTitle, MessageBoxButtons.OK)
    End Sub

    Public Overridable Sub DisplayFormError(p_OwnerForm As Form, p_Error As String, Optional p_ContextControl As Control = Nothing, Optional p_WindowTitle As String = Nothing, Optional p_DXGridColumnFieldName As String = Nothing, Optional p_DXGridRowHandle As Integer = -1)
        If p_WindowTitle Is Nothing Then p_WindowTitle = ProductInfo.ProductName(Product)
        ' Focus is moved before the box appears, so after the user closes it the offending control
        ' is visible and active, including when it sits on an unselected DevExpress tab page.
        If p_ContextControl IsNot Nothing Then
            WinFormUtil.SelectParentDXTabPage(p_ContextControl)
            p_ContextControl.Focus()
            If p_DXGridColumnFieldName IsNot Nothing Then
                ' A field name needs a row handle; -1 is the default and is taken to mean none was
                ' given, so that combination throws before any cell is touched.
                If p_DXGridRowHandle = -1 Then Throw New PalException("DisplayFormError: p_DXGridColumnName passed without p_DXGridColumHandle")
                ' The context control must be a GridControl whose focused view is a GridView;
                ' otherwise CType throws InvalidCastException.
                DXGridUtil.SetFocusOnCell(CType(CType(p_ContextControl, GridControl).FocusedView, GridView), p_DXGridColumnFieldName, p_DXGridRowHandle, True)
            End If
        End If
        ' Unlike the other form routines, this one accepts a Nothing owner and then shows the box
        ' with no owner.
        XtraMessageBox.Show(If(p_OwnerForm Is Nothing, Nothing, New HwndWrapper(p_OwnerForm)), p_Error, p_WindowTitle, MessageBoxButtons.OK)
    End Sub

    Public Overridable Function DisplayFormOKCancelQuery(p_OwnerForm As Form, p_Message As String, Optional p_ContextControl As Control = Nothing, Optional p_WindowTitle As String = Nothing) As Boolean
        If p_WindowTitle Is Nothing Then p_WindowTitle = ProductInfo.ProductName(Product)
        If p_ContextControl IsNot Nothing Then p_ContextControl.Focus()
        ' True only for OK; closing the box any other way yields False.
        Return XtraMessageBox.Show(New HwndWrapper(p_OwnerForm), p_Message, p_WindowTitle, MessageBoxButtons.OKCancel) = DialogResult.OK
    End Function

    Public Overridable Function DisplayFormYesNoQuery(p_OwnerForm As Form, p_Message As String, Optional p_ContextControl As Control = Nothing, Optional p_WindowTitle As String = Nothing) As Boolean
        If p_WindowTitle Is Nothing Then p_WindowTitle = ProductInfo.ProductName(Product)
        If p_ContextControl IsNot Nothing Then p_ContextControl.Focus()
        Return XtraMessageBox.Show(New HwndWrapper(p_OwnerForm), p_Message, p_WindowTitle, MessageBoxButtons.YesNo) = DialogResult.Yes
    End Function

    Public Overridable Function DisplayFormInputBox(p_OwnerForm As Form, p_Prompt As String, p_DefaultResultText As String, Optional p_WindowTitle As String = Nothing) As String
        ' The Using block disposes the input form once DisplayDialog returns; the title is passed
        ' through unchanged, so Nothing is not replaced by the product name here.
        Using form As New ProgramInputBox(Me)
            Return form.DisplayDialog(New HwndWrapper(p_OwnerForm), p_WindowTitle, p_Prompt, p_DefaultResultText, Language)
        End Using
    End Function

    Public Overridable Sub DisplayAppMessage(p_Text As String, Optional p_IgnoreDisplayAlertsOff As Boolean = False, Optional p_WindowTitle As String = Nothing)
        ' The condition equals DisplayAlerts Or p_IgnoreDisplayAlertsOff: with alerts off and no
        ' override nothing is shown or logged, and with either flag True the message goes out.
        If Not (Not DisplayAlerts And Not p_IgnoreDisplayAlertsOff) Then

            'Is their a current modal dialog that we know about? Then we can display our message using it.
            Dim dialog As Form = Nothing
            ' The first visible modal form found becomes the owner, so the message stacks above an
            ' open dialog instead of behind it.
            For Each f As Form In Application.OpenForms
                If f.Modal And f.Visible Then dialog = f : Exit For
            Next

            If dialog IsNot Nothing Then
                ' The title is left as given, because DisplayFormMessage supplies the product name
                ' itself.
                DisplayFormMessage(dialog, p_Text, p_WindowTitle)
            Else
                If p_WindowTitle Is Nothing Then p_WindowTitle = ProductInfo.ProductName(Product)
                If AppHwnd <> IntPtr.Zero Then
                    XtraMessageBox.Show(New HwndWrapper(AppHwnd), p_Text, p_WindowTitle)
                Else
                    XtraMessageBox.Show(p_Text, p_WindowTitle)
                End If
            End If

            'Optionally log the event to the debug log, if necessary
            DebugLog?.WriteFramedText(p_Text)
        End If
    End Sub

    Public Overridable Function DisplayAppOKCancelQuery(p_Message As String, Optional p_DisplayAlertsOffBehavior As DisplayAlertsOffQueryAction = DisplayAlertsOffQueryAction.StillDisplayQuery, Optional p_WindowTitle As String = Nothing) As Boolean
        ' When alerts are off, StillDisplayQuery falls through to the dialog and the other choices
        ' return at once without showing anything.
        If Not DisplayAlerts Then
            Select Case p_DisplayAlertsOffBehavior
                'Continue on
                Case DisplayAlertsOffQueryAction.StillDisplayQuery
                Case DisplayAlertsOffQueryAction.ReturnTrue : Return True
                Case DisplayAlertsOffQueryAction.ReturnFalse : Return False
                ' A Boolean cannot express cancel, so ReturnCancel yields False just as
                ' ReturnFalse does.
                Case DisplayAlertsOffQueryAction.ReturnCancel : Return False
            End Select
        End If
        If p_WindowTitle Is Nothing Then p_WindowTitle = ProductInfo.ProductName(Product)
        If AppHwnd <> IntPtr.Zero Then
            Return XtraMessageBox.Show(New HwndWrapper(AppHwnd), p_Message, p_WindowTitle, MessageBoxButtons.OKCancel) = DialogResult.OK
        Else
            Return XtraMessageBox.Show(p_Message, p_WindowTitle, MessageBoxButtons.OKCancel) = DialogResult.OK
        End If
    End Function

    Public Overridable Function DisplayAppYesNoQuery(p_Message As String, Optional p_DisplayAlertsOffBehavior As DisplayAlertsOffQueryAction = DisplayAlertsOffQueryAction.StillDisplayQuery, Optional p_WindowTitle As String = Nothing) As Boolean
        If Not DisplayAlerts Then
            Select Case p_DisplayAlertsOffBehavior
                'Continue on
                Case DisplayAlertsOffQueryAction.StillDisplayQuery
                Case DisplayAlertsOffQueryAction.ReturnTrue : Return True
                Case DisplayAlertsOffQueryAction.ReturnFalse : Return False
                ' Same mapping as the OK/Cancel query: ReturnCancel and ReturnFalse both give
                ' False.
                Case DisplayAlertsOffQueryAction.ReturnCancel : Return False
            End Select
        End If
        If p_WindowTitle Is Nothing Then p_WindowTitle = ProductInfo.ProductName(Product)
        If AppHwnd <> IntPtr.Zero Then
            Return XtraMessageBox.Show(New HwndWrapper(AppHwnd), p_Message, p_WindowTitle, MessageBoxButtons.YesNo) = DialogResult.Yes
        Else
            Return XtraMessageBox.Show(p_Message, p_WindowTitle, MessageBoxButtons.YesNo) = DialogResult.Yes
        End If
    End Function

    Public Overridable Function DisplayAppYesNoCancelQuery(p_Message As String, Optional p_DisplayAlertsOffBehavior As DisplayAlertsOffQueryAction = DisplayAlertsOffQueryAction.StillDisplayQuery, Optional p_WindowTitle As String = Nothing) As DialogResult
        If Not DisplayAlerts Then
            Select Case p_DisplayAlertsOffBehavior
                'Continue on
                Case DisplayAlertsOffQueryAction.StillDisplayQuery
                ' Here the three preset choices map to Yes, No and Cancel, so callers can tell a
                ' suppressed cancel from a suppressed no.
                Case DisplayAlertsOffQueryAction.ReturnTrue : Return DialogResult.Yes
                Case DisplayAlertsOffQueryAction.ReturnFalse : Return DialogResult.No
                Case DisplayAlertsOffQueryAction.ReturnCancel : Return DialogResult.Cancel
            End Select
        End If
        If p_WindowTitle Is Nothing Then p_WindowTitle = ProductInfo.ProductName(Product)
        If AppHwnd <> IntPtr.Zero Then
            Return XtraMessageBox.Show(New HwndWrapper(AppHwnd), p_Message, p_WindowTitle, MessageBoxButtons.YesNoCancel)
        Else
            Return XtraMessageBox.Show(p_Message, p_WindowTitle, MessageBoxButtons.YesNoCancel)
        End If
    End Function

    Public Overridable Sub DisplayAppException(p_Exception As Exception, Optional p_DescriptionOfHighLevelFailure As String = Nothing, Optional p_IgnoreDisplayAlertsOff As Boolean = False)
        ' Same alert rule as DisplayAppMessage; the nested DisplayAppMessage calls below pass no
        ' override flag, so they show only when DisplayAlerts is True.
        If Not (Not DisplayAlerts And Not p_IgnoreDisplayAlertsOff) Then
            ' Cancellations return before any message or telemetry, so user aborts are neither
            ' shown nor recorded.
            If TypeOf p_Exception Is OperationCanceledException Then Exit Sub
            If String.IsNullOrWhiteSpace(p_DescriptionOfHighLevelFailure) Then
                ' With no description, a PalDisplayableException that has an inner exception keeps
                ' its own message as the headline and joins the inner chain as detail in the
                ' resource template.
                If TypeOf p_Exception Is PalDisplayableException AndAlso p_Exception.InnerException IsNot Nothing Then
                    'Display error and inner exception
                    Dim l_Error As String = p_Exception.Message
                    Dim l_InnerException As String = GetConcatenatedMessageFromException(p_Exception.InnerException)
                    DisplayAppMessage(ResourceString(
                        LocalizedStringCategory.Legacy,
                        "DT_WinFormsProductContext_Message_AppMessage",
                        l_Error,
                        l_InnerException))
                Else
                    'Display just exception messages
                    Dim l_ConcatenatedMessage As String = GetConcatenatedMessageFromException(p_Exception)
                    DisplayAppMessage(l_ConcatenatedMessage)
                End If
            Else
                'Display high level description of problem plus message(s) from exception.
                Dim l_ConcatenatedMessage As String = GetConcatenatedMessageFromException(p_Exception)
                ' A caller-given description becomes the headline and the whole exception chain,
                ' outer message included, becomes the detail.
                DisplayAppMessage(ResourceString(LocalizedStringCategory.Legacy, "DT_WinFormsProductContext_Message_AppMessage", p_DescriptionOfHighLevelFailure, l_ConcatenatedMessage))
            End If

            'Optionally log the event to telemetry, if necessary
            Telemetry?.RecordException(p_Exception)
        End If
    End Sub

    Private Shared Function GetConcatenatedMessageFromException(p_Exception As Exception, Optional p_IncludeInnerExceptions As Boolean = True) As String
        ' Nothing messages become empty strings, so the Contains and concatenation steps never see
        ' Nothing.
        Dim l_ConcatenatedMessage As String = If(p_Exception.Message, "")

        Dim l_InnerException As Exception = p_Exception.InnerException
        While p_IncludeInnerExceptions AndAlso l_InnerException IsNot Nothing
            Dim l_InnerExceptionMessage As String = If(l_InnerException.Message, "")
            ' Empty messages and any message already contained in the text are skipped; for
            ' example, an outer "Load failed: disk full" with inner "disk full" yields just the
            ' outer line.
            If Not String.IsNullOrEmpty(l_InnerExceptionMessage) AndAlso Not l_ConcatenatedMessage.Contains(l_InnerExceptionMessage) Then
                l_ConcatenatedMessage += Environment.NewLine & l_InnerExceptionMessage
            End If

            ' Walks to the deepest inner exception; with p_IncludeInnerExceptions False the loop
            ' never runs and only the outer message is returned.
            l_InnerException = l_InnerException.InnerException
        End While

        Return l_ConcatenatedMessage
    End Function

#End Region

#Region "WinForms-specific methods for displaying non-modal form messages"

    Public Overridable Function ShowSimpleProgressWindow(p_InitialProgressText As String, Optional p_WindowCaption As String = Nothing, Optional p_ParentForm As Form = Nothing, Optional p_Position As FormPosition = Nothing, Optional p_Cancelable As Boolean = False) As ISimpleProgressWindow
        Dim l_Form As New SimpleProgressWindow(Me, p_Cancelable)
        Dim l_Window As ISimpleProgressWindow = l_Form
        l_Window.ProgressText = p_InitialProgressText
        If p_WindowCaption IsNot Nothing Then l_Window.WindowCaption = p_WindowCaption
        ' With no position but a parent, a FormPosition is built from the parent's handle; with
        ' neither, the form keeps its own placement.
        If p_Position Is Nothing And p_ParentForm IsNot Nothing Then p_Position = New FormPosition(p_ParentForm.Handle, 1.0R)
        ' The window is shown before it is returned, so the caller updates a window already on
        ' screen through the interface.
        DisplayModelessWindow(l_Form, p_ParentForm, p_Position)
        Return l_Window
    End Function

    Public Overridable Function ShowSimpleLoadingWindow(p_InitialLoadingTitle As String, p_InitialLoadingDescription As String, Optional p_WindowCaption As String = Nothing, Optional p_ParentForm As Form = Nothing, Optional p_Position As FormPosition = Nothing, Optional p_Cancelable As Boolean = False) As ISimpleLoadingWindow
        Dim l_Form As New SimpleLoadingWindow(Me, p_Cancelable)
        Dim l_Window As ISimpleLoadingWindow = l_Form
        l_Window.LoadingTitle = p_InitialLoadingTitle
        l_Window.LoadingDescription = p_InitialLoadingDescription
        If p_WindowCaption IsNot Nothing Then l_Window.WindowCaption = p_WindowCaption
        If p_Position Is Nothing AndAlso p_ParentForm IsNot Nothing Then p_Position = New FormPosition(p_ParentForm.Handle, 1.0R)
        DisplayModelessWindow(l_Form, p_ParentForm, p_Position)
        Return l_Window
    End Function

#End Region

#Region "WinForms-specific methods for displaying forms"

    ''' <summary>
    ''' Blocks until the dialog closes and returns the form's DialogResult, not the value ShowDialog
    ''' returns.
    ''' </summary>
    Public Overridable Function DisplayModalDialog(p_Form As Form, Optional p_ParentForm As Form = Nothing, Optional p_Position As FormPosition = Nothing) As DialogResult
        If p_Position IsNot Nothing Then
            p_Position.ApplyToForm(p_Form)
        Else
            ' Without an explicit position the dialog centres on whichever owner is chosen below.
            p_Form.StartPosition = FormStartPosition.CenterParent
        End If
        If p_ParentForm IsNot Nothing Then
            p_Form.ShowDialog(New HwndWrapper(p_ParentForm))
        ElseIf AppHwnd <> IntPtr.Zero Then
            p_Form.ShowDialog(New HwndWrapper(AppHwnd))
        Else
            p_Form.ShowDialog()
        End If
        Return p_Form.DialogResult
    End Function

    Public Overridable Sub DisplayModelessWindow(p_Form As Form, Optional p_ParentForm As Form = Nothing, Optional p_Position As FormPosition = Nothing)
        ' Unlike the modal path, no centring default is applied when the position is Nothing.
        If p_Position IsNot Nothing Then p_Position.ApplyToForm(p_Form)
        If p_ParentForm IsNot Nothing Then
            p_Form.Show(New HwndWrapper(p_ParentForm))
        ElseIf AppHwnd <> IntPtr.Zero Then
            p_Form.Show(New HwndWrapper(AppHwnd))
        Else
            p_Form.Show()
        End If
    End Sub

#End Region

#Region "WinForms-specific state management functions"

    Public ReadOnly Property DisplayingModalForm As Boolean
        Get
            For Each f As Form In Application.OpenForms
                ' Same visible-and-modal test DisplayAppMessage uses to find an owner; True as
                ' soon as one form matches.
                If f.Visible And f.Modal Then Return True
            Next
            Return False
        End Get
    End Property

    'This is copied from ModelingProductContext as a temporary way to expose the 
    'feature code registry key.  We don't want to allow setting it in released products.

    Public Shared Property DTSFeatureCodes As Integer
        Get
            ' Outside development mode this reports 0 whatever is stored, so every feature check
            ' with a non-zero code fails.
            If ProductContext.InDevelopmentModeStatic Then Return s_FeatureCodes Else Return 0
        End Get
        Set(value As Integer)
            If Not ProductContext.InDevelopmentModeStatic Then Throw New InvalidOperationException("You are not in the development mode.")
            s_FeatureCodes = value
            ' Written to the local-machine registry as well as the shared field, so the value also
            ' applies on later runs.
            RegistryUtil.WriteValue(RegistryUtil.GalvatorRootKey(RegistryBranch.LocalMachine), "Feature Codes", s_FeatureCodes)
        End Set
    End Property

    Public Shared Function DTSFeatureCodeIsSelected(p_FeatureCode As DTSFeatureCodes) As Boolean
        ' True only when every bit of the code is set; for example, with stored value 5 (binary
        ' 101), code 4 gives 5 And 4 = 4 and is selected, while code 2 gives 0 and is not. A code
        ' of 0 is always selected.
        Return (DTSFeatureCodes And p_FeatureCode) = p_FeatureCode
    End Function

#End Region

#Region "WinForms-specific public settings (stored in registry)"

    Public Property UseTestNews As Boolean
        Get
            ' Read from the registry on every access, defaulting to False, so a change made by
            ' another process is seen at once.
            Return RegistryUtil.ReadValue(RootRegistryKey(RegistryBranch.LocalMachine), "Use Test News", False)
        End Get
        Set(value As Boolean)
            RegistryUtil.WriteValue(RootRegistryKey(RegistryBranch.LocalMachine), "Use Test News", value)
        End Set
    End Property

    Public ReadOnly Property NewsOnlinePath As String
        Get
            ' Rebuilt on every read, so flipping UseTestNews switches the address immediately.
            Return WebUtil.GetHTTP(GalvatorHTTP.News, Language, UseTestNews)
        End Get
    End Property

#End Region


#Region "WinForms-specific public factory methods for complex forms"

    Public Overridable Function CreateTableEditor(p_FieldInfoCollection As PalFieldInfoCollection, p_Data As List(Of Double()), p_FixedNumberOfRows As Boolean, Optional p_WindowCaption As String = Nothing, Optional p_ParentForm As Form = Nothing, Optional p_Position As FormPosition = Nothing) As IEditTableDialog
        ' The dialog is only built here; showing it is left to the caller through the returned
        ' interface.
        If p_Position Is Nothing And p_ParentForm IsNot Nothing Then p_Position = New FormPosition(p_ParentForm.Handle, 1.0R)
        Dim l_EditTableDialog As New EditTableDialog(Me, p_FieldInfoCollection, p_Data, p_FixedNumberOfRows, p_ParentForm, p_Position)
        If p_WindowCaption IsNot Nothing Then l_EditTableDialog.Text = p_WindowCaption
        Return l_EditTableDialog
    End Function

    Public Overridable Function CreateDialogForReorderingItems(p_ItemsToOrder As List(Of String), Optional p_WindowCaption As String = Nothing, Optional p_ParentForm As Form = Nothing, Optional p_Position As FormPosition = Nothing) As IReorderItemsDialog
        If p_Position Is Nothing And p_ParentForm IsNot Nothing Then p_Position = New FormPosition(p_ParentForm.Handle, 1.0R)
        ' Same parent-derived default position as the table editor; the dialog is returned
        ' unshown.
        Dim l_ReorderItemsDialog As New ReorderItemsDialog(Me, p_ItemsToOrder, p_ParentForm, p_Position)
        If p_WindowCaption IsNot Nothing Then l_ReorderItemsDialog.Text = p_WindowCaption
        Return l_ReorderItemsDialog
    End Function

#End Region

#Region "WinForms-specific app state"

    Public Overridable Property AppEnabledState As AppEnabledState
        Get
            Return m_AppEnabledState
        End Get
        Set(value As AppEnabledState)
            'Disabling / enabling of the app should stop any clicks that the user has queued in the app from having effect
            WindowsMessageUtil.FlushMouseMessages(IntPtr.Zero)

            'Disable / enable windows owned by the application so they can't be moved or clicked on.
            Dim l_EnableOwnedWindows As Boolean = value = Global.Galvator.DT.CoreUI.AppEnabledState.FullyEnabled OrElse value = Global.Galvator.DT.CoreUI.AppEnabledState.HostAppDisabledChildWindowsEnabled
            For Each f As Form In Application.OpenForms
                ' Progress windows are skipped, so they keep whatever enabled state they already
                ' had while the rest of the app is switched.
                If Not TypeOf f Is ISimpleProgressWindow Then
                    WindowAPI.Enable(f.Handle, l_EnableOwnedWindows)
                End If
            Next

            'Assume ok
            m_AppEnabledState = value
        End Set
    End Property

#End Region

End Class
