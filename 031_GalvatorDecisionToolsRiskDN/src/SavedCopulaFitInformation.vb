' Saves and restores a copula fit session as a binary file: the ranking statistic, the fit
' results, which result is selected, and the fit input. The file starts with the magic number and
' the major and minor format numbers, then a header block, one block per result, and finally the
' input block. Each block is preceded by a length marker. The writer reserves that marker as a
' zero placeholder and fills it in once the block's size is known. Reading follows the same order
' and, after each block, seeks to the end given by its marker, so any bytes a block's reader
' leaves unread are skipped.
Imports System.IO
Imports Galvator.DecisionTools.Core

''' <summary>
'''   This class holds info about a saved copula fit session.
''' </summary>
Friend Class SavedCopulaFitInformation

    ''' <summary>
    ''' Written first as an Int64; ReadFromStream rejects any file whose first eight bytes differ
    ''' from it.
    ''' </summary>
    Private Const MAGIC_NUMBER = 1232343454565676782L

    Private Const MAJOR_FILE_FORMAT As Integer = 1
    Private Const MINOR_FILE_FORMAT As Integer = 0

    ''' <summary>
    ''' Start at the format this code writes; ReadFromStream replaces them with the file's values,
    ''' and a loaded object that is saved again writes those loaded values.
    ''' </summary>
    Private m_MajorVersion As Integer = MAJOR_FILE_FORMAT
    Private m_MinorVersion As Integer = MINOR_FILE_FORMAT

    Private m_FitInput As CopulaFitInput = Nothing
    Private m_FitResults As List(Of CopulaFitResult) = Nothing
    Private m_SelectedFit As CopulaFitResult = Nothing
    Private m_RankingStatistic As CopulaFitRankingMethod = CopulaFitRankingMethod.AIC

#Region "Constructors"

    ''' <summary>
    '''   Creates a new empty instance of <see cref="SavedCopulaFitInformation" />.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    '''   Loads fit information from a given file.
    ''' </summary>
    Public Sub New(p_SourceFile As String)
        ' Any exception from opening or parsing leaves the constructor; Using closes the reader
        ' and stream in either case.
        Using s As Stream = File.Open(p_SourceFile, FileMode.Open, FileAccess.Read),
                br = New BinaryReader(s)
            ReadFromStream(br)
        End Using
    End Sub

#End Region

#Region "Properties"

    ''' <summary>
    '''   Gets a major version of the file.
    ''' </summary>
    Public ReadOnly Property MajorVersion() As Integer
        Get
            Return m_MajorVersion
        End Get
    End Property

    ''' <summary>
    '''   Gets a minor version of the file.
    ''' </summary>
    Public ReadOnly Property MinorVersion() As Integer
        Get
            Return m_MinorVersion
        End Get
    End Property

    ''' <summary>
    '''   <para>
    '''     Gets or sets fit session input data.
    '''   </para>
    ''' </summary>
    Public Property FitInput() As CopulaFitInput
        Get
            Return m_FitInput
        End Get
        Set(p_Value As CopulaFitInput)
            m_FitInput = p_Value
        End Set
    End Property

    ''' <summary>
    '''   <para>
    '''     Gets or sets fit session output data.
    '''   </para>
    ''' </summary>
    Public Property FitResults() As List(Of CopulaFitResult)
        Get
            Return m_FitResults
        End Get
        Set(p_Value As List(Of CopulaFitResult))
            m_FitResults = p_Value
        End Set
    End Property

    ''' <summary>
    '''   <para>
    '''     Gets or sets selected fit result.
    '''   </para>
    ''' </summary>
    Public Property SelectedFit() As CopulaFitResult
        Get
            Return m_SelectedFit
        End Get
        Set(p_Value As CopulaFitResult)
            m_SelectedFit = p_Value
        End Set
    End Property

    ''' <summary>
    '''   <para>
    '''     Gets or sets a ranking statistic.
    '''   </para>
    ''' </summary>
    Public Property RankingStatistic() As CopulaFitRankingMethod
        Get
            Return m_RankingStatistic
        End Get
        Set(p_Value As CopulaFitRankingMethod)
            m_RankingStatistic = p_Value
        End Set
    End Property

#End Region

    ''' <summary>
    '''   <para>
    '''     Saves this object to a specific file.
    '''   </para>
    ''' </summary>
    ''' <param name="p_FilePath">File path.</param>
    Public Sub SaveToFile([p_FilePath] As String)
        ' FileMode.Create truncates an existing file, so a failure partway through leaves it
        ' incomplete.
        Using s As Stream = File.Open(p_FilePath, FileMode.Create, FileAccess.Write),
                bw = New BinaryWriter(s)
            SaveToStream(bw)
        End Using
    End Sub

    Private Sub SaveToStream(bw As BinaryWriter)
        bw.Write(MAGIC_NUMBER)
        bw.Write(m_MajorVersion)
        bw.Write(m_MinorVersion)

        ' The header block is small, so it gets a 2-byte marker.
        Dim l_BlockMarkerPos As Long = ReserveBlockMarker(bw)

        bw.Write(CInt(m_RankingStatistic))
        ' FitResults and FitInput must be set before saving; if either is Nothing, these calls
        ' throw a NullReferenceException.
        bw.Write(m_FitResults.Count)
        ' IndexOf gives -1 when SelectedFit is Nothing or is not in the list; on reading, any
        ' out-of-range index becomes Nothing again.
        bw.Write(m_FitResults.IndexOf(m_SelectedFit))

        SetBlockMarker(bw, l_BlockMarkerPos)

        For Each l_FitResult In m_FitResults
            l_BlockMarkerPos = ReserveBlockMarker(bw)
            l_FitResult.WriteToStream(bw)
            SetBlockMarker(bw, l_BlockMarkerPos)
        Next

        ' Only the input block gets an 8-byte marker; blocks with 2-byte markers must stay within
        ' 32767 bytes.
        l_BlockMarkerPos = ReserveBlockMarker(bw, True)
        m_FitInput.WriteToStream(bw)
        SetBlockMarker(bw, l_BlockMarkerPos, True)
    End Sub

    Private Sub ReadFromStream(br As BinaryReader)
        If br.ReadInt64() <> MAGIC_NUMBER Then Throw New OperationFailedException(GetResourceString("ExceptionMessage_InvalidFileFormat", Nothing, Nothing, Nothing))
        m_MajorVersion = br.ReadInt32()
        m_MinorVersion = br.ReadInt32()

        ' A newer major version is refused, but a newer minor version is read, relying on each
        ' block's marker to skip data added later.
        If m_MajorVersion > MAJOR_FILE_FORMAT Then Throw New OperationFailedException(GetResourceString("ExceptionMessage_NewerFileFormat", "@RISK", Nothing, Nothing))

        ' Gives the absolute end of the header block; the stored length counts from the start of
        ' the marker, so it includes the marker's own bytes.
        Dim l_BlockOffset As Long = ReadBlockOffset(br)
        m_RankingStatistic = CType(br.ReadInt32(), CopulaFitRankingMethod)

        Dim l_ResultsCount As Integer = br.ReadInt32()
        Dim l_SelectedFit As Integer = br.ReadInt32()
        AdvanceToBlockEnd(br, l_BlockOffset)

        m_FitResults = New List(Of CopulaFitResult)
        For l_idx As Integer = 0 To l_ResultsCount - 1
            l_BlockOffset = ReadBlockOffset(br)
            ' The length passed is what remains of the block after its marker, e.g. marker at 20
            ' with end 34 gives 12 bytes.
            m_FitResults.Add(New CopulaFitResult(br, CInt(l_BlockOffset - br.BaseStream.Position)))
            AdvanceToBlockEnd(br, l_BlockOffset)
        Next
        If l_SelectedFit >= 0 And l_SelectedFit < m_FitResults.Count Then
            m_SelectedFit = m_FitResults(l_SelectedFit)
        Else
            m_SelectedFit = Nothing
        End If

        ' Must use the large marker to match how SaveToStream wrote this block.
        l_BlockOffset = ReadBlockOffset(br, True)
        m_FitInput = New CopulaFitInput(br, l_BlockOffset - br.BaseStream.Position)
        AdvanceToBlockEnd(br, l_BlockOffset)
    End Sub

    ''' <summary>
    ''' Writes a zero placeholder of 2 or 8 bytes and returns its stream position, which is later
    ''' handed to SetBlockMarker.
    ''' </summary>
    Private Shared Function ReserveBlockMarker([p_BinaryWriter] As BinaryWriter,
                                               Optional [p_LargeMarker] As Boolean = False) As Long
        Dim l_Position As Long = [p_BinaryWriter].BaseStream.Position
        If [p_LargeMarker] Then
            [p_BinaryWriter].Write(CLng(0))
        Else
            [p_BinaryWriter].Write(CShort(0))
        End If
        ReserveBlockMarker = l_Position
    End Function

    ''' <summary>
    ''' Stores the distance from the marker's start to the current position, e.g. marker at 20 and
    ''' position 34 store 14. It then seeks back to 34 so writing continues after the block.
    ''' </summary>
    Private Shared Sub SetBlockMarker([p_BinaryWriter] As BinaryWriter, [p_BlockPosition] As Long,
                                      Optional [p_LargeMarker] As Boolean = False)
        Dim l_Position As Long = [p_BinaryWriter].BaseStream.Position
        [p_BinaryWriter].BaseStream.Seek([p_BlockPosition], SeekOrigin.Begin)
        If [p_LargeMarker] Then
            [p_BinaryWriter].Write(l_Position - [p_BlockPosition])
        Else
            ' CShort checks overflow, so a block longer than 32767 bytes throws an
            ' OverflowException here.
            [p_BinaryWriter].Write(CShort(l_Position - [p_BlockPosition]))
        End If
        [p_BinaryWriter].BaseStream.Seek(l_Position, SeekOrigin.Begin)
    End Sub

    ''' <summary>
    ''' Returns the absolute end position: the position before the marker plus its stored length,
    ''' e.g. 20 + 14 = 34.
    ''' </summary>
    Private Shared Function ReadBlockOffset([p_BinaryReader] As BinaryReader,
                                            Optional [p_LargeMarker] As Boolean = False) As Long
        If [p_LargeMarker] Then
            Return [p_BinaryReader].BaseStream.Position + [p_BinaryReader].ReadUInt64()
        End If
        Return [p_BinaryReader].BaseStream.Position + [p_BinaryReader].ReadUInt16()
    End Function

    Private Shared Sub AdvanceToBlockEnd([p_BinaryReader] As BinaryReader, [p_BlockOffset] As Long)
        ' Seeks by absolute position, so the next read starts exactly where the following block's
        ' marker was written.
        [p_BinaryReader].BaseStream.Seek([p_BlockOffset], System.IO.SeekOrigin.Begin)
    End Sub
End Class
