' Exercises the property setters, validation rules and Delete of a fit definition read from an
' Excel test workbook, with one public shared test per behavior. Every test opens the same
' workbook through the helper, looks up a fit by name in the XDK.Risk.Fits collection, reads or
' changes it, and checks the results through the helper's IAssert. Failure cases pass the
' offending assignment as a lambda to TestException, together with the exception type the setter
' must raise. Each test closes its workbooks without saving in a Finally block, so changes made by
' one test never reach the file the next test opens.
Imports Galvator.Risk.XDK
Imports Microsoft.Office.Interop.Excel

Public Class Test_RiskFitDefinition
    Inherits TestSet

    ''' <summary>
    ''' Checks that the fit found by name reports, as its ExcelWorkbook, the very workbook object
    ''' the helper opened.
    ''' </summary>
    Public Shared Sub Test_RiskFitDefinition_ExcelWorkbook(
            ByVal p_TestHelper As ITestHelper)
        ' Declared outside Try and set to Nothing so the Finally block can tell whether opening
        ' succeeded before it tries to close anything.
        Dim l_ExcelWorkbook As Workbook = Nothing

        Try
            Dim l_Assert As IAssert = p_TestHelper.Assert

            ' Fits are looked up only after the workbook is open, since the fit checked below is
            ' tied to the workbook it was read from.
            l_ExcelWorkbook = p_TestHelper.OpenTestFile("Fit_AllDataTypes.xls", False)

            ' ContSampleFit is the fit used by every test here; it is fetched by name from the
            ' Fits collection after the file is loaded.
            Dim l_Fit As RiskFitDefinition _
                = XDK.Risk.Fits("ContSampleFit")

            ' ReferenceEquality demands the same object instance, so an equal but separate
            ' Workbook object would fail this check.
            l_Assert.ReferenceEquality(l_ExcelWorkbook, l_Fit.ExcelWorkbook, _
                "Excel Workbook")

        Finally
            ' Close(False) discards unsaved changes, so whatever the test changed is not written
            ' back to the test file.
            If Not l_ExcelWorkbook Is Nothing Then l_ExcelWorkbook.Close(False)
        End Try
    End Sub

    Public Shared Sub Test_RiskFitDefinition_Name( _
            ByVal p_TestHelper As ITestHelper)
        Dim l_ExcelWorkbook As Workbook = Nothing

        Try
            Dim l_Assert As IAssert = p_TestHelper.Assert

            l_ExcelWorkbook = p_TestHelper.OpenTestFile("Fit_AllDataTypes.xls", False)

            Dim l_Fit As RiskFitDefinition _
                = XDK.Risk.Fits("ContSampleFit")

            ' The initial name must match the name used for the lookup; True is passed to every
            ' string comparison in this file.
            l_Assert.EqualStrings("ContSampleFit", l_Fit.Name, "Initial name", True)
            ' The rename is read back from the same object rather than by a fresh lookup, so this
            ' checks the property itself.
            l_Fit.Name = "fff"
            l_Assert.EqualStrings("fff", l_Fit.Name, "Changed name", True)

        Finally
            If Not l_ExcelWorkbook Is Nothing Then l_ExcelWorkbook.Close(False)
        End Try
    End Sub

    Public Shared Sub Test_RiskFitDefinition_Name_DuplicatedName( _
            ByVal p_TestHelper As ITestHelper)
        Dim l_ExcelWorkbook As Workbook = Nothing

        Try
            Dim l_Assert As IAssert = p_TestHelper.Assert

            l_ExcelWorkbook = p_TestHelper.OpenTestFile("Fit_AllDataTypes.xls", False)

            Dim l_Fit As RiskFitDefinition = XDK.Risk.Fits("ContSampleFit")

            ' CumulativeCurveFit is another fit in the same workbook, so taking its name must fail
            ' with InvalidOperationException rather than leave two fits with one name; the
            ' assignment sits in a lambda so TestException can run it and check the exception
            ' type.
            TestException(p_TestHelper, "Duplicated name in workbook", _
                        Sub() l_Fit.Name = "CumulativeCurveFit", _
                    GetType(System.InvalidOperationException))

        Finally
            If Not l_ExcelWorkbook Is Nothing Then l_ExcelWorkbook.Close(False)
        End Try
    End Sub

    Public Shared Sub Test_RiskFitDefinition_DataRange( _
            ByVal p_TestHelper As ITestHelper)
        Dim l_ExcelWorkbook As Workbook = Nothing

        Try
            Dim l_Assert As IAssert = p_TestHelper.Assert

            l_ExcelWorkbook = p_TestHelper.OpenTestFile("Fit_AllDataTypes.xls", False)

            ' Expected ranges are built on the active sheet of the test file, where the fit data
            ' lies, so they can be compared with the fit's range.
            Dim l_Worksheet As Worksheet = l_ExcelWorkbook.ActiveSheet

            Dim l_Fit As RiskFitDefinition = XDK.Risk.Fits("ContSampleFit")

            ' Ranges are compared as equivalent rather than by reference, since DataRange and the
            ' Range built here are separate objects.
            l_Assert.EquivalentExcelRanges(l_Worksheet.Range("A2:C24"), l_Fit.DataRange, _
                "Initial range")

            ' The new range A3:C22 lies inside the old A2:C24 on the same sheet; the read-back
            ' must give exactly the new bounds.
            l_Fit.DataRange = l_Worksheet.Range("A3:C22")

            l_Assert.EquivalentExcelRanges(l_Worksheet.Range("A3:C22"), _
                    l_Fit.DataRange, "Changed range")

        Finally
            If Not l_ExcelWorkbook Is Nothing Then l_ExcelWorkbook.Close(False)
        End Try
    End Sub

    Public Shared Sub Test_RiskFitDefinition_DataRange_OverlapAllowed( _
            ByVal p_TestHelper As ITestHelper)
        Dim l_ExcelWorkbook As Workbook = Nothing

        Try
            Dim l_Assert As IAssert = p_TestHelper.Assert

            l_ExcelWorkbook = p_TestHelper.OpenTestFile("Fit_AllDataTypes.xls", False)

            Dim l_Worksheet As Worksheet = l_ExcelWorkbook.ActiveSheet

            Dim l_Fit As RiskFitDefinition _
                = XDK.Risk.Fits("ContSampleFit")

            Dim l_OtherFit As RiskFitDefinition _
                = XDK.Risk.Fits("UncDiscreteSampleFit")

            ' E2:E10 lies within the E2:E19 data of UncDiscreteSampleFit, so after this assignment
            ' the two fits share cells.
            l_Fit.DataRange = l_Worksheet.Range("E2:E10")

            l_Assert.EquivalentExcelRanges(l_Worksheet.Range("E2:E10"), _
                l_Fit.DataRange, "Range for ContSampleFit")

            ' The other fit must keep its own E2:E19 range: overlap is accepted, and changing one
            ' fit does not alter the other.
            l_Assert.EquivalentExcelRanges(l_Worksheet.Range("E2:E19"), _
                    l_OtherFit.DataRange, "Range for UncDiscreteSampleFit")

        Finally
            If Not l_ExcelWorkbook Is Nothing Then l_ExcelWorkbook.Close(False)
        End Try
    End Sub

    Public Shared Sub Test_RiskFitDefinition_DataRange_CantMoveToDifferentWB( _
            ByVal p_TestHelper As ITestHelper)
        ' Both workbooks are tracked separately so the Finally block closes whichever of them were
        ' actually opened.
        Dim l_WB1 As Workbook = Nothing
        Dim l_WB2 As Workbook = Nothing

        Try
            Dim l_Assert As IAssert = p_TestHelper.Assert

            l_WB1 = p_TestHelper.OpenTestFile("Fit_AllDataTypes.xls", False)

            Dim l_Fit As RiskFitDefinition _
                = XDK.Risk.Fits("ContSampleFit")

            ' A new blank workbook supplies a range that belongs to a different workbook than the
            ' fit.
            l_WB2 = p_TestHelper.ExcelApplication.Workbooks.Add()

            Dim l_WS2 As Worksheet = l_WB2.ActiveSheet

            ' A fit's data must stay in its own workbook, so a range from l_WB2 must be rejected
            ' with ArgumentException.
            TestException(p_TestHelper, "Move to different workbook", _
                    Sub() l_Fit.DataRange = l_WS2.Range("E2:E10"), _
                        GetType(System.ArgumentException))

        Finally
            If Not l_WB1 Is Nothing Then l_WB1.Close(False)
            ' l_WB2 was never saved; Close(False) discards it without a prompt.
            If Not l_WB2 Is Nothing Then l_WB2.Close(False)
        End Try
    End Sub

    Public Shared Sub Test_RiskFitDefinition_DataRange_DisjointRangesNotAllowed( _
            ByVal p_TestHelper As ITestHelper)
        Dim l_ExcelWorkbook As Workbook = Nothing

        Try
            Dim l_Assert As IAssert = p_TestHelper.Assert

            l_ExcelWorkbook = p_TestHelper.OpenTestFile("Fit_AllDataTypes.xls", False)

            Dim l_Worksheet As Worksheet = l_ExcelWorkbook.ActiveSheet

            Dim l_Fit As RiskFitDefinition = XDK.Risk.Fits("ContSampleFit")

            ' A1:A10,A20:A25 is one Range object with two areas; the setter must refuse a
            ' multi-area range with ArgumentException.
            TestException(p_TestHelper, "Disjoint range", _
                    Sub() l_Fit.DataRange = l_Worksheet.Range("A1:A10,A20:A25"), _
                        GetType(System.ArgumentException))
        Finally
            If Not l_ExcelWorkbook Is Nothing Then l_ExcelWorkbook.Close(False)
        End Try
    End Sub

    Public Shared Sub Test_RiskFitDefinition_DataType( _
            ByVal p_TestHelper As ITestHelper)
        Dim l_ExcelWorkbook As Workbook = Nothing

        Try
            Dim l_Assert As IAssert = p_TestHelper.Assert

            l_ExcelWorkbook = p_TestHelper.OpenTestFile("Fit_AllDataTypes.xls", False)

            Dim l_Fit As RiskFitDefinition _
                = XDK.Risk.Fits("ContSampleFit")


            ' ContSampleFit starts as ContinuousSamples in the test file; switching to
            ' HistogramBin then shows that the setter stores the new value.
            l_Assert.EqualEnums(RiskFitDataType.ContinuousSamples, l_Fit.DataType, _
                    GetType(RiskFitDataType), "Initial DataType")

            l_Fit.DataType = RiskFitDataType.HistogramBin
            l_Assert.EqualEnums(RiskFitDataType.HistogramBin, l_Fit.DataType, _
                    GetType(RiskFitDataType), "Changed DataType")

        Finally
            If Not l_ExcelWorkbook Is Nothing Then l_ExcelWorkbook.Close(False)
        End Try
    End Sub

    Public Shared Sub Test_RiskFitDefinition_DataType_BadEnumValue( _
            ByVal p_TestHelper As ITestHelper)
        Dim l_ExcelWorkbook As Workbook = Nothing

        Try
            Dim l_Assert As IAssert = p_TestHelper.Assert

            l_ExcelWorkbook = p_TestHelper.OpenTestFile("Fit_AllDataTypes.xls", False)

            Dim l_Fit As RiskFitDefinition = XDK.Risk.Fits("ContSampleFit")

            ' CType accepts any integer for an enum without checking, so -123 reaches the setter,
            ' which must refuse it at run time with ArgumentOutOfRangeException.
            TestException(p_TestHelper, "Invalid data type", _
                    Sub() l_Fit.DataType = CType(-123, RiskFitDataType), _
                    GetType(System.ArgumentOutOfRangeException))
        Finally
            If Not l_ExcelWorkbook Is Nothing Then l_ExcelWorkbook.Close(False)
        End Try
    End Sub

    Public Shared Sub Test_RiskFitDefinition_FilterType( _
            ByVal p_TestHelper As ITestHelper)
        Dim l_ExcelWorkbook As Workbook = Nothing

        Try
            Dim l_Assert As IAssert = p_TestHelper.Assert

            l_ExcelWorkbook = p_TestHelper.OpenTestFile("Fit_AllDataTypes.xls", False)

            Dim l_Fit As RiskFitDefinition _
                = XDK.Risk.Fits("ContSampleFit")


            ' The stored default is Off; Basic is a different member, chosen so that the read-back
            ' proves the setter took effect.
            l_Assert.EqualEnums(RiskFitFilterType.Off, l_Fit.FilterType, _
                    GetType(RiskFitFilterType), "Initial FilterType")

            l_Fit.FilterType = RiskFitFilterType.Basic
            l_Assert.EqualEnums(RiskFitFilterType.Basic, l_Fit.FilterType, _
                    GetType(RiskFitFilterType), "Changed FilterType")

        Finally
            If Not l_ExcelWorkbook Is Nothing Then l_ExcelWorkbook.Close(False)
        End Try
    End Sub

    Public Shared Sub Test_RiskFitDefinition_FilterType_BadEnumValue( _
            ByVal p_TestHelper As ITestHelper)
        Dim l_ExcelWorkbook As Workbook = Nothing

        Try
            Dim l_Assert As IAssert = p_TestHelper.Assert

            l_ExcelWorkbook = p_TestHelper.OpenTestFile("Fit_AllDataTypes.xls", False)

            Dim l_Fit As RiskFitDefinition = XDK.Risk.Fits("ContSampleFit")

            ' Same run-time check as for DataType: the unchecked value -123 must raise
            ' ArgumentOutOfRangeException.
            TestException(p_TestHelper, "Invalid filter type", _
                    Sub() l_Fit.FilterType = CType(-123, RiskFitFilterType), _
                    GetType(System.ArgumentOutOfRangeException))

        Finally
            If Not l_ExcelWorkbook Is Nothing Then l_ExcelWorkbook.Close(False)
        End Try
    End Sub

    Public Shared Sub Test_RiskFitDefinition_FilterMinimumAndMaximum(
            ByVal p_TestHelper As ITestHelper)
        Dim l_ExcelWorkbook As Workbook = Nothing

        Try
            Dim l_Assert As IAssert = p_TestHelper.Assert

            l_ExcelWorkbook = p_TestHelper.OpenTestFile("Fit_AllDataTypes.xls", False)

            Dim l_Fit As RiskFitDefinition = XDK.Risk.Fits("ContSampleFit")

            ' With no filter bounds set, the range runs from negative to positive infinity;
            ' tolerance 0 demands exact equality, which infinities satisfy.
            l_Assert.EqualDoubles(Double.NegativeInfinity, l_Fit.FilterMinimum, _
                "InitialMinimum", 0)
            l_Assert.EqualDoubles(Double.PositiveInfinity, l_Fit.FilterMaximum, _
                "InitialMaximum", 0)

            l_Fit.FilterMinimum = 11.1
            l_Fit.FilterMaximum = 22.2

            ' With zero tolerance, the read-back must return exactly the Double values stored,
            ' 11.1 and 22.2, with no rounding.
            l_Assert.EqualDoubles(11.1, l_Fit.FilterMinimum, "ChangedMinimum", 0)
            l_Assert.EqualDoubles(22.2, l_Fit.FilterMaximum, "ChangedMaximum", 0)

        Finally
            If Not l_ExcelWorkbook Is Nothing Then l_ExcelWorkbook.Close(False)
        End Try
    End Sub

    Public Shared Sub Test_RiskFitDefinition_FilterNumStdDeviations( _
            ByVal p_TestHelper As ITestHelper)
        Dim l_ExcelWorkbook As Workbook = Nothing

        Try
            Dim l_Assert As IAssert = p_TestHelper.Assert

            l_ExcelWorkbook = p_TestHelper.OpenTestFile("Fit_AllDataTypes.xls", False)

            Dim l_Fit As RiskFitDefinition = XDK.Risk.Fits("ContSampleFit")

            ' The file's default is 1 standard deviation; 2.3 is a fraction, so the read-back
            ' shows the property keeps non-integer values.
            l_Assert.EqualDoubles(1, l_Fit.FilterNumStdDeviations, "InitialValue", 0)
            l_Fit.FilterNumStdDeviations = 2.3
            l_Assert.EqualDoubles(2.3, l_Fit.FilterNumStdDeviations, "ChangedValue", 0)

        Finally
            If Not l_ExcelWorkbook Is Nothing Then l_ExcelWorkbook.Close(False)
        End Try
    End Sub

    Public Shared Sub Test_RiskFitDefinition_FilterNumStdDeviations_CantBeNegative( _
            ByVal p_TestHelper As ITestHelper)
        Dim l_ExcelWorkbook As Workbook = Nothing

        Try
            Dim l_Assert As IAssert = p_TestHelper.Assert

            l_ExcelWorkbook = p_TestHelper.OpenTestFile("Fit_AllDataTypes.xls", False)

            Dim l_Fit As RiskFitDefinition = XDK.Risk.Fits("ContSampleFit")

            ' -0.01 lies just below zero, so even a tiny negative value must be refused with
            ' ArgumentOutOfRangeException.
            TestException(p_TestHelper, "Negative NumStdDeviations", _
                    Sub() l_Fit.FilterNumStdDeviations = -0.01, _
                        GetType(System.ArgumentOutOfRangeException))

        Finally
            If Not l_ExcelWorkbook Is Nothing Then l_ExcelWorkbook.Close(False)
        End Try
    End Sub

    Public Shared Sub Test_RiskFitDefinition_EstimatedFits( _
            ByVal p_TestHelper As ITestHelper)
        Dim l_ExcelWorkbook As Workbook = Nothing

        Try
            Dim l_Assert As IAssert = p_TestHelper.Assert

            l_ExcelWorkbook = p_TestHelper.OpenTestFile("Fit_AllDataTypes.xls", False)

            Dim l_Fit As RiskFitDefinition = XDK.Risk.Fits("ContSampleFit")

            ' FitMethod is forced to PredefinedDistributions first, so the switch checked below
            ' comes from setting the list and not from the file's stored state.
            l_Fit.FitMethod = RiskFitMethod.PredefinedDistributions
            l_Assert.EqualEnums(RiskFitMethod.PredefinedDistributions, l_Fit.FitMethod, GetType(RiskFitMethod), _
                    "Initial State of FitMethod")

            ' Assigning the estimated list must change FitMethod to EstimatedParameters as a side
            ' effect.
            l_Fit.EstimatedFitsList() = New String() {"Normal", "Erf", "RiskWeibull"}

            l_Assert.EqualEnums(RiskFitMethod.EstimatedParameters, l_Fit.FitMethod, GetType(RiskFitMethod), _
                "Final State of FitMethod")

            Dim l_List() As String
            l_List = l_Fit.EstimatedFitsList

            l_Assert.EqualIntegers(3, l_List.Length, "Count")
            l_Assert.EqualStrings("Normal", l_List(0), "#1", True)
            l_Assert.EqualStrings("Erf", l_List(1), "#2", True)
            ' The third name was written as RiskWeibull but must read back as Weibull, while
            ' Normal and Erf come back unchanged and the order is kept.
            l_Assert.EqualStrings("Weibull", l_List(2), "#3", True)

        Finally
            If Not l_ExcelWorkbook Is Nothing Then l_ExcelWorkbook.Close(False)
        End Try
    End Sub

    Public Shared Sub Test_RiskFitDefinition_PredefinedFits( _
            ByVal p_TestHelper As ITestHelper)
        Dim l_ExcelWorkbook As Workbook = Nothing

        Try
            Dim l_Assert As IAssert = p_TestHelper.Assert

            l_ExcelWorkbook = p_TestHelper.OpenTestFile("Fit_AllDataTypes.xls", False)

            Dim l_Fit As RiskFitDefinition = XDK.Risk.Fits("ContSampleFit")

            ' Mirrors the estimated-fits test: starting from EstimatedParameters, setting
            ' PredefinedFitsList must switch the method.
            l_Fit.FitMethod = RiskFitMethod.EstimatedParameters
            l_Assert.EqualEnums(RiskFitMethod.EstimatedParameters, l_Fit.FitMethod, GetType(RiskFitMethod), _
                    "Initial State of FitMethod")


            ' An upper bound of 2 gives three elements; their members are set without New, which
            ' works only because RiskPredefinedFit is a value type.
            Dim l_PredefinedFits(2) As RiskPredefinedFit

            l_PredefinedFits(0).Name = "Hyp.A"
            l_PredefinedFits(0).DistributionFunction = "RiskNormal(100,10)"
            l_PredefinedFits(0).Enabled = True
            l_PredefinedFits(1).Name = "Hyp.B"
            l_PredefinedFits(1).DistributionFunction = "RiskNormal(101,11)"
            l_PredefinedFits(1).Enabled = True
            l_PredefinedFits(2).Name = "Hyp.C"
            l_PredefinedFits(2).DistributionFunction = "RiskNormal(102,12)"
            l_PredefinedFits(2).Enabled = True

            ' The whole array is assigned at once; the read-back must give three entries in the
            ' same order, with names, functions and Enabled intact.
            l_Fit.PredefinedFitsList = l_PredefinedFits

            l_Assert.EqualEnums(RiskFitMethod.PredefinedDistributions, l_Fit.FitMethod, GetType(RiskFitMethod), _
                "Final State of FitMethod")
            Dim l_List() As RiskPredefinedFit

            l_List = l_Fit.PredefinedFitsList

            l_Assert.EqualIntegers(3, l_List.Length, "Count")

            AssertPredefinedFit(l_Assert, l_List(0), "Hyp.A", "RiskNormal(100,10)", True, "#1")
            AssertPredefinedFit(l_Assert, l_List(1), "Hyp.B", "RiskNormal(101,11)", True, "#2")
            AssertPredefinedFit(l_Assert, l_List(2), "Hyp.C", "RiskNormal(102,12)", True, "#3")

        Finally
            If Not l_ExcelWorkbook Is Nothing Then l_ExcelWorkbook.Close(False)
        End Try

    End Sub

    ''' <summary>
    ''' Compares the three members of one predefined fit, tagging each failure message with
    ''' p_Description plus the member, for example "#2 : Function".
    ''' </summary>
    Private Shared Sub AssertPredefinedFit(ByVal p_Assert As IAssert, ByRef p_PredefinedFit As RiskPredefinedFit, _
            ByVal p_ExpectedName As String, ByVal p_ExpectedFunction As String, _
            ByVal p_ExpectedEnabledState As Boolean, ByVal p_Description As String)

        p_Assert.EqualStrings(p_ExpectedName, p_PredefinedFit.Name, p_Description & " : Name", True)
        p_Assert.EqualStrings(p_ExpectedFunction, p_PredefinedFit.DistributionFunction, p_Description & " : Function", True)
        p_Assert.EqualBooleans(p_ExpectedEnabledState, p_PredefinedFit.Enabled, p_Description & " : Enabled")

    End Sub

    Public Shared Sub Test_RiskFitDefinition_FitMethod_BadEnumValue( _
            ByVal p_TestHelper As ITestHelper)
        Dim l_ExcelWorkbook As Workbook = Nothing

        Try
            Dim l_Assert As IAssert = p_TestHelper.Assert

            l_ExcelWorkbook = p_TestHelper.OpenTestFile("Fit_AllDataTypes.xls", False)

            Dim l_Fit As RiskFitDefinition _
                = XDK.Risk.Fits("ContSampleFit")

            ' 123 is cast into the enum unchecked; the setter must reject it with
            ' ArgumentOutOfRangeException, as in the other bad-enum tests.
            TestException(p_TestHelper, "Invalid FitMethod", _
                    Sub() l_Fit.FitMethod = CType(123, RiskFitMethod), _
                    GetType(System.ArgumentOutOfRangeException))
        Finally
            If Not l_ExcelWorkbook Is Nothing Then l_ExcelWorkbook.Close(False)
        End Try
    End Sub

    Public Shared Sub Test_RiskFitDefinition_ChiSqBinArrangement( _
            ByVal p_TestHelper As ITestHelper)
        Dim l_ExcelWorkbook As Workbook = Nothing

        Try
            Dim l_Assert As IAssert = p_TestHelper.Assert

            l_ExcelWorkbook = p_TestHelper.OpenTestFile("Fit_AllDataTypes.xls", False)

            Dim l_Fit As RiskFitDefinition = XDK.Risk.Fits("ContSampleFit")

            ' The sequence Optimal, EqualIntervals, right, Optimal visits each member used here
            ' and ends at the starting value, so a return to Optimal must also be accepted.
            l_Assert.EqualEnums(RiskChiSqBinArrangement.Optimal, l_Fit.ChiSqBinArrangement, _
                    GetType(RiskChiSqBinArrangement), "A")

            l_Fit.ChiSqBinArrangement = RiskChiSqBinArrangement.EqualIntervals
            l_Assert.EqualEnums(RiskChiSqBinArrangement.EqualIntervals, l_Fit.ChiSqBinArrangement, _
                    GetType(RiskChiSqBinArrangement), "B")

            l_Fit.ChiSqBinArrangement = RiskChiSqBinArrangement.right
            l_Assert.EqualEnums(RiskChiSqBinArrangement.right, l_Fit.ChiSqBinArrangement, _
                    GetType(RiskChiSqBinArrangement), "C")

            l_Fit.ChiSqBinArrangement = RiskChiSqBinArrangement.Optimal
            l_Assert.EqualEnums(RiskChiSqBinArrangement.Optimal, l_Fit.ChiSqBinArrangement, _
                    GetType(RiskChiSqBinArrangement), "D")

        Finally
            If Not l_ExcelWorkbook Is Nothing Then l_ExcelWorkbook.Close(False)
        End Try
    End Sub

    Public Shared Sub Test_RiskFitDefinition_ChiSqBinArrangement_BadEnumValue( _
            ByVal p_TestHelper As ITestHelper)
        Dim l_ExcelWorkbook As Workbook = Nothing

        Try
            Dim l_Assert As IAssert = p_TestHelper.Assert

            l_ExcelWorkbook = p_TestHelper.OpenTestFile("Fit_AllDataTypes.xls", False)

            Dim l_Fit As RiskFitDefinition = XDK.Risk.Fits("ContSampleFit")

            ' As with the other enums, the unchecked value 123 must be refused at run time by the
            ' setter.
            TestException(p_TestHelper, "Invalid Chi-square bin arrangement", _
                    Sub() l_Fit.ChiSqBinArrangement = CType(123, RiskChiSqBinArrangement), _
                    GetType(System.ArgumentOutOfRangeException))
        Finally
            If Not l_ExcelWorkbook Is Nothing Then l_ExcelWorkbook.Close(False)
        End Try
    End Sub

    Public Shared Sub Test_RiskFitDefinition_ChiSqBinCount( _
            ByVal p_TestHelper As ITestHelper)
        Dim l_Assert As IAssert
        Dim l_ExcelWorkbook As Workbook = Nothing

        Try
            l_Assert = p_TestHelper.Assert

            l_ExcelWorkbook = p_TestHelper.OpenTestFile("Fit_AllDataTypes.xls", False)

            Dim l_Fit As RiskFitDefinition = XDK.Risk.Fits("ContSampleFit")

            l_Assert.EqualEnums(RiskChiSqBinArrangement.Optimal, l_Fit.ChiSqBinArrangement, _
                    GetType(RiskChiSqBinArrangement), "A: Bin Arrangement")

            ' Under the Optimal arrangement the file reports a bin count of -1.
            l_Assert.EqualIntegers(-1, l_Fit.ChiSqBinCount, "A: Num Bins")


            ' Setting a count leaves the arrangement at Optimal; the count is stored alongside it
            ' rather than replacing it.
            l_Fit.ChiSqBinCount = 12

            l_Assert.EqualEnums(RiskChiSqBinArrangement.Optimal, l_Fit.ChiSqBinArrangement, _
                    GetType(RiskChiSqBinArrangement), "B: Bin Arrangement")
            l_Assert.EqualIntegers(12, l_Fit.ChiSqBinCount, "B: Num Bins")

            ' Four boundaries, 0, 2, 3 and 5, bound three bins, [0,2], [2,3] and [3,5], so the
            ' count must read 3 and the arrangement must become right.
            l_Fit.ChiSqBinCustomBoundaries = New Double() {0.0, 2.0, 3.0, 5.0}

            l_Assert.EqualEnums(RiskChiSqBinArrangement.right, l_Fit.ChiSqBinArrangement, _
                    GetType(RiskChiSqBinArrangement), "C: Bin Arrangement")
            l_Assert.EqualIntegers(3, l_Fit.ChiSqBinCount, "C: Num Bins")

            ' While custom boundaries are in force the count is derived from them, so writing 13
            ' must fail with InvalidOperationException.
            TestException(p_TestHelper, "Error from writing with custom bins.", _
                    Sub() l_Fit.ChiSqBinCount = 13, GetType(System.InvalidOperationException))

            ' Going back to Optimal must restore the count 12 written earlier, which shows that
            ' the custom boundaries did not overwrite the stored count.
            l_Fit.ChiSqBinArrangement = RiskChiSqBinArrangement.Optimal

            l_Assert.EqualEnums(RiskChiSqBinArrangement.Optimal, l_Fit.ChiSqBinArrangement, _
                    GetType(RiskChiSqBinArrangement), "D: Bin Arrangement")
            l_Assert.EqualIntegers(12, l_Fit.ChiSqBinCount, "D: Num Bins")

        Finally
            If Not l_ExcelWorkbook Is Nothing Then l_ExcelWorkbook.Close(False)
        End Try
    End Sub

    Public Shared Sub Test_RiskFitDefinition_Delete( _
            ByVal p_TestHelper As ITestHelper)
        Dim l_ExcelWorkbook As Workbook = Nothing

        Try
            Dim l_Assert As IAssert = p_TestHelper.Assert

            l_ExcelWorkbook = p_TestHelper.OpenTestFile("Fit_AllDataTypes.xls", False)

            Dim l_Fit As RiskFitDefinition _
                = XDK.Risk.Fits("ContSampleFit")

            ' The test file holds six fits; deleting one must bring the collection count to five.
            l_Assert.EqualIntegers(6, XDK.Risk.Fits.Count, "Count before delete")

            l_Fit.Delete()

            l_Assert.EqualIntegers(5, XDK.Risk.Fits.Count, "Count after delete")

            'Make sure it is really gone.

            Try
                ' A lookup of a deleted name may either throw or return Nothing; both paths leave
                ' l_Fit as Nothing, so the check below accepts either behavior.
                l_Fit = XDK.Risk.Fits("ContSampleFit")
            Catch l_Ex As System.Exception
                l_Fit = Nothing
            End Try

            ' Passing Nothing as the expected reference turns this into a null check on l_Fit.
            l_Assert.ReferenceEquality(Nothing, l_Fit, "Fit is gone from collection.")
        Finally
            If Not l_ExcelWorkbook Is Nothing Then l_ExcelWorkbook.Close(False)
        End Try
    End Sub

End Class
