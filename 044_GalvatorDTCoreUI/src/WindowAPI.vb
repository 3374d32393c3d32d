Imports System.Runtime.InteropServices
Imports System.Text

''' <summary>
''' Win32 window calls on raw handles, so windows of other processes (Excel, the launcher) can be
''' raised, enabled, re-parented and inspected.
''' </summary>
Public Class WindowAPI

  ''' <summary>
  ''' ShowWindowCommands holds the nCmdShow codes of user32's ShowWindow, and the wrappers pass them
  ''' on as Integer. Restore is used by SetForegroundWindow because it brings an iconic window back
  ''' to its previous size rather than maximizing it.
  ''' </summary>
  Public Enum ShowWindowCommands
    Hide = 0
    Normal = 1
    ShowMinimized = 2
    Maximize = 3
    ShowNoActivate = 4
    Show = 5
    Minimize = 6
    ShowMinNoActive = 7
    ShowNA = 8
    Restore = 9
  End Enum

  ''' <summary>
  ''' AnimateWindowFlags is combined with Or. AnimateWindow passes the combined bits through
  ''' unchanged as dwFlags.
  ''' </summary>
  <Flags()>
  Public Enum AnimateWindowFlags
    AW_HOR_POSITIVE = &H1
    AW_HOR_NEGATIVE = &H2
    AW_VER_POSITIVE = &H4
    AW_VER_NEGATIVE = &H8
    AW_CENTER = &H10
    AW_HIDE = &H10000
    AW_ACTIVATE = &H20000
    AW_SLIDE = &H40000
    AW_BLEND = &H80000
  End Enum

#Region " Native "
  ''' <summary>
  ''' The Sequential layout and this field order match the Win32 RECT, so GetWindowRect fills the
  ''' fields in place. Right and Bottom are edges, not a width and a height.
  ''' </summary>
  <StructLayout(LayoutKind.Sequential)>
  Private Structure RECT
    Public Left As Integer
    Public Top As Integer
    Public Right As Integer
    Public Bottom As Integer
  End Structure

  ''' <summary>
  ''' GWL_HWNDPARENT applied to a top-level window sets its owner rather than a true parent, which
  ''' is what ChangeParent relies on.
  ''' </summary>
  Private Const GWL_STYLE As Integer = -16
  Private Const GWL_HWNDPARENT As Integer = -8
  Private Const WS_CHILD As Integer = &H40000000
  Private Const GW_HWNDNEXT As Integer = 2
  Private Const GW_OWNER As Integer = 4
  Private Const GA_PARENT As Integer = 1
  Private Const LOGPIXELSX As Integer = 88
  Private Const LOGPIXELSY As Integer = 90
  ''' <summary>
  ''' HWND_TOPMOST and HWND_NOTOPMOST are not real windows. They are the special insert-after
  ''' handles that SetWindowPos recognizes.
  ''' </summary>
  Private Shared ReadOnly HWND_TOPMOST As New IntPtr(-1)
  Private Shared ReadOnly HWND_NOTOPMOST As New IntPtr(-2)
  Private Const SWP_NOSIZE As Integer = &H1
  Private Const SWP_NOMOVE As Integer = &H2
  Private Const SWP_NOACTIVATE As Integer = &H10
  Private Const SWP_SHOWWINDOW As Integer = &H40
  Private Const SWP_HIDEWINDOW As Integer = &H80
  Private Const MB_SYSTEMMODAL As Integer = &H1000
  Private Const MB_ICONERROR As Integer = &H10

  ''' <summary>
  ''' The EntryPoint aliases let the public wrappers below keep the Win32 names without clashing
  ''' with these declarations.
  ''' </summary>
  <DllImport("user32.dll", EntryPoint:="SetForegroundWindow")> Private Shared Function NativeSetForegroundWindow(hWnd As IntPtr) As Boolean
  End Function
  <DllImport("user32.dll", EntryPoint:="GetForegroundWindow")> Private Shared Function NativeGetForegroundWindow() As IntPtr
  End Function
  <DllImport("user32.dll", EntryPoint:="AllowSetForegroundWindow")> Private Shared Function NativeAllowSetForegroundWindow(dwProcessId As Integer) As Boolean
  End Function
  <DllImport("user32.dll")> Private Shared Function SetWindowPos(hWnd As IntPtr, hWndInsertAfter As IntPtr, X As Integer, Y As Integer, cx As Integer, cy As Integer, uFlags As Integer) As Boolean
  End Function
  <DllImport("user32.dll")> Private Shared Function IsIconic(hWnd As IntPtr) As Boolean
  End Function
  <DllImport("user32.dll", EntryPoint:="IsWindowVisible")> Private Shared Function NativeIsWindowVisible(hWnd As IntPtr) As Boolean
  End Function
  <DllImport("user32.dll", EntryPoint:="IsWindowEnabled")> Private Shared Function NativeIsWindowEnabled(hWnd As IntPtr) As Boolean
  End Function
  <DllImport("user32.dll")> Private Shared Function EnableWindow(hWnd As IntPtr, bEnable As Boolean) As Boolean
  End Function
  <DllImport("user32.dll", EntryPoint:="ShowWindow")> Private Shared Function NativeShowWindow(hWnd As IntPtr, nCmdShow As Integer) As Boolean
  End Function
  ''' <summary>
  ''' The return value is the thread id. The process id comes back through the ByRef argument.
  ''' </summary>
  <DllImport("user32.dll")> Private Shared Function GetWindowThreadProcessId(hWnd As IntPtr, ByRef lpdwProcessId As Integer) As Integer
  End Function
  <DllImport("user32.dll", EntryPoint:="GetWindowLong")> Private Shared Function GetWindowLong32(hWnd As IntPtr, nIndex As Integer) As Integer
  End Function
  <DllImport("user32.dll", EntryPoint:="SetWindowLong")> Private Shared Function SetWindowLong32(hWnd As IntPtr, nIndex As Integer, dwNewLong As Integer) As Integer
  End Function
  ''' <summary>
  ''' SetWindowLongPtr is exported only by 64-bit user32, so ChangeParent calls it only when
  ''' IntPtr.Size is 8.
  ''' </summary>
  <DllImport("user32.dll", EntryPoint:="SetWindowLongPtr")> Private Shared Function SetWindowLongPtr64(hWnd As IntPtr, nIndex As Integer, dwNewLong As IntPtr) As IntPtr
  End Function
  <DllImport("user32.dll", EntryPoint:="GetParent")> Private Shared Function NativeGetParent(hWnd As IntPtr) As IntPtr
  End Function
  <DllImport("user32.dll")> Private Shared Function GetAncestor(hWnd As IntPtr, gaFlags As Integer) As IntPtr
  End Function
  <DllImport("user32.dll")> Private Shared Function GetWindow(hWnd As IntPtr, uCmd As Integer) As IntPtr
  End Function
  <DllImport("user32.dll", EntryPoint:="GetTopWindow")> Private Shared Function NativeGetTopWindow(hWnd As IntPtr) As IntPtr
  End Function
  ''' <summary>
  ''' The W entry points with CharSet.Unicode marshal strings as UTF-16. A string passed as Nothing
  ''' arrives as null, which these calls treat as "any".
  ''' </summary>
  <DllImport("user32.dll", EntryPoint:="FindWindowW", CharSet:=CharSet.Unicode)> Private Shared Function NativeFindWindow(lpClassName As String, lpWindowName As String) As IntPtr
  End Function
  <DllImport("user32.dll", EntryPoint:="FindWindowExW", CharSet:=CharSet.Unicode)> Private Shared Function NativeFindWindowEx(hwndParent As IntPtr, hwndChildAfter As IntPtr, lpszClass As String, lpszWindow As String) As IntPtr
  End Function
  ''' <summary>
  ''' nMaxCount counts the terminating null, so the caller must size the StringBuilder one character
  ''' above the text length.
  ''' </summary>
  <DllImport("user32.dll", EntryPoint:="GetWindowTextW", CharSet:=CharSet.Unicode)> Private Shared Function GetWindowText(hWnd As IntPtr, lpString As StringBuilder, nMaxCount As Integer) As Integer
  End Function
  <DllImport("user32.dll", EntryPoint:="GetWindowTextLengthW")> Private Shared Function GetWindowTextLength(hWnd As IntPtr) As Integer
  End Function
  <DllImport("user32.dll", EntryPoint:="GetClassNameW", CharSet:=CharSet.Unicode)> Private Shared Function GetClassName(hWnd As IntPtr, lpClassName As StringBuilder, nMaxCount As Integer) As Integer
  End Function
  <DllImport("user32.dll")> Private Shared Function GetWindowRect(hWnd As IntPtr, ByRef lpRect As RECT) As Boolean
  End Function
  <DllImport("user32.dll", EntryPoint:="AnimateWindow")> Private Shared Function NativeAnimateWindow(hWnd As IntPtr, dwTime As Integer, dwFlags As Integer) As Boolean
  End Function
  <DllImport("user32.dll", EntryPoint:="MessageBoxW", CharSet:=CharSet.Unicode)> Private Shared Function MessageBox(hWnd As IntPtr, lpText As String, lpCaption As String, uType As Integer) As Integer
  End Function
  ''' <summary>
  ''' Every GetDC must be matched by a ReleaseDC on the same handle. LogicalPixelsPerInch does this
  ''' in its Finally block.
  ''' </summary>
  <DllImport("user32.dll")> Private Shared Function GetDC(hWnd As IntPtr) As IntPtr
  End Function
  <DllImport("user32.dll")> Private Shared Function ReleaseDC(hWnd As IntPtr, hDC As IntPtr) As Integer
  End Function
  <DllImport("gdi32.dll")> Private Shared Function GetDeviceCaps(hdc As IntPtr, nIndex As Integer) As Integer
  End Function
