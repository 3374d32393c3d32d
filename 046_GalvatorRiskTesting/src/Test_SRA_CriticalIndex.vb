' Checks, for seven schedule constraint cases, that simulating a prepared Excel workbook yields
' fixed summary statistics and fixed values in cells V3 to V25 of its Model sheet. Each method
' opens its own file through the helper and takes the Model sheet. It then reads the Start, Finish
' and Duration statistics from a static results object and compares them, and the cells, with
' hard-coded doubles. Finally it closes the workbook unsaved in a Finally block. The results are
' reached through a static path rather than through the workbook, so every check depends on the
' state present once OpenTestFile returns and must come after it.
Imports Galvator.Risk.XDK
Imports Excel = Microsoft.Office.Interop.Excel

''' <summary>
''' Holds only Shared test methods, each taking the helper as its sole input; no instance fields are
''' declared in this class, so each method gets what it needs from the helper, the opened workbook
''' and the static results.
''' </summary>
Public Class Test_SRA_CriticalIndex
    Inherits SRATestSet

#Region "Must Finish On"
    ''' <summary>
    ''' Expects the Start statistics shared by all seven methods, a Finish maximum of
    ''' 44833.41527777778 and a Duration range of 72 to 86.25. In column V, V3, V22 and V25 must
    ''' hold 1.0, V15 must hold 0.689 and every other row must hold 0.814.
    ''' </summary>
    Public Shared Sub Test_SRA_CriticalIndex_MustFinishOn(ByVal p_TestHelper As ITestHelper)
        ' Declared outside the Try and set to Nothing so the Finally block can tell whether
        ' OpenTestFile returned a workbook; if the open throws, nothing is closed.
        Dim workbook As Excel.Workbook = Nothing
        Try
            Dim [Assert] As IAssert = p_TestHelper.[Assert]
            ' The file name is the only input that differs between the seven methods; the sheet
            ' name, outputs read and cells checked are the same everywhere, and the second
            ' argument is True in each call.
            workbook = p_TestHelper.OpenTestFile("SRA_MustFinishOn_CriticalIndex.xlsx", True)
            ' Indexing Worksheets by a name the workbook lacks raises a COM error; the Finally
            ' block still closes the workbook in that case.
            Dim worksheet As Excel.Worksheet = workbook.Worksheets("Model")
            ' The helper's Assert is read again after the workbook is open, so the comparisons
            ' below use whatever object the helper exposes at this point.
            [Assert] = p_TestHelper.[Assert]

            'Assert Results
            [Assert].EqualDoubles(XDK.Risk.Simulation.Results.GetSimulatedOutput(SRAOutputs.Start, Nothing).Maximum, 44713.333333333336, "Level1-Standard-Links / Start Maximum", 0)
            ' The Start maximum and minimum are both 44713.333333333336, so Start does not vary
            ' across iterations in this file. The mean differs from them only in its last digits,
            ' which means the expected value records the floating-point result of averaging
            ' identical numbers.
            [Assert].EqualDoubles(XDK.Risk.Simulation.Results.GetSimulatedOutput(SRAOutputs.Start, Nothing).Mean, 44713.33333333358, "Level1-Standard-Links / Start Mean ", 0)
            [Assert].EqualDoubles(XDK.Risk.Simulation.Results.GetSimulatedOutput(SRAOutputs.Start, Nothing).Minimum, 44713.333333333336, "Level1-Standard-Links / Start Minimum ", 0)
            ' An expected 0 here requires that NumSamplesError reports nothing for Start; the same
            ' check follows each output, so iterations that fail show up even if the other
            ' statistics still match.
            [Assert].EqualDoubles(XDK.Risk.Simulation.Results.GetSimulatedOutput(SRAOutputs.Start, Nothing).NumSamplesError, 0, "Level1-Standard-Links / Start Errors ", 0)

            ' Each GetSimulatedOutput call fetches the output afresh. Finish spreads from
            ' 44812.708333333336 to 44833.41527777778, a width of about 20.71, while Start stays
            ' fixed.
            [Assert].EqualDoubles(XDK.Risk.Simulation.Results.GetSimulatedOutput(SRAOutputs.Finish, Nothing).Maximum, 44833.41527777778, "Level1-Standard-Links / Finish Maximum", 0)
            ' The Finish mean 44818.14677361114 sits about 5.44 above the minimum and 15.27 below
            ' the maximum.
            [Assert].EqualDoubles(XDK.Risk.Simulation.Results.GetSimulatedOutput(SRAOutputs.Finish, Nothing).Mean, 44818.14677361114, "Level1-Standard-Links / Finish Mean ", 0)
            [Assert].EqualDoubles(XDK.Risk.Simulation.Results.GetSimulatedOutput(SRAOutputs.Finish, Nothing).Minimum, 44812.708333333336, "Level1-Standard-Links / Finish Minimum ", 0)
            [Assert].EqualDoubles(XDK.Risk.Simulation.Results.GetSimulatedOutput(SRAOutputs.Finish, Nothing).NumSamplesError, 0, "Level1-Standard-Links / Finish Errors ", 0)

            ' Duration is not the raw difference of Finish and Start: 44833.41527777778 −
            ' 44713.333333333336 ≈ 120.08, yet the Duration maximum is 86.25, so the two outputs
            ' are on different scales and cannot be checked against each other by subtraction.
            [Assert].EqualDoubles(XDK.Risk.Simulation.Results.GetSimulatedOutput(SRAOutputs.Duration, Nothing).Maximum, 86.25, "Level1-Standard-Links / Duration Maximum", 0)
            ' The mean of 75.35984 lies 3.36 above the minimum of 72 but 10.89 below the maximum
            ' of 86.25, so it sits close to the low end of the range.
            [Assert].EqualDoubles(XDK.Risk.Simulation.Results.GetSimulatedOutput(SRAOutputs.Duration, Nothing).Mean, 75.35984000000003, "Level1-Standard-Links / Duration Mean ", 0)
            [Assert].EqualDoubles(XDK.Risk.Simulation.Results.GetSimulatedOutput(SRAOutputs.Duration, Nothing).Minimum, 72, "Level1-Standard-Links / Duration Minimum ", 0)
            [Assert].EqualDoubles(XDK.Risk.Simulation.Results.GetSimulatedOutput(SRAOutputs.Duration, Nothing).NumSamplesError, 0, "Level1-Standard-Links / Duration Errors ", 0)

            ' Cells are read through Value2, which returns the underlying value without the
            ' Currency or Date conversion that Value applies, so each comparison sees the number
            ' the sheet holds. Only the 23 rows V3 to V25 are checked, one literal per row.
            [Assert].EqualDoubles(worksheet.Range("V3").Value2, 1.0, "Critical Index", 0)
            [Assert].EqualDoubles(worksheet.Range("V4").Value2, 0.814, "Critical Index", 0)
            [Assert].EqualDoubles(worksheet.Range("V5").Value2, 0.814, "Critical Index", 0)
            [Assert].EqualDoubles(worksheet.Range("V6").Value2, 0.814, "Critical Index", 0)
            [Assert].EqualDoubles(worksheet.Range("V7").Value2, 0.814, "Critical Index", 0)
            [Assert].EqualDoubles(worksheet.Range("V8").Value2, 0.814, "Critical Index", 0)
            [Assert].EqualDoubles(worksheet.Range("V9").Value2, 0.814, "Critical Index", 0)
            [Assert].EqualDoubles(worksheet.Range("V10").Value2, 0.814, "Critical Index", 0)
            [Assert].EqualDoubles(worksheet.Range("V11").Value2, 0.814, "Critical Index", 0)
            [Assert].EqualDoubles(worksheet.Range("V12").Value2, 0.814, "Critical Index", 0)
            [Assert].EqualDoubles(worksheet.Range("V13").Value2, 0.814, "Critical Index", 0)
            [Assert].EqualDoubles(worksheet.Range("V14").Value2, 0.814, "Critical Index", 0)
            ' V15 is the lowest value in this column, 0.689 against 0.814 for most rows; V15 also
            ' differs from its neighbours in five of the other six methods.
            [Assert].EqualDoubles(worksheet.Range("V15").Value2, 0.689, "Critical Index", 0)
            [Assert].EqualDoubles(worksheet.Range("V16").Value2, 0.814, "Critical Index", 0)
            [Assert].EqualDoubles(worksheet.Range("V17").Value2, 0.814, "Critical Index", 0)

            ' V17 to V21 all expect 0.814 here, whereas each of the other six methods expects 1.0
            ' for these rows.
            [Assert].EqualDoubles(worksheet.Range("V18").Value2, 0.814, "Critical Index", 0)
            [Assert].EqualDoubles(worksheet.Range("V19").Value2, 0.814, "Critical Index", 0)
            [Assert].EqualDoubles(worksheet.Range("V20").Value2, 0.814, "Critical Index", 0)
            [Assert].EqualDoubles(worksheet.Range("V21").Value2, 0.814, "Critical Index", 0)

            ' V22 and V25 join V3 as the only rows expected at exactly 1.0 in this method.
            [Assert].EqualDoubles(worksheet.Range("V22").Value2, 1.0, "Critical Index", 0)
            [Assert].EqualDoubles(worksheet.Range("V23").Value2, 0.814, "Critical Index", 0)
            [Assert].EqualDoubles(worksheet.Range("V24").Value2, 0.814, "Critical Index", 0)
            [Assert].EqualDoubles(worksheet.Range("V25").Value2, 1.0, "Critical Index", 0)
        Finally
            ' If OpenTestFile throws before assigning, workbook stays Nothing and this check keeps
            ' Close from being called on it.
            If workbook IsNot Nothing Then
                ' Close(False) discards the changes made while the test ran, so the workbook file
                ' is not overwritten. Because this sits in Finally, the file is also closed when
                ' an assertion throws.
                workbook.Close(False)
            End If
        End Try
    End Sub

