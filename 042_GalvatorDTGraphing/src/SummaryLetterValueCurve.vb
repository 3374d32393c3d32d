' Builds the drawing for a summary letter-value graph, where one curve object stands for every
' simulation in the graph's global data source and turns its per-output statistics into box
' definitions. Calculate walks the simulations and gives each one's outputs its own block of x
' positions, with a one-unit gap between blocks. It skips blocks outside the requested domain and
' asks CalculateLetterDrawing to build each visible block. The data source is always the graph's
' global one cast to SummaryLetterValueDataSource, and the curve refuses to have it replaced.
' Persistence adds one marked block whose only optional field is the point style, written and read
' in matching order.
Option Strict On
Option Explicit On
Option Infer Off

''' -----------------------------------------------------------------------------
''' Project	 : Galvator.DT.Graphing
''' Class	 : SummaryLetterValueCurve
''' 
''' -----------------------------------------------------------------------------
''' <summary>
''' A SummaryLetterValueCurve is a special kind of curve for use with the
''' SummaryLetterValueGraph.  It encapsulates one or more actual curves
''' (simulations) as well as the statistical formatting (letter boxes and median) for each x-position (output).
''' </summary>
''' -----------------------------------------------------------------------------
<System.Runtime.InteropServices.ComVisibleAttribute(False)> Public Class SummaryLetterValueCurve
    Inherits GraphCurve

#Region "Special Constructor for Custom Graphs"

    ''' <summary>
    ''' No data source of its own is passed to the base (Nothing); after base setup this class's own
    ''' block is read from the reader, so a given reader must be positioned at that block.
    ''' </summary>
    Friend Sub New(p_CurveCollection As CurveCollection, p_AutomaticFormattingIndex As Byte, p_GraphReader As GraphReader)
        'do the basic base class initialization
        MyBase.New(p_CurveCollection, p_AutomaticFormattingIndex, Nothing, p_GraphReader)
        'initialize the properties using standard values or values read from the graph reader
        InitializeStandardProperties_DerivedClass(p_GraphReader)
    End Sub

#End Region

#Region "Initialize and Serialize Overrides"

    'call the base method then initialize the curve properties in the standard way
    Friend Overrides Sub InitializeStandardProperties(p_GraphReader As GraphReader, p_AutomaticFormattingIndex As Byte, p_RestoreDefaultsOperation As Boolean)
        MyBase.InitializeStandardProperties(p_GraphReader, p_AutomaticFormattingIndex, p_RestoreDefaultsOperation)
        ' The first inner curve is recolored, with a color not already in use, only when restoring
        ' defaults.
        If p_RestoreDefaultsOperation Then Curves(0).AutomaticColor = GetUnusedAutomaticColor()
    End Sub


    'call the base method then serialize the curve properties in the standard way (this is insufficient for adding new properties in later versions).
    Friend Overrides Sub Serialize(p_GraphWriter As GraphWriter)
        MyBase.Serialize(p_GraphWriter)
        ' The derived block is written after the base data, the same order in which the
        ' constructor reads them back.
        SerializeStandardProperties(p_GraphWriter)
    End Sub

#End Region

#Region "File I/O"

    Private Sub InitializeStandardProperties_DerivedClass(p_GraphReader As GraphReader)
        If p_GraphReader IsNot Nothing Then
            ' The offset marks where this block ends; AdvanceToBlockEnd jumps there afterwards, so
            ' any bytes in the block left unread are passed over and the reader stays aligned for
            ' the next item.
            Dim iEndOfBlock As Integer = p_GraphReader.ReadBlockOffset(False)
            ' The point style is stored only under manual formatting; with automatic formatting
            ' the block holds no fields, matching SerializeStandardProperties.
            If Not FormattingIsAutomatic Then
                PointStyle = CType(p_GraphReader.ReadByte(), PointStyle)
            End If
            p_GraphReader.AdvanceToBlockEnd(iEndOfBlock)
        End If
    End Sub


    Private Sub SerializeStandardProperties(pGraphWriter As GraphWriter)
        ' The marker is reserved before writing and filled in afterwards, which gives
        ' ReadBlockOffset the end position of the block when it is read.
        Dim start As Integer = pGraphWriter.ReserveBlockMarker(False)
        If Not FormattingIsAutomatic Then
            pGraphWriter.Write(CType(PointStyle, Byte))
        End If
        pGraphWriter.SetBlockMarker(start, False)
    End Sub

#End Region

#Region "Public Properties"

    Public Overrides ReadOnly Property CurveType As CurveType
        Get
            Return CurveType.SummaryLetterValueCurve
        End Get
    End Property


    Public Overrides ReadOnly Property DataSource As DataSource
        Get
            Return Graph.GlobalDataSource
        End Get
    End Property


#End Region

#Region "Summary Graph Properties"

    Friend ReadOnly Property SummaryLetterValueDataSource As SummaryLetterValueDataSource
        Get
            Return CType(Graph.GlobalDataSource, SummaryLetterValueDataSource)
        End Get
    End Property


    Public Overrides Sub ChangeDataSource(p_DataSource As DataSource, Optional p_NewDescription As String = Nothing)
        ' Throwing keeps every summary curve tied to the graph's single global source, which both
        ' this curve and the domain axis cast and read.
        Throw New InvalidOperationException("A summary graph curve's data source is not directly changeable.  Instead change the graph's global data source.")
    End Sub


#End Region

#Region "Drawing Styles"

    Public Overrides Function SupportsDrawingStyle(p_WhichStyle As DrawingStyle) As Boolean
        ' Solid is the only drawing style reported as supported; every other style returns False.
        If p_WhichStyle = DrawingStyle.Solid Then Return True
        Return False
    End Function


#End Region

#Region "Letters"
    ''' <summary>
    ''' Box labels by position: box 0 gets M, box 1 gets F, and so on through these 20 entries;
    ''' CalculateLetterDrawing indexes this array by box position.
    ''' </summary>
    Public Shared Letters As String() = New String() {"M", "F", "E", "D", "C", "B", "A", "Z", "Y", "X", "W", "V", "U", "T", "S", "R", "Q", "P", "O", "N"}
#End Region

#Region "Calculation"

    Friend Overrides Function Precalculate(p_LogScale As Boolean) As AxisRequest
        Return Nothing
    End Function


    Friend Overrides Function Calculate(p_DomainMin As Double, p_DomainMax As Double, p_DomainLogScale As Boolean, p_RangeLogScale As Boolean) As AxisRequest

        Dim theDataSource As SummaryLetterValueDataSource = SummaryLetterValueDataSource
        Dim theDrawing As SummaryLetterValueDrawing
        Dim lGlobalMinXValue As Double = Double.PositiveInfinity

        If theDataSource Is Nothing OrElse Not theDataSource.IsValid() Then
            Return Nothing
        Else
            Dim numberSimulations As Integer = theDataSource.NumSimulations
            Dim numberOutputs As Integer = theDataSource.NumOutputs

            For iSimNumber As Integer = 0 To numberSimulations - 1
                ' Each simulation owns NumOutputs + 1 axis units, with x = 0 and the unit after
                ' each block left empty. With 3 outputs, simulation 0 uses x 1 to 3 and simulation
                ' 1 uses x 5 to 7, while x 4 stays blank; the domain axis scales 0 to 8 to match.
                Dim startingXValue As Integer = iSimNumber * (theDataSource.NumOutputs + 1) + 1
                ' A block is drawn only if it overlaps the domain window, meaning its end (start +
                ' NumOutputs) lies above the minimum and its start lies below the maximum.
                If startingXValue + theDataSource.NumOutputs > p_DomainMin And startingXValue < p_DomainMax Then
                    theDrawing = CalculateLetterDrawing(iSimNumber, startingXValue)
                    lGlobalMinXValue = Math.Min(lGlobalMinXValue, theDrawing.SmallestPositiveValue)
                    Drawings.Add(theDrawing)
                End If
            Next iSimNumber
            Dim dataBounds As RectangleD = Me.Drawings.DataBounds
            ' On a log range the lower bound is the smallest positive value seen rather than the
            ' data bottom, because zero and negative values have no logarithm; if no block was
            ' visible it stays positive infinity.
            If p_RangeLogScale Then
                Return New AxisRequest(lGlobalMinXValue, dataBounds.Top, False, False)
            Else
                'Return the bound of the x-coordinates(the values) that will be graphed in the y-axis
                Return New AxisRequest(dataBounds.Bottom, dataBounds.Top, True, True)
            End If

        End If

    End Function


    Private Function CalculateLetterDrawing(p_SimNumber As Integer, p_StartingXValue As Integer) As SummaryLetterValueDrawing
        Dim theGraph As SummaryLetterValueGraph = CType(Graph, SummaryLetterValueGraph)
        Dim theLetterValueStats As SummaryLetterValueStatistics(,) = SummaryLetterValueDataSource.Data
        Dim numOutputs As Integer = SummaryLetterValueDataSource.NumOutputs
        ' There is one definition per output, and all of them sit at consecutive x positions
        ' starting at p_StartingXValue.
        Dim summaryLetterValueDefinitions(0 To numOutputs - 1) As SummaryLetterValueDefinition

        'populate the array of boxes and other little bits for that
        For iOutputIndex As Integer = 0 To numOutputs - 1
            With summaryLetterValueDefinitions(iOutputIndex)
                .XPosition = p_StartingXValue + iOutputIndex
                .Center = theLetterValueStats(p_SimNumber, iOutputIndex).Median
                Dim theLetterValueBoxes As IEnumerable(Of LetterValueBoxDefinition) = theLetterValueStats(p_SimNumber, iOutputIndex).LetterBoxDefinitions
                Dim boxes(0 To theLetterValueBoxes.Count() - 1) As SummaryLetterBoxDefinition
                ' Depths start at (count + 1) / 2 and then follow (floor(depth) + 1) / 2, so with
                ' 4 boxes they are 2.5, 1.5, 1 and 1.
                Dim currentDepth As Double = CDbl(theLetterValueBoxes.Count() + 1) / 2
                Dim lIndex As Integer = 0
                For i As Integer = 0 To boxes.Count - 1
                    With boxes(i)
                        .LowerBound = theLetterValueBoxes(i).LowerBound
                        .UpperBound = theLetterValueBoxes(i).UpperBound
                        ' With bounds 2 and 6, Spread is 4 and Mid is 4.
                        .Spread = .UpperBound - .LowerBound
                        .Mid = (.LowerBound + .UpperBound) / 2.0
                        .Depth = currentDepth
                        .Letter = SummaryLetterValueCurve.Letters(i)
                    End With
                    .LetterBoxes = boxes
                    currentDepth = (Math.Floor(currentDepth) + 1) / 2.0
                    lIndex += 1
                    If lIndex > SummaryLetterValueCurve.Letters.Count - 1 Then
                        lIndex = 0
                    End If
                Next i
                ' The outliers are taken as they are from the statistics for this simulation and
                ' output.
                .Outliers = theLetterValueStats(p_SimNumber, iOutputIndex).Outliers


            End With
        Next iOutputIndex
        Return New SummaryLetterValueDrawing(summaryLetterValueDefinitions)
    End Function

#End Region

End Class
