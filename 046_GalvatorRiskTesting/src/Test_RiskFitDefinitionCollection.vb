' Tests the fit-definition collection reached through XDK.Risk.Fits: its count, lookup by position
' and by name, enumeration order, and adding new definitions. Each test opens a workbook through
' the test helper, either a saved test file or a new blank one. It exercises the collection while
' that workbook is open, then closes every workbook it opened in a Finally block without saving,
' so a failing assertion still leaves Excel without leftover workbooks for the next test. Expected
' counts and names come from the contents of the test files, so editing those files changes what
' these tests must expect.
Imports Galvator.DT.Core.Library.Testing
Imports Galvator.Risk.XDK


Public Class Test_RiskFitDefinitionCollection
    Inherits TestSet

#Region "Count"

    Public Shared Sub Test_RiskFitDefinitionCollection_Count(p_TestHelper As ITestHelper)

        Dim testFile As Microsoft.Office.Interop.Excel.Workbook = Nothing

        Try
            ' Setup
            Dim x = p_TestHelper.Assert

            ' Exercise and Verify
            testFile = p_TestHelper.OpenTestFile("Fit_AllDataTypes.xls", False)
            ' Fit_AllDataTypes.xls is expected to hold exactly six fit definitions once it is
            ' open; adding or removing one in that file means changing this number.
            x.EqualIntegers(6, XDK.Risk.Fits.Count, "Count")
        Finally
            ' Closing without saving discards anything the test changed, and the Nothing check
            ' covers the case where opening the file itself threw.
            If testFile IsNot Nothing Then testFile.Close(SaveChanges:=False)
        End Try

    End Sub

#End Region

#Region "Item Tests"

    Public Shared Sub Test_RiskFitDefinitionCollection_Item(p_TestHelper As ITestHelper)

        Dim testFile As Microsoft.Office.Interop.Excel.Workbook = Nothing

        Try
            ' Setup -- Open the file
            Dim x = p_TestHelper.Assert
            testFile = p_TestHelper.OpenTestFile("Fit_AllDataTypes.xls", False)

            ' Exercise
            Dim viaIndex = XDK.Risk.Fits.ElementAtOrDefault(3)
            ' Position 3, the fourth definition in enumeration order, must be the one named
            ' UnnormDensityCurveFit, and both lookups must return the same object instance rather
            ' than two equal copies. ElementAtOrDefault gives Nothing past the end, so a file with
            ' fewer than four definitions fails the reference check instead of throwing.
            Dim viaName = XDK.Risk.Fits("UnnormDensityCurveFit")

            ' Verify
            x.ReferenceEquality(viaIndex, viaName, "Getting item via different index variable types")
        Finally
            If testFile IsNot Nothing Then testFile.Close(SaveChanges:=False)
        End Try

    End Sub

    Public Shared Sub Test_RiskFitDefinitionCollection_Item_NonExisting(p_TestHelper As ITestHelper)

        Dim tester As Action = Sub()
                                   Dim item = XDK.Risk.Fits("NonexistingItem")
                               End Sub

        ' Unlike TestException used further down, this call is also given the workbook name, and
        ' the method opens no workbook itself; looking up an unknown name must raise
        ' ArgumentException rather than return Nothing.
        TestExceptionWithWorkbook(p_TestHelper, "NonexistingItem", tester, GetType(ArgumentException), "Fit_AllDataTypes.xls")

    End Sub

    ''' <summary>
    ''' Two files each define a fit named TwinData, and a name lookup must resolve to the definition
    ''' in whichever of them is active, so the result follows each Activate call.
    ''' </summary>
    Public Shared Sub Test_RiskFitDefinitionCollection_Item_DuplicateName(p_TestHelper As ITestHelper)

        Dim wb1 As Microsoft.Office.Interop.Excel.Workbook = Nothing, wb2 As Microsoft.Office.Interop.Excel.Workbook = Nothing, wb3 As Microsoft.Office.Interop.Excel.Workbook = Nothing

        Try
            ' Setup 
            Dim x = p_TestHelper.Assert
            wb1 = p_TestHelper.OpenTestFile("Fit_DuplicateName1.xls", False)
            wb2 = p_TestHelper.OpenTestFile("Fit_DuplicateName2.xls", False)
            wb3 = p_TestHelper.OpenTestFile("Fit_AllDataTypes.xls", False)

            ' Exercise
            wb1.Activate()
            x.ReferenceEquality(wb1, XDK.Risk.Fits("TwinData").ExcelWorkbook, "WB1 Active Test")
            wb2.Activate()
            x.ReferenceEquality(wb2, XDK.Risk.Fits("TwinData").ExcelWorkbook, "WB2 Active Test")

            wb3.Activate()
            Dim actual = XDK.Risk.Fits("TwinData").ExcelWorkbook
            ' wb3 has no TwinData fit, so either of the two other definitions is accepted; which
            ' one wins is deliberately left open.
            x.IsTrue(actual Is wb1 Or actual Is wb2, "WB3 ActiveTest")
        Finally
            ' Each workbook has its own Nothing check, because opening the second or third file
            ' can fail after earlier ones were already opened.
            If wb1 IsNot Nothing Then wb1.Close(SaveChanges:=False)
            If wb2 IsNot Nothing Then wb2.Close(SaveChanges:=False)
            If wb3 IsNot Nothing Then wb3.Close(SaveChanges:=False)
        End Try

    End Sub