#End Region

#Region "Must Start On"

    ''' <summary>
    ''' Shares the Start expectations of the first method but expects Finish between
    ''' 44802.604166666664 and 44830.388194444444 and Duration between 63.69 and 83.16. That
    ''' Duration width of 19.47 compares with 14.25 in the Must Finish On case.
    ''' </summary>
    Public Shared Sub Test_SRA_CriticalIndex_MustStartOn(ByVal p_TestHelper As ITestHelper)
        Dim workbook As Excel.Workbook = Nothing
        Try
            Dim [Assert] As IAssert = p_TestHelper.[Assert]
            ' Any difference from the Must Finish On expectations below comes from this workbook
            ' alone, since everything else read and checked is the same.
            workbook = p_TestHelper.OpenTestFile("SRA_MustStartOn_CriticalIndex.xlsx", True)
            Dim worksheet As Excel.Worksheet = workbook.Worksheets("Model")
            [Assert] = p_TestHelper.[Assert]

            'Assert Results
            [Assert].EqualDoubles(XDK.Risk.Simulation.Results.GetSimulatedOutput(SRAOutputs.Start, Nothing).Maximum, 44713.333333333336, "Level1-Standard-Links / Start Maximum", 0)
            ' The Start expectations are repeated unchanged in every method; a change to the fixed
            ' Start in the test files has to be made in each method that checks it.
            [Assert].EqualDoubles(XDK.Risk.Simulation.Results.GetSimulatedOutput(SRAOutputs.Start, Nothing).Mean, 44713.33333333358, "Level1-Standard-Links / Start Mean ", 0)
            [Assert].EqualDoubles(XDK.Risk.Simulation.Results.GetSimulatedOutput(SRAOutputs.Start, Nothing).Minimum, 44713.333333333336, "Level1-Standard-Links / Start Minimum ", 0)
            [Assert].EqualDoubles(XDK.Risk.Simulation.Results.GetSimulatedOutput(SRAOutputs.Start, Nothing).NumSamplesError, 0, "Level1-Standard-Links / Start Errors ", 0)

            [Assert].EqualDoubles(XDK.Risk.Simulation.Results.GetSimulatedOutput(SRAOutputs.Finish, Nothing).Maximum, 44830.388194444444, "Level1-Standard-Links / Finish Maximum", 0)
            ' The Finish mean 44815.40430208333 is about 2.74 below the Must Finish On mean of
            ' 44818.14677361114, alongside a lower Duration mean of 73.29372 against 75.35984.
            [Assert].EqualDoubles(XDK.Risk.Simulation.Results.GetSimulatedOutput(SRAOutputs.Finish, Nothing).Mean, 44815.40430208333, "Level1-Standard-Links / Finish Mean ", 0)
            [Assert].EqualDoubles(XDK.Risk.Simulation.Results.GetSimulatedOutput(SRAOutputs.Finish, Nothing).Minimum, 44802.604166666664, "Level1-Standard-Links / Finish Minimum ", 0)
            [Assert].EqualDoubles(XDK.Risk.Simulation.Results.GetSimulatedOutput(SRAOutputs.Finish, Nothing).NumSamplesError, 0, "Level1-Standard-Links / Finish Errors ", 0)

            [Assert].EqualDoubles(XDK.Risk.Simulation.Results.GetSimulatedOutput(SRAOutputs.Duration, Nothing).Maximum, 83.16, "Level1-Standard-Links / Duration Maximum", 0)
            [Assert].EqualDoubles(XDK.Risk.Simulation.Results.GetSimulatedOutput(SRAOutputs.Duration, Nothing).Mean, 73.2937200000001, "Level1-Standard-Links / Duration Mean ", 0)
            ' The minimum of 63.69 is 8.31 below the Must Finish On minimum of 72, while the
            ' maximum drops only 3.09, from 86.25 to 83.16.
            [Assert].EqualDoubles(XDK.Risk.Simulation.Results.GetSimulatedOutput(SRAOutputs.Duration, Nothing).Minimum, 63.69, "Level1-Standard-Links / Duration Minimum ", 0)
            [Assert].EqualDoubles(XDK.Risk.Simulation.Results.GetSimulatedOutput(SRAOutputs.Duration, Nothing).NumSamplesError, 0, "Level1-Standard-Links / Duration Errors ", 0)

            [Assert].EqualDoubles(worksheet.Range("V3").Value2, 1.0, "Critical Index", 0)
            [Assert].EqualDoubles(worksheet.Range("V4").Value2, 1.0, "Critical Index", 0)
            ' V5 to V9 share 0.122 here and, with V15 at 0.513, are the only rows below 1.0; every
            ' other row in V3 to V25 must be exactly 1.0.
            [Assert].EqualDoubles(worksheet.Range("V5").Value2, 0.122, "Critical Index", 0)
            [Assert].EqualDoubles(worksheet.Range("V6").Value2, 0.122, "Critical Index", 0)
            [Assert].EqualDoubles(worksheet.Range("V7").Value2, 0.122, "Critical Index", 0)
            [Assert].EqualDoubles(worksheet.Range("V8").Value2, 0.122, "Critical Index", 0)
            [Assert].EqualDoubles(worksheet.Range("V9").Value2, 0.122, "Critical Index", 0)
            [Assert].EqualDoubles(worksheet.Range("V10").Value2, 1.0, "Critical Index", 0)
            [Assert].EqualDoubles(worksheet.Range("V11").Value2, 1.0, "Critical Index", 0)
            [Assert].EqualDoubles(worksheet.Range("V12").Value2, 1.0, "Critical Index", 0)
            [Assert].EqualDoubles(worksheet.Range("V13").Value2, 1.0, "Critical Index", 0)
            [Assert].EqualDoubles(worksheet.Range("V14").Value2, 1.0, "Critical Index", 0)
            ' V15 expects 0.513, the same value the Start No Later Than method expects for this
            ' row.
            [Assert].EqualDoubles(worksheet.Range("V15").Value2, 0.513, "Critical Index", 0)
            [Assert].EqualDoubles(worksheet.Range("V16").Value2, 1.0, "Critical Index", 0)

            [Assert].EqualDoubles(worksheet.Range("V17").Value2, 1.0, "Critical Index", 0)
            [Assert].EqualDoubles(worksheet.Range("V18").Value2, 1.0, "Critical Index", 0)
            [Assert].EqualDoubles(worksheet.Range("V19").Value2, 1.0, "Critical Index", 0)
            [Assert].EqualDoubles(worksheet.Range("V20").Value2, 1.0, "Critical Index", 0)
            [Assert].EqualDoubles(worksheet.Range("V21").Value2, 1.0, "Critical Index", 0)

            [Assert].EqualDoubles(worksheet.Range("V22").Value2, 1.0, "Critical Index", 0)
            [Assert].EqualDoubles(worksheet.Range("V23").Value2, 1.0, "Critical Index", 0)
            [Assert].EqualDoubles(worksheet.Range("V24").Value2, 1.0, "Critical Index", 0)
            [Assert].EqualDoubles(worksheet.Range("V25").Value2, 1.0, "Critical Index", 0)
        Finally
            If workbook IsNot Nothing Then
                workbook.Close(False)
            End If
        End Try
    End Sub
#End Region

#Region "Start No Earlier Than"

    ''' <summary>
    ''' Expects Finish from 44799.35208333333 to 44825.6 and Duration from 62.06 to 80.68. The
    ''' Duration minimum, maximum and mean (71.27637) are the lowest of all seven methods, and so is
    ''' the Finish mean.
    ''' </summary>
    Public Shared Sub Test_SRA_CriticalIndex_StartNoEarlierThan(ByVal p_TestHelper As ITestHelper)
        Dim workbook As Excel.Workbook = Nothing
        Try
            Dim [Assert] As IAssert = p_TestHelper.[Assert]
            workbook = p_TestHelper.OpenTestFile("SRA_StartNoEarlierThan_CriticalIndex.xlsx", True)
            Dim worksheet As Excel.Worksheet = workbook.Worksheets("Model")
            [Assert] = p_TestHelper.[Assert]

            'Assert Results
            [Assert].EqualDoubles(XDK.Risk.Simulation.Results.GetSimulatedOutput(SRAOutputs.Start, Nothing).Maximum, 44713.333333333336, "Level1-Standard-Links / Start Maximum", 0)
            [Assert].EqualDoubles(XDK.Risk.Simulation.Results.GetSimulatedOutput(SRAOutputs.Start, Nothing).Mean, 44713.33333333358, "Level1-Standard-Links / Start Mean ", 0)
            [Assert].EqualDoubles(XDK.Risk.Simulation.Results.GetSimulatedOutput(SRAOutputs.Start, Nothing).Minimum, 44713.333333333336, "Level1-Standard-Links / Start Minimum ", 0)
            [Assert].EqualDoubles(XDK.Risk.Simulation.Results.GetSimulatedOutput(SRAOutputs.Start, Nothing).NumSamplesError, 0, "Level1-Standard-Links / Start Errors ", 0)

            [Assert].EqualDoubles(XDK.Risk.Simulation.Results.GetSimulatedOutput(SRAOutputs.Finish, Nothing).Maximum, 44825.6, "Level1-Standard-Links / Finish Maximum", 0)
            ' The Finish mean 44812.591968750035 is about 5.55 below the Must Finish On mean,
            ' while the Finish width is about 26.25 against a Duration width of 18.62.
            [Assert].EqualDoubles(XDK.Risk.Simulation.Results.GetSimulatedOutput(SRAOutputs.Finish, Nothing).Mean, 44812.591968750035, "Level1-Standard-Links / Finish Mean ", 0)
            [Assert].EqualDoubles(XDK.Risk.Simulation.Results.GetSimulatedOutput(SRAOutputs.Finish, Nothing).Minimum, 44799.35208333333, "Level1-Standard-Links / Finish Minimum ", 0)
            [Assert].EqualDoubles(XDK.Risk.Simulation.Results.GetSimulatedOutput(SRAOutputs.Finish, Nothing).NumSamplesError, 0, "Level1-Standard-Links / Finish Errors ", 0)

            [Assert].EqualDoubles(XDK.Risk.Simulation.Results.GetSimulatedOutput(SRAOutputs.Duration, Nothing).Maximum, 80.68, "Level1-Standard-Links / Duration Maximum", 0)
            [Assert].EqualDoubles(XDK.Risk.Simulation.Results.GetSimulatedOutput(SRAOutputs.Duration, Nothing).Mean, 71.27637000000004, "Level1-Standard-Links / Duration Mean ", 0)
            [Assert].EqualDoubles(XDK.Risk.Simulation.Results.GetSimulatedOutput(SRAOutputs.Duration, Nothing).Minimum, 62.06, "Level1-Standard-Links / Duration Minimum ", 0)
            [Assert].EqualDoubles(XDK.Risk.Simulation.Results.GetSimulatedOutput(SRAOutputs.Duration, Nothing).NumSamplesError, 0, "Level1-Standard-Links / Duration Errors ", 0)

            [Assert].EqualDoubles(worksheet.Range("V3").Value2, 1.0, "Critical Index", 0)
            [Assert].EqualDoubles(worksheet.Range("V4").Value2, 1.0, "Critical Index", 0)
            ' V5 to V9 must be exactly 0.0, the only zeros expected anywhere in this class. The
            ' same rows hold 0.122 in the Must Start On case and 0.747 or 0.748 in the Finish No
            ' Earlier Than case.
            [Assert].EqualDoubles(worksheet.Range("V5").Value2, 0.0, "Critical Index", 0)
            [Assert].EqualDoubles(worksheet.Range("V6").Value2, 0.0, "Critical Index", 0)
            [Assert].EqualDoubles(worksheet.Range("V7").Value2, 0.0, "Critical Index", 0)
            [Assert].EqualDoubles(worksheet.Range("V8").Value2, 0.0, "Critical Index", 0)
            [Assert].EqualDoubles(worksheet.Range("V9").Value2, 0.0, "Critical Index", 0)
            [Assert].EqualDoubles(worksheet.Range("V10").Value2, 1.0, "Critical Index", 0)
            [Assert].EqualDoubles(worksheet.Range("V11").Value2, 1.0, "Critical Index", 0)
            [Assert].EqualDoubles(worksheet.Range("V12").Value2, 1.0, "Critical Index", 0)
            [Assert].EqualDoubles(worksheet.Range("V13").Value2, 1.0, "Critical Index", 0)
            [Assert].EqualDoubles(worksheet.Range("V14").Value2, 1.0, "Critical Index", 0)
            ' V15 expects 0.56, between the 0.513 of the Must Start On and Start No Later Than
            ' cases and the 0.689 of Must Finish On.
            [Assert].EqualDoubles(worksheet.Range("V15").Value2, 0.56, "Critical Index", 0)
            [Assert].EqualDoubles(worksheet.Range("V16").Value2, 1.0, "Critical Index", 0)

            [Assert].EqualDoubles(worksheet.Range("V17").Value2, 1.0, "Critical Index", 0)
            [Assert].EqualDoubles(worksheet.Range("V18").Value2, 1.0, "Critical Index", 0)
            [Assert].EqualDoubles(worksheet.Range("V19").Value2, 1.0, "Critical Index", 0)
            [Assert].EqualDoubles(worksheet.Range("V20").Value2, 1.0, "Critical Index", 0)
            [Assert].EqualDoubles(worksheet.Range("V21").Value2, 1.0, "Critical Index", 0)

            [Assert].EqualDoubles(worksheet.Range("V22").Value2, 1.0, "Critical Index", 0)
            [Assert].EqualDoubles(worksheet.Range("V23").Value2, 1.0, "Critical Index", 0)
            [Assert].EqualDoubles(worksheet.Range("V24").Value2, 1.0, "Critical Index", 0)
            [Assert].EqualDoubles(worksheet.Range("V25").Value2, 1.0, "Critical Index", 0)
        Finally
            If workbook IsNot Nothing Then
                workbook.Close(False)
            End If
        End Try
    End Sub
