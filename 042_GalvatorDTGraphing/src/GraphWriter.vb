''' <summary>
''' Builds one graph block in memory: a fixed header, a table of 12 section offsets, then the
''' sections. The offsets and the total size are stored as signed shorts, so the whole block must
''' stay within 32767 bytes.
''' </summary>
Friend Class GraphWriter
  Inherits System.IO.BinaryWriter

#Region "Private Member Variables"
  ''' <summary>
  ''' Where the offset table starts
  ''' </summary>
  Private m_StartOfOffsetTable As Long

  ''' <summary>
  ''' This is where we store all our offsets as we write to disk
  ''' </summary>
  Private m_OffsetTable(11) As Short

#End Region ' Private Member Variables

#Region "Construction and Destruction"
  Public Sub New()
    ' The 500-byte capacity is only a starting size, and the stream grows as needed. The encoding
    ' writes no byte order mark and throws on text it cannot encode.
    MyBase.New(New System.IO.MemoryStream(500), New System.Text.UTF8Encoding(False, True))

  End Sub

#Region "IDisposable Support"
  Public Overloads Sub Dispose()
    Dispose(True)
  End Sub

  Protected Overrides Sub Dispose(ByVal disposing As Boolean)
    MyBase.Dispose(disposing)
  End Sub
#End Region ' IDisposable Support

#End Region ' Construction and Destruction

#Region "Reading and Writing"

  ''' <summary>
  ''' Begin writing a new Graph
  ''' </summary>
  ''' <param name="p_GraphMagicNumber">The Graph's magic number changes if it is possible that
  ''' an older version of @RISK will mis-interpret the new version of the graph file as being 
  ''' better than it really is (and thus crash).  Fortunately this rarely happens.</param>
  Public Sub StartWritingGraph(p_GraphMagicNumber As Integer)
    ' We serialize a header
    Write(p_GraphMagicNumber)

    ' The version number of the current format.
    Write(CType(1, Short))

    ' The minimal version of the same format necessary to understand this file.  If this 
    ' number is higher than the maximum version known by a client, it should report an 
    ' error at reading time, rather than giving garbage to the user.  You incremement this
    ' number if you remove a field which older clients will require.
    Write(CType(19, Short))

    ' Size: we write a short which will never change, and it will let us know how far
    ' the user can skip.
    Write(CType(0, Short))

    ' For versions before 4.0, the oldest client that could open this file.  For newer 
    ' versions (at least for 4.5), we use this slot to store the version header.  Older 
    ' versions can thus gag and die, as they should. 
    Write(CType(12, Byte))

    ' We save room for our table here
    m_StartOfOffsetTable = BaseStream.Position
    ' The header so far is 11 bytes: magic (4), version (2), minimal version (2), size (2) and one
    ' byte. The offset table fills bytes 11 to 34. Skipping past it leaves zeros there until
    ' FinishWritingGraph writes the table.
    Seek(CType(2 * 12, Int32), System.IO.SeekOrigin.Current)
  End Sub

  ''' <summary>
  ''' Finish writing a Graph
  ''' </summary>
  Public Sub FinishWritingGraph()

    ' Adjust offsets
    If Me.BaseStream.Position > Short.MaxValue Then
      Throw New InvalidOperationException("Graph stream is too large.") ' should never happen
    End If
    ' Positions 8 and 11 below must match the header layout written in StartWritingGraph.
    Dim end_of_file As Integer = CType(Me.BaseStream.Position, Integer)

    ' Write file size
    Seek(8, System.IO.SeekOrigin.Begin)
    Write(CType(end_of_file, Short))

    ' Write byte table
    Seek(11, System.IO.SeekOrigin.Begin)
    For i As Integer = 0 To 11
      Write(m_OffsetTable(i))
    Next

    ' Put us back where we started
    Seek(end_of_file, System.IO.SeekOrigin.Begin)
  End Sub

  ''' <summary>
  ''' Save the current offset in the table as a 2-byte value
  ''' </summary>
  Public Sub WriteCurrentOffset(p_WhichElement As OffsetTableItem)

    ' Adjust offsets
    If ((CType(p_WhichElement, Integer) < 0) Or (CType(p_WhichElement, Integer) > 12)) Then
      Throw New ArgumentOutOfRangeException("WhichElement")
    End If

    If (Me.BaseStream.Position > Short.MaxValue) Then
      Throw New InvalidOperationException("File offset is too large.") ' should never happen
    End If
    ' Only the latest call for each element is kept. Elements never recorded stay 0.
    m_OffsetTable(CType(p_WhichElement, Integer)) = CType(Me.BaseStream.Position, Short)
  End Sub ' WriteCurrentOffset

  ''' <summary>
  ''' Returns where the placeholder starts. Pass it, with the same size flag, to SetBlockMarker once
  ''' the block has been written.
  ''' </summary>
  Public Function ReserveBlockMarker(Optional p_SmallMarker As Boolean = False) As Integer
    ReserveBlockMarker = CType(BaseStream.Position, Integer)
    If p_SmallMarker Then
      Write(CType(0, Byte))
    Else
      Write(CType(0, Short))
    End If
  End Function

  Public Sub SetBlockMarker(p_BlockPosition As Integer, Optional p_SmallMarker As Boolean = False)
    Dim j As Integer = CType(BaseStream.Position, Integer)
    Seek(p_BlockPosition, System.IO.SeekOrigin.Begin)
    If p_SmallMarker Then
      ' The stored length counts from the marker's first byte, so it includes the marker itself.
      ' Example: a marker at 40 with the position at 52 stores 12. A small marker can only hold 0
      ' to 255.
      Write(CType(j - p_BlockPosition, Byte))
    Else
      Write(CType(j - p_BlockPosition, Short))
    End If
    ' Return to the end so that later writes append after the block.
    Seek(j, System.IO.SeekOrigin.Begin)
  End Sub

  ''' <summary>
  ''' Writes out a color
  ''' </summary>
  ''' <param name="p_Color"></param>
  ''' <remarks></remarks>
  Public Overloads Sub Write(p_Color As Color)

    ' The first byte tags the form: 255 is empty, 0 is a custom color followed by A, R, G and B,
    ' and any other value is a KnownColor.
    If p_Color.IsEmpty Then
      Write(CType(255, Byte))
    ElseIf (p_Color.IsKnownColor) Then
      Write(CType(p_Color.ToKnownColor, Byte))
    Else
      Write(CType(0, Byte))
      Write(p_Color.A)
      Write(p_Color.R)
      Write(p_Color.G)
      Write(p_Color.B)
    End If

  End Sub

  Public Overloads Sub Write(p_Font As Font)
    If (p_Font Is Nothing) Then
      ' A 0 byte means no font and nothing follows. A 1 is followed by the family name, point
      ' size, style and character set.
      Me.Write(CType(0, Byte))
    Else
      Me.Write(CType(1, Byte))
      Write(p_Font.FontFamily.Name)
      Write(p_Font.SizeInPoints)
      Write(CType(p_Font.Style, Int32))
      Write(p_Font.GdiCharSet)
    End If
  End Sub

  ''' <summary>
  ''' Returns the encoded string representing this Graph
  ''' </summary>
  ''' <returns></returns>
  ''' <remarks>The returned string is prefixed with GF1_</remarks>
  Public Function GetEncodedString() As String
    ' ToArray copies the whole stream whatever the position. Call FinishWritingGraph first so the
    ' size and the offset table are filled in.
    Return "GF1_" & Convert.ToBase64String(CType(BaseStream, System.IO.MemoryStream).ToArray())
  End Function

#End Region ' Reading and Writing
End Class
