' Copies a GDI+ Metafile to the Windows clipboard as an enhanced metafile through user32 and gdi32
' calls. A memory copy of the metafile handle is handed to the clipboard, and the original handle
' is deleted.
Option Explicit On


Imports System.Runtime.InteropServices
Imports System.Drawing.Imaging
Imports System.Runtime.CompilerServices
Friend Module MetafileSupport

#Region "Clipboard Support"

  Private Declare Function OpenClipboard Lib "user32.dll" (ByVal hWnd As IntPtr) _
            As Boolean

  Private Declare Function EmptyClipboard Lib "user32.dll" () As Boolean

  Private Declare Function SetClipboardData Lib "user32.dll" (ByVal uFormat As Integer, _
                                    ByVal hWnd As IntPtr) _
                                    As IntPtr

  Private Declare Function CloseClipboard Lib "user32.dll" () As Boolean

  ''' <summary>
  ''' Passing a null file name makes the copy a memory-based enhanced metafile.
  ''' </summary>
  Private Declare Function CopyEnhMetaFile Lib "gdi32.dll" Alias "CopyEnhMetaFileA" (ByVal hemfSrc As IntPtr, _
                                  ByVal hNULL As IntPtr) _
                                  As IntPtr

  Private Declare Function DeleteEnhMetaFile Lib "gdi32.dll" (ByVal hemfSrc As IntPtr) As Boolean

  Public Function PutEnhMetafileOnClipboard(ByVal hWnd As IntPtr, _
                                            ByVal mf As Metafile, _
                                            ByVal p_ClearExistingClipboardContents As Boolean) _
                                            As Boolean
  Dim bResult As Boolean = False
  Dim hEMF, hEMF2 As IntPtr
    ' check for null object value
    hEMF = mf.GetHenhmetafile
    ' After GetHenhmetafile the handle belongs to this code; it is deleted at the end whether or
    ' not the clipboard step works.
    If hEMF.Equals(New IntPtr(0)) Then Return False
    hEMF2 = CopyEnhMetaFile(hEMF, New IntPtr(0))
    If Not hEMF2.Equals(New IntPtr(0)) Then
      If OpenClipboard(hWnd) Then
        If p_ClearExistingClipboardContents Then
          EmptyClipboard()
        End If
        ' Format code 14 is passed along with the copied handle; success is judged by the call
        ' returning that same handle.
        Dim hRes As IntPtr = SetClipboardData(14, hEMF2)
        bResult = hRes.Equals(hEMF2)
        CloseClipboard()
      End If
    End If

    ' Once SetClipboardData succeeds the system owns hEMF2, so it is deleted here only when the
    ' clipboard did not take it.
    If Not bResult AndAlso Not hEMF2.Equals(New IntPtr(0)) Then DeleteEnhMetaFile(hEMF2)
    DeleteEnhMetaFile(hEMF)
    Return bResult

  End Function

#End Region

End Module