#End Region

#Region "Start No Later Than"

    ''' <summary>
    ''' Expects Finish from 44799.691666666666 to 44827.46111111111 and Duration from 62.95 to 82.38
    ''' with a mean of 72.37247; in column V only V15 falls below 1.0.
    ''' </summary>
    Public Shared Sub Test_SRA_CriticalIndex_StartNoLaterThan(ByVal p_TestHelper As ITestHelper)
        Dim workbook As Excel.Workbook = Nothing
        Try
            Dim [Assert] As IAssert = p_TestHelper.[Assert]
            workbook = p_TestHelper.OpenTestFile("SRA_StartNoLaterThan_CriticalIndex.xlsx", True)
            Dim worksheet As Excel.Worksheet = workbook.Worksheets("Model")
            [Assert] = p_TestHelper.[Assert]

            'Assert Results
            [Assert].EqualDoubles(XDK.Risk.Simulation.Results.GetSimulatedOutput(SRAOutputs.Start, Nothing).Maximum, 44713.333333333336, "Level1-Standard-Links / Start Maximum", 0)
            [Assert].EqualDoubles(XDK.Risk.Simulation.Results.GetSimulatedOutput(SRAOutputs.Start, Nothing).Mean, 44713.33333333358, "Level1-Standard-Links / Start Mean ", 0)
            [Assert].EqualDoubles(XDK.Risk.Simulation.Results.GetSimulatedOutput(SRAOutputs.Start, Nothing).Minimum, 44713.333333333336, "Level1-Standard-Links / Start Minimum ", 0)
            [Assert].EqualDoubles(XDK.Risk.Simulation.Results.GetSimulatedOutput(SRAOutputs.Start, Nothing).NumSamplesError, 0, "Level1-Standard-Links / Start Errors ", 0)

            ' The Finish maximum is about 1.86 above the 44825.6 of the Start No Earlier Than
            ' case, while the minimum is only about 0.34 above it.
            [Assert].EqualDoubles(XDK.Risk.Simulation.Results.GetSimulatedOutput(SRAOutputs.Finish, Nothing).Maximum, 44827.46111111111, "Level1-Standard-Links / Finish Maximum", 0)
            [Assert].EqualDoubles(XDK.Risk.Simulation.Results.GetSimulatedOutput(SRAOutputs.Finish, Nothing).Mean, 44814.12917083327, "Level1-Standard-Links / Finish Mean ", 0)
            [Assert].EqualDoubles(XDK.Risk.Simulation.Results.GetSimulatedOutput(SRAOutputs.Finish, Nothing).Minimum, 44799.691666666666, "Level1-Standard-Links / Finish Minimum ", 0)
            [Assert].EqualDoubles(XDK.Risk.Simulation.Results.GetSimulatedOutput(SRAOutputs.Finish, Nothing).NumSamplesError, 0, "Level1-Standard-Links / Finish Errors ", 0)

            [Assert].EqualDoubles(XDK.Risk.Simulation.Results.GetSimulatedOutput(SRAOutputs.Duration, Nothing).Maximum, 82.38, "Level1-Standard-Links / Duration Maximum", 0)
            [Assert].EqualDoubles(XDK.Risk.Simulation.Results.GetSimulatedOutput(SRAOutputs.Duration, Nothing).Mean, 72.37247000000009, "Level1-Standard-Links / Duration Mean ", 0)
            [Assert].EqualDoubles(XDK.Risk.Simulation.Results.GetSimulatedOutput(SRAOutputs.Duration, Nothing).Minimum, 62.95, "Level1-Standard-Links / Duration Minimum ", 0)
            [Assert].EqualDoubles(XDK.Risk.Simulation.Results.GetSimulatedOutput(SRAOutputs.Duration, Nothing).NumSamplesError, 0, "Level1-Standard-Links / Duration Errors ", 0)

            [Assert].EqualDoubles(worksheet.Range("V3").Value2, 1.0, "Critical Index", 0)
            [Assert].EqualDoubles(worksheet.Range("V4").Value2, 1.0, "Critical Index", 0)
            [Assert].EqualDoubles(worksheet.Range("V5").Value2, 1.0, "Critical Index", 0)
            [Assert].EqualDoubles(worksheet.Range("V6").Value2, 1.0, "Critical Index", 0)
            [Assert].EqualDoubles(worksheet.Range("V7").Value2, 1.0, "Critical Index", 0)
            [Assert].EqualDoubles(worksheet.Range("V8").Value2, 1.0, "Critical Index", 0)
            [Assert].EqualDoubles(worksheet.Range("V9").Value2, 1.0, "Critical Index", 0)
            [Assert].EqualDoubles(worksheet.Range("V10").Value2, 1.0, "Critical Index", 0)
            [Assert].EqualDoubles(worksheet.Range("V11").Value2, 1.0, "Critical Index", 0)
            [Assert].EqualDoubles(worksheet.Range("V12").Value2, 1.0, "Critical Index", 0)
            [Assert].EqualDoubles(worksheet.Range("V13").Value2, 1.0, "Critical Index", 0)
            [Assert].EqualDoubles(worksheet.Range("V14").Value2, 1.0, "Critical Index", 0)
            ' V15 at 0.513 is the single value below 1.0 in this method; rows V5 to V9, which fall
            ' below 1.0 in both the Must Start On and Start No Earlier Than cases, must be 1.0
            ' here.
            [Assert].EqualDoubles(worksheet.Range("V15").Value2, 0.513, "Critical Index", 0)
            [Assert].EqualDoubles(worksheet.Range("V16").Value2, 1.0, "Critical Index", 0)

            [Assert].EqualDoubles(worksheet.Range("V17").Value2, 1.0, "Critical Index", 0)
            [Assert].EqualDoubles(worksheet.Range("V18").Value2, 1.0, "Critical Index", 0)
            [Assert].EqualDoubles(worksheet.Range("V19").Value2, 1.0, "Critical Index", 0)
            [Assert].EqualDoubles(worksheet.Range("V20").Value2, 1.0, "Critical Index", 0)
            [Assert].EqualDoubles(worksheet.Range("V21").Value2, 1.0, "Critical Index", 0)

            [Assert].EqualDoubles(worksheet.Range("V22").Value2, 1.0, "Critical Index", 0)
            [Assert].EqualDoubles(worksheet.Range("V23").Value2, 1.0, "Critical Index", 0)
            [Assert].EqualDoubles(worksheet.Range("V24").Value2, 1.0, "Critical Index", 0)
            [Assert].EqualDoubles(worksheet.Range("V25").Value2, 1.0, "Critical Index", 0)
        Finally
            If workbook IsNot Nothing Then
                workbook.Close(False)
            End If
        End Try
    End Sub
