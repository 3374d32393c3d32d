Imports System.Text
Imports System.IO
Imports System.Drawing

''' <summary>
''' Implements binary writing methods ideally suited to Graph Writing
''' </summary>
''' <remarks>
''' Various offsets and lengths internal to the Graph structure are written out
''' as two-byte integers.
''' </remarks>
Friend Class GraphWriter
    Inherits BinaryWriter

    Public Sub New()
        ' Strings are written as UTF-8 without a byte-order mark. The second flag makes
        ' invalid characters throw instead of being silently replaced.
        MyBase.New(New MemoryStream(500), New UTF8Encoding(False, True))
    End Sub
    Public Overloads Sub Dispose()
        Dispose(True)
    End Sub
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    ''' <summary>
    ''' Writes the first few bytes at the beginning of a Graph definition string.
    ''' </summary>
    ''' <param name="p_GraphMagicNumber">Magic number used to identify different graph types</param>
    Public Sub StartWritingGraph(ByVal p_GraphMagicNumber As Integer)
        ' Just jump down the required number of bytes for the heading and offset table.  The last values in the numerical are where
        ' we write the size of the graph when we are finished.
        MyBase.Write(p_GraphMagicNumber)
        ' Header layout is a 4-byte magic number, version, finishing-offsets length, graph
        ' size and offset count. That is 11 bytes, so the offset table starts at byte 11 and
        ' graph content at byte 35.
        MyBase.Write(CShort(1)) ' File-format version number
        MyBase.Write(CShort(16)) ' "Finishing offsets" of length 16 bytes follow
        MyBase.Write(CShort(0)) ' Graph Size file offset -- to be filled out later
        ' Must match the 12 entries of m_OffsetTable and the 0 To 11 loop in
        ' FinishWritingGraph.
        MyBase.Write(CByte(12)) ' 12 offsets in offset table

        ' Remember where the offset table starts
        m_StartOfOffsetTable = BaseStream.Position

        ' Jump over the offset table
        Seek(12 * 2, SeekOrigin.Current)
    End Sub

    ''' <summary>
    ''' Sets the "Graph Length" in the header to the appropriate value as well as
    ''' writing the actual Graph Offset table.
    ''' </summary>
    Public Sub FinishWritingGraph()
        ' If the graph size is less than 32,767 bytes, it will be represented just
        ' fine by a 2-byte integer.
        If Me.BaseStream.Position > Int16.MaxValue Then
            ' Sizes and offsets are stored as Int16, so a stream longer than 32,767 bytes
            ' cannot be described.
            Throw New InvalidOperationException("Graph stream is too large.")
        End If

        Dim l_CurrentLocation As Integer = CType(Me.BaseStream.Position, Integer)

        ' Seek to the graph size field
        Seek(4 + 2 + 2, SeekOrigin.Begin) ' 4 = FileTypeTag(4), 2 = FileVersion(2), 2 = Finishing offsets length(2)
        ' The size is the stream position at the time of the call. Call this after all content
        ' is written, or call it again after further writes.
        MyBase.Write(CShort(l_CurrentLocation))

        ' And write out the offset table
        Seek(4 + 2 + 2 + 2 + 1, SeekOrigin.Begin) ' 4 = FileTypeTag(4), 2 = FileVersion(2), 2 = Finishing offsets length(2), 2 = GraphLength(2), 1 = Offset count(1)
        ' Offsets are held only in memory until here, so WriteCurrentOffset must come before
        ' this call. Entries never set are written as zero.
        For i As Integer = 0 To 11
            MyBase.Write(m_OffsetTable(i))
        Next

        ' And jump back to where we were before
        Seek(l_CurrentLocation, SeekOrigin.Begin)
    End Sub

    ''' <summary>
    ''' Every call to this function should be followed by a call to
    ''' <see cref="SetBlockMarker">SetBlockMarker</see>
    ''' </summary>
    ''' <returns>Location of block marker</returns>
    Public Function ReserveBlockMarker(Optional ByVal p_SmallMarker As Boolean = False) As Integer
        ' Pass the returned position back to SetBlockMarker with the same p_SmallMarker value,
        ' or the length lands on the wrong bytes.
        Dim l_ReturnValue As Integer = CInt(BaseStream.Position)
        If p_SmallMarker Then
            MyBase.Write(CByte(0))
        Else
            MyBase.Write(CShort(0))
        End If
        Return l_ReturnValue
    End Function

    ''' <summary>
    ''' Sets the length of the block just ending to the correct value.
    ''' </summary>
    ''' <param name="p_BlockPosition">Position of block marker previously returned by <see cref="ReserveBlockMarker">ReserveBlockMarker</see></param>
    Public Sub SetBlockMarker(ByVal p_BlockPosition As Integer, Optional ByVal p_SmallMarker As Boolean = False)
        ' The stored length counts from the marker's own position, so it includes the marker
        ' bytes. A 2-byte marker at 40 with the block ending at 60 stores 20.
        Dim l_EndOfBlock As Integer = CInt(BaseStream.Position)
        Seek(p_BlockPosition, SeekOrigin.Begin)
        If p_SmallMarker Then
            ' A one-byte marker limits the block to 255 bytes; CByte throws OverflowException
            ' beyond that.
            MyBase.Write(CByte(l_EndOfBlock - p_BlockPosition))
        Else
            MyBase.Write(CShort(l_EndOfBlock - p_BlockPosition))
        End If
        ' Returning to the end of the block keeps later writes appending after it, so markers
        ' can be nested.
        Seek(l_EndOfBlock, SeekOrigin.Begin)
    End Sub

    ''' <summary>
    ''' Stores the current stream offset into an offset table
    ''' </summary>
    ''' <param name="p_WhichElement">Which offset data element to store</param>
    Public Sub WriteCurrentOffset(ByVal p_WhichElement As OffsetTableItem)
        If p_WhichElement < 0 Or p_WhichElement > 12 Then
            Throw New ArgumentOutOfRangeException("WhichElement")
        End If
        ' Offsets are kept as Short, so positions past 32,767 are rejected rather than
        ' wrapped.
        If Me.BaseStream.Position > Int16.MaxValue Then
            Throw New InvalidOperationException("File offset is too large.")
        End If
        m_OffsetTable(p_WhichElement) = CType(Me.BaseStream.Position, Short)
    End Sub

    ''' <summary>
    ''' Writes a color in a very efficient 1-byte format
    ''' </summary>
    ''' <param name="p_Color">Color to write</param>
    ''' <remarks>
    ''' Will save standard colors, custom colors and 'Empty' color efficiently
    ''' </remarks>
    Public Overloads Sub Write(ByVal p_Color As Color)
        If p_Color.IsEmpty Then
            ' KnownColor values start at 1 and stay below 255, so 255 (empty) and 0 (custom
            ' ARGB follows) never clash with a known color.
            MyBase.Write(CByte(255))
        ElseIf p_Color.IsKnownColor Then
            ' A color built with FromArgb is not a known color even when its ARGB matches one,
            ' so it takes the 5-byte form.
            MyBase.Write(CByte(p_Color.ToKnownColor))
        Else
            ' Write in an efficient fashion -- 5 bytes corresponding to 'System.Drawing.Color.FromArgb(Alpha, Red, Green, Blue)
            MyBase.Write(CByte(0))
            ' Write out ARGB sequentially to minimize compressed file size
            MyBase.Write(p_Color.A)
            MyBase.Write(p_Color.R)
            MyBase.Write(p_Color.G)
            MyBase.Write(p_Color.B)
        End If
    End Sub


    ''' <summary>
    ''' Writes out a font object
    ''' </summary>
    Public Overloads Sub Write(ByVal p_Font As Font)
        If p_Font Is Nothing Then
            MyBase.Write(CByte(0)) ' Only write a zero for a non-existent font
        Else
            ' After the flag come the length-prefixed family name, the size in points, the
            ' style as Int32 and the character set.
            MyBase.Write(CByte(1)) ' Non-zero value indicates font follows
            Write(p_Font.FontFamily.Name)
            MyBase.Write(p_Font.SizeInPoints)
            MyBase.Write(CInt(p_Font.Style))
            MyBase.Write(CByte(p_Font.GdiCharSet))
        End If
    End Sub

    ''' <summary>
    ''' Returns the Graph data in a text string which can be placed in a TextBox, etc.
    ''' </summary>
    Public Function GetEncodedString() As String
        ' ToArray copies the whole stream regardless of the current position. Call this after
        ' FinishWritingGraph so the header size and offset table are filled in.
        Return "GF1_" & System.Convert.ToBase64String(CType(BaseStream, MemoryStream).ToArray)
    End Function

    ' Private member data
    Dim m_StartOfOffsetTable As Long
    Dim m_OffsetTable(11) As Short

End Class
