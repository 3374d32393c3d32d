Imports Galvator.DT.Core

''' <summary>
''' When cancelable, the rest of the app stays disabled while this window is loaded, and the earlier
''' state comes back on close. A non-cancelable window never changes app state.
''' </summary>
Public Class SimpleProgressWindow
    Inherits GalvatorForm
    Implements ISimpleProgressWindow

    Private m_Cancelable As Boolean
    Private m_CancelFlag As Boolean = False
    Private m_NeedToEnableInterfaceOnClose As Boolean = False
    Private m_OriginalAppEnabledState As AppEnabledState
    Private m_MaxCount As Integer
    Private m_CurrentCount As Integer
    Private m_LastPosition As Integer

    ''' <summary>
    ''' Starts at 0 of 100. The cancel button is shown only when cancelable.
    ''' </summary>
    Public Sub New(p_Context As WinFormsProductContext, p_Cancelable As Boolean)
        MyBase.New(p_Context)
        InitializeComponent()
        m_Cancelable = p_Cancelable
        m_MaxCount = 100
        m_CurrentCount = 0
        Me.Text = ""
        DXButtonCancel.Visible = m_Cancelable
        If (m_Cancelable) Then DXButtonCancel.Text = p_Context.CommonString(CommonString.C_total_COMMON_CANCEL_BUTTON_ABBREV)
    End Sub

    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)
        If (m_Cancelable) Then
            'ensure we cannot click any buttons on other open windows
            m_OriginalAppEnabledState = Context.AppEnabledState
            ' If the app was already fully disabled there is nothing to restore, so the restore
            ' flag stays False.
            If (m_OriginalAppEnabledState <> AppEnabledState.FullyDisabled) Then
                m_NeedToEnableInterfaceOnClose = True
                Context.AppEnabledState = AppEnabledState.FullyDisabled
                ' Disabling the app also covers this window, so its handle is enabled again to
                ' keep the cancel button usable.
                WindowAPI.Enable(Handle)
            End If
        End If
    End Sub

    Private Sub SimpleProgressWindow_Closing(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        'ensure if we have a parent DevEx will try to write its state to the window and will fail as has been disposed
        WindowAPI.ChangeParent(Handle, IntPtr.Zero)
    End Sub

    Protected Overrides Sub OnClosed(e As EventArgs)
        MyBase.OnClosed(e)
        ' Clearing the flag means only one of OnClosed and CloseWindow restores the state.
        If (m_NeedToEnableInterfaceOnClose) Then
            Context.AppEnabledState = m_OriginalAppEnabledState
            m_NeedToEnableInterfaceOnClose = False
        End If
    End Sub

    Public Property WindowCaption As String Implements ISimpleProgressWindow.WindowCaption
        Get
            Return Text
        End Get
        Set(value As String)
            Text = value
        End Set
    End Property

    Public Property ProgressText As String Implements ISimpleProgressWindow.ProgressText
        Get
            Return DXLabelProgressText.Text
        End Get
        Set(value As String)
            If (DXLabelProgressText.InvokeRequired) Then
                DXLabelProgressText.Invoke(New MethodInvoker(Sub() ProgressText = value))
            Else
                DXLabelProgressText.Text = value
                Me.Refresh()
            End If
        End Set
    End Property

    Public Property PercentDone As Integer Implements ISimpleProgressWindow.PercentDone
        Get
            Return DXProgressMain.Position
        End Get
        Set(value As Integer)
            ' The value is clamped to 0..100. MaxCount is reset to 100 so that a later
            ' CurrentCount is read as a percentage again.
            If (value < 0) Then value = 0
            If (value > 100) Then value = 100
            m_CurrentCount = value
            m_MaxCount = 100
            SetPosition(value)
        End Set
    End Property

    Public Property MaxCount As Integer Implements ISimpleProgressWindow.MaxCount
        Get
            Return m_MaxCount
        End Get
        Set(value As Integer)
            ' A floor of 1 keeps the division in CurrentCount from dividing by zero.
            If (value < 1) Then value = 1
            m_MaxCount = value
        End Set
    End Property

    Public Property CurrentCount As Integer Implements ISimpleProgressWindow.CurrentCount
        Get
            Return m_CurrentCount
        End Get
        Set(value As Integer)
            m_CurrentCount = value
            ' Example: MaxCount 40 and CurrentCount 10 give 100*10/40 = 25. A CurrentCount of 1
            ' with MaxCount 3 gives 33.33, which CInt rounds to 33.
            If (m_MaxCount >= 0) Then SetPosition(CInt((100 * m_CurrentCount) / m_MaxCount))
        End Set
    End Property

    Private Sub SetPosition(p_NewPosition As Integer)
        ' Unchanged positions are skipped, so repeated updates do not force a redraw each time.
        If (p_NewPosition <> m_LastPosition) Then
            m_LastPosition = p_NewPosition
            UpdateProgressPosition(p_NewPosition)
        End If
    End Sub

    Private Sub UpdateProgressPosition(p_NewPosition As Integer)
        If (DXProgressMain.InvokeRequired) Then
            'needs invoking though owner may not be correct if we are the owner, but there is no way to know the owner when directly created
            DXProgressMain.Invoke(New MethodInvoker(Sub() UpdateProgressPosition(p_NewPosition)))
        Else
            ' m_LastPosition is used rather than the argument, so a marshalled call writes the
            ' newest position.
            DXProgressMain.Position = m_LastPosition
            Me.Refresh()
        End If
    End Sub

    Private Sub RefreshWindow() Implements ISimpleProgressWindow.Refresh
        If (InvokeRequired) Then
            'needs invoking though owner may not be correct if we are the owner, but there is no way to know the owner when directly created
            Invoke(New MethodInvoker(AddressOf RefreshWindow))
        Else
            Refresh()
        End If
    End Sub

    Public Sub ChangeParentWindow(p_NewParentHwnd As IntPtr) Implements ISimpleProgressWindow.ChangeParentWindow
        'ensure cannot click a button on the parent if current owner is full disabled and is about to lose its modality
        Dim t_OrginalState As AppEnabledState = Context.AppEnabledState
        ' The app is fully enabled before reparenting, then its earlier state is put back and this
        ' window is enabled again. DoEvents lets each step's messages be handled before the next
        ' one.
        If t_OrginalState <> AppEnabledState.FullyEnabled Then
            'we want to change ownership state if partially disabled
            Context.AppEnabledState = AppEnabledState.FullyEnabled
        End If
        WindowAPI.ChangeParent(Handle, p_NewParentHwnd)
        Application.DoEvents()
        'we now need to set the parents new owner state
        Context.AppEnabledState = t_OrginalState
        WindowAPI.Enable(Handle)
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Only cancelable windows touch the app state. Disabling re-enables this window so Cancel
    ''' still works.
    ''' </summary>
    Public Sub AllowWindowingOperations(p_Enable As Boolean) Implements ISimpleProgressWindow.AllowWindowingOperations
        If (m_Cancelable) Then
            If (p_Enable) Then
                If (Context.AppEnabledState <> AppEnabledState.FullyEnabled) Then
                    Context.AppEnabledState = AppEnabledState.FullyEnabled
                End If
            Else
                If (Context.AppEnabledState = AppEnabledState.FullyEnabled) Then
                    Context.AppEnabledState = AppEnabledState.FullyDisabled
                    WindowAPI.Enable(Handle)
                End If
            End If
        End If
    End Sub

    Private Sub CloseWindow() Implements ISimpleProgressWindow.Close
        ' A Static local in an instance method is per instance, so the close steps run at most
        ' once per window. Exceptions from them are swallowed.
        Static m_Closing As Boolean = False
        If (Not m_Closing) Then
            m_Closing = True
            Try
                ' Pending mouse messages are dropped before the app is re-enabled, so clicks
                ' queued meanwhile do not reach other windows.
                WindowsMessageUtil.FlushMouseMessages(IntPtr.Zero)
                If (m_NeedToEnableInterfaceOnClose) Then
                    Context.AppEnabledState = m_OriginalAppEnabledState
                    m_NeedToEnableInterfaceOnClose = False
                End If
                WindowAPI.ChangeParent(Me.Handle, IntPtr.Zero)
                Me.Close()
            Catch ex As Exception
            End Try
        End If
    End Sub

    Private Sub DXButtonCancel_Click(sender As Object, e As EventArgs) Handles DXButtonCancel.Click
        ' The flag is never reset, so once cancelled, Canceled stays True.
        m_CancelFlag = True
    End Sub

    Public ReadOnly Property Canceled As Boolean Implements ISimpleProgressWindow.Canceled
        Get
            If (Not m_Cancelable) Then Return False
            ' Starting at MaxValue makes the first check pump messages. Messages are then pumped
            ' at most every 250 ms: last 1000 and now 1200 skips, while now 1300 pumps. A wrapped,
            ' negative TickCount also pumps.
            Static m_LastCheckedTicks As Integer = Integer.MaxValue
            Dim t_TickCount As Integer = Environment.TickCount
            'something in the form needs to be re-drawn so we need to process windows messages else we cannot cancel the operation
            If (t_TickCount < m_LastCheckedTicks OrElse (t_TickCount - m_LastCheckedTicks) > 250) Then
                Application.DoEvents()
                m_LastCheckedTicks = t_TickCount
            End If
            Return m_CancelFlag
        End Get
    End Property

End Class