#End Region


#Region "Enumeration Test"

    Public Shared Sub Test_RiskFitDefinitionCollection_ForEachEnumeration(p_TestHelper As ITestHelper)
        Dim testFile As Microsoft.Office.Interop.Excel.Workbook = Nothing
        Try
            ' Setup
            Dim x = p_TestHelper.Assert
            testFile = p_TestHelper.OpenTestFile("Fit_AllDataTypes.xls", False)

            ' Exercise
            Dim idx = 0
            ' The array is sized from Count and filled by position, giving a reference list to
            ' compare the For Each order against.
            Dim indexedItems(0 To XDK.Risk.Fits.Count - 1) As RiskFitDefinition
            For i = 0 To XDK.Risk.Fits.Count - 1
                indexedItems(i) = XDK.Risk.Fits.ElementAtOrDefault(i)
            Next

            ' Each enumerated item must be the very same instance as the one at the matching
            ' position, so enumeration and positional access must share one order and hand back
            ' the same objects on every access.
            For Each item As RiskFitDefinition In XDK.Risk.Fits
                ' Verify
                x.ReferenceEquality(indexedItems(idx), item, "Item # " & idx)
                idx += 1
            Next
        Finally
            If testFile IsNot Nothing Then testFile.Close(SaveChanges:=False)
        End Try
    End Sub
#End Region

