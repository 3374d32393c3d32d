Imports Microsoft.Office.Interop

''' <summary>
''' Minimizing happens in the constructor. Call Restore on the same instance to return to the
''' recorded states.
''' </summary>
Public Class MinimizedWindows

    Private m_ExcelApplication As Excel.Application

    Private m_NumWindows As Integer = 0 ' Number of Excel windows
    Private m_WindowStates() As Excel.XlWindowState = Nothing ' States of the respective windows
    Private m_WindowObjects() As Excel.Window = Nothing ' COM wrappers to access the respective windows

    ' Minimizes all the open windows in the passed Excel Application.
    ' Depending on Excel version, the window state is achieved in one of two ways:
    ' For Excel 2013 and later, this class works its way around a known issue with
    ' Excel 2013 and 2016, in which the window state of the application is set by changing
    ' all windows instead of by changing the application window. For this, the class will move
    ' each window to WindowState=xlMinimized.
    ' It is attempted to move each window to WindowState=xlMinimized, but unsuccessful attempts
    ' are ignored.
    ' For Excel 2007 and 2010 (versions 12 and 14), this class just sets the Excel 
    ' application to WindowState=xlMinimized.
    Friend Sub New(p_ExcelApplication As Excel.Application)
        Me.m_ExcelApplication = p_ExcelApplication

        ' Restore makes its choice by the same version test. Each branch there only reads the
        ' arrays that this branch filled.
        If XLApplication.VersionNaive(p_ExcelApplication) < 15 Then
            ReDim Me.m_WindowStates(0)
            Me.m_WindowStates(0) = p_ExcelApplication.WindowState
            p_ExcelApplication.WindowState = Excel.XlWindowState.xlMinimized
        Else
            Me.m_NumWindows = p_ExcelApplication.Windows.Count
            ' With no windows the arrays stay Nothing. Both loops then run zero times, and Restore
            ' does nothing.
            If Me.m_NumWindows > 0 Then
                ReDim Me.m_WindowObjects(Me.m_NumWindows - 1)
                ReDim Me.m_WindowStates(Me.m_NumWindows - 1)
            End If
            ' Every state is recorded before any window is minimized, so Restore gets the states
            ' from before minimizing. The window objects are kept so Restore works on the same
            ' windows and not on collection positions.
            For idx As Integer = 1 To Me.m_NumWindows
                Me.m_WindowObjects(idx - 1) = p_ExcelApplication.Windows(idx)
                Me.m_WindowStates(idx - 1) = Me.m_WindowObjects(idx - 1).WindowState
            Next
            ' Iterate backwards because when non-visible windows are changed to
            ' be minimized, they disappear from the collection and we want to
            ' avoid possibly running into index-out-of-range errors.
            For idx As Integer = Me.m_NumWindows To 1 Step -1
                Try
                    Me.m_WindowObjects(idx - 1).WindowState = Excel.XlWindowState.xlMinimized
                Catch
                    ' Swallow this
                End Try
            Next
        End If
    End Sub

    ' Restores the windows that were minimized in the constructor back to their
    ' original window states
    Public Sub Restore()
        If XLApplication.VersionNaive(Me.m_ExcelApplication) < 15 Then
            Me.m_ExcelApplication.WindowState = Me.m_WindowStates(0)
        Else
            ' Iterate backwards because when non-visible windows are changed to
            ' be restored, they disappear from the collection and we want to
            ' avoid possibly running into index-out-of-range errors.
            For idx As Integer = Me.m_NumWindows To 1 Step -1
                ' A failure on one window is ignored, so the remaining windows are still restored.
                Try
                    Me.m_WindowObjects(idx - 1).WindowState =
                        Me.m_WindowStates(idx - 1)
                Catch

                End Try
            Next
        End If
    End Sub
End Class