#End Region

#Region "Finish No Earlier Than"

    ''' <summary>
    ''' Expects Duration from 67.23 to 89.02, a width of 21.79, second only to the As Late As
    ''' Possible case. In column V, V5 to V9 fall to 0.747 or 0.748 and V15 to 0.991.
    ''' </summary>
    Public Shared Sub Test_SRA_CriticalIndex_FinishNoEarlierThan(ByVal p_TestHelper As ITestHelper)
        Dim workbook As Excel.Workbook = Nothing
        Try
            Dim [Assert] As IAssert = p_TestHelper.[Assert]
            workbook = p_TestHelper.OpenTestFile("SRA_FinishNoEarlierThan_CriticalIndex.xlsx", True)
            Dim worksheet As Excel.Worksheet = workbook.Worksheets("Model")
            [Assert] = p_TestHelper.[Assert]

            'Assert Results
            [Assert].EqualDoubles(XDK.Risk.Simulation.Results.GetSimulatedOutput(SRAOutputs.Start, Nothing).Maximum, 44713.333333333336, "Level1-Standard-Links / Start Maximum", 0)
            [Assert].EqualDoubles(XDK.Risk.Simulation.Results.GetSimulatedOutput(SRAOutputs.Start, Nothing).Mean, 44713.33333333358, "Level1-Standard-Links / Start Mean ", 0)
            [Assert].EqualDoubles(XDK.Risk.Simulation.Results.GetSimulatedOutput(SRAOutputs.Start, Nothing).Minimum, 44713.333333333336, "Level1-Standard-Links / Start Minimum ", 0)
            [Assert].EqualDoubles(XDK.Risk.Simulation.Results.GetSimulatedOutput(SRAOutputs.Start, Nothing).NumSamplesError, 0, "Level1-Standard-Links / Start Errors ", 0)

            [Assert].EqualDoubles(XDK.Risk.Simulation.Results.GetSimulatedOutput(SRAOutputs.Finish, Nothing).Maximum, 44838.34027777778, "Level1-Standard-Links / Finish Maximum", 0)
            ' The Finish mean 44820.810351388856 is about 2.66 above the Must Finish On mean, with
            ' a Duration mean of 77.13584 that is about 1.78 higher.
            [Assert].EqualDoubles(XDK.Risk.Simulation.Results.GetSimulatedOutput(SRAOutputs.Finish, Nothing).Mean, 44820.810351388856, "Level1-Standard-Links / Finish Mean ", 0)
            [Assert].EqualDoubles(XDK.Risk.Simulation.Results.GetSimulatedOutput(SRAOutputs.Finish, Nothing).Minimum, 44806.41111111111, "Level1-Standard-Links / Finish Minimum ", 0)
            [Assert].EqualDoubles(XDK.Risk.Simulation.Results.GetSimulatedOutput(SRAOutputs.Finish, Nothing).NumSamplesError, 0, "Level1-Standard-Links / Finish Errors ", 0)

            ' The maximum of 89.02 is 2.77 above the 86.25 expected in the Must Finish On and
            ' Finish No Later Than cases.
            [Assert].EqualDoubles(XDK.Risk.Simulation.Results.GetSimulatedOutput(SRAOutputs.Duration, Nothing).Maximum, 89.02, "Level1-Standard-Links / Duration Maximum", 0)
            [Assert].EqualDoubles(XDK.Risk.Simulation.Results.GetSimulatedOutput(SRAOutputs.Duration, Nothing).Mean, 77.13583999999999, "Level1-Standard-Links / Duration Mean ", 0)
            [Assert].EqualDoubles(XDK.Risk.Simulation.Results.GetSimulatedOutput(SRAOutputs.Duration, Nothing).Minimum, 67.23, "Level1-Standard-Links / Duration Minimum ", 0)
            [Assert].EqualDoubles(XDK.Risk.Simulation.Results.GetSimulatedOutput(SRAOutputs.Duration, Nothing).NumSamplesError, 0, "Level1-Standard-Links / Duration Errors ", 0)

            [Assert].EqualDoubles(worksheet.Range("V3").Value2, 1.0, "Critical Index", 0)
            [Assert].EqualDoubles(worksheet.Range("V4").Value2, 1.0, "Critical Index", 0)
            ' V5 and V6 expect 0.747 while V7 to V9 expect 0.748; the rows differ by 0.001, so the
            ' five cannot share one expectation.
            [Assert].EqualDoubles(worksheet.Range("V5").Value2, 0.747, "Critical Index", 0)
            [Assert].EqualDoubles(worksheet.Range("V6").Value2, 0.747, "Critical Index", 0)
            [Assert].EqualDoubles(worksheet.Range("V7").Value2, 0.748, "Critical Index", 0)
            [Assert].EqualDoubles(worksheet.Range("V8").Value2, 0.748, "Critical Index", 0)
            [Assert].EqualDoubles(worksheet.Range("V9").Value2, 0.748, "Critical Index", 0)
            [Assert].EqualDoubles(worksheet.Range("V10").Value2, 1.0, "Critical Index", 0)
            [Assert].EqualDoubles(worksheet.Range("V11").Value2, 1.0, "Critical Index", 0)
            [Assert].EqualDoubles(worksheet.Range("V12").Value2, 1.0, "Critical Index", 0)
            [Assert].EqualDoubles(worksheet.Range("V13").Value2, 1.0, "Critical Index", 0)
            [Assert].EqualDoubles(worksheet.Range("V14").Value2, 1.0, "Critical Index", 0)
            ' V15 expects 0.991, the highest value below 1.0 that any method expects for this row.
            [Assert].EqualDoubles(worksheet.Range("V15").Value2, 0.991, "Critical Index", 0)
            [Assert].EqualDoubles(worksheet.Range("V16").Value2, 1.0, "Critical Index", 0)

            [Assert].EqualDoubles(worksheet.Range("V17").Value2, 1.0, "Critical Index", 0)
            [Assert].EqualDoubles(worksheet.Range("V18").Value2, 1.0, "Critical Index", 0)
            [Assert].EqualDoubles(worksheet.Range("V19").Value2, 1.0, "Critical Index", 0)
            [Assert].EqualDoubles(worksheet.Range("V20").Value2, 1.0, "Critical Index", 0)
            [Assert].EqualDoubles(worksheet.Range("V21").Value2, 1.0, "Critical Index", 0)

            [Assert].EqualDoubles(worksheet.Range("V22").Value2, 1.0, "Critical Index", 0)
            [Assert].EqualDoubles(worksheet.Range("V23").Value2, 1.0, "Critical Index", 0)
            [Assert].EqualDoubles(worksheet.Range("V24").Value2, 1.0, "Critical Index", 0)
            [Assert].EqualDoubles(worksheet.Range("V25").Value2, 1.0, "Critical Index", 0)
        Finally
            If workbook IsNot Nothing Then
                workbook.Close(False)
            End If
        End Try
    End Sub
