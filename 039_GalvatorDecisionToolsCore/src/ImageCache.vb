' Keeps up to a fixed number of images as BMP-encoded byte arrays in a Visual Basic Collection
' keyed by string. When an add pushes the count past the limit, the item at index 1, the earliest
' added, is dropped. Reads do not reorder entries, so eviction is first-in first-out. Adding an
' existing key leaves the old entry in place, and each GetItem_Bitmap call decodes a new Bitmap
' from the stored bytes.
Imports System.Drawing.Imaging

Public Class ImageCache
    Private m_MaximumSizeOfCache As Integer
    Private m_Cache As New Collection

    Public Shared Function ByteArrayFromBitmap(ByVal p_Bitmap As Bitmap) As Byte()
        If p_Bitmap Is Nothing Then Return Nothing
        Dim retVal As Byte()
        ' The capacity guesses four bytes per pixel plus room for the header; ToArray returns only
        ' the bytes actually written.
        Using ms As New IO.MemoryStream(4 * p_Bitmap.Height * p_Bitmap.Width + 100)
            p_Bitmap.Save(ms, ImageFormat.Bmp)
            retVal = ms.ToArray
        End Using
        Return retVal
    End Function

    Public Shared Function BitmapFromByteArray(ByVal p_ByteArray As Byte()) As Bitmap
        Dim retVal As Bitmap = Nothing
        If p_ByteArray IsNot Nothing Then
            ' The stream is left open because the bitmap keeps reading from it for its lifetime.
            Dim ms As New IO.MemoryStream(p_ByteArray)
            retVal = New Bitmap(ms)
        End If
        Return retVal
    End Function

    Public Sub New(ByVal p_MaximumSizeOfCache As Integer)
        If p_MaximumSizeOfCache < 1 Then Throw New ArgumentOutOfRangeException("MaximumSizeOfCache")
        m_MaximumSizeOfCache = p_MaximumSizeOfCache
    End Sub

    Public Function HasItem(ByVal p_ItemKey As String) As Boolean
        Return m_Cache.Contains(p_ItemKey)
    End Function

    Public Sub AddItem(ByVal p_ItemKey As String, ByVal p_Bytes As Byte())
        ' Collection keys compare case-insensitively, so keys that differ only in case count as
        ' the same item.
        If m_Cache.Contains(p_ItemKey) Then Exit Sub

        m_Cache.Add(p_Bytes, p_ItemKey)
        If m_Cache.Count > m_MaximumSizeOfCache Then m_Cache.Remove(1)

    End Sub
    Public Sub AddItem(ByVal p_ItemKey As String, ByVal p_Bitmap As Bitmap)
        If m_Cache.Contains(p_ItemKey) Then Exit Sub

        Dim ba As Byte() = ByteArrayFromBitmap(p_Bitmap)

        m_Cache.Add(ba, p_ItemKey)
        If m_Cache.Count > m_MaximumSizeOfCache Then m_Cache.Remove(1)
    End Sub

    Public Function GetItem_ByteArray(ByVal p_ItemKey As String) As Byte()
        If m_Cache.Contains(p_ItemKey) Then
            Return CType(m_Cache(p_ItemKey), Byte())
        Else
            Return Nothing
        End If
    End Function

    Public Function GetItem_Bitmap(ByVal p_ItemKey As String) As Bitmap
        If m_Cache.Contains(p_ItemKey) Then
            Return BitmapFromByteArray(CType(m_Cache(p_ItemKey), Byte()))
        Else
            Return Nothing
        End If
    End Function
    Public Sub RemoveItem(ByVal p_ItemKey As String)
        Try
            ' Removing a key that is absent raises an error, which is swallowed here.
            m_Cache.Remove(p_ItemKey)
        Catch
        End Try
    End Sub

    Public Sub Clear()
        m_Cache = New Collection
    End Sub
End Class
