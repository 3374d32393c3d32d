Imports System.Runtime.InteropServices
Imports Microsoft.Office.Interop
Imports Galvator.DT.CoreUI

''' <summary>
''' Insures oversubscribing of a Excel modal dialog (eg. a Msgbox) insures that
''' a modeless form remains as the foreground window.
''' </summary>
''' <remarks>
''' <para>The timer periodically checks the foreground window and, while the
''' modeless form is visible, brings the form back to the foreground when
''' another window of the Excel process has taken it.</para>
''' <example>
''' <code>    Private m_TimerMatProp As ExcelModalDialogTimer
''' 
'''    Private Sub SamplerForm_Load() Handles MyBase.Load
'''        m_TimerMatProp = New ExcelModalDialogTimer( _
'''            m_Context.ExcelApplication, Handle )
'''    End Sub</code>
''' </example>
''' </remarks>
Friend Class ExcelModalDialogTimer
    Inherits Timer

#Region "Control Data"
    ''' <summary>
    ''' The window that we want to be visible.
    ''' </summary>
    Private m_WindowHandle As IntPtr

    ''' <summary>
    ''' The window that we want to restore to the foreground.
    ''' </summary>
    Private m_RestoreHandle As IntPtr

    ''' <summary>
    ''' The ID of the process that is allowed to run.
    ''' </summary>
    Private m_ExcelProcessID As Integer

    ''' <summary>
    ''' The ID of an auxilary process that is allowed to run.
    ''' </summary>
    Private m_AuxiliaryProcessID As Integer
#End Region

#Region "Constructor"
    ''' <summary>
    ''' Constructs the timer and the form.
    ''' </summary>
    ''' <param name="p_ExcelApplication">The Excel application.</param>
    ''' <param name="p_WindowHandle">The window handle to bring forward.</param>
    Public Sub New(ByVal p_ExcelApplication As Excel.Application, _
                   ByVal p_WindowHandle As IntPtr, _
                   Optional ByVal p_AuxiliaryProcessID As Integer = 0)
        ' This is the process owning Excel's main window. Foreground windows are compared
        ' against it on each tick.
        m_ExcelProcessID = WindowAPI.GetProcessID( _
            p_ExcelApplication.Hwnd)
        ' Zero means no auxiliary process. OnTick tests for zero before comparing.
        m_AuxiliaryProcessID = p_AuxiliaryProcessID
        m_WindowHandle = p_WindowHandle
        m_RestoreHandle = IntPtr.Zero
        ' 100 ms gives up to ten checks a second. A Windows Forms timer ticks on the UI
        ' thread.
        Me.Interval = 100
        ' Activate if Excel 2013 or higher.
        Me.Enabled = ( _
            XLApplication.VersionNaive(p_ExcelApplication) >= 15)
    End Sub

    ''' <summary>
    ''' Constructs the timer.
    ''' </summary>
    ''' <param name="p_ExcelApplication">The Excel application.</param>
    Public Sub New(ByVal p_ExcelApplication As Excel.Application)
        ' A zero window handle makes OnTick take the restore branch.
        m_WindowHandle = IntPtr.Zero ' We don't care about this.
        m_RestoreHandle = XLApplication.Hwnd(p_ExcelApplication)
        m_ExcelProcessID = WindowAPI.GetProcessID( _
            p_ExcelApplication.Hwnd)
        ' Same interval and version gate as the other constructor.
        Me.Interval = 100
        ' Activate if Excel 2013 or higher.
        Me.Enabled = ( _
            XLApplication.VersionNaive(p_ExcelApplication) >= 15)
    End Sub
#End Region

#Region "Excel Modal Dialog Handling"
    ''' <summary>
    ''' Update the window handle.
    ''' </summary>
    ''' <param name="p_WindowHandle">The window handle to bring forward.</param>
    Public Sub UpdateWindowHandle(ByVal p_WindowHandle As IntPtr)
        ' Passing IntPtr.Zero switches OnTick to the restore branch.
        m_WindowHandle = p_WindowHandle
    End Sub

    ''' <summary>
    ''' Checks the foreground window on each tick of the timer.
    ''' </summary>
    ''' <param name="e">An empty EventArgs variable.</param>
    ''' <remarks>
    ''' <para>Brings m_WindowHandle to the foreground while it is visible
    ''' and another window of the Excel process, other than the Excel
    ''' main window, has taken the foreground.</para>
    ''' </remarks>
    Protected Overrides Sub OnTick(ByVal e As System.EventArgs)
        MyBase.OnTick(e)

        ' Store this so that we don't make two calls.
        Dim i_CurrentForegroundWindow As IntPtr = _
            WindowAPI.GetForegroundWindow
        ' A foreground process ID of 0 is treated as no match in the main branch.
        Dim i_ForegroundProcessID As Integer = _
             WindowAPI.GetProcessID( _
             i_CurrentForegroundWindow)
        ' Special condition for OK/Cancel tasks in DT
        If m_WindowHandle = IntPtr.Zero Then
            ' When Excel's XLMAIN window holds the foreground, focus is sent to
            ' m_RestoreHandle. This branch always returns, so the visibility tests below never
            ' run.
            If ( i_ForegroundProcessID = m_ExcelProcessID _
                 And WindowAPI.ClassName( _
                 i_CurrentForegroundWindow) = "XLMAIN" ) Then
                WindowAPI.SetForegroundWindow(m_RestoreHandle, False)
            End If
            Return
        End If

        ' Note that Forms that are launched as other than children of Excel
        ' should have a process ID, not Excel's as their parent's ID but
        ' rather the ID of a parent *form*.
        If WindowAPI.IsVisible(m_WindowHandle) _
            AndAlso i_ForegroundProcessID <> 0 _
            AndAlso ( i_ForegroundProcessID = m_ExcelProcessID _
                   Or ( m_AuxiliaryProcessID <> 0 _
                   And  i_ForegroundProcessID = m_AuxiliaryProcessID )) _
            AndAlso Not ( i_ForegroundProcessID = m_ExcelProcessID _
                 And WindowAPI.ClassName( _
                 i_CurrentForegroundWindow) <> "XLMAIN" ) _
            AndAlso i_CurrentForegroundWindow <> m_WindowHandle _
            AndAlso Not WindowAPI.HasAncestor(i_CurrentForegroundWindow, _
         m_WindowHandle, False) Then
            ' Nothing happens while the form is hidden or is itself the foreground window.
            ' With ticks every 100 ms, the form is raised again within about that interval.
            WindowAPI.SetForegroundWindow(m_WindowHandle, False)
        End If
    End Sub
#End Region

End Class
