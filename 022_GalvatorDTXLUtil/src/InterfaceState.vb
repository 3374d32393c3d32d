Imports Microsoft.Office.Interop

''' <summary>
''' Provides a set of functions for storing and restoring Excel state
''' </summary>
Public Class InterfaceState
    ''' <summary>
    ''' Each flag records only a change this instance made, so Restore undoes those changes and
    ''' leaves alone any setting that was already in the requested state.
    ''' </summary>
    Private m_TurnDisplayAlertsBackOn As Boolean
    Private m_TurnScreenUpdateBackOn As Boolean
    Private m_AllowedToTouchCalculationMode As Boolean
    Private m_Calculation As Excel.XlCalculation
    Private m_ClearStatusBarOnRestore As Boolean
    Private m_ResetCursorOnRestore As Boolean
    Private m_EnableEvents As Boolean
    Private m_CancelKey As Excel.XlEnableCancelKey

    Friend Sub New(ByVal p_Application As Excel.Application,
                   ByVal p_StatusBarMessage As String,
                   ByVal p_ShowTimerCursor As Boolean,
                   ByVal p_TurnDisplayAlertsOff As Boolean,
                   ByVal p_TurnScreenUpdateOff As Boolean,
                   ByVal p_PutInManualCalcMode As Boolean,
                   ByVal p_TurnOffExcelEvents As Boolean,
                   ByVal p_DisableCancelKey As Boolean)
        MyBase.New()

        ' The Saved flag is read before any setting changes and put back at the end, so these
        ' changes do not leave the workbook marked as modified.
        Dim x_Workbook As Excel.Workbook = p_Application.ActiveWorkbook
        Dim b As Boolean = If(x_Workbook Is Nothing, False, x_Workbook.Saved)
        With p_Application
            If Not String.IsNullOrEmpty(p_StatusBarMessage) Then
                m_ClearStatusBarOnRestore = True
                XLApplication.SetStatusBar(p_Application, p_StatusBarMessage)
            End If
            ' Calculation mode is read and changed only when a workbook is active.
            m_AllowedToTouchCalculationMode = XLApplication.HasActiveWorkbook(p_Application) And p_PutInManualCalcMode
            If m_AllowedToTouchCalculationMode Then
                m_Calculation = .Calculation
            End If
            ' Events and the cancel key are always recorded, so Restore reinstates their recorded
            ' values even when this instance did not change them.
            m_EnableEvents = .EnableEvents
            m_CancelKey = .EnableCancelKey
            If p_ShowTimerCursor Then
                p_Application.Cursor = Excel.XlMousePointer.xlWait
                m_ResetCursorOnRestore = True
            End If
            If p_TurnDisplayAlertsOff AndAlso p_Application.DisplayAlerts Then
                p_Application.DisplayAlerts = False
                m_TurnDisplayAlertsBackOn = True
            End If
            If p_TurnScreenUpdateOff AndAlso p_Application.ScreenUpdating Then
                p_Application.ScreenUpdating = False
                m_TurnScreenUpdateBackOn = True
            End If
            'Note: This calculation mode adjustment is not performed unless there is an active workbook
            If p_PutInManualCalcMode And m_AllowedToTouchCalculationMode And m_Calculation <> Excel.XlCalculation.xlCalculationManual Then
                p_Application.Calculation = Excel.XlCalculation.xlCalculationManual
            End If
            If p_TurnOffExcelEvents And m_EnableEvents Then
                'Turn off events
                p_Application.EnableEvents = False
            End If
            If p_DisableCancelKey And m_CancelKey <> Excel.XlEnableCancelKey.xlDisabled Then
                p_Application.EnableCancelKey = Excel.XlEnableCancelKey.xlDisabled
            End If
        End With
        If b Then
            x_Workbook.Saved = True
        End If
    End Sub

    ''' <summary>
    ''' The flag sets the order of two steps. When True, events are re-enabled before calculation is
    ''' restored, so calculation events can fire. Otherwise events are restored after calculation.
    ''' </summary>
    Public Sub Restore(ByVal p_Application As Excel.Application, Optional p_AllowCalculationEventsToBeRaised As Boolean = False)
        With p_Application
            Dim x_Workbook As Excel.Workbook = .ActiveWorkbook
            ' The Saved flag is captured first so the restores below do not leave the workbook
            ' marked as modified.
            Dim b As Boolean = If(x_Workbook Is Nothing, False, x_Workbook.Saved)
            If m_ClearStatusBarOnRestore Then
                XLApplication.ClearStatusBar(p_Application)
            End If
            If m_ResetCursorOnRestore Then
                .Cursor = Excel.XlMousePointer.xlDefault
            End If
            If m_TurnDisplayAlertsBackOn AndAlso Not .DisplayAlerts Then
                .DisplayAlerts = True
            End If
            If p_AllowCalculationEventsToBeRaised AndAlso m_EnableEvents <> .EnableEvents Then
                .EnableEvents = m_EnableEvents
            End If
            'Turn calculation back
            If m_AllowedToTouchCalculationMode AndAlso XLApplication.HasActiveWorkbook(p_Application) AndAlso m_Calculation <> .Calculation Then
                'Note: This technically should not be necessary with the advent of "HasActiveWorkbook" above.   
                'But harmless.   
                Try
                    ' A failure to set the calculation mode is swallowed, and Restore carries on
                    ' with the remaining settings.
                    .Calculation = m_Calculation
                Catch ex As Exception
                    'Eat the exception, but leave the try/catch in order
                    'to make clear that the exception occurs and should be
                    'eaten at this point
                End Try
            End If

            If m_TurnScreenUpdateBackOn AndAlso Not .ScreenUpdating Then
                .ScreenUpdating = True
            End If

            If Not p_AllowCalculationEventsToBeRaised AndAlso m_EnableEvents <> .EnableEvents Then
                .EnableEvents = m_EnableEvents
            End If
            ' The cancel key always goes back to the value recorded at construction.
            If .EnableCancelKey <> m_CancelKey Then
                .EnableCancelKey = m_CancelKey
            End If
            If b Then
                x_Workbook.Saved = True
            End If
        End With
    End Sub

    ''' <summary>
    ''' Gets or sets whether the status bar is cleared when the <see cref="Restore"/> function is called
    ''' </summary>
    ''' <remarks>Set to true automatically when a status bar message is given at construction.</remarks>
    Public Property ClearStatusBarOnRestore() As Boolean
        Get
            Return m_ClearStatusBarOnRestore
        End Get
        Set(ByVal value As Boolean)
            m_ClearStatusBarOnRestore = value
        End Set
    End Property
End Class
