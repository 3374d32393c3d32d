Option Explicit On
Option Strict On

''' <summary>
''' This class is a simple implementation of a section of visual state UI. It has minimal functionality.
''' Its main purpose is to visually indicate an ongoing operation.
''' </summary>
''' <remarks></remarks>
Public Class SimpleLoadingWindow
    Inherits GalvatorForm
    Implements ISimpleLoadingWindow

    Private m_Cancelable As Boolean

    Private m_CancelFlag As Boolean = False

    Private m_NeedToEnableInterfaceOnClose As Boolean = False
    Private m_OriginalAppEnabledState As AppEnabledState

    Public Sub New(
        p_Context As WinFormsProductContext,
        p_Cancelable As Boolean
        )
        MyBase.New(p_Context)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        m_Cancelable = p_Cancelable

        ' Clears the designer caption so the title bar is empty until WindowCaption is set.
        Me.Text = ""

        ' Cancel button visibility and initial text
        Me.DXButtonCancel.Visible = Me.m_Cancelable
        If m_Cancelable Then
            Me.DXButtonCancel.Text = p_Context.CommonString(Core.CommonString.Cancel)
        End If

    End Sub

    ''' <summary>
    ''' Only a cancelable window disables the app; a non-cancelable one never touches the app state.
    ''' </summary>
    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)

        ' Disable the app if we can cancel and reenable it at the right time
        If m_Cancelable Then
            m_OriginalAppEnabledState = Me.Context.AppEnabledState
            ' A restore is only flagged when this window does the disabling; an app that was
            ' already fully disabled is left as it was.
            If Me.m_OriginalAppEnabledState <> AppEnabledState.FullyDisabled Then
                Me.m_NeedToEnableInterfaceOnClose = True
                Me.Context.AppEnabledState = AppEnabledState.FullyDisabled
                ' Setting the app state to fully disabled may also disable this window, so it is
                ' re-enabled right away to keep the Cancel button clickable.
                WindowAPI.Enable(Me.Handle)
            End If
        End If

    End Sub

    Protected Overrides Sub OnFormClosed(e As FormClosedEventArgs)
        If Me.m_NeedToEnableInterfaceOnClose Then
            Me.m_NeedToEnableInterfaceOnClose = False
            Me.Context.AppEnabledState = Me.m_OriginalAppEnabledState
        End If
        MyBase.OnFormClosed(e)
    End Sub

    Public Property WindowCaption As String Implements ISimpleLoadingWindow.WindowCaption
        Get
            Return Me.Text
        End Get
        Set(value As String)
            Me.Text = value
        End Set
    End Property

    ''' <summary>
    ''' Get or set the loading title
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks>If you are changing the caption while the window is busy, ensure that you call 
    ''' <see cref="Refresh"/> to update visual immediately.</remarks>
    Public Property LoadingTitle As String Implements ISimpleLoadingWindow.LoadingTitle
        Get
            Return Me.DXProgressPanel.Caption
        End Get
        Set(value As String)
            Me.DXProgressPanel.Caption = value
            MyBase.Refresh()
        End Set
    End Property

    ''' <summary>
    ''' Get or set the loading description
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks>If you are changing the description while the window is busy, ensure that you call 
    ''' <see cref="Refresh"/> to update visual immediately.</remarks>
    Public Property LoadingDescription As String Implements ISimpleLoadingWindow.LoadingDescription
        Get
            Return Me.DXProgressPanel.Description
        End Get
        Set(value As String)
            Me.DXProgressPanel.Description = value
            MyBase.Refresh()
        End Set
    End Property


    ''' <summary>
    ''' Update the visual state immediately
    ''' </summary>
    ''' <remarks></remarks>
    Public Shadows Sub Refresh() Implements ISimpleLoadingWindow.Refresh
        If Me.InvokeRequired Then
            Me.Invoke(New MethodInvoker(AddressOf Me.Refresh))
        Else
            MyBase.Refresh()
        End If
    End Sub


    ''' <summary>
    ''' Change the parent of the window and update all states
    ''' </summary>
    ''' <param name="p_NewParentHwnd"></param>
    ''' <remarks></remarks>
    Public Sub ChangeParentWindow(p_NewParentHwnd As IntPtr) Implements ISimpleLoadingWindow.ChangeParentWindow
        ' The app is fully enabled during the reparenting, then the saved state is put back and
        ' this window re-enabled.
        Dim l_CurrentState = Me.Context.AppEnabledState
        If l_CurrentState <> AppEnabledState.FullyEnabled Then
            Me.Context.AppEnabledState = AppEnabledState.FullyEnabled
        End If

        ' DoEvents after each step lets the pending window messages run before the next state
        ' change.
        WindowAPI.ChangeParent(Me.Handle, p_NewParentHwnd)

        ' We're manipulating the visual state, not changing the app state here
        Application.DoEvents()

        Me.Context.AppEnabledState = l_CurrentState
        WindowAPI.Enable(Me.Handle)

        ' We're manipulating the visual state, not changing the app state here
        Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Allow or disallow windowing operations i.e. Move and Resize
    ''' </summary>
    ''' <param name="p_Enable"></param>
    ''' <remarks></remarks>
    Public Sub AllowWindowingOperations(p_Enable As Boolean) Implements ISimpleLoadingWindow.AllowWindowingOperations
        ' Non-cancelable windows never took over the app state, so there is nothing to toggle
        ' here.
        If Not Me.m_Cancelable Then
            Exit Sub
        End If
        If p_Enable Then
            If Me.Context.AppEnabledState <> AppEnabledState.FullyEnabled Then
                Me.Context.AppEnabledState = AppEnabledState.FullyEnabled
            End If
        Else
            ' Temporarily disable everything
            If Me.Context.AppEnabledState = AppEnabledState.FullyEnabled Then
                ' We're manipulating the app state here, not the visual state
                Me.Context.AppEnabledState = AppEnabledState.FullyDisabled
                ' Same reason as in OnLoad: keep this window usable while everything else is
                ' disabled.
                WindowAPI.Enable(Me.Handle)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Close the dialog
    ''' </summary>
    ''' <remarks></remarks>
    Private Shadows Sub Close() Implements ISimpleLoadingWindow.Close

        ' Any failure while detaching or closing is swallowed, so Close never throws to the
        ' caller.
        Try
            ' Detach from the parent window before closing.
            WindowAPI.ChangeParent(Me.Handle, IntPtr.Zero)
            MyBase.Close()
        Catch ex As Exception

        End Try

    End Sub


    ''' <summary>
    ''' Can the dialog be canceled
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks>Canceling is only possible if it was constructed as a cancelable prompt (p_Cancelable is 
    ''' True on construction)</remarks>
    Public ReadOnly Property Canceled() As Boolean Implements ISimpleLoadingWindow.Canceled
        Get
            ' This stays False unless Cancel was clicked, and the button is only visible for
            ' cancelable windows.
            Return Me.m_CancelFlag
        End Get
    End Property

    ''' <summary>
    ''' Cancel click
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub DXButtonCancel_Click(sender As Object, e As EventArgs) Handles DXButtonCancel.Click
        ' The flag is never reset and the window stays open; the caller must poll Canceled.
        Me.m_CancelFlag = True
    End Sub

End Class