#Region "Add Tests"

    Public Shared Sub Test_RiskFitDefinitionCollection_Add_NameAlreadyExists(p_TestHelper As ITestHelper)

        Dim wb As Microsoft.Office.Interop.Excel.Workbook = Nothing

        Try
            Dim x = p_TestHelper.Assert
            wb = p_TestHelper.OpenTestFile("Fit_AllDataTypes.xls", False)
            Dim ws = CType(wb.ActiveSheet, Microsoft.Office.Interop.Excel.Worksheet)

            ' ContSampleFit already exists in Fit_AllDataTypes.xls, so adding another definition
            ' under that name must throw ArgumentException.
            Dim tester As Action = Sub() XDK.Risk.Fits.Add(ws("S1:S10"), RiskFitDataType.ContinuousSamples, "ContSampleFit")

            ' TestException runs the delegate while wb is still open; the Finally block closes wb
            ' only after it returns.
            TestException(p_TestHelper, "Name Already Exists", tester, GetType(ArgumentException))
        Finally
            If wb IsNot Nothing Then wb.Close(SaveChanges:=False)
        End Try

    End Sub

    Public Shared Sub Test_RiskFitDefinitionCollection_Add(p_TestHelper As ITestHelper)
        Dim wb As Microsoft.Office.Interop.Excel.Workbook = Nothing
        Try
            ' Setup
            Dim x = p_TestHelper.Assert
            ' A new blank workbook is used, so A1:A10 holds no data, and Add is still expected to
            ' succeed and record what it was given.
            wb = p_TestHelper.ExcelApplication.Workbooks().Add()
            Dim ws = CType(wb.ActiveSheet, Microsoft.Office.Interop.Excel.Worksheet)

            ' Exercise
            Dim rfd = XDK.Risk.Fits.Add(ws("A1:A10"), RiskFitDataType.ContinuousSamples, "XXX")

            ' Verify
            x.EquivalentExcelRanges(ws("A1:A10"), rfd.DataRange, "Range")
            ' The definition must report the workbook that owns its data range, here the new one.
            x.ReferenceEquality(wb, rfd.ExcelWorkbook, "ExcelWorkbook")
            x.EqualEnums(RiskFitDataType.ContinuousSamples, rfd.DataType, GetType(RiskFitDataType), "DataType")
            x.EqualStrings("XXX", rfd.Name, "Name", True)
        Finally
            If wb IsNot Nothing Then wb.Close(SaveChanges:=False)
        End Try

    End Sub

    ''' <summary>
    ''' Same checks as the test above but with another range and the CONT_DISTRIBUTION data type,
    ''' which shows the stored DataType is not fixed to ContinuousSamples.
    ''' </summary>
    Public Shared Sub Test_RiskFitDefinitionCollection_Add2(p_TestHelper As ITestHelper)
        Dim wb As Microsoft.Office.Interop.Excel.Workbook = Nothing
        Try
            ' Setup
            Dim x = p_TestHelper.Assert
            wb = p_TestHelper.ExcelApplication.Workbooks().Add()
            Dim ws = CType(wb.ActiveSheet, Microsoft.Office.Interop.Excel.Worksheet)

            ' Exercise
            Dim rfd = XDK.Risk.Fits.Add(ws("E2:E19"), RiskFitDataType.CONT_DISTRIBUTION, "XXX")

            ' Verify
            x.EquivalentExcelRanges(ws("E2:E19"), rfd.DataRange, "Range")
            x.ReferenceEquality(wb, rfd.ExcelWorkbook, "ExcelWorkbook")
            x.EqualEnums(RiskFitDataType.CONT_DISTRIBUTION, rfd.DataType, GetType(RiskFitDataType), "DataType")
            x.EqualStrings("XXX", rfd.Name, "Name", True)

        Finally
            If wb IsNot Nothing Then wb.Close(SaveChanges:=False)
        End Try

    End Sub

    ''' <summary>
    ''' CType lets any integer become a RiskFitDataType even when no member has that value, so Add
    ''' itself must check the value and throw ArgumentOutOfRangeException.
    ''' </summary>
    Public Shared Sub Test_RiskFitDefinitionCollection_DataType_BadEnumValue(p_TestHelper As ITestHelper)
        Dim wb As Microsoft.Office.Interop.Excel.Workbook = Nothing

        Try
            ' Setup
            Dim x = p_TestHelper.Assert
            wb = p_TestHelper.ExcelApplication.Workbooks().Add()
            Dim ws = CType(wb.ActiveSheet, Microsoft.Office.Interop.Excel.Worksheet)

            ' Exercise and verify -- bad enum value
            Dim tester As Action = Sub() XDK.Risk.Fits.Add(ws("A1:A10"), CType(123, RiskFitDataType), "XXX")

            TestException(p_TestHelper, "Invalid FitDataType", tester, GetType(ArgumentOutOfRangeException))
        Finally
            If wb IsNot Nothing Then wb.Close(SaveChanges:=False)
        End Try

    End Sub


#End Region

End Class
