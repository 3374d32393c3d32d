Imports Galvator.Risk.MainUI
Imports Galvator.Risk.ResultsUI

''' <summary>The rules the views rest on: licence marks in the gallery, grid formatters, overlay limits.</summary>
Public Class RuleTests

    ''' <summary>
    ''' The gallery descriptions carry the demo mark at their end, so the test compares endings
    ''' rather than whole texts.
    ''' </summary>
    <Fact>
    Public Sub GalleryMarksTheFunctionsTheLicenceLacks()
        ' The licence stand-ins refuse every pack feature: Compound and Splice carry the demo mark, Vary does not.
        Using l_Form As New Form, l_Selector As New PalDistributionSelector
            l_Form.Controls.Add(l_Selector)
            l_Selector.Initialize(Context(), PalDistributionSelector.DisplayMode.UnivariateDistributions)
            l_Form.Show()
            l_Selector.SelectedCategory = RiskFunctions.Category.DistributionsSpecial
            l_Selector.SelectedDistribution = "Vary"
            Dim l_Demo As String = Context().CommonString(CommonString.ProductDemoVersion, Nothing, Nothing, Nothing)
            ' Keys are the bold function names from each item's markup; ToDictionary would throw
            ' if two items shared a name.
            Dim l_Items = ViewTests.GalleryItems(l_Selector).ToDictionary(Function(i) i.Key, Function(i) i.Value)
            Assert.EndsWith(l_Demo, l_Items("Compound"))
            Assert.EndsWith(l_Demo, l_Items("Splice"))
            Assert.False(l_Items("Vary").EndsWith(l_Demo))
        End Using
    End Sub

    <Fact>
    Public Sub GridFormattersUseTheFormatStringOrTheNumberFormatter()
        Dim l_Numbers As New DistributionNumberFormatter(Context(), 100)
        Dim l_Value As New DistributedValueFormatter(l_Numbers)
        ' An explicit format in the placeholder is applied as a plain ToString format, bypassing
        ' the number formatter.
        Assert.Equal(1.5.ToString("0.00"), String.Format(l_Value, "{0:0.00}", 1.5))
        ' With no format given, a number goes through FormatDistributedValue with False and True.
        Assert.Equal(l_Numbers.FormatDistributedValue(1.5, False, True), String.Format(l_Value, "{0}", 1.5))
        ' Non-numeric arguments come back unchanged.
        Assert.Equal("text", String.Format(l_Value, "{0}", "text"))
        Dim l_Stat As New StatisticFormatter(l_Numbers, DistributionStatistic.Mean)
        Assert.Equal(l_Numbers.FormatStatistic(2.25, DistributionStatistic.Mean, True), String.Format(l_Stat, "{0}", 2.25))
        ' The formatter offers nothing when asked for a String formatter.
        Assert.Null(l_Value.GetFormat(GetType(String)))
    End Sub

    <Fact>
    Public Sub OverlayDialogTakesPickedCurvesUpToItsLimit()
        ' The 2 is the curve limit, reached once one picked input joins the one existing curve.
        Using l_Dialog As New BrowseResultOverlaysDialog(Context(), 2, True, False)
            Dim l_View As IBrowseResultsGraphOverlayDialog = l_Dialog
            ' Any lookup answers with three references of the asked type, indices 0 to 2; Add
            ' Input takes the first, index 0.
            AddHandler l_View.QueryModelReferences, Sub(p_Type, ByRef p_Refs)
                                                        p_Refs = Enumerable.Range(0, 3).Select(Function(i) New SimulatedResultReference(p_Type, i, 0)).ToList()
                                                    End Sub
            Dim l_Curves As New List(Of SimulatedResultReference) From {New SimulatedResultReference(SimulatedResultReferenceType.SimulatedOutput, 9, 0)}
            l_View.SetDialogState(l_Curves)
            l_Dialog.DXButtonAddInput.PerformClick()
            l_View.GetDialogState(l_Curves)
            ' The existing curve stays first and the picked one is appended, giving indices 9 then
            ' 0.
            Assert.Equal({9, 0}, l_Curves.Select(Function(r) r.ItemIndex).ToArray())
            Assert.Equal(SimulatedResultReferenceType.SimulatedInput, l_Curves(1).Type)
            ' With two curves held, the limit is reached, so adding an output is disabled.
            Assert.False(l_Dialog.DXButtonAddOutput.Enabled)
        End Using
    End Sub

End Class
