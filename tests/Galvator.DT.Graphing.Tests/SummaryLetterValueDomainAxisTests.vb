''' <summary>
''' Checks the letter-value graph's domain axis: what its tick labeling reads back after
''' serialization, and how month labels carry across a year boundary. LetterValueGraph builds the
''' graph directly, with one simulation and the same statistics for every output, and the
''' letter-value statistics panel tests use it too. Passing a serialization string rebuilds a graph
''' from saved text, which is how the round-trip test loads its copy.
''' </summary>
Public Class SummaryLetterValueDomainAxisTests

    ''' <summary>A letter-value graph of one simulation with p_NumOutputs outputs of 4 values each (mean 10, standard deviation 2).</summary>
    Friend Shared Function LetterValueGraph(p_NumOutputs As Integer, Optional p_Serialization As String = "") As Graph
        Assert.NotNull(Factory) ' its first use initializes the library
        Dim g As Graph = New SummaryLetterValueGraph(GraphUsage.Normal, LanguageID.English, p_Serialization)
        Dim source As New SummaryLetterValueDataSource(1, p_NumOutputs)
        Dim stats(0, p_NumOutputs - 1) As SummaryLetterValueStatistics
        For i As Integer = 0 To p_NumOutputs - 1
            stats(0, i) = New SummaryLetterValueStatistics With {.Mean = 10, .Mode = 10, .Minimum = 6, .Maximum = 14, .Median = 10, .StdDeviation = 2,
                .NumValuesUsedForStatistics = 4, .LetterBoxDefinitions = {New LetterValueBoxDefinition With {.LowerBound = 8, .UpperBound = 12}}, .Outliers = New Double() {}}
        Next
        source.SetData(stats)
        g.GlobalDataSource = source
        Return g
    End Function

    <Fact>
    Public Sub AutomaticLabelsLoadWithTheNewAxisStart()
        Dim text As String
        Using g As Graph = LetterValueGraph(1)
            text = g.SerializeToString()
        End Using
        ' The saved text comes from a graph with automatic labeling, so the copy can only take its
        ' start from a new axis: month 1 of the current year.
        Using copy As Graph = LetterValueGraph(1, text)
            Dim axis As Object = copy.XAxis
            Assert.True(axis.TickLabelingIsAutomatic)
            Assert.Equal(1, CInt(axis.TickLabelingStartingMonth))
            Assert.Equal(Today.Year, CInt(axis.TickLabelingStartingYear))
        End Using
    End Sub

    ' Month 12 is still in the starting year.
    <Fact>
    Public Sub DecemberLabelKeepsItsYear()
        Using g As Graph = LetterValueGraph(2)
            Dim axis As Object = g.XAxis
            axis.TickLabelingUnitType = CByte(0) ' month
            axis.TickLabelingStartingMonth = CByte(12)
            axis.TickLabelingStartingYear = 2020
            g.ConstructBitmap(New Size(640, 480), False).Dispose()
            Dim labels As String() = Nothing
            g.XAxis.TickLabelText(labels)
            ' Starting at month 12, the next label rolls into month 1 of the following year, so
            ' the year changes only between these two labels.
            Assert.Contains("December 2020", labels)
            Assert.Contains("January 2021", labels)
        End Using
    End Sub
End Class
