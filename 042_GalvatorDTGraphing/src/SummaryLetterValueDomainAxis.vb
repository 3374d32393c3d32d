' Lays out and labels the horizontal axis of the summary letter-value graph, taking counts and
' labels from the graph's global SummaryLetterValueDataSource. CalculateScaling gives one tick per
' axis unit across all simulation blocks. CalculateTickLabels fills the output ticks and leaves
' the separator ticks blank, and CalculateZoneLabels names each block after its simulation. Labels
' come either from the data source's output labels in automatic mode or from a month or year
' sequence built from a start and an increment. Setting any manual property turns automatic mode
' off and marks the graph's calculation dirty, and the constructor and Serialize keep the saved
' tick-labeling fields in the same order.
Option Strict On
Option Explicit On
Option Infer Off

''' -----------------------------------------------------------------------------
''' Project	 : Galvator.DT.Graphing
''' Class	 : SummaryLetterValueDomainAxis
''' 
''' -----------------------------------------------------------------------------
''' <summary>
''' This class is the domain axis of the summary letter value graph
''' </summary>
''' -----------------------------------------------------------------------------
Friend Class SummaryLetterValueDomainAxis
    Inherits GraphAxis

#Region "Public Constants"

    Public Const MIN_NUM_TICKS As Integer = 2
    Public Const MAX_NUM_TICKS As Integer = 100

#End Region

#Region "Initialization"

    Friend Sub New(p_Graph As Graph, gr As GraphReader)
        MyBase.New(p_Graph, AxisType.Domain, AxisPosition.XAxis, MIN_NUM_TICKS, MAX_NUM_TICKS, False, True, False, gr)

        'tick labeling properties are only read in if this is a v3.0 or better file.  Prior to this we had no properties controlling tick labeling.
        ManualScalingAllowed = False
        ' These defaults apply when there is no reader or the reader lacks these fields: automatic
        ' labels, a yearly unit, a step of 1, and a start at month 1 of the current year.
        m_TickLabelingIsAutomatic = True
        m_TickLabelingUnitType = SummaryTickLabelUnit.Year
        m_TickLabelingIncrement = 1
        m_TickLabelStartingMonth = 1
        m_TickLabelStartingYear = Year(Today)
        Dim iTempVariable As Integer
        If gr IsNot Nothing Then
            If gr.Version >= 1005 Then
                m_TickLabelingIsAutomatic = gr.ReadBoolean()
                If Not m_TickLabelingIsAutomatic Then
                    m_TickLabelingUnitType = CType(gr.ReadByte(), SummaryTickLabelUnit)

                    ' Below reader version 1013, month or year share this single integer, so it is
                    ' held until the unit type decides which one it is.
                    iTempVariable = gr.ReadInt32()
                    m_TickLabelingIncrement = gr.ReadInt32()
                End If
            End If
            ' From 1013 on, the month and year are stored separately after the increment. Below
            ' that, the shared value is split by unit: a month unit takes it as the month and sets
            ' year 0, which drops the year suffix from labels, while a year unit takes it as the
            ' year and starts at month 1.
            If gr.Version >= 1013 Then
                If Not m_TickLabelingIsAutomatic Then
                    m_TickLabelStartingMonth = gr.ReadByte()
                    m_TickLabelStartingYear = gr.ReadInt32()
                End If
            ElseIf Not m_TickLabelingIsAutomatic Then
                If m_TickLabelingUnitType = SummaryTickLabelUnit.Month Then
                    m_TickLabelStartingMonth = CByte(iTempVariable)
                    m_TickLabelStartingYear = 0
                Else
                    m_TickLabelStartingMonth = 1
                    m_TickLabelStartingYear = iTempVariable
                End If
            End If
        End If
    End Sub

#End Region

#Region "Serialization"

    Friend Overrides Sub Serialize(gw As GraphWriter)
        MyBase.Serialize(gw)
        gw.Write(m_TickLabelingIsAutomatic)
        If Not m_TickLabelingIsAutomatic Then
            gw.Write(CType(m_TickLabelingUnitType, Byte))
            Dim iOldToWrite As Integer
            ' The shared integer is still written, holding the month for a month unit and the year
            ' for a year unit. This keeps the field order the constructor reads at every reader
            ' version: flag, unit, shared value, increment, month, year.
            Select Case m_TickLabelingUnitType
                Case SummaryTickLabelUnit.Month
                    iOldToWrite = m_TickLabelStartingMonth
                Case SummaryTickLabelUnit.Year
                    iOldToWrite = m_TickLabelStartingYear
                Case Else
                    Throw New ArgumentOutOfRangeException(m_TickLabelingUnitType.ToString)
            End Select
            gw.Write(iOldToWrite)
            gw.Write(m_TickLabelingIncrement)
            gw.Write(m_TickLabelStartingMonth)
            gw.Write(m_TickLabelStartingYear)
        End If
    End Sub

#End Region

#Region "Public Properties"

    Public Property TickLabelingIsAutomatic As Boolean
        Get
            Return m_TickLabelingIsAutomatic
        End Get
        Set(Value As Boolean)
            If Value <> m_TickLabelingIsAutomatic Then
                m_TickLabelingIsAutomatic = Value
                ' Only a real change flags the graph's calculation as dirty.
                Graph.AddDirt(DirtyState.Calculation, InfoPanelDirtyState.None)
            End If
        End Set
    End Property


    Public Property TickLabelingUnitType As SummaryTickLabelUnit
        Get
            Return m_TickLabelingUnitType
        End Get
        Set(Value As SummaryTickLabelUnit)
            ' Setting the unit turns manual labeling on. While automatic mode is on, even an
            ' unchanged value switches it off and dirties the graph, and the month, year and
            ' increment setters below follow the same rule.
            If Value <> m_TickLabelingUnitType Or m_TickLabelingIsAutomatic Then
                m_TickLabelingIsAutomatic = False
                m_TickLabelingUnitType = Value
                Graph.AddDirt(DirtyState.Calculation, InfoPanelDirtyState.None)
            End If
        End Set
    End Property


    Public Property TickLabelingStartingMonth As Byte
        Get
            Return m_TickLabelStartingMonth
        End Get
        Set(Value As Byte)
            If Value <> m_TickLabelStartingMonth Or m_TickLabelingIsAutomatic Then
                m_TickLabelingIsAutomatic = False
                m_TickLabelStartingMonth = Value
                Graph.AddDirt(DirtyState.Calculation, InfoPanelDirtyState.None)
            End If
        End Set
    End Property


    Public Property TickLabelingStartingYear As Integer
        Get
            Return m_TickLabelStartingYear
        End Get
        Set(Value As Integer)
            If Value <> m_TickLabelStartingYear Or m_TickLabelingIsAutomatic Then
                m_TickLabelingIsAutomatic = False
                m_TickLabelStartingYear = Value
                Graph.AddDirt(DirtyState.Calculation, InfoPanelDirtyState.None)
            End If
        End Set
    End Property


    Public Property TickLabelingIncrement As Integer
        Get
            Return m_TickLabelingIncrement
        End Get
        Set(Value As Integer)
            If Value <> m_TickLabelingIncrement Or m_TickLabelingIsAutomatic Then
                m_TickLabelingIsAutomatic = False
                m_TickLabelingIncrement = Value
                Graph.AddDirt(DirtyState.Calculation, InfoPanelDirtyState.None)
            End If
        End Set
    End Property


#End Region

#Region "Private Properties"

    Private ReadOnly Property SummaryLetterValueDataSource As SummaryLetterValueDataSource
        Get
            Return CType(Graph.GlobalDataSource, SummaryLetterValueDataSource)
        End Get
    End Property

#End Region

#Region "Abstract Overides"

    Friend Overrides Sub CalculateScaling(p_AxisRequest As AxisRequest, ByRef p_Minimum As Double, ByRef p_Maximum As Double, ByRef p_NumTicks As Integer, ByRef p_ScaleFactor As ScaleFactor)
        Dim theDataSource As SummaryLetterValueDataSource = SummaryLetterValueDataSource
        If LogScale Then Throw New InvalidOperationException("Axis doesn't support log scale.")
        ' This flag is reset on each scaling, so the label pass adds the blank separator tick
        ' before every simulation, including the first.
        m_SuppressBoundarySpaces = False
        If theDataSource Is Nothing OrElse Not theDataSource.IsValid() Then
            ' Without usable data the axis still spans 0 to 9 with 10 ticks, whose labels stay
            ' blank.
            p_Minimum = 0
            p_Maximum = 9
            p_NumTicks = 10
            p_ScaleFactor = ScaleFactor.None
        Else
            p_Minimum = 0
            ' There is one tick per integer position, so 2 simulations of 3 outputs give 0 to 8
            ' and 9 ticks, matching the x positions the curve assigns.
            p_Maximum = (theDataSource.NumOutputs + 1) * theDataSource.NumSimulations
            p_NumTicks = CInt(p_Maximum + 1)
            p_ScaleFactor = ScaleFactor.None
        End If
    End Sub


    Friend Overrides Function CalculateTickLabels(p_TickValues As Double()) As String()
        ' The array is sized by the axis's current NumTicks, which CalculateScaling set to one per
        ' axis unit.
        Dim tickLabels(0 To NumTicks - 1) As String
        Dim theDataSource As SummaryLetterValueDataSource = SummaryLetterValueDataSource

        'initialize the labels to blank; algorithims will overwrite blank labels with meaningful tick labels
        For iIndex As Integer = 0 To NumTicks - 1
            tickLabels(iIndex) = ""
        Next iIndex

        'call the helper function to calculate the tick labels
        If theDataSource Is Nothing OrElse Not theDataSource.IsValid() Then
            'no calculation necessary, just return blank labels
        Else
            CalculateTickLabels_StandardMode(tickLabels)
        End If
        Return tickLabels
    End Function


    Private Sub CalculateTickLabels_StandardMode(p_TickLabels As String())
        Dim summaryTickLabels(0 To NumTicks - 1) As String
        Dim thisYear As Integer
        Dim thisMonth As Integer
        Dim iSimNumber As Integer
        Dim iOutputNumber As Integer
        Dim iCurrentTickIndex As Integer
        Dim theLabels As String()

        'calculate the vertical labels.
        Dim theDataSource As SummaryLetterValueDataSource = SummaryLetterValueDataSource

        If m_TickLabelingIsAutomatic Then
            ' In automatic mode the data source's output labels are repeated in every simulation's
            ' block.
            theLabels = theDataSource.OutputLabels
            For iSimNumber = 0 To theDataSource.NumSimulations - 1
                ' Advancing before each simulation leaves that block's first tick blank: with 3
                ' outputs, ticks 0 and 4 stay empty and the outputs land on ticks 1 to 3 and 5 to
                ' 7.
                If iSimNumber <> 0 Or Not m_SuppressBoundarySpaces Then iCurrentTickIndex += 1 'don't add a blank separator tick on the left side if the axis says to suppress it
                For iOutputNumber = 0 To theDataSource.NumOutputs - 1
                    p_TickLabels(iCurrentTickIndex) = theLabels(iOutputNumber)
                    iCurrentTickIndex += 1
                Next iOutputNumber
            Next iSimNumber
        Else
            For iSimNumber = 0 To theDataSource.NumSimulations - 1
                If iSimNumber <> 0 Or Not m_SuppressBoundarySpaces Then iCurrentTickIndex += 1 'don't add a blank separator tick on the left side if the axis says to suppress it
                Select Case m_TickLabelingUnitType
                    Case SummaryTickLabelUnit.Month
                        For iOutputNumber = 0 To theDataSource.NumOutputs - 1
                            ' The month number keeps growing past 12, and the year suffix adds
                            ' (thisMonth - 1) \ 12. With start 1 and increment 3, the months are 1, 4,
                            ' 7, 10, 13 with year offsets 0, 0, 0, 0, 1.
                            thisMonth = m_TickLabelStartingMonth + iOutputNumber * m_TickLabelingIncrement
                            p_TickLabels(iCurrentTickIndex) = DateSuppoort.MonthString(Graph, thisMonth)
                            ' A starting year of 0 gives month labels with no year suffix, which
                            ' is the value the constructor sets when a pre-1013 reader stores a
                            ' month unit.
                            If m_TickLabelStartingYear <> 0 Then
                                p_TickLabels(iCurrentTickIndex) = p_TickLabels(iCurrentTickIndex) & " " & (m_TickLabelStartingYear + ((thisMonth - 1) \ 12))
                            End If
                            iCurrentTickIndex += 1
                        Next iOutputNumber
                    Case SummaryTickLabelUnit.Year
                        For iOutputNumber = 0 To theDataSource.NumOutputs - 1
                            ' A start of 100 with an increment of 2 gives 100, 102 and 104 for the
                            ' first three outputs, and the same run repeats for every simulation.
                            thisYear = m_TickLabelStartingYear + iOutputNumber * m_TickLabelingIncrement
                            p_TickLabels(iCurrentTickIndex) = CStr(thisYear)
                            iCurrentTickIndex += 1
                        Next iOutputNumber
                    Case Else
                        Throw New ArgumentOutOfRangeException(m_TickLabelingUnitType.ToString())
                End Select
            Next iSimNumber
        End If
    End Sub


    Friend Overrides Function CalculateZoneLabels() As ZoneLabel()
        Dim theDataSource As SummaryLetterValueDataSource = SummaryLetterValueDataSource

        ' Zone labels are produced only for two or more simulations; a single block gets none.
        If theDataSource Is Nothing OrElse Not theDataSource.IsValid() OrElse theDataSource.NumSimulations < 2 Then
            Return Nothing
        Else

            Dim simNames As String() = theDataSource.SimulationLabels
            Dim zoneIncrementValue As Integer = theDataSource.NumOutputs + 1
            Dim zoneLabels(0 To theDataSource.NumSimulations - 1) As ZoneLabel

            Dim startingAxisValue, endingAxisValue As Double
            Dim iSimNumber As Integer
            For iSimNumber = 0 To theDataSource.NumSimulations - 1
                ' Zones span whole blocks including the gap, so with 3 outputs simulation 0 covers
                ' 0 to 4 and simulation 1 covers 4 to 8. Each zone takes its name from
                ' SimulationLabels and "#" plus the one-based number as its second text.
                startingAxisValue = iSimNumber * zoneIncrementValue
                endingAxisValue = startingAxisValue + zoneIncrementValue
                zoneLabels(iSimNumber) = New ZoneLabel(startingAxisValue, endingAxisValue, simNames(iSimNumber), "#" & (iSimNumber + 1))
            Next iSimNumber

            Return zoneLabels

        End If
    End Function


    Friend Overrides Sub ConstructOptionsDialog(ByVal theDialog As Graphing.Dialog.OptionsDialog)
        ' Adds the x-axis tab to the options dialog, backed by an options control bound to this
        ' axis.
        theDialog.AddDialogTab(Graph.GetString("OptionsDialog_TabName_XAxis"), New Dialog.SummaryLetterValueDomainAxisOptionsControl(Me))
    End Sub

#End Region

#Region "Private Members"

    Private m_SuppressBoundarySpaces As Boolean
    Private m_TickLabelingIsAutomatic As Boolean
    Private m_TickLabelingUnitType As SummaryTickLabelUnit
    Private m_TickLabelingIncrement As Integer
    Private m_TickLabelStartingMonth As Byte
    Private m_TickLabelStartingYear As Integer

#End Region

End Class