#End Region

#Region "Finish No Later Than"

    ''' <summary>
    ''' Shares its Finish maximum of 44833.41527777778 and Duration maximum of 86.25 with the Must
    ''' Finish On case, but its minima are lower: Finish 44803.65069444444 against
    ''' 44812.708333333336 and Duration 64.83 against 72. In column V only V15, at 0.777, falls
    ''' below 1.0.
    ''' </summary>
    Public Shared Sub Test_SRA_CriticalIndex_FinishNoLaterThan(ByVal p_TestHelper As ITestHelper)
        Dim workbook As Excel.Workbook = Nothing
        Try
            Dim [Assert] As IAssert = p_TestHelper.[Assert]
            workbook = p_TestHelper.OpenTestFile("SRA_FinishNoLaterThan_CriticalIndex.xlsx", True)
            Dim worksheet As Excel.Worksheet = workbook.Worksheets("Model")
            [Assert] = p_TestHelper.[Assert]

            'Assert Results
            [Assert].EqualDoubles(XDK.Risk.Simulation.Results.GetSimulatedOutput(SRAOutputs.Start, Nothing).Maximum, 44713.333333333336, "Level1-Standard-Links / Start Maximum", 0)
            [Assert].EqualDoubles(XDK.Risk.Simulation.Results.GetSimulatedOutput(SRAOutputs.Start, Nothing).Mean, 44713.33333333358, "Level1-Standard-Links / Start Mean ", 0)
            [Assert].EqualDoubles(XDK.Risk.Simulation.Results.GetSimulatedOutput(SRAOutputs.Start, Nothing).Minimum, 44713.333333333336, "Level1-Standard-Links / Start Minimum ", 0)
            [Assert].EqualDoubles(XDK.Risk.Simulation.Results.GetSimulatedOutput(SRAOutputs.Start, Nothing).NumSamplesError, 0, "Level1-Standard-Links / Start Errors ", 0)

            [Assert].EqualDoubles(XDK.Risk.Simulation.Results.GetSimulatedOutput(SRAOutputs.Finish, Nothing).Maximum, 44833.41527777778, "Level1-Standard-Links / Finish Maximum", 0)
            ' The Finish mean 44817.773586111114 sits about 0.37 below the Must Finish On mean
            ' even though the two maxima are equal, which is consistent with the lower minimum.
            [Assert].EqualDoubles(XDK.Risk.Simulation.Results.GetSimulatedOutput(SRAOutputs.Finish, Nothing).Mean, 44817.773586111114, "Level1-Standard-Links / Finish Mean ", 0)
            [Assert].EqualDoubles(XDK.Risk.Simulation.Results.GetSimulatedOutput(SRAOutputs.Finish, Nothing).Minimum, 44803.65069444444, "Level1-Standard-Links / Finish Minimum ", 0)
            [Assert].EqualDoubles(XDK.Risk.Simulation.Results.GetSimulatedOutput(SRAOutputs.Finish, Nothing).NumSamplesError, 0, "Level1-Standard-Links / Finish Errors ", 0)

            [Assert].EqualDoubles(XDK.Risk.Simulation.Results.GetSimulatedOutput(SRAOutputs.Duration, Nothing).Maximum, 86.25, "Level1-Standard-Links / Duration Maximum", 0)
            [Assert].EqualDoubles(XDK.Risk.Simulation.Results.GetSimulatedOutput(SRAOutputs.Duration, Nothing).Mean, 74.98085000000009, "Level1-Standard-Links / Duration Mean ", 0)
            ' 64.83 is 7.17 below the Must Finish On minimum of 72, widening the Duration range to
            ' 21.42.
            [Assert].EqualDoubles(XDK.Risk.Simulation.Results.GetSimulatedOutput(SRAOutputs.Duration, Nothing).Minimum, 64.83, "Level1-Standard-Links / Duration Minimum ", 0)
            [Assert].EqualDoubles(XDK.Risk.Simulation.Results.GetSimulatedOutput(SRAOutputs.Duration, Nothing).NumSamplesError, 0, "Level1-Standard-Links / Duration Errors ", 0)

            [Assert].EqualDoubles(worksheet.Range("V3").Value2, 1.0, "Critical Index", 0)
            [Assert].EqualDoubles(worksheet.Range("V4").Value2, 1.0, "Critical Index", 0)
            [Assert].EqualDoubles(worksheet.Range("V5").Value2, 1.0, "Critical Index", 0)
            [Assert].EqualDoubles(worksheet.Range("V6").Value2, 1.0, "Critical Index", 0)
            [Assert].EqualDoubles(worksheet.Range("V7").Value2, 1.0, "Critical Index", 0)
            [Assert].EqualDoubles(worksheet.Range("V8").Value2, 1.0, "Critical Index", 0)
            [Assert].EqualDoubles(worksheet.Range("V9").Value2, 1.0, "Critical Index", 0)
            [Assert].EqualDoubles(worksheet.Range("V10").Value2, 1.0, "Critical Index", 0)
            [Assert].EqualDoubles(worksheet.Range("V11").Value2, 1.0, "Critical Index", 0)
            [Assert].EqualDoubles(worksheet.Range("V12").Value2, 1.0, "Critical Index", 0)
            [Assert].EqualDoubles(worksheet.Range("V13").Value2, 1.0, "Critical Index", 0)
            [Assert].EqualDoubles(worksheet.Range("V14").Value2, 1.0, "Critical Index", 0)
            [Assert].EqualDoubles(worksheet.Range("V15").Value2, 0.777, "Critical Index", 0)
            [Assert].EqualDoubles(worksheet.Range("V16").Value2, 1.0, "Critical Index", 0)

            [Assert].EqualDoubles(worksheet.Range("V17").Value2, 1.0, "Critical Index", 0)
            [Assert].EqualDoubles(worksheet.Range("V18").Value2, 1.0, "Critical Index", 0)
            [Assert].EqualDoubles(worksheet.Range("V19").Value2, 1.0, "Critical Index", 0)
            [Assert].EqualDoubles(worksheet.Range("V20").Value2, 1.0, "Critical Index", 0)
            [Assert].EqualDoubles(worksheet.Range("V21").Value2, 1.0, "Critical Index", 0)

            [Assert].EqualDoubles(worksheet.Range("V22").Value2, 1.0, "Critical Index", 0)
            [Assert].EqualDoubles(worksheet.Range("V23").Value2, 1.0, "Critical Index", 0)
            [Assert].EqualDoubles(worksheet.Range("V24").Value2, 1.0, "Critical Index", 0)
            [Assert].EqualDoubles(worksheet.Range("V25").Value2, 1.0, "Critical Index", 0)
        Finally
            If workbook IsNot Nothing Then
                workbook.Close(False)
            End If
        End Try
    End Sub
