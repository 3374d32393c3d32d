Option Strict On

Imports System.Drawing
Imports System.Text
Imports System.IO

''' <summary>
''' Wraps a BinaryReader to provide access to a serialized graph datastream.
''' </summary>
Friend Class GraphReader
    Inherits BinaryReader

    ''' <summary>
    ''' Creates a GraphReader from a serialization string as produced by GraphWriter.SerializationString.
    ''' </summary>
    ''' <param name="p_SerializationString">String to deserialize.</param>
    Public Shared Function FromSerializionString(p_SerializationString As String) As GraphReader
        ' The string must start with the four-character "GF1_" prefix, and the rest is Base64.
        ' Invalid Base64 raises FormatException from Convert.FromBase64String.
        If p_SerializationString.StartsWith("GF1_") = False Then
            Throw New ArgumentException("Unrecognized deserialization string format.")
        End If
        Return New GraphReader(p_SerializationString.Remove(0, 4))
    End Function

    Private Sub New(p_EncodedString As String)
        ' The UTF8Encoding throws on invalid bytes instead of substituting characters, so a
        ' corrupted string read by ReadString raises an exception.
        MyBase.New(New MemoryStream(Convert.FromBase64String(p_EncodedString)), New UTF8Encoding(False, True))
    End Sub

#Region " IDisposable Support "
    ''' <summary>
    ''' Disposes of the object and its managed resources.
    ''' </summary>
    Public Overloads Sub Dispose()
        Dispose(True)
    End Sub

    ''' <summary>
    ''' Disposes of any managed or unmanaged resources used by this object.
    ''' </summary>
    ''' <param name="disposing">True if being called from Dispose();
    ''' False if being called from the destructor in an emergency.</param>
    Protected Overrides Sub Dispose(disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub
#End Region

    ''' <summary>
    ''' Begins reading a graph from the serialization string.
    ''' </summary>
    ''' <param name="p_ExpectedMagicNumber">Magic number that identifies a particular class of graph objects.</param>
    ''' <remarks>Throws an exception if the data doesn't match the type of graph class requested.</remarks>
    Public Sub BeginReadingGraph(p_ExpectedMagicNumber As Integer)
        ' The header layout is: an Int32 magic number, Int16 major and minor versions, an
        ' Int16 total size, a byte giving the offset count, and then that many Int16 offsets.
        If ReadInt32() <> p_ExpectedMagicNumber Then
            Throw New InvalidOperationException("Serialized graph information does not match the graph type.")
        End If
        m_MajorVersion = ReadInt16()
        m_MinorVersion = ReadInt16()
        ' Only the major version is checked. Any minor version under major 0 or 1 is read, and
        ' newer fields are gated through SeekOffset and Version.
        If m_MajorVersion > 1 Then
            Throw New InvalidOperationException("Serialized graph information has a newer file format than can be read.")
        End If
        m_TotalSize = ReadInt16()
        Dim numOffsets As Integer = ReadByte()
        ' A count of zero gives an empty table, so every SeekOffset returns False and callers
        ' keep their defaults.
        ReDim m_OffsetTable(numOffsets - 1)

        For offsetIndex As Integer = 0 To numOffsets - 1
            m_OffsetTable(offsetIndex) = ReadInt16()
        Next
    End Sub
    Private m_MajorVersion As Short
    Private m_MinorVersion As Short
    Private m_TotalSize As Short
    Private m_OffsetTable As Short()

    ''' <summary>
    ''' Allows control sections of the graph object to be located in any order 
    ''' if their offset is stored in the offset table.
    ''' </summary>
    ''' <param name="p_WhichOffset">Offset whose position in the data offset table is desired.</param>
    ''' <remarks>Returns False if the offset doesn't exist in the table.</remarks>
    Public Function SeekOffset(p_WhichOffset As OffsetTableItem) As Boolean
        ' An item beyond the table counts as absent, which lets streams with shorter tables
        ' load. A stored 0 also means absent: position 0 holds the magic number, so no block
        ' can start there. Offsets are absolute from the stream start, and Int16 limits them
        ' to 32767.
        If p_WhichOffset < 0 Or p_WhichOffset > m_OffsetTable.Length - 1 Then
            Return False
        ElseIf m_OffsetTable(p_WhichOffset) = 0 Then
            Return False
        End If
        MyBase.BaseStream.Seek(m_OffsetTable(p_WhichOffset), SeekOrigin.Begin)
        Return True
    End Function


    ''' <summary>
    ''' Reads a block offset.
    ''' </summary>
    ''' <param name="p_SmallMarker">True to read a byte as the block offset, False to read a 16-bit value.</param>
    ''' <remarks>Use 8-bit small markers for small blocks whose lengths are always less than 256;
    ''' otherwise use the default of 16-bit long-form markers.</remarks>
    Public Function ReadBlockOffset(Optional p_SmallMarker As Boolean = False) As Integer
        If p_SmallMarker Then
            ' Position is evaluated before the marker is read, so the result counts from the
            ' marker's first byte. For example, a marker at position 100 with value 20 returns
            ' 120.
            Return CInt(MyBase.BaseStream.Position + ReadByte())
        Else
            Return CInt(MyBase.BaseStream.Position + ReadInt16())
        End If
    End Function

    ''' <summary>
    ''' Sets the read position to point to the end of the block given the starting offset of a block.
    ''' </summary>
    ''' <param name="p_BlockOffset">The starting offset of a block.</param>
    ''' <remarks>You must call this function after you are done reading a block
    ''' in order to make sure that your read is identical to the amount written.</remarks>
    Public Sub AdvanceToBlockEnd(p_BlockOffset As Integer)
        ' Seeking to the stored end skips any trailing bytes in the block that the caller did
        ' not read.
        MyBase.BaseStream.Seek(p_BlockOffset, SeekOrigin.Begin)
    End Sub

    ''' <summary>
    ''' Reads a color out of the serialized form.
    ''' </summary>
    Public Function ReadColor() As Color
        Dim colorType As Byte = ReadByte()
        ' A type byte of 0 is followed by alpha, red, green and blue. &HFF means Color.Empty.
        ' Any other byte is cast to KnownColor.
        Select Case colorType
            Case 0  '** custom ARGB color
                Dim thered, theGreen, theBlue, theAlpha As Byte
                theAlpha = ReadByte()
                thered = ReadByte()
                theGreen = ReadByte()
                theBlue = ReadByte
                Return Color.FromArgb(CInt(theAlpha), CInt(thered), CInt(theGreen), CInt(theBlue))

            Case &HFF   '** empty
                Return Color.Empty

            Case Else       '** knowncolor
                Return Color.FromKnownColor(CType(colorType, KnownColor))
        End Select
    End Function

    ''' <summary>
    ''' Reads a Font out of the serialized form.
    ''' </summary>
    Public Function ReadFont() As Font
        Select Case ReadByte()
            Case 1      '** Valid font
                ' All four fields are read before the font is built, so the stream stays
                ' aligned even if construction fails. A failure returns Nothing, the same as
                ' the default-font marker.
                Dim fontName As String = ReadString()
                Dim fontSize As Single = ReadSingle()
                Dim theStyle As FontStyle = CType(ReadInt32(), FontStyle)
                Dim fontCharSet As Byte = ReadByte()

                On Error Resume Next
                Dim theFont As New Font(fontName, fontSize, theStyle, GraphicsUnit.Point, fontCharSet)
                If Err.Number <> 0 Then
                    theFont = Nothing
                End If
                On Error GoTo 0

                Return theFont

            Case Else  '** empty (on error or intentional default font)
                Return Nothing
        End Select
    End Function

    ''' <summary>
    ''' Gets the version of the file that is currently being read as major version * 1000 + minor version,
    ''' e.g. 1006 indicates version 1.6.
    ''' </summary>
    ''' <value>The current version number.</value>
    Friend ReadOnly Property Version As Integer
        Get
            ' For example, major 1 and minor 3 give 1003. The minor version must stay below
            ' 1000 for this number to be unambiguous.
            Return m_MajorVersion * 1000 + m_MinorVersion
        End Get
    End Property
End Class
