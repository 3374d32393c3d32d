Option Strict On

Imports Galvator.DT.Core

''' <summary>
''' Container for information that may be saved and then re-loaded at a future time.
''' This includes the list of fits that have been carried out and the currently
''' selected fit, if any.
''' </summary>
Public Class SavedCopulaFitInformation
  ''' <summary>
  ''' if these values are found in file, it is a @RISK-formatted saved fit file.
  ''' </summary>
  Const MAGIC_NUMBER As Long = 1232343454565676782L

  ''' <summary>
  ''' Current major file format revision for save files
  ''' </summary>
  Const MAJOR_FILE_FORMAT As Integer = 1
  ''' <summary>
  ''' Current minor file format revision for save files
  ''' </summary>
  Const MINOR_FILE_FORMAT As Integer = 0

  ''' <summary>
  ''' Set to the current format on construction and replaced by the values read from a file when
  ''' loading.
  ''' </summary>
  Private m_MajorVersion As Integer
  Private m_MinorVersion As Integer
  Private m_FitInput As CopulaFitInput
  Private m_FitResults As Generic.List(Of CopulaFitResult)
  Private m_SelectedFit As CopulaFitResult
  Private m_RankingStatistic As CopulaFitRankingMethod

  ''' <summary>
  ''' Major file format revision number as seen when last read from file
  ''' </summary>
  Public ReadOnly Property MajorVersion() As Integer
    Get
      Return m_MajorVersion
    End Get
  End Property

  ''' <summary>
  ''' Minor file format revision number as seen when last read from file
  ''' </summary>
  Public ReadOnly Property MinorVersion() As Integer
    Get
      Return m_MinorVersion
    End Get
  End Property

  ''' <summary>
  ''' Fit input information (as completed during fitting)
  ''' </summary>
  Public Property FitInput As CopulaFitInput
    Get
      Return m_FitInput
    End Get
    Set(value As CopulaFitInput)
      m_FitInput = value
    End Set
  End Property

  ''' <summary>
  ''' Fit results generated during (most recent) fitting process
  ''' </summary>
  Public Property FitResults As Generic.List(Of CopulaFitResult)
    Get
      Return m_FitResults
    End Get
    Set(value As Generic.List(Of CopulaFitResult))
      m_FitResults = value
    End Set
  End Property

  ''' <summary>
  ''' Currently selected fit result
  ''' </summary>
  Public Property SelectedFit As CopulaFitResult
    Get
      Return m_SelectedFit
    End Get
    Set(value As CopulaFitResult)
      m_SelectedFit = value
    End Set
  End Property

  ''' <summary>
  ''' Ranking statistic that was used to order the results when displaying them
  ''' to the user, i.e., AIC versus other statistics
  ''' </summary>
  Public Property RankingStatistic As CopulaFitRankingMethod
    Get
      Return m_RankingStatistic
    End Get
    Set(value As CopulaFitRankingMethod)
      m_RankingStatistic = value
    End Set
  End Property

  ''' <summary>
  ''' String server for error and status messages related to copulas
  ''' </summary>
  Private m_CorrelationStringServer As StringServer

  ''' <summary>
  ''' Constructor for new object
  ''' </summary>
  Public Sub New(ByVal p_RiskContext As RiskContext)
    ' current file format revision
    m_MajorVersion = MAJOR_FILE_FORMAT
    m_MinorVersion = MINOR_FILE_FORMAT
    ' no current fit input information
    m_FitInput = Nothing
    ' SaveToFile needs FitResults and FitInput set. Left as Nothing, saving fails with a
    ' NullReferenceException.
    m_FitResults = Nothing
    m_SelectedFit = Nothing
    ' default fit ranking statistic
    m_RankingStatistic = CopulaFitRankingMethod.AIC

    'initialize context
    m_CorrelationStringServer = p_RiskContext.CreateStringServer(LocalizedStringCategory.Correlation, "Correlation")
  End Sub

  ''' <summary>
  ''' More complex constructor: read object back from file
  ''' </summary>
  ''' <param name="p_RiskContext">Product context</param>
  ''' <param name="p_SourceFile">File path of saved fit information</param>
  ''' <remarks>This version loads an entire file as one entity.</remarks>
  Public Sub New(ByVal p_SourceFile As String, ByVal p_RiskContext As RiskContext)
    'initialize context
    m_CorrelationStringServer = p_RiskContext.CreateStringServer(LocalizedStringCategory.Correlation, "Correlation")

    'open file stream and binary reader
    Dim fs As IO.Stream = IO.File.Open(p_SourceFile, IO.FileMode.Open, IO.FileAccess.Read)
    Dim br = New IO.BinaryReader(fs)
    ' The reader and stream are closed even when ReadFromStream throws, for example on a bad magic
    ' number or a newer major version.
    Try
      ReadFromStream(br)
    Finally
      If br IsNot Nothing Then br.Close()
      If fs IsNot Nothing Then fs.Close()
    End Try
    'and we're done
  End Sub

  ''' <summary>
  ''' Save entire fitting information to a specified file
  ''' </summary>
  ''' <param name="p_FilePath">Name of file to save in to</param>
  Public Sub SaveToFile(ByVal p_FilePath As String)
    'open file stream and binary writer
    Dim filestream As IO.Stream = IO.File.Open(p_FilePath, IO.FileMode.Create, IO.FileAccess.Write)
    Dim writer = New IO.BinaryWriter(filestream)
    ' FileMode.Create overwrites any existing file at p_FilePath from the start.
    Try
      SaveToStream(writer)
    Finally
      If writer IsNot Nothing Then writer.Close()
      If filestream IsNot Nothing Then filestream.Close()
    End Try
  End Sub

  ''' <summary>
  ''' Save entire fitting information to a file stream
  ''' </summary>
  ''' <param name="bw">Binary writer to write output with</param>
  Private Sub SaveToStream(ByVal bw As System.IO.BinaryWriter)
    ' first thing in the stream -- "filetype" magic number
    bw.Write(MAGIC_NUMBER)
    ' next: magic number to verify file block structure and file format revision
    bw.Write(m_MajorVersion)
    ' The layout is an Int64 magic number, an Int32 major and an Int32 minor version, and then a
    ' header block with a 16-bit length. Each fit follows in its own 16-bit-length block, and the
    ' fit input comes last in a block with a 64-bit length.
    bw.Write(m_MinorVersion)
    ' reserve space for length of following part
    Dim blockPosition = ReserveBlockMarker(bw)

    ' write ranking statistic and selected fit
    bw.Write(CInt(m_RankingStatistic))
    ' write number of fits
    bw.Write(m_FitResults.Count)
    ' write index of selected fit
    bw.Write(m_FitResults.IndexOf(m_SelectedFit))
    ' The header block has a 2-byte marker at offset 16 plus three Int32 values, so it ends at 30
    ' and 14 is stored.
    SetBlockMarker(bw, blockPosition)

    ' save all fits
    For Each fit In m_FitResults
      ' store fit into a block by itself (so that it can be easily omitted/replaced/appended/whatever
      blockPosition = ReserveBlockMarker(bw)
      fit.WriteToStream(bw)
      ' A fit block, marker included, must stay below 32768 bytes to fit the 16-bit length field.
      SetBlockMarker(bw, blockPosition)
    Next

    'then: save fit input structure itself
    blockPosition = ReserveBlockMarker(bw, True)
    ' The fit input gets a 64-bit length field, so its size is not limited by the 16-bit marker
    ' used for fits.
    m_FitInput.WriteToStream(bw)
    SetBlockMarker(bw, blockPosition, True)
  End Sub

  Private Sub ReadFromStream(ByVal br As System.IO.BinaryReader)
    'check magic number -- this also verifies that the file has once been written
    'completely to disk.
    If br.ReadInt64() <> MAGIC_NUMBER Then
      ' A file shorter than 8 bytes raises EndOfStreamException from ReadInt64 instead of this
      ' message.
      Throw New PalDisplayableException(m_CorrelationStringServer.ResourceString("ExceptionMessage_InvalidFileFormat", Nothing, Nothing, Nothing))
    End If

    ' read major and minor file formatting version number
    m_MajorVersion = br.ReadInt32()
    m_MinorVersion = br.ReadInt32()
    ' verify that version matches expectations for this version of the software
    If m_MajorVersion > MAJOR_FILE_FORMAT Then
      ' Only a newer major version is rejected. Any minor version is read with this layout, and
      ' extra trailing bytes in a block are skipped by AdvanceToBlockEnd.
      Throw New PalDisplayableException(m_CorrelationStringServer.ResourceString("ExceptionMessage_NewerFileFormat", "@RISK", Nothing, Nothing))
    End If

    Dim offset = ReadBlockOffset(br)

    ' get ranking statistic
    m_RankingStatistic = CType(br.ReadInt32(), CopulaFitRankingMethod)
    ' then read number of fits
    Dim numFits = br.ReadInt32()
    ' then read number of selected fit
    Dim selectedFit = br.ReadInt32()

    ' advance to beginning of next block
    AdvanceToBlockEnd(br, offset)

    ' re-create all prior fits
    m_FitResults = New Generic.List(Of CopulaFitResult)()
    ' With zero fits the loop does not run and the list stays empty.
    For iFit = 0 To numFits - 1
      offset = ReadBlockOffset(br)
      ' Passes the bytes left in the block after the marker. A marker at 30 holding 102 gives
      ' offset 132 and 100 bytes.
      m_FitResults.Add(New CopulaFitResult(br, CInt(offset - br.BaseStream.Position)))
      AdvanceToBlockEnd(br, offset)
    Next

    ' confirm validity of numSelectedFit
    If selectedFit >= 0 And selectedFit < m_FitResults.Count Then
      m_SelectedFit = m_FitResults(selectedFit)
    Else
      m_SelectedFit = Nothing
    End If

    ' advance to beginning of next block
    offset = ReadBlockOffset(br, True)
    ' This must read with the 64-bit marker to match SaveToStream. The remaining length is passed
    ' as a Long.
    m_FitInput = New CopulaFitInput(br, offset - br.BaseStream.Position)
    AdvanceToBlockEnd(br, offset)
  End Sub

  ''' <summary>
  ''' Reserve the current file location to write a length field later when the length
  ''' of the current block is known.
  ''' </summary>
  ''' <param name="p_BinaryWriter">Binary writer used to save data</param>
  ''' <returns>File position at which the length field was written</returns>
  Private Shared Function ReserveBlockMarker(ByVal p_BinaryWriter As IO.BinaryWriter, Optional ByVal p_LargeMarker As Boolean = False) As Long
    'Remember current file location and reserve space for length field
    Dim initialPos = p_BinaryWriter.BaseStream.Position
    If p_LargeMarker Then
      ' The marker width must match the flag the reader passes to ReadBlockOffset for the same
      ' block: 8 bytes when large, 2 otherwise.
      p_BinaryWriter.Write(CLng(0))
    Else
      p_BinaryWriter.Write(CShort(0))
    End If
    Return initialPos
  End Function

  ''' <summary>
  ''' Fill in the length of the current block in the previously-reserved length field 
  ''' once the block has been written.
  ''' </summary>
  ''' <param name="p_BinaryWriter">Binary writer used to save data</param>
  ''' <param name="p_BlockPosition">File location of length field, returned from ReserveBlockMarker bffore the block was written.</param>
  ''' <remarks>See ReserveBlockMarker and its counterpart ReadBlockOffset</remarks>
  Private Shared Sub SetBlockMarker(ByVal p_BinaryWriter As IO.BinaryWriter, ByVal p_BlockPosition As Long, Optional ByVal p_LargeMarker As Boolean = False)
    'Return current file location
    Dim lastPos = p_BinaryWriter.BaseStream.Position
    'return to length field and write current file location to it
    p_BinaryWriter.BaseStream.Seek(p_BlockPosition, IO.SeekOrigin.Begin)
    If p_LargeMarker Then
      ' The stored length counts from the start of the marker, so it includes the marker's own 2
      ' or 8 bytes.
      p_BinaryWriter.Write(lastPos - p_BlockPosition)
    Else
      p_BinaryWriter.Write(CType(lastPos - p_BlockPosition, Short))
    End If
    'and finally seek to positon after end of block
    p_BinaryWriter.BaseStream.Seek(lastPos, IO.SeekOrigin.Begin)
  End Sub

  ''' <summary>
  ''' Get the offset of the end of the current block, based on the block length
  ''' as read from the stream.
  ''' </summary>
  ''' <param name="p_BinaryReader">Binary reader used to read data</param>
  ''' <returns>File position at which the length field was written</returns>
  Private Shared Function ReadBlockOffset(ByVal p_BinaryReader As IO.BinaryReader, Optional ByVal p_LargeMarker As Boolean = False) As Long
    If p_LargeMarker Then
      ' Position is taken before the read advances it, so marker start plus stored length is the
      ' block end, for example 16 + 14 = 30.
      Return CLng(p_BinaryReader.BaseStream.Position + p_BinaryReader.ReadUInt64())
    Else
      ' Read as unsigned, while SetBlockMarker writes a signed Short.
      Return p_BinaryReader.BaseStream.Position + p_BinaryReader.ReadUInt16()
    End If
  End Function

  ''' <summary>
  ''' Skip to end of the current block, as determined from a data offset previously
  ''' obtained via ReadBlockOffset
  ''' </summary>
  ''' <param name="p_BinaryReader">Binary reader used to read data</param>
  ''' <param name="p_BlockOffset">Offset of end of current block, previously returned from ReadBlockOffset.</param>
  Private Shared Sub AdvanceToBlockEnd(ByVal p_BinaryReader As IO.BinaryReader, ByVal p_BlockOffset As Long)
    ' Seeking to the recorded end, rather than relying on what the block reader consumed, skips
    ' any bytes a block holds beyond what was read.
    p_BinaryReader.BaseStream.Seek(p_BlockOffset, IO.SeekOrigin.Begin)
  End Sub

End Class
