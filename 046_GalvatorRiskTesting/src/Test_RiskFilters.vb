' Tests the simulation results filter collection. Starting from an empty collection, it adds a
' percentile filter on a simulated input and an absolute-value filter on a simulated output, and
' after each step it rechecks the count, membership and every stored property. After ApplyChanges
' it confirms that the settings survived and that the collection still holds the same filter
' objects in insertion order. The workbook is closed without saving at the end.
Imports Galvator.Risk.XDK

Public Class Test_RiskFilters
    Inherits TestSet

    Public Shared Sub Test_RiskFilters_References(
                          ByVal p_TestHelper As ITestHelper)

        Dim xlBook As Microsoft.Office.Interop.Excel.Workbook = Nothing
        Try
            xlBook = p_TestHelper.OpenTestFile("Finance.xls", True)
            Dim xlSheet As Microsoft.Office.Interop.Excel.Worksheet =
                xlBook.Worksheets("Sheet1")

            ' Inside the With block, calls starting with a dot go to p_TestHelper.Assert. The
            ' letter prefixes in the messages name checkpoints: A before any add, B after the
            ' first, C after the second and D after ApplyChanges.
            With p_TestHelper.Assert

                ' Results are fetched here by index rather than by cell range.
                Dim input As RiskSimulatedResult = Risk.Simulation.Results.GetSimulatedInput(2)
                Dim output As RiskSimulatedResult = Risk.Simulation.Results.GetSimulatedOutput(5)

                Dim filters As RiskFilters = Risk.Simulation.Results.Filters
                ' The collection must be empty at entry; filters left by another test would fail
                ' this check and shift every expected count.
                .EqualIntegers(0, filters.Count, "A: No filters defined")

                Dim filter0 As RiskFilter
                ' Because the last argument is True, 0.1 and 0.9 are stored as percentile limits
                ' rather than as values of the input.
                filter0 = filters.Add(input, RiskFilterType.minmax, 0.1, 0.9, True)

                .EqualIntegers(1, filters.Count, "B: 1 filter defined")
                .IsTrue(filters.Contains(filter0), "B: Filter is in the collection")
                ' This uses Equals, not reference identity, because AppliesTo may be a different
                ' object that stands for the same result.
                .IsTrue(input.Equals(filter0.AppliesTo), "B: RiskResult points to same conceptual object")
                .EqualEnums(RiskFilterType.minmax, filter0.FilterType, GetType(RiskFilterType), "B: Filter type")
                .EqualDoubles(0.1, filter0.Minimum, "B: Minimum")
                .EqualDoubles(0.9, filter0.Maximum, "B: Maximum")
                .EqualBooleans(True, filter0.LimitsArePercentiles, "B: Percentiles")

                Dim filter1 As RiskFilter
                ' With False, 50000 and 200000 are kept as absolute limits on the output's values.
                filter1 = filters.Add(output, RiskFilterType.absminmax, 50000, 200000, False)

                .EqualIntegers(2, filters.Count, "C: 2 filters defined")
                ' Filter0 is rechecked in full to show that adding a second filter left the first
                ' unchanged.
                .IsTrue(filters.Contains(filter0), "C0: Filter is in the collection")
                .IsTrue(filters.Contains(filter1), "C1: Filter is is in the collection")
                .IsTrue(input.Equals(filter0.AppliesTo), "C0: RiskResult points to same conceptual object")
                .EqualEnums(RiskFilterType.minmax, filter0.FilterType, GetType(RiskFilterType), "C0: Filter type")
                .EqualDoubles(0.1, filter0.Minimum, "C0: Minimum")
                .EqualDoubles(0.9, filter0.Maximum, "C0: Maximum")
                .EqualBooleans(True, filter0.LimitsArePercentiles, "C0: Percentiles")
                .IsTrue(output.Equals(filter1.AppliesTo), "C1: RiskResult points to same conceptual object")
                .EqualEnums(RiskFilterType.absminmax, filter1.FilterType, GetType(RiskFilterType), "C1: Filter type")
                .EqualDoubles(50000, filter1.Minimum, "C1: Minimum")
                .EqualDoubles(200000, filter1.Maximum, "C1: Maximum")
                .EqualBooleans(False, filter1.LimitsArePercentiles, "C1: Percentiles")

                ' ApplyChanges commits the filters; the D checks repeat C to show that committing
                ' neither drops nor alters them.
                filters.ApplyChanges(True)

                .EqualIntegers(2, filters.Count, "D: 2 filters defined")
                .IsTrue(filters.Contains(filter0), "D0: Filter is in the collection")
                .IsTrue(filters.Contains(filter1), "D1: Filter is is in the collection")
                .IsTrue(input.Equals(filter0.AppliesTo), "D0: RiskResult points to same conceptual object")
                .EqualEnums(RiskFilterType.minmax, filter0.FilterType, GetType(RiskFilterType), "D0: Filter type")
                .EqualDoubles(0.1, filter0.Minimum, "D0: Minimum")
                .EqualDoubles(0.9, filter0.Maximum, "D0: Maximum")
                .EqualBooleans(True, filter0.LimitsArePercentiles, "D0: Percentiles")
                .IsTrue(output.Equals(filter1.AppliesTo), "D1: RiskResult points to same conceptual object")
                .EqualEnums(RiskFilterType.absminmax, filter1.FilterType, GetType(RiskFilterType), "D1: Filter type")
                .EqualDoubles(50000, filter1.Minimum, "D1: Minimum")
                .EqualDoubles(200000, filter1.Maximum, "D1: Maximum")
                .EqualBooleans(False, filter1.LimitsArePercentiles, "D1: Percentiles")

                ' ElementAtOrDefault returns Nothing past the end. ReferenceEquality proves that
                ' position 0 and position 1 still hold the original instances in insertion order,
                ' not recreated copies.
                .ReferenceEquality(filter0, filters.ElementAtOrDefault(0),
                                   "Reference to the first filter we got at the beginning is still good.")
                .ReferenceEquality(filter1, filters.ElementAtOrDefault(1),
                                   "Reference to the second filter we got at the beginning is still good.")

            End With

        Finally
            ' Runs even when an assertion throws, closing the workbook without saving.
            If (xlBook IsNot Nothing) Then
                xlBook.Close(False)
            End If
        End Try

    End Sub

End Class
