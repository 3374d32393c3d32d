' Reads graph settings stored as a "GF1_" prefix followed by Base64 of a little-endian binary
' stream. Callers must call BeginReadingGraph first: it checks the magic number and version and
' loads the table of section offsets that SeekOffset jumps to. Each element then seeks its own
' section. It may read a length marker with ReadBlockOffset and later skip to that end with
' AdvanceToBlockEnd. Colors and fonts are decoded from their marker-byte encodings.
Imports System.IO
Imports System.Text
Imports System.Drawing

Friend Module Serialization
    Public Const FILE_SIZE_LOCATION As Int16 = 8
    ''' <summary>
    ''' These positions follow from the header that BeginReadingGraph reads. The magic number (4
    ''' bytes) and two version Int16s put the total size at byte 8. After the total size and the
    ''' 1-byte count, the table starts at byte 11.
    ''' </summary>
    Public Const STARTING_POSITION_OF_OFFSET_TABLE As Int16 = 11
    Public Const NUM_OFFSETS_IN_OFFSET_TABLE As Byte = 12
    Public Const MAJOR_FILE_VERSION As Int16 = 1
    Public Const MINOR_FILE_VERSION As Int16 = 16
End Module

Friend Class GraphReader
    Inherits BinaryReader

    Dim m_MajorVersion As Int16
    Dim m_MinorVersion As Int16
    Dim m_TotalSize As Int16
    Dim m_OffsetTable() As Int16

    Public Shared Function FromSerializionString(ByVal p_SerializationString As String) As GraphReader
        If Not p_SerializationString.StartsWith("GF1_") Then
            Throw New ArgumentException("Unrecognized deserialization string format.")
        End If

        Return New GraphReader(p_SerializationString.Remove(0, 4))
    End Function

    Private Sub New(ByVal p_EncodedString As String)
        ' Invalid Base64 throws FormatException, and the encoding throws on invalid UTF-8 when
        ' strings are read.
        MyBase.New(New MemoryStream(System.Convert.FromBase64String(p_EncodedString)), New UTF8Encoding(False, True))
    End Sub
    Public Overloads Sub Dispose()
        Dispose(True)
    End Sub
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub
    Public Sub BeginReadingGraph(ByVal p_ExpectedMagicNumber As Int32)
        Dim num_offsets As Byte
        Dim i As Int32
        Dim graphmagicNumberindex As Int32

        graphmagicNumberindex = Me.ReadInt32()
        If graphmagicNumberindex <> p_ExpectedMagicNumber Then
            Throw New InvalidOperationException("Serialized graph information does not match the graph type.")
        End If

        m_MajorVersion = Me.ReadInt16()
        m_MinorVersion = Me.ReadInt16()
        ' Only a newer major version is refused; a newer minor version of the same major is read.
        If m_MajorVersion > MAJOR_FILE_VERSION Then
            Throw New InvalidOperationException("Serialized graph information has a newer file format than can be read.")
        End If

        m_TotalSize = Me.ReadInt16()
        num_offsets = Me.ReadByte()

        ReDim m_OffsetTable(num_offsets - 1)
        For i = 0 To num_offsets - 1
            m_OffsetTable(i) = Me.ReadInt16()
        Next
    End Sub
    Public Function SeekOffset(ByVal p_WhichOffset As OffsetTableItem) As Boolean

        ' An index past the end of the table, as in a file with fewer sections, means the section
        ' was not saved, and so does a zero entry. The caller then uses defaults.
        If p_WhichOffset < 0 Or p_WhichOffset > m_OffsetTable.Length - 1 Then
            Return False
        End If

        If m_OffsetTable(p_WhichOffset) = 0 Then
            Return False
        End If

        Me.BaseStream.Seek(m_OffsetTable(p_WhichOffset), System.IO.SeekOrigin.Begin)
        Return True

    End Function
    Public Function ReadBlockOffset(Optional ByVal p_SmallMarker As Boolean = False) As Int32
        If p_SmallMarker Then
            ' Position is read before the length marker, so the result is the absolute end of a
            ' block whose length counts from the marker itself. For example, a marker at 40
            ' holding 12 gives 52.
            Return Me.BaseStream.Position + Me.ReadByte
        End If
        Return Me.BaseStream.Position + Me.ReadInt16
    End Function
    Public Sub AdvanceToBlockEnd(ByVal p_BlockOffset As Int32)
        Me.BaseStream.Seek(p_BlockOffset, System.IO.SeekOrigin.Begin)
    End Sub
    Public Function ReadColor() As Color
        Dim first_byte As Byte
        Dim red, green, blue, alpha As Byte


        first_byte = Me.ReadByte
        ' Byte 0 is followed by four component bytes passed to Color.FromArgb in stored order.
        ' Byte 255 stands for an empty (automatic) color, and any other value is a KnownColor
        ' number.
        Select Case first_byte
            Case CByte(0)
                red = Me.ReadByte()
                green = Me.ReadByte()
                blue = Me.ReadByte()
                alpha = Me.ReadByte
                Return Color.FromArgb(red, green, blue, alpha)
            Case 255
                Return Color.Empty
            Case Else
                Return Color.FromKnownColor(CType(first_byte, System.Drawing.KnownColor))
        End Select

    End Function
    Public Function ReadFont() As Font
        Dim first_byte As Byte
        Dim strName As String
        Dim fs As FontStyle
        Dim cs As Byte
        Dim vl As Single

        Dim f As Font

        first_byte = Me.ReadByte
        ' Marker 1 means name, point size, style and character set follow. Any other marker, or a
        ' font that GDI+ refuses to build, gives Nothing.
        If first_byte = 1 Then
            strName = Me.ReadString()
            vl = Me.ReadSingle()
            fs = Me.ReadInt32()
            cs = Me.ReadByte()
            On Error Resume Next
            f = New Font(strName, vl, fs, GraphicsUnit.Point, cs)
            If Err.Number <> 0 Then
                f = Nothing
            End If
            On Error GoTo 0
            Return f
        End If

        Return Nothing

    End Function
    Friend ReadOnly Property Version() As Int32
        Get
            ' Major 1, minor 16 gives 1016, so versions compare as single integers.
            Return m_MajorVersion * 1000 + m_MinorVersion
        End Get
    End Property

End Class
