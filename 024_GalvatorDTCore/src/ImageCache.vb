' Keeps a bounded cache of images stored as BMP-encoded byte arrays under string keys. Bitmaps are
' encoded when added and decoded again on every read. When the count passes the maximum, the
' earliest remaining entry is dropped, so the cache behaves as first-in, first-out.
Imports System.Drawing
Imports System.IO

Public Class ImageCache

    Private m_MaximumSizeOfCache As Integer
    Private m_Cache As New Collection

    Public Shared Function ByteArrayFromBitmap(p_Bitmap As Bitmap) As Byte()
        If p_Bitmap Is Nothing Then Return Nothing
        ' Sizes the stream for about four bytes per pixel plus header room, to limit regrowth
        ' while saving.
        Using ms As New MemoryStream(4 * p_Bitmap.Height * p_Bitmap.Width + 100)
            p_Bitmap.Save(ms, System.Drawing.Imaging.ImageFormat.Bmp)
            Return ms.ToArray()
        End Using
    End Function

    Public Shared Function BitmapFromByteArray(p_ByteArray() As Byte) As Bitmap
        Dim r As Bitmap = Nothing

        If p_ByteArray IsNot Nothing Then
            ' The stream is left open because the bitmap keeps reading from it for its lifetime.
            Dim ms As New MemoryStream(p_ByteArray)
            r = New Bitmap(ms)
        End If

        Return r

    End Function

    Public Sub New(p_MaximumSizeOfCache As Integer)
        If p_MaximumSizeOfCache < 1 Then Throw New ArgumentOutOfRangeException("MaximumSizeOfCache")
        m_MaximumSizeOfCache = p_MaximumSizeOfCache
    End Sub

    Public Function HasItem(p_ItemKey As String) As Boolean
        Return m_Cache.Contains(p_ItemKey)
    End Function

    Public Sub AddItem(p_ItemKey As String, p_Bytes() As Byte)
        ' An existing key is kept as is; adding again does not replace or refresh it.
        If m_Cache.Contains(p_ItemKey) Then Exit Sub
        m_Cache.Add(p_Bytes, p_ItemKey)
        ' Collection indices start at 1 and keep insertion order, so this removes the oldest
        ' entry.
        If m_Cache.Count > m_MaximumSizeOfCache Then m_Cache.Remove(1)
    End Sub

    Public Sub AddItem(p_ItemKey As String, p_Bitmap As Bitmap)
        If m_Cache.Contains(p_ItemKey) Then Exit Sub
        Dim bytes() As Byte = ByteArrayFromBitmap(p_Bitmap)
        m_Cache.Add(bytes, p_ItemKey)
        If m_Cache.Count > m_MaximumSizeOfCache Then m_Cache.Remove(1)
    End Sub

    Public Function GetItem_ByteArray(p_ItemKey As String) As Byte()
        If m_Cache.Contains(p_ItemKey) Then
            Return m_Cache(p_ItemKey)
        Else
            Return Nothing
        End If
    End Function

    Public Function GetItem_Bitmap(p_ItemKey As String) As Bitmap
        If m_Cache.Contains(p_ItemKey) Then
            ' Each call builds a new Bitmap from the stored bytes, so callers own and must dispose
            ' what they get.
            Return BitmapFromByteArray(m_Cache(p_ItemKey))
        Else
            Return Nothing
        End If
    End Function

    Public Sub RemoveItem(p_ItemKey As String)
        Try
            ' Removing a missing key throws, and that exception is swallowed here.
            m_Cache.Remove(p_ItemKey)
        Catch
            ' ignore
        End Try
    End Sub

    Public Sub Clear()
        m_Cache = New Collection
    End Sub

End Class
