Imports Galvator.Risk.XDK
Imports Galvator.DT.XLUtil
Imports Galvator.Risk.Manager

Imports A = Microsoft.Office.Interop.Excel

''' <summary>The test set class for testing the RiskFitResultCollection interface.</summary>
Public Class Test_RiskFitResultCollection
    Inherits TestSet

#Region "Test Functions - RiskFitResultCollection"

    ''' <summary>
    ''' This is the testing function which covers the following Risk.XDK.RiskFitResultCollection
    ''' properties and methods
    ''' 
    ''' Property
    '''    Item(s)
    '''   
    ''' Test  Specifications
    ''' 
    '''    Constructs a risk fit specification and performs the fit, compares the individual results 
    '''    and also compares with indexing the collection and the constant risk fit item constant
    ''' </summary>
    ''' <param name="p_TestHelper">The test helper, which is the common interface which has access 
    ''' to the test application and all of the needed testung functions.</param>
    Public Shared Sub Test_RiskFitResultCollection_BasicTest(ByVal p_TestHelper As ITestHelper)
        ' Get useful objects
        Dim s_Assert As IAssert = p_TestHelper.Assert
        Dim s_Sheet As A.Worksheet
        ' Starting at Nothing lets Finally skip the Close when OpenTestFile fails. Close(False)
        ' discards changes, so the file on disk stays the same for later tests.
        Dim s_Workbook As A.Workbook = Nothing

        ' Everything after the open sits inside Try, so the workbook is closed even when an
        ' assertion throws.
        Try
            ' Open the workbook with the scenario
            s_Workbook = p_TestHelper.OpenTestFile("Fit_AllDataTypes.xls", False)

            ' Get the sheet
            s_Sheet = s_Workbook.ActiveSheet

            ' Perform the fit
            Dim s_FitResults As RiskFitResults = XDK.Risk.Fits.Item("ContSampleFit").PerformFit()

            ' The scenario should give 15 results in total, 9 of them valid. A change to the
            ' sample data in the workbook can change both numbers.
            s_Assert.EqualIntegers(15, s_FitResults.Count, "Count")
            s_Assert.EqualIntegers(9, s_FitResults.CountValid, "CountValid")
            Dim i As Integer = 0
            ' Enumeration order must match positional indexing. The i-th item from For Each must
            ' be the same object as Item(i), not merely an equal one. Because i starts at 0, Item
            ' is zero-based.
            For Each s_Result As RiskFitResult In s_FitResults
                s_Assert.IsTrue(Not (s_Result Is Nothing), "For Each Item is not Null --> i = " & i)
                s_Assert.ReferenceEquality(s_Result, s_FitResults.Item(i), "For Each = Item(i) check  --> i =" & i)
                i = i + 1
            Next

            ' Name lookup must return the same objects as positions 0 and 14. BetaGeneral must
            ' come first and Weibull last, since 14 is Count - 1 for 15 results.
            s_Assert.ReferenceEquality(s_FitResults.Item(0), s_FitResults.Item("BetaGeneral"), "ItemByName : BetaGeneral")
            s_Assert.ReferenceEquality(s_FitResults.Item(14), s_FitResults.Item("Weibull"), "ItemByName : Weibull")
        Finally
            ' Close the Workbook so the next test starts with a clean slate
            If (Not s_Workbook Is Nothing) Then s_Workbook.Close(False)
        End Try
    End Sub
    ''' <summary>
    ''' This is the testing function for a specified edge case.
    ''' </summary>
    ''' <param name="p_TestHelper">The test helper, which is the common interface which has access 
    ''' to the test application and all of the needed testung functions.</param>
    Public Shared Sub Test_RiskFitResultCollection_Item_NonExistent(ByVal p_TestHelper As ITestHelper)
        ' Get useful objects
        Dim s_Assert As IAssert = p_TestHelper.Assert
        ' This is assigned only inside the lambda and never read. The assignment just makes the
        ' Item("XXX") lookup run.
        Dim s_TestResult As RiskFitResult
        Dim s_Sheet As A.Worksheet
        Dim s_Workbook As A.Workbook = Nothing

        ' TestException should catch the expected exception. If anything else escapes, Finally
        ' still closes the workbook.
        Try
            ' Open the workbook with the scenario
            s_Workbook = p_TestHelper.OpenTestFile("Fit_AllDataTypes.xls", False)

            ' Get the sheet
            s_Sheet = s_Workbook.ActiveSheet

            Dim s_FitDefinition As RiskFitDefinition = XDK.Risk.Fits.Item("ContSampleFit")

            ' Construct the exception condition
            Dim s_FitResults As RiskFitResults = s_FitDefinition.PerformFit()

            ' Now generate the condition
            TestSet.TestException(p_TestHelper, "Non-existing item", _
               Sub() s_TestResult = s_FitResults.Item("XXX"), _
               GetType(ArgumentOutOfRangeException))

        Finally
            ' Close the Workbook so the next test starts with a clean slate
            If (Not s_Workbook Is Nothing) Then s_Workbook.Close(False)
        End Try
    End Sub
    ''' <summary>
    ''' This is the testing function which covers the BestFit Property.
    ''' </summary>
    ''' <param name="p_TestHelper">The test helper, which is the common interface which has access 
    ''' to the test application and all of the needed testung functions.</param>
    Public Shared Sub Test_RiskFitResultCollection_BestFit(ByVal p_TestHelper As ITestHelper)
        ' Get useful objects
        Dim s_Assert As IAssert = p_TestHelper.Assert
        Dim s_Sheet As A.Worksheet
        Dim s_Workbook As A.Workbook = Nothing

        ' The best fit depends on the statistic: ChiSq selects Normal, while Anderson-Darling and
        ' Kolmogorov-Smirnov select Uniform. RMSError returns Nothing instead of throwing.
        Try
            ' Open the workbook with the scenario
            s_Workbook = p_TestHelper.OpenTestFile("Fit_AllDataTypes.xls", False)

            ' Get the sheet
            s_Sheet = s_Workbook.ActiveSheet

            'perform on continuous data set
            Dim s_FitResults As RiskFitResults = XDK.Risk.Fits.Item("ContSampleFit").PerformFit()

            'Best fit results for Continous data (and NormalDist) is 'ChiSq'
            s_Assert.EqualStrings("Normal", _
                              s_FitResults.BestFit(RiskFitStatistic.ChiSq).FitName, _
                              "ChiSq", True)

            'Best fit by Anderson-Darling is Uniform
            s_Assert.EqualStrings("Uniform", _
                              s_FitResults.BestFit(RiskFitStatistic.AndersonDarling).FitName, _
                              "A-D", True)

            'Best fit by Kolmogorov-Smirnov is Uniform
            s_Assert.EqualStrings("Uniform", _
                              s_FitResults.BestFit(RiskFitStatistic.KolmogorovSmirnov).FitName, _
                              "K-S", True)

            'Best fit results RMSErr (currently not implemented)
            s_Assert.ReferenceEquality(Nothing, _
                              s_FitResults.BestFit(RiskFitStatistic.RMSError), _
                              "RMSErr")

        Finally
            ' Close the Workbook so the next test starts with a clean slate
            If (Not s_Workbook Is Nothing) Then s_Workbook.Close(False)
        End Try
    End Sub
    ''' <summary>
    ''' This is the testing function which covers the BestFit Property.
    ''' </summary>
    ''' <param name="p_TestHelper">The test helper, which is the common interface which has access 
    ''' to the test application and all of the needed testung functions.</param>
    Public Shared Sub Test_RiskFitResultCollection_BestFit_BadStatisticEnumValue(ByVal p_TestHelper As ITestHelper)
        ' Get useful objects
        Dim s_Assert As IAssert = p_TestHelper.Assert
        ' This is assigned only inside the lambda and never read. The assignment just makes the
        ' BestFit call run.
        Dim s_TestResult As RiskFitResult
        Dim s_Sheet As A.Worksheet
        Dim s_Workbook As A.Workbook = Nothing

        Try
            ' Open the workbook with the scenario
            s_Workbook = p_TestHelper.OpenTestFile("Fit_AllDataTypes.xls", False)

            ' Get the sheet
            s_Sheet = s_Workbook.ActiveSheet

            ' Further down, -12345 is cast to RiskFitStatistic to pass a value outside the
            ' enumeration. BestFit must throw ArgumentOutOfRangeException here, unlike RMSError,
            ' which returns Nothing.
            Dim s_FitDefinition As RiskFitDefinition = XDK.Risk.Fits.Item("ContSampleFit")

            ' Construct the exception condition
            Dim s_FitResults As RiskFitResults = s_FitDefinition.PerformFit()

            ' Now generate the condition
            TestSet.TestException(p_TestHelper, "Non-existing item", _
               Sub() s_TestResult = s_FitResults.BestFit(CType(-12345, RiskFitStatistic)), _
               GetType(ArgumentOutOfRangeException))

        Finally
            ' Close the Workbook so the next test starts with a clean slate
            If (Not s_Workbook Is Nothing) Then s_Workbook.Close(False)
        End Try
    End Sub

#End Region

End Class
