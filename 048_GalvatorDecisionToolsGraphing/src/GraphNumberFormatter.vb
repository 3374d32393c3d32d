''' <summary>
''' Holds the four number formats a graph uses for X-dimensioned, Y-dimensioned, dimensionless and
''' date statistics, and keeps them in step with one shared Automatic flag. The constructor fills
''' every slot, substituting defaults for missing arguments, and then loads saved values when a
''' reader is given and its NumberFormats offset can be found. Serialize and Deserialize must agree
''' on one layout: the flag, a count byte, the four formatting strings, then the four Excel cell
''' formats. Loading pushes the stored flag into every format, and setting Automatic to True forces
''' every format back to automatic.
''' </summary>
Friend Class GraphNumberFormatter

    ''' <summary>
    ''' Also the first stored count at which Deserialize treats further strings as extras to read
    ''' and discard.
    ''' </summary>
    Private Const NUM_NUMBER_FORMATS As Integer = 5

    Private m_Automatic As Boolean
    Private m_NumberFormats(NUM_NUMBER_FORMATS - 1) As NumberFormat

    Friend Sub New(ByVal p_StatisticXDimensioned As NumberFormat, ByVal p_StatisticYDimensioned As NumberFormat, _
        ByVal p_StatisticDimensionless As NumberFormat, ByVal p_StatisticDate As NumberFormat, _
        ByVal gr As GraphReader)
        MyBase.New()

        ' Missing formats are replaced with invisible, unnamed ones, so later members can use each
        ' slot without a null check; only the date slot is created date-based.
        If p_StatisticXDimensioned Is Nothing Then p_StatisticXDimensioned = New NumberFormat(False, "", False)
        If p_StatisticYDimensioned Is Nothing Then p_StatisticYDimensioned = New NumberFormat(False, "", False)
        If p_StatisticDimensionless Is Nothing Then p_StatisticDimensionless = New NumberFormat(False, "", False)
        If p_StatisticDate Is Nothing Then p_StatisticDate = New NumberFormat(False, "", True)

        m_NumberFormats(NumberFormatUsage.StatisticXDimensioned) = p_StatisticXDimensioned
        m_NumberFormats(NumberFormatUsage.StatisticYDimensioned) = p_StatisticYDimensioned
        m_NumberFormats(NumberFormatUsage.StatisticDimensionless) = p_StatisticDimensionless
        m_NumberFormats(NumberFormatUsage.StatisticDate) = p_StatisticDate

        ' Stays True when there is no reader or the saved data has no NumberFormats chunk.
        m_Automatic = True

        If gr IsNot Nothing Then
            If gr.SeekOffset(OffsetTableItem.NumberFormats) Then Me.Deserialize(gr)
        End If
    End Sub

    Friend Sub Serialize(ByVal gw As GraphWriter)
        ' Registers this chunk's position under the same offset item that the constructor seeks
        ' before calling Deserialize.
        gw.WriteCurrentOffset(OffsetTableItem.NumberFormats)

        'CHUNK ss.EFGRAPH.NumberFormats

        'CHUNK PROPERTY NumberFormatter.Automatic
        gw.Write(m_Automatic)

        'CHUNK VALUE Number of Number Formats
        gw.Write(CByte(4))

        'CHUNK ARRAY NumberFormatter.NumberFormats(0 to NumDateFormats - 1)
        gw.Write(m_NumberFormats(NumberFormatUsage.StatisticXDimensioned).FormattingStringForSerialization)
        gw.Write(m_NumberFormats(NumberFormatUsage.StatisticYDimensioned).FormattingStringForSerialization)
        gw.Write(m_NumberFormats(NumberFormatUsage.StatisticDimensionless).FormattingStringForSerialization)
        ' FormattingStringForSerialization writes F where a format holds N; the FormattingString
        ' setter used by Deserialize turns it back into N.
        gw.Write(m_NumberFormats(NumberFormatUsage.StatisticDate).FormattingStringForSerialization)

        'CHUNK ARRAY ExcelCellNumberFormats(0 to NumDateFormats - 1)
        gw.Write(m_NumberFormats(NumberFormatUsage.StatisticXDimensioned).ExcelCellNumberFormat)
        ' The Excel formats follow all four formatting strings as a group, so a reader of an older
        ' version can stop before them.
        gw.Write(m_NumberFormats(NumberFormatUsage.StatisticYDimensioned).ExcelCellNumberFormat)
        gw.Write(m_NumberFormats(NumberFormatUsage.StatisticDimensionless).ExcelCellNumberFormat)
        gw.Write(m_NumberFormats(NumberFormatUsage.StatisticDate).ExcelCellNumberFormat)
    End Sub

    Private Sub Deserialize(ByVal gr As GraphReader)
        m_Automatic = gr.ReadBoolean()

        Dim i As Integer
        ' With the stored count, streams holding fewer or more formats still load: missing ones
        ' keep their constructor values, and extra ones are read and dropped. For example, a count
        ' of 6 reads four strings, then the loop runs for i = 5 and 6 and discards two.
        Dim numNumberFormats As Integer = gr.ReadByte()
        ' Assigning FormattingString marks the format manual and recomputes its category; the loop
        ' at the end then overrides that manual flag.
        If numNumberFormats >= 1 Then m_NumberFormats(NumberFormatUsage.StatisticXDimensioned).FormattingString = gr.ReadString()
        If numNumberFormats >= 2 Then m_NumberFormats(NumberFormatUsage.StatisticYDimensioned).FormattingString = gr.ReadString()
        If numNumberFormats >= 3 Then m_NumberFormats(NumberFormatUsage.StatisticDimensionless).FormattingString = gr.ReadString()
        If numNumberFormats >= 4 Then m_NumberFormats(NumberFormatUsage.StatisticDate).FormattingString = gr.ReadString()

        For i = NUM_NUMBER_FORMATS To numNumberFormats
            gr.ReadString()
        Next i

        ' Excel cell formats are read only when the stream version is 1007 or later; older streams
        ' leave them at their current values.
        If gr.Version >= 1007 Then
            If numNumberFormats >= 1 Then m_NumberFormats(NumberFormatUsage.StatisticXDimensioned).ExcelCellNumberFormat = gr.ReadString()
            If numNumberFormats >= 2 Then m_NumberFormats(NumberFormatUsage.StatisticYDimensioned).ExcelCellNumberFormat = gr.ReadString()
            If numNumberFormats >= 3 Then m_NumberFormats(NumberFormatUsage.StatisticDimensionless).ExcelCellNumberFormat = gr.ReadString()
            If numNumberFormats >= 4 Then m_NumberFormats(NumberFormatUsage.StatisticDate).ExcelCellNumberFormat = gr.ReadString()

            For i = NUM_NUMBER_FORMATS To numNumberFormats
                gr.ReadString()
            Next i
        End If

        ' This runs after every string is read because the FormattingString setter forces each
        ' format to manual. When the saved flag is True, it also empties the loaded strings, since
        ' switching a format to automatic clears its string.
        m_NumberFormats(NumberFormatUsage.StatisticXDimensioned).FormattingIsAutomatic = m_Automatic
        m_NumberFormats(NumberFormatUsage.StatisticYDimensioned).FormattingIsAutomatic = m_Automatic
        m_NumberFormats(NumberFormatUsage.StatisticDimensionless).FormattingIsAutomatic = m_Automatic
        m_NumberFormats(NumberFormatUsage.StatisticDate).FormattingIsAutomatic = m_Automatic
    End Sub

    Friend Sub RestoreDefaults()
        ' Has an effect only when Automatic is currently False, because the setter ignores an
        ' unchanged value.
        Me.Automatic = True
    End Sub

    ''' <summary>
    ''' Gets a <see cref="NumberFormat" /> based on usage.
    ''' </summary>
    ''' <param name="p_WhichFormat">Specifies which format to get.</param>
    ''' <value></value>
    ''' <returns><see cref="NumberFormat" /></returns>
    ''' <remarks></remarks>
    Default Public ReadOnly Property Item(ByVal p_WhichFormat As NumberFormatUsage) As NumberFormat
        Get
            Return m_NumberFormats(p_WhichFormat)
        End Get
    End Property

    Public ReadOnly Property HasVisibleFormats() As Boolean
        Get
            ' Returns True as soon as any one of the four formats is visible, and False only when
            ' none are.
            If m_NumberFormats(NumberFormatUsage.StatisticXDimensioned).Visible Then Return True
            If m_NumberFormats(NumberFormatUsage.StatisticYDimensioned).Visible Then Return True
            If m_NumberFormats(NumberFormatUsage.StatisticDimensionless).Visible Then Return True
            If m_NumberFormats(NumberFormatUsage.StatisticDate).Visible Then Return True
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Gets or sets the number formatting employed when types are changed.
    ''' </summary>
    ''' <value><c>True</c> if automatic, <c>false</c> if manual.</value>
    ''' <remarks></remarks>
    Public Property Automatic() As Boolean
        Get
            Return m_Automatic
        End Get
        Set(ByVal value As Boolean)
            ' Turning the flag on forces every format automatic and clears each manual string.
            ' Turning it off leaves each format's own setting untouched.
            If m_Automatic <> value Then
                m_Automatic = value
                If m_Automatic Then
                    m_NumberFormats(NumberFormatUsage.StatisticXDimensioned).FormattingIsAutomatic = True
                    m_NumberFormats(NumberFormatUsage.StatisticYDimensioned).FormattingIsAutomatic = True
                    m_NumberFormats(NumberFormatUsage.StatisticDimensionless).FormattingIsAutomatic = True
                    m_NumberFormats(NumberFormatUsage.StatisticDate).FormattingIsAutomatic = True
                End If
            End If
        End Set
    End Property


End Class