#End Region

#Region "As Late As Possible"

    ''' <summary>
    ''' Expects the latest and widest results of the seven methods: Finish up to 44845.495833333334,
    ''' Duration from 70.68 to 94.49 with a mean of 81.80953, and every cell from V3 to V25 at
    ''' exactly 1.0.
    ''' </summary>
    Public Shared Sub Test_SRA_CriticalIndex_AsLateAsPossible(ByVal p_TestHelper As ITestHelper)
        Dim workbook As Excel.Workbook = Nothing
        Try
            Dim [Assert] As IAssert = p_TestHelper.[Assert]
            workbook = p_TestHelper.OpenTestFile("SRA_AsLateAsPossible_CriticalIndex.xlsx", True)
            Dim worksheet As Excel.Worksheet = workbook.Worksheets("Model")
            [Assert] = p_TestHelper.[Assert]

            'Assert Results
            [Assert].EqualDoubles(XDK.Risk.Simulation.Results.GetSimulatedOutput(SRAOutputs.Start, Nothing).Maximum, 44713.333333333336, "Level1-Standard-Links / Start Maximum", 0)
            [Assert].EqualDoubles(XDK.Risk.Simulation.Results.GetSimulatedOutput(SRAOutputs.Start, Nothing).Mean, 44713.33333333358, "Level1-Standard-Links / Start Mean ", 0)
            [Assert].EqualDoubles(XDK.Risk.Simulation.Results.GetSimulatedOutput(SRAOutputs.Start, Nothing).Minimum, 44713.333333333336, "Level1-Standard-Links / Start Minimum ", 0)
            [Assert].EqualDoubles(XDK.Risk.Simulation.Results.GetSimulatedOutput(SRAOutputs.Start, Nothing).NumSamplesError, 0, "Level1-Standard-Links / Start Errors ", 0)

            ' Finish runs from 44811.60208333333 to 44845.495833333334, a width of about 33.89,
            ' against about 20.71 in the Must Finish On case.
            [Assert].EqualDoubles(XDK.Risk.Simulation.Results.GetSimulatedOutput(SRAOutputs.Finish, Nothing).Maximum, 44845.495833333334, "Level1-Standard-Links / Finish Maximum", 0)
            [Assert].EqualDoubles(XDK.Risk.Simulation.Results.GetSimulatedOutput(SRAOutputs.Finish, Nothing).Mean, 44827.35166736106, "Level1-Standard-Links / Finish Mean ", 0)
            [Assert].EqualDoubles(XDK.Risk.Simulation.Results.GetSimulatedOutput(SRAOutputs.Finish, Nothing).Minimum, 44811.60208333333, "Level1-Standard-Links / Finish Minimum ", 0)
            [Assert].EqualDoubles(XDK.Risk.Simulation.Results.GetSimulatedOutput(SRAOutputs.Finish, Nothing).NumSamplesError, 0, "Level1-Standard-Links / Finish Errors ", 0)

            [Assert].EqualDoubles(XDK.Risk.Simulation.Results.GetSimulatedOutput(SRAOutputs.Duration, Nothing).Maximum, 94.49, "Level1-Standard-Links / Duration Maximum", 0)
            ' The mean of 81.80953 is about 6.45 above the Must Finish On mean of 75.35984 and the
            ' highest Duration mean in the class.
            [Assert].EqualDoubles(XDK.Risk.Simulation.Results.GetSimulatedOutput(SRAOutputs.Duration, Nothing).Mean, 81.80952999999998, "Level1-Standard-Links / Duration Mean ", 0)
            [Assert].EqualDoubles(XDK.Risk.Simulation.Results.GetSimulatedOutput(SRAOutputs.Duration, Nothing).Minimum, 70.68, "Level1-Standard-Links / Duration Minimum ", 0)
            [Assert].EqualDoubles(XDK.Risk.Simulation.Results.GetSimulatedOutput(SRAOutputs.Duration, Nothing).NumSamplesError, 0, "Level1-Standard-Links / Duration Errors ", 0)

            ' Each label here carries its row number, so a failure message names the cell; in the
            ' other methods every row shares the same label.
            [Assert].EqualDoubles(worksheet.Range("V3").Value2, 1.0, "Critical Index 3", 0)
            [Assert].EqualDoubles(worksheet.Range("V4").Value2, 1.0, "Critical Index 4", 0)
            [Assert].EqualDoubles(worksheet.Range("V5").Value2, 1.0, "Critical Index 5", 0)
            [Assert].EqualDoubles(worksheet.Range("V6").Value2, 1.0, "Critical Index 6", 0)
            [Assert].EqualDoubles(worksheet.Range("V7").Value2, 1.0, "Critical Index 7", 0)
            [Assert].EqualDoubles(worksheet.Range("V8").Value2, 1.0, "Critical Index 8", 0)
            [Assert].EqualDoubles(worksheet.Range("V9").Value2, 1.0, "Critical Index 9", 0)
            [Assert].EqualDoubles(worksheet.Range("V10").Value2, 1.0, "Critical Index 10", 0)
            [Assert].EqualDoubles(worksheet.Range("V11").Value2, 1.0, "Critical Index 11", 0)
            [Assert].EqualDoubles(worksheet.Range("V12").Value2, 1.0, "Critical Index 12", 0)
            [Assert].EqualDoubles(worksheet.Range("V13").Value2, 1.0, "Critical Index 13", 0)
            [Assert].EqualDoubles(worksheet.Range("V14").Value2, 1.0, "Critical Index 14", 0)
            ' V15 is expected at 1.0 only in this method; all six other methods expect a lower
            ' value for it.
            [Assert].EqualDoubles(worksheet.Range("V15").Value2, 1.0, "Critical Index 15", 0)
            [Assert].EqualDoubles(worksheet.Range("V16").Value2, 1.0, "Critical Index 16", 0)

            [Assert].EqualDoubles(worksheet.Range("V17").Value2, 1.0, "Critical Index 17", 0)
            [Assert].EqualDoubles(worksheet.Range("V18").Value2, 1.0, "Critical Index 18", 0)
            [Assert].EqualDoubles(worksheet.Range("V19").Value2, 1.0, "Critical Index 19", 0)
            [Assert].EqualDoubles(worksheet.Range("V20").Value2, 1.0, "Critical Index 20", 0)
            [Assert].EqualDoubles(worksheet.Range("V21").Value2, 1.0, "Critical Index 21", 0)

            [Assert].EqualDoubles(worksheet.Range("V22").Value2, 1.0, "Critical Index 22", 0)
            [Assert].EqualDoubles(worksheet.Range("V23").Value2, 1.0, "Critical Index 23", 0)
            [Assert].EqualDoubles(worksheet.Range("V24").Value2, 1.0, "Critical Index 24", 0)
            ' V3, V22 and V25 are the only rows expected at 1.0 in all seven methods.
            [Assert].EqualDoubles(worksheet.Range("V25").Value2, 1.0, "Critical Index 25", 0)
        Finally
            If workbook IsNot Nothing Then
                workbook.Close(False)
            End If
        End Try
    End Sub
#End Region
End Class
