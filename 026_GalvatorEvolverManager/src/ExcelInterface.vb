' Drives the add-in's Excel-facing UI from a single interface mode, which is always copied into
' the shared context. That mode controls the ribbon, the notification collection, the workbook
' event handler and the window manager. The constructor starts in Initializing mode, and while
' that mode or Shutdown is set, both Update and the timer update do nothing. SetUIMode switches
' the mode and then runs Update. Update turns Excel application event handling on or off,
' refreshes the notifications and the ribbon (except during an optimization run), and can refresh
' open windows. A timer path refreshes the notifications and the ribbon at most every two seconds,
' and only while Excel is the foreground window.
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Excel
Imports Galvator.DT
Imports Galvator.DT.CoreUI
Imports Galvator.DT.XLUtil
Imports System.ComponentModel

''' <summary>
''' Class handles interaction with Excel: events, ribbon, notifications and windows.
''' </summary>
Partial Public Class ExcelInterface
#Region "Constructors/Destructor"
    Friend Sub New()
        g_DebugLog.WriteText("Initializing Excel Interface", True)

        ' start in initializing UI mode
        m_UIMode = Evolver.Main.InterfaceMode.Initializing
        ' Each assignment to m_UIMode in this class also sets g_Context.UIMode, so both always
        ' hold the same mode.
        g_Context.UIMode = m_UIMode

        m_Ribbon = New EvolverRibbon()
        m_Notifications = New EvolverNotificationCollection(g_Context)
        ' The handler starts disabled and listens only after UpdateEventHandling enables it.
        m_EventHandler = New ExcelEventHandler
        m_DisableEvents = False
        m_Windows = New AddinWindowManager
        Call DeletePreviousVersionToolbars()

        ' Balances the indent opened by the WriteText call with True above.
        g_DebugLog.IndentSubtract()
    End Sub

    ''' <summary>
    ''' Deletes Previously created toolbars
    ''' </summary>
    Private Sub DeletePreviousVersionToolbars()
        ' Lets each Delete run even when the lookup or delete for an earlier name fails.
        On Error Resume Next

        Dim xlApplication As Excel.Application = g_ExcelApplication

        ' delete menu bar and toolbar for each previous version
        xlApplication.CommandBars.Item("Evolver 5.0").Delete()
        xlApplication.CommandBars.Item("Evolver  5.0").Delete() ' old version
        xlApplication.CommandBars.Item("Evolver 5.5").Delete()
        xlApplication.CommandBars.Item("Evolver 6.0").Delete()

        xlApplication = Nothing

        g_DebugLog.WriteText("Deleted previous version toolbars.", False)

        On Error GoTo 0
    End Sub

    ''' <summary>
    ''' Clean up all toolbars etc.
    ''' </summary>
    Friend Sub Shutdown()
        ' The mode is set first, so an Update or timer call made during teardown returns at once.
        m_UIMode = Main.InterfaceMode.Shutdown
        g_Context.UIMode = m_UIMode

        If m_EventHandler IsNot Nothing Then
            ' Dispose drops the handler's reference to the Excel application, so no more workbook
            ' events reach it.
            m_EventHandler.Dispose()
            m_EventHandler = Nothing
        End If

        If m_Ribbon IsNot Nothing Then
            m_Ribbon.Close()
            m_Ribbon = Nothing
        End If
    End Sub
#End Region
#Region "Member Variables"
    Private m_UIMode As Main.InterfaceMode
    Private m_Ribbon As EvolverRibbon
    Private m_Notifications As EvolverNotificationCollection
    Private m_EventHandler As ExcelEventHandler
    Private m_DisableEvents As Boolean

    Private m_PreventRecursion As Boolean

    Private m_ExcelStatusChanged As Boolean
    Private m_Windows As AddinWindowManager
#End Region
#Region "Public Properties"
    ''' <summary>
    ''' Gets the Excel RibbonUI. 
    ''' </summary>
    ''' <remarks>May be Nothing.</remarks>
    Friend ReadOnly Property Ribbon() As EvolverRibbon
        Get
            Return m_Ribbon
        End Get
    End Property

    ''' <summary>
    ''' Gets the Window Controllers that manage opened windows.
    ''' </summary>        
    Friend ReadOnly Property WindowControllers() As AddinWindowManager
        Get
            Return m_Windows
        End Get
    End Property

    Friend ReadOnly Property Notifications() As EvolverNotificationCollection
        Get
            Return m_Notifications
        End Get
    End Property

    Public ReadOnly Property UIMode() As Main.InterfaceMode
        Get
            Return m_UIMode
        End Get
    End Property

