' Maps each CustomCursor value to a Windows cursor, building it from embedded resource bytes on
' first request and caching it for later calls. GetCustomCursor first checks the shared cache and
' then picks the resource for the value. It writes the bytes to a temporary .cur file, loads that
' file through the Win32 LoadCursorFromFile call and wraps the returned handle in a WinForms
' Cursor.
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Windows.Forms

Public Enum CustomCursor
  Distribution
  DistributionOverlay
  Scatter
  ScatterOverlay
  NoDrop
  Accept
  Open
  CopyCursor
  GraphDropRemoveDataPoint
  PieCircle
End Enum

Public Class CustomCursors
  <DllImport("user32.dll")>
  Private Shared Function LoadCursorFromFile(lpFileName As String) As IntPtr
  End Function

  ''' <summary>
  ''' Holds one Cursor per value once it is loaded, and every later request returns that same
  ''' instance, so callers share it and should not dispose it.
  ''' </summary>
  Private Shared s_CachedCursors As New Dictionary(Of CustomCursor, Cursor)

  Public Shared Function GetCustomCursor(p_WhichCursor As CustomCursor) As Cursor
    Dim l_CursorFullAnim As Cursor = Nothing
    If s_CachedCursors.TryGetValue(p_WhichCursor, l_CursorFullAnim) Then
      Return l_CursorFullAnim
    End If
    Dim l_Bytes As Byte()
    Select Case p_WhichCursor
      Case CustomCursor.Distribution
        l_Bytes = My.Resources.DistributionCursor
      Case CustomCursor.DistributionOverlay
        l_Bytes = My.Resources.DistributionOverlayCursor
      Case CustomCursor.Scatter
        l_Bytes = My.Resources.ScatterCursor
      Case CustomCursor.ScatterOverlay
        l_Bytes = My.Resources.ScatterOverlayCursor
      Case CustomCursor.Accept
        l_Bytes = My.Resources.AcceptCursor
      Case CustomCursor.Open
        l_Bytes = My.Resources.OpenCursor
      Case CustomCursor.CopyCursor
        l_Bytes = My.Resources.CopyCursor
      Case CustomCursor.GraphDropRemoveDataPoint
        l_Bytes = My.Resources.GraphDropRemoveDataPointCursor
      Case CustomCursor.PieCircle
        l_Bytes = My.Resources.PieCircleCursor
      Case CustomCursor.NoDrop
        ' The system's no-drop cursor serves; it needs no resource.
        s_CachedCursors.Add(p_WhichCursor, Cursors.No)
        Return Cursors.No
      Case Else
        ' Reached by a value that has no case above, such as an integer cast to CustomCursor or a
        ' new enum member added without a matching resource case.
        Throw New ArgumentOutOfRangeException("CustomCursor")
    End Select
    ' Every cursor is written to this same file name, so each new load overwrites the previous
    ' file; LoadCursorFromFile reads it straight away.
    Dim l_TempPath As String = Path.GetTempPath() & "GalvatorCustomCursor.cur"
    File.WriteAllBytes(l_TempPath, l_Bytes)
    Dim l_Handle As System.IntPtr = LoadCursorFromFile(l_TempPath)
    l_CursorFullAnim = New Cursor(l_Handle)
    s_CachedCursors.Add(p_WhichCursor, l_CursorFullAnim)
    Return l_CursorFullAnim
  End Function
End Class