#End Region

#Region " Foreground and z-order "
  ''' <summary>
  ''' With p_RestoreIfMinimized a minimized window is restored before it is brought forward.
  ''' </summary>
  Public Shared Function SetForegroundWindow(p_Hwnd As IntPtr, Optional p_RestoreIfMinimized As Boolean = False) As Boolean
    ' A zero handle returns False without reaching user32.
    If p_Hwnd = IntPtr.Zero Then Return False
    ' Restoring first matters because a minimized window can be made foreground and still stay
    ' iconic. The result is whatever user32 returns, which is False when the system refuses the
    ' foreground change.
    If p_RestoreIfMinimized AndAlso IsIconic(p_Hwnd) Then NativeShowWindow(p_Hwnd, ShowWindowCommands.Restore)
    Return NativeSetForegroundWindow(p_Hwnd)
  End Function

  Public Shared Function GetForegroundWindow() As IntPtr
    Return NativeGetForegroundWindow()
  End Function

  ''' <summary>
  ''' This grants the process with windowsPID permission to bring its own window to the foreground.
  ''' It only succeeds if the calling process may set the foreground itself.
  ''' </summary>
  Public Shared Function AllowSetForegroundWindow(windowsPID As Integer) As Boolean
    Return NativeAllowSetForegroundWindow(windowsPID)
  End Function

  Public Shared Sub SetTopmost(p_Hwnd As IntPtr, p_Topmost As Boolean)
    ' NOMOVE and NOSIZE make SetWindowPos ignore the zero position and size. NOACTIVATE leaves the
    ' focus where it is.
    SetWindowPos(p_Hwnd, If(p_Topmost, HWND_TOPMOST, HWND_NOTOPMOST), 0, 0, 0, 0, SWP_NOMOVE Or SWP_NOSIZE Or SWP_NOACTIVATE)
  End Sub

  Public Shared Function AnimateWindow(p_Hwnd As IntPtr, p_Milliseconds As Integer, p_Flags As AnimateWindowFlags) As Boolean
    Return NativeAnimateWindow(p_Hwnd, p_Milliseconds, p_Flags)
  End Function
#End Region

#Region " State "
  Public Shared Function IsMinimized(p_Hwnd As IntPtr) As Boolean
    Return IsIconic(p_Hwnd)
  End Function

  Public Shared Function IsVisible(p_Hwnd As IntPtr) As Boolean
    Return NativeIsWindowVisible(p_Hwnd)
  End Function

  Public Shared Function IsEnabled(p_Hwnd As IntPtr) As Boolean
    Return NativeIsWindowEnabled(p_Hwnd)
  End Function

  ''' <summary>
  ''' Passing False behaves exactly like Disable. EnableWindow's return value, the previous disabled
  ''' state, is discarded.
  ''' </summary>
  Public Shared Sub Enable(p_Hwnd As IntPtr, Optional p_Enable As Boolean = True)
    EnableWindow(p_Hwnd, p_Enable)
  End Sub

  Public Shared Sub Disable(p_Hwnd As IntPtr)
    EnableWindow(p_Hwnd, False)
  End Sub

  Public Shared Function ShowWindow(p_Hwnd As IntPtr, p_Command As ShowWindowCommands) As Boolean
    Return NativeShowWindow(p_Hwnd, p_Command)
  End Function

  ''' <summary>
  ''' Shows or hides a window; with p_NoActivate it is neither activated nor moved in the z-order.
  ''' </summary>
  Public Shared Sub SetVisibility(p_Hwnd As IntPtr, p_Visible As Boolean, p_NoActivate As Boolean)
    Dim l_Flags As Integer = SWP_NOMOVE Or SWP_NOSIZE Or If(p_Visible, SWP_SHOWWINDOW, SWP_HIDEWINDOW)
    ' NOZORDER makes SetWindowPos ignore the IntPtr.Zero insert-after argument. Without it, zero
    ' would act as HWND_TOP and the window would be raised.
    If p_NoActivate Then l_Flags = l_Flags Or SWP_NOACTIVATE Or &H4 ' SWP_NOZORDER
    SetWindowPos(p_Hwnd, IntPtr.Zero, 0, 0, 0, 0, l_Flags)
  End Sub

  Public Shared Function Rectangle(p_Hwnd As IntPtr) As Rectangle
    Dim l_Rect As RECT
    ' An invalid handle yields Rectangle.Empty instead of an uninitialized RECT. Valid results are
    ' in screen coordinates.
    If Not GetWindowRect(p_Hwnd, l_Rect) Then Return System.Drawing.Rectangle.Empty
    ' FromLTRB turns edges into a size. For example, Left 100 and Right 400 give a Width of 300.
    Return System.Drawing.Rectangle.FromLTRB(l_Rect.Left, l_Rect.Top, l_Rect.Right, l_Rect.Bottom)
  End Function

  Public Shared Function GetProcessID(p_Hwnd As IntPtr) As Integer
    Dim l_ProcessID As Integer = 0
    ' The returned thread id is ignored. Only the process id written through ByRef is returned.
    GetWindowThreadProcessId(p_Hwnd, l_ProcessID)
    Return l_ProcessID
  End Function

  Public Shared Function GetCaption(p_Hwnd As IntPtr) As String
    Dim l_Length As Integer = GetWindowTextLength(p_Hwnd)
    ' A length of zero, whether from no caption or a failed call, gives an empty string without
    ' allocating a buffer.
    If l_Length <= 0 Then Return String.Empty
    ' One extra character is added for the null. For example, the caption "Book1" has length 5, so
    ' the buffer gets capacity 6 and the call copies all five characters.
    Dim l_Text As New StringBuilder(l_Length + 1)
    GetWindowText(p_Hwnd, l_Text, l_Text.Capacity)
    Return l_Text.ToString()
  End Function

  Public Shared Function ClassName(p_Hwnd As IntPtr) As String
    ' The buffer is a fixed 256 characters, so the call cuts off any longer class name.
    Dim l_Text As New StringBuilder(256)
    GetClassName(p_Hwnd, l_Text, l_Text.Capacity)
    Return l_Text.ToString()
  End Function

  ''' <summary>
  ''' Logical pixels per inch of the window's screen (96 x 96 at 100 % scaling).
  ''' </summary>
  Public Shared Function LogicalPixelsPerInch(p_Hwnd As IntPtr) As Size
    ' IntPtr.Zero gets the screen's device context, so a zero handle still returns the primary
    ' screen's values.
    Dim l_DC As IntPtr = GetDC(p_Hwnd)
    Try
      Return New Size(GetDeviceCaps(l_DC, LOGPIXELSX), GetDeviceCaps(l_DC, LOGPIXELSY))
    Finally
      ReleaseDC(p_Hwnd, l_DC)
    End Try
  End Function

  ''' <summary>
  ''' The window's DPI relative to 96, so 1.5 at 144 DPI.
  ''' </summary>
  Public Shared Function DPIScaleFactor(p_Hwnd As IntPtr) As Double
    ' Only DpiX is read, so horizontal and vertical scaling are assumed equal. For example, 120
    ' DPI gives 120 / 96 = 1.25.
    Using l_Graphics As Graphics = Graphics.FromHwnd(p_Hwnd)
      Return l_Graphics.DpiX / 96.0R
    End Using
  End Function

  ''' <summary>
  ''' Without a form the primary screen's factor is returned.
  ''' </summary>
  Public Shared Function DPIScaleFactor(p_Form As Form) As Double
    ' A Nothing form becomes IntPtr.Zero, and Graphics.FromHwnd then measures the primary screen.
    Return DPIScaleFactor(If(p_Form Is Nothing, IntPtr.Zero, p_Form.Handle))
  End Function
#End Region

#Region " Hierarchy "
  ''' <summary>
  ''' Makes p_NewParentHwnd the owner of a top-level window; IntPtr.Zero makes it unowned again.
  ''' </summary>
  Public Shared Sub ChangeParent(p_Hwnd As IntPtr, p_NewParentHwnd As IntPtr)
    ' An IntPtr.Size of 8 means a 64-bit process, where the owner handle must be written
    ' pointer-sized. A 32-bit process uses SetWindowLong with the handle cut to Int32.
    If IntPtr.Size = 8 Then
      SetWindowLongPtr64(p_Hwnd, GWL_HWNDPARENT, p_NewParentHwnd)
    Else
      SetWindowLong32(p_Hwnd, GWL_HWNDPARENT, p_NewParentHwnd.ToInt32())
    End If
  End Sub

  Public Shared Function GetParent(p_Hwnd As IntPtr) As IntPtr
    Return NativeGetParent(p_Hwnd)
  End Function

  ''' <summary>
  ''' True when p_AncestorHwnd is a parent of p_Hwnd at any level; with p_IncludeOwners the owner
  ''' chain counts as well.
  ''' </summary>
  Public Shared Function HasAncestor(p_Hwnd As IntPtr, p_AncestorHwnd As IntPtr, p_IncludeOwners As Boolean) As Boolean
    Dim l_Current As IntPtr = p_Hwnd
    While l_Current <> IntPtr.Zero
      Dim l_Next As IntPtr = GetAncestor(l_Current, GA_PARENT)
      ' For a top-level window GA_PARENT returns the desktop, not zero, so the WS_CHILD test is
      ' what detects top-level windows. For those, the owner, when there is one, replaces the
      ' parent as the next step.
      If p_IncludeOwners AndAlso (l_Next = IntPtr.Zero OrElse (GetWindowLong32(l_Current, GWL_STYLE) And WS_CHILD) = 0) Then
        Dim l_Owner As IntPtr = GetWindow(l_Current, GW_OWNER)
        If l_Owner <> IntPtr.Zero Then l_Next = l_Owner
      End If
      ' The zero check means an ancestor of IntPtr.Zero never matches, so such a call always
      ' returns False.
      If l_Next = p_AncestorHwnd AndAlso l_Next <> IntPtr.Zero Then Return True
      ' As an example, a button inside form F owned by window E goes button → F by GA_PARENT. F is
      ' top-level, so the next step is its owner E instead of the desktop, and E matches. The walk
      ' ends when a step returns zero.
      l_Current = l_Next
    End While
    Return False
  End Function

  Public Shared Function GetChildWindow(p_ParentHwnd As IntPtr, p_ClassName As String) As IntPtr
    ' Only direct children are searched, starting from the first. A Nothing title accepts any
    ' caption, and IntPtr.Zero is returned when nothing matches.
    Return NativeFindWindowEx(p_ParentHwnd, IntPtr.Zero, p_ClassName, Nothing)
  End Function

  Public Shared Function GetTopWindow(p_Hwnd As IntPtr) As IntPtr
    ' GetTopWindow gives the child at the top of the z-order. Repeated calls to GetNextWindow then
    ' walk down the z-order until zero is returned.
    Return NativeGetTopWindow(p_Hwnd)
  End Function

  Public Shared Function GetNextWindow(p_Hwnd As IntPtr) As IntPtr
    Return GetWindow(p_Hwnd, GW_HWNDNEXT)
  End Function

  Public Shared Function FindWindow(p_ClassName As String, p_WindowName As String) As IntPtr
    Return NativeFindWindow(p_ClassName, p_WindowName)
  End Function

  Public Shared Function FindWindowEx(p_ParentHwnd As IntPtr, p_ChildAfterHwnd As IntPtr, p_ClassName As String, p_WindowName As String) As IntPtr
    Return NativeFindWindowEx(p_ParentHwnd, p_ChildAfterHwnd, p_ClassName, p_WindowName)
  End Function
#End Region

  ''' <summary>
  ''' A system-modal error box, shown above every window even when this process has no form.
  ''' </summary>
  Public Shared Function ShowSystemModalMessageBox(p_OwnerHwnd As IntPtr, p_Text As String, p_Caption As String) As Integer
    ' MB_SYSTEMMODAL keeps the box above all other windows, and MB_ICONERROR adds the error icon.
    ' The return value is the id of the button the user pressed.
    Return MessageBox(p_OwnerHwnd, p_Text, p_Caption, MB_SYSTEMMODAL Or MB_ICONERROR)
  End Function

End Class