#End Region
#Region "Friend Methods"
    ''' <summary>
    ''' Sets the current UI mode
    ''' </summary>
    ''' <param name="p_NewMode">New UI Mode</param>
    Friend Sub SetUIMode(ByVal p_NewMode As Main.InterfaceMode,
                         Optional ByVal p_DoNotRecalculateExcel As Boolean = False)
        g_Context.DebugLog.WriteText("ExcelUI.SetInterfaceMode = " & p_NewMode.ToString, False)

        ' Calling with the current mode does nothing, and no Update runs.
        If p_NewMode = m_UIMode Then
            Return ' don't change mode unnecessarily
        End If
        Dim oldMode As Main.InterfaceMode = m_UIMode
        m_UIMode = p_NewMode
        g_Context.UIMode = p_NewMode
        ' Passes False for open windows, so a mode change refreshes event handling, notifications
        ' and the ribbon but not the window controllers.
        Me.Update(False, True, p_DoNotRecalculateExcel)
    End Sub

    ''' <summary>
    ''' Updates the notifications and the ribbon at most every two seconds
    ''' </summary>
    Friend Sub AsynchronousTimerUpdate()
        Select Case m_UIMode
            Case Main.InterfaceMode.Initializing, Main.InterfaceMode.Shutdown
                ' Can't do updates while initializing or shutting down
            Case Else
                ' Static keeps lastCheck across calls and seeds it on first use, so the first
                ' refresh comes at least 2000 ms after the first call.
                Static lastCheck As Long = Environment.TickCount
                Dim thisCheck As Long = Environment.TickCount
                ' Environment.TickCount wraps from positive to negative. With lastCheck 2147483000
                ' and thisCheck -2147483000, the difference would be far below 2000 and updates
                ' would stall, so lastCheck is reset and updates resume 2 s later.
                If (lastCheck > 0) And (thisCheck < 0) Then
                    lastCheck = thisCheck
                End If
                ' With lastCheck 10000 and thisCheck 11500, the difference of 1500 returns early
                ' without moving lastCheck. At 12000 the difference reaches 2000 and the update
                ' runs.
                If thisCheck - lastCheck < 2000 Then Return
                lastCheck = thisCheck

                ' lastCheck has already moved, so after skipping while another window has focus,
                ' the next attempt waits another 2 s.
                If WindowAPI.GetForegroundWindow <> XLApplication.Hwnd(g_ExcelApplication) Then
                    Return
                End If
                ' The ribbon refresh is told whether any notification changed.
                Dim notificationsChanged As Boolean = m_Notifications.Update(NotificationCollection.UpdateSource.AsynchronousTimer)
                m_Ribbon.Update(notificationsChanged)
        End Select
    End Sub

    ''' <summary>
    ''' Updates all windows, ribbons, toolbars, etc.
    ''' </summary>
    Public Sub Update(Optional ByVal p_UpdateOpenWindows As Boolean = True, _
                     Optional ByVal p_IncludeAsyncRibbonRefresh As Boolean = True, _
                     Optional ByVal p_DoNotRecalculateExcel As Boolean = False)

        ' don't update while initializing or shutting down.
        If m_UIMode = Main.InterfaceMode.Initializing _
        Or m_UIMode = Main.InterfaceMode.Shutdown Then Return

        Try
            g_DebugLog.WriteText("ExcelUI.Update: UIMode = " & m_UIMode.ToString, True)

            UpdateEventHandling()

            Call m_Notifications.Update(NotificationCollection.UpdateSource.ProductUIUpdate)

            ' While an optimization runs, the ribbon is left as it is.
            If Not m_UIMode = Main.InterfaceMode.OptimizationRunning Then
                m_Ribbon.Update(p_IncludeAsyncRibbonRefresh)
            End If

            If p_UpdateOpenWindows Then
                m_Windows.UpdateAll()
            End If

            g_DebugLog.WriteText("Update completed", False)
        Finally
            ' There is no Catch, so exceptions reach the caller; the indent is still closed.
            g_DebugLog.WriteCloseIndent()
        End Try
    End Sub

    ''' <summary>
    ''' Enables or disables event handling
    ''' </summary>
    Private Sub UpdateEventHandling()
        'enable or disable event handling    
        Dim inDoEvents As Boolean = False

        g_Context.DebugLog.WriteText("UpdateEventHandling", False)

        Dim handlerEnabled As Boolean
        If inDoEvents _
        Or m_DisableEvents Then
            handlerEnabled = False
        Else
            ' Only the Active and ReadOnly modes enable the handler. Any other mode, or
            ' m_DisableEvents being set, disables it.
            Select Case m_UIMode
                Case Main.InterfaceMode.Active, Main.InterfaceMode.ReadOnly
                    handlerEnabled = True
                Case Else
                    handlerEnabled = False
            End Select
        End If
        ' True points the handler's WithEvents field at g_ExcelApplication, which hooks its
        ' workbook and window events. False sets that field to Nothing, which unhooks them.
        m_EventHandler.Enabled = handlerEnabled
    End Sub
#End Region
#Region "Private Methods"

#End Region
End Class
