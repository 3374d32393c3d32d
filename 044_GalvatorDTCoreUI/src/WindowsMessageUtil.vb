Imports System.Runtime.InteropServices

''' <summary>
''' Message-queue helpers over user32.
''' </summary>
Public Class WindowsMessageUtil

  <StructLayout(LayoutKind.Sequential)>
  Private Structure MSG
    Public hwnd As IntPtr
    Public message As Integer
    Public wParam As IntPtr
    Public lParam As IntPtr
    Public time As Integer
    Public pt_x As Integer
    Public pt_y As Integer
  End Structure

  Private Const WM_MOUSEFIRST As Integer = &H200
  Private Const WM_MOUSELAST As Integer = &H20E
  Private Const PM_REMOVE As Integer = &H1

  <DllImport("user32.dll")>
  Private Shared Function PeekMessage(ByRef lpMsg As MSG, hWnd As IntPtr, wMsgFilterMin As Integer, wMsgFilterMax As Integer, wRemoveMsg As Integer) As Boolean
  End Function

  ''' <summary>
  ''' Drops the mouse messages queued for p_Hwnd (IntPtr.Zero: every window of this thread).
  ''' </summary>
  Public Shared Sub FlushMouseMessages(p_Hwnd As IntPtr)
    Dim l_Msg As MSG
    While PeekMessage(l_Msg, p_Hwnd, WM_MOUSEFIRST, WM_MOUSELAST, PM_REMOVE)
    End While
  End Sub

End Class
