' Exercises the color-cell and percentile preferences of XDK.Risk.Preferences against a workbook
' opened from Finance3.xls. The color test first saves seven ColorCellsPreferences values. For
' each of four formatting styles it sets colors with coloring off, applies them, and checks that
' chosen cells carry no matching conditional format; it then turns coloring on, applies again, and
' checks the format's colors. A Finally block restores the saved values and applies them once
' more. The percentile test assigns invalid and valid arrays to GeneralPreferences.Percentiles and
' checks the exceptions and the stored result, using helpers that convert Excel color integers,
' build deterministic percentile arrays and compare arrays.
Imports System.Drawing
Imports Galvator.Risk.XDK
Imports Excel = Microsoft.Office.Interop.Excel

Public Class Test_RiskPreferences
	Inherits TestSet

    ''' <summary>
    ''' Picks the keyword that Assert_RiskFunctionCellColor searches for in a cell's
    ''' conditional-format formulas.
    ''' </summary>
    Private Enum CellType
        Input
        Output
        Statistic
        OptimizerFunction
    End Enum

    ''' <summary>
    ''' Treats a conditional format whose Formula1 contains the keyword for p_CellType as the sign
    ''' that coloring is applied. That format's existence must match p_ShouldBeEnabled. Colors are
    ''' read and compared only when a format exists and coloring is expected, so a disabled check
    ''' only asserts absence.
    ''' </summary>
    Private Shared Sub Assert_RiskFunctionCellColor(ByVal p_Assert As IAssert, ByVal p_ExcelRange As Excel.Range,
                                                    ByVal p_ExpectedColor As Color,
                                                    ByVal p_ExpectedCellFormattingStyle As RiskCellFormattingStyle,
                                                    ByVal p_ShouldBeEnabled As Boolean,
                                                    ByVal p_CellType As CellType)
        Dim l_SecondaryColorOccurring As Boolean = False
        Dim l_SecondaryColor As Color
        Dim l_PrimaryColor As Color
        Dim l_ConditionalFormat As Excel.FormatCondition = Nothing

        Dim l_Keyword As String = Nothing
        ' The match below is a substring test on Formula1, so the keyword only needs to appear
        ' somewhere in the formula.
        Select Case p_CellType
            Case CellType.Input : l_Keyword = "RiskColorCellsSimInput"
            Case CellType.Output : l_Keyword = "RiskColorCellsSimOutput"
            Case CellType.Statistic : l_Keyword = "RiskColorCellsSimStatistics"
            Case CellType.OptimizerFunction : l_Keyword = "RiskColorCellsOptimization"
        End Select

        ' Exit For keeps the first matching condition; any later condition with the same keyword
        ' is ignored.
        For Each l_FormatCondition As Excel.FormatCondition In p_ExcelRange.FormatConditions
            If l_FormatCondition.Formula1.Contains(l_Keyword) Then
                l_ConditionalFormat = l_FormatCondition
                Exit For
            End If
        Next

        ' This should be an assertion in its own right, rather than as part of the whole. Ideally a separate unit
        ' test should be written for the 'Assert_RiskFunctionCellColor'
        Dim l_CellColorExists As Boolean = (l_ConditionalFormat IsNot Nothing)

        If p_ShouldBeEnabled Then
            p_Assert.IsTrue(l_CellColorExists, "Cell color conditional format existence.")
        Else
            p_Assert.IsFalse(l_CellColorExists, "Cell color conditional format existence.")
        End If

        If l_CellColorExists Then
            ' The style decides which Excel property holds the color: Interior for background,
            ' Borders for border and Font for font. FontAndBorderColor reads both font and border,
            ' and both must equal the same expected color.
            Select Case p_ExpectedCellFormattingStyle
                Case RiskCellFormattingStyle.BackgroundColor
                    l_PrimaryColor = GetRGBFromInteger(CInt(l_ConditionalFormat.Interior.Color))

                Case RiskCellFormattingStyle.BorderColor
                    l_PrimaryColor = GetRGBFromInteger(CInt(l_ConditionalFormat.Borders.Color))

                Case RiskCellFormattingStyle.FontAndBorderColor
                    l_PrimaryColor = GetRGBFromInteger(CInt(l_ConditionalFormat.Font.Color))
                    l_SecondaryColor = GetRGBFromInteger(CInt(l_ConditionalFormat.Borders.Color))

                    l_SecondaryColorOccurring = True

                Case RiskCellFormattingStyle.FontColor
                    l_PrimaryColor = GetRGBFromInteger(CInt(l_ConditionalFormat.Font.Color))

                ' An unrecognised style throws even when p_ShouldBeEnabled is False, as long as a
                ' matching format was found.
                Case Else
                    Throw New ArgumentOutOfRangeException("p_ExpectedCellFormattingStyle")
            End Select

            If p_ShouldBeEnabled Then
                p_Assert.IsTrue(l_PrimaryColor = p_ExpectedColor, "Main cell color check (" & p_ExpectedCellFormattingStyle.ToString & ")")

                If l_SecondaryColorOccurring Then
                    p_Assert.IsTrue(l_SecondaryColor = p_ExpectedColor, "Secondary cell color check (" & p_ExpectedCellFormattingStyle.ToString & ")")
                End If
            End If
        End If
    End Sub
	
	''' <summary>
	''' The seven color preferences are saved first so the Finally block can put them back and call
	''' ApplyChanges even when an assertion or Excel call throws. The workbook is closed without
	''' saving, so the conditional formats written during the test are not kept in the file.
	''' </summary>
	Public Shared Sub Test_ColorPreferences(ByVal p_TestHelper As ITestHelper)
		Dim l_ModelWorkbook As Excel.Workbook = Nothing
		
		' Back up the current preference values.
		Dim l_Old_CellFormattingStyle As RiskCellFormattingStyle = XDK.Risk.Preferences.ColorCellsPreferences.CellFormattingStyle
		Dim l_Old_Enabled As Boolean = XDK.Risk.Preferences.ColorCellsPreferences.Enabled
		Dim l_Old_InputColor As Color = XDK.Risk.Preferences.ColorCellsPreferences.InputColor
		Dim l_Old_OutputColor As Color = XDK.Risk.Preferences.ColorCellsPreferences.OutputColor
		Dim l_Old_StatisticColor As Color = XDK.Risk.Preferences.ColorCellsPreferences.StatisticColor
		Dim l_Old_OptimizerVariableColor As Color = XDK.Risk.Preferences.ColorCellsPreferences.OptimizerVariableColor
		Dim l_Old_MaxCells As Integer = XDK.Risk.Preferences.ColorCellsPreferences.MaxCells

		Try
			' False opens the model without simulating, so no simulation runs before the
			' preferences change.
			l_ModelWorkbook = OpenTestModel(p_TestHelper, False)
	
			' Test how these changes are reflected in *workbook* level formatting conditions.
			Assert_ChangeRiskFunctionsColors(p_TestHelper.Assert, l_ModelWorkbook, RiskCellFormattingStyle.BackgroundColor)
			' The four calls share one open workbook; each call disables coloring and asserts the
			' formats are gone before enabling its own style.
			Assert_ChangeRiskFunctionsColors(p_TestHelper.Assert, l_ModelWorkbook, RiskCellFormattingStyle.BorderColor)
			Assert_ChangeRiskFunctionsColors(p_TestHelper.Assert, l_ModelWorkbook, RiskCellFormattingStyle.FontAndBorderColor)
			Assert_ChangeRiskFunctionsColors(p_TestHelper.Assert, l_ModelWorkbook, RiskCellFormattingStyle.FontColor)
                
			' We know that our changes are properly reflected to worksheet-level formatting conditions
			' because, when the styles are displayed in the Preferences Dialog, these conditions are deleted.
			' This is an issue that we cannot (easily) test for here.
				
		Finally
			' Reset preference values:
			XDK.Risk.Preferences.ColorCellsPreferences.CellFormattingStyle = l_Old_CellFormattingStyle
			XDK.Risk.Preferences.ColorCellsPreferences.Enabled = l_Old_Enabled
			XDK.Risk.Preferences.ColorCellsPreferences.InputColor = l_Old_InputColor
			XDK.Risk.Preferences.ColorCellsPreferences.OutputColor = l_Old_OutputColor
			XDK.Risk.Preferences.ColorCellsPreferences.StatisticColor = l_Old_StatisticColor
			XDK.Risk.Preferences.ColorCellsPreferences.OptimizerVariableColor = l_Old_OptimizerVariableColor
			XDK.Risk.Preferences.ColorCellsPreferences.MaxCells = l_Old_MaxCells
			' ApplyChanges comes after every saved value is assigned, the same set-then-apply
			' order used in Assert_ChangeRiskFunctionsColors.
			XDK.Risk.Preferences.ColorCellsPreferences.ApplyChanges()
			If l_ModelWorkbook IsNot Nothing Then l_ModelWorkbook.Close(False)
		End Try
	End Sub

    ''' <summary>
    ''' Applies one formatting style in two passes, first with coloring disabled and then enabled,
    ''' checking the same three cells each time: C10 (output) and E35 (input) on the first sheet,
    ''' and B4 (statistic) on the third. Only Enabled changes between passes, so a difference in
    ''' conditional formats comes from that switch.
    ''' </summary>
    Private Shared Sub Assert_ChangeRiskFunctionsColors(ByVal p_Assert As IAssert, ByVal p_ModelWorkbook As Excel.Workbook,
                                                        ByVal p_ExpectedCellFormattingStyle As RiskCellFormattingStyle)
        ' Seed 123 gives the same first NextDouble on every call, so every style uses the same
        ' colors. NextDouble lies in [0,1), so after CInt rounding the value is 100 to 250 and
        ' fits in a color byte.
        Dim l_InputStartColor As Integer = CInt(New Random(123).NextDouble * 150 + 100)
        ' The four colors place that value in different channels. For a value of 180, input is
        ' (102,102,180), output (180,150,150), statistic (120,180,45) and optimizer (180,180,14).
        ' Three-argument FromArgb sets alpha to 255, as GetRGBFromInteger does, so equality checks
        ' can match.
        Dim l_InputColor As Color = Color.FromArgb(102, 102, l_InputStartColor)
        Dim l_OutputColor As Color = Color.FromArgb(l_InputStartColor, 150, 150)
        Dim l_StatisticColor As Color = Color.FromArgb(120, l_InputStartColor, 45)
        Dim l_OptimizerFunctionColor As Color = Color.FromArgb(l_InputStartColor, l_InputStartColor, 14)

        Dim l_Sheet1 As Excel.Worksheet = CType(p_ModelWorkbook.Worksheets(1), Excel.Worksheet)

        ' Set the colors of RISKFunctions:
        With XDK.Risk.Preferences.ColorCellsPreferences
            .InputColor = l_InputColor
            .OutputColor = l_OutputColor
            .StatisticColor = l_StatisticColor
            .OptimizerVariableColor = l_OptimizerFunctionColor
            .CellFormattingStyle = p_ExpectedCellFormattingStyle
            ' Coloring is switched off before the first ApplyChanges, so the next three checks
            ' expect no matching conditional format.
            .Enabled = False

            .ApplyChanges()
        End With

        Dim l_ExcelRange As Excel.Range = CType(l_Sheet1.Range("C10"), Excel.Range)

        Assert_RiskFunctionCellColor(p_Assert, l_ExcelRange, l_OutputColor,
                                     p_ExpectedCellFormattingStyle, False, CellType.Output)

        l_ExcelRange = CType(l_Sheet1.Range("E35"), Excel.Range)

        Assert_RiskFunctionCellColor(p_Assert, l_ExcelRange, l_InputColor,
                                     p_ExpectedCellFormattingStyle, False, CellType.Input)

        l_ExcelRange = CType(CType(p_ModelWorkbook.Worksheets(3), Excel.Worksheet).Range("B4"), Excel.Range)

        Assert_RiskFunctionCellColor(p_Assert, l_ExcelRange, l_StatisticColor,
                                     p_ExpectedCellFormattingStyle, False, CellType.Statistic)

        ' Turn on cell coloring:
        With XDK.Risk.Preferences.ColorCellsPreferences
            ' The colors and style set above stay in force for this second pass.
            .Enabled = True
            .ApplyChanges()
        End With

        ' Check that all cells have been colored:
        Dim l_Sheet As Excel.Worksheet = CType(p_ModelWorkbook.Worksheets(1), Excel.Worksheet)

        ' Check that a few specific cells have been colored correctly.

        l_ExcelRange = CType(l_Sheet.Range("C10"), Excel.Range)

        Assert_RiskFunctionCellColor(p_Assert, l_ExcelRange, l_OutputColor,
                                     p_ExpectedCellFormattingStyle, True, CellType.Output)

        l_ExcelRange = CType(l_Sheet.Range("E35"), Excel.Range)

        Assert_RiskFunctionCellColor(p_Assert, l_ExcelRange, l_InputColor, p_ExpectedCellFormattingStyle, True, CellType.Input)

        ' Make sure that some of the RISKSTATISTICFunction has colored in cells correctly.

        l_ExcelRange = CType(CType(p_ModelWorkbook.Worksheets(3), Excel.Worksheet).Range("B4"), Excel.Range)

        Assert_RiskFunctionCellColor(p_Assert, l_ExcelRange, l_StatisticColor, p_ExpectedCellFormattingStyle, True, CellType.Statistic)
    End Sub

	''' <summary>
	''' Assigns p_Percentiles to the shared GeneralPreferences.Percentiles. TestException then
	''' receives whatever was thrown, or Nothing when the setter accepted the array, and compares it
	''' with p_ExpectedExceptionType.
	''' </summary>
	Private Shared Sub Assert_GeneralPreferencesPercentiles_ExpectedException(ByVal p_Assert As IAssert,
	                                                                          ByVal p_Percentiles() As Double,
	                                                                          ByVal p_ExpectedExceptionType As Type,
	                                                                          ByVal p_AssertDescription As String)
		Dim l_CaughtException As Exception = Nothing
		
		Try
			XDK.Risk.Preferences.GeneralPreferences.Percentiles = p_Percentiles
			l_CaughtException = Nothing
		Catch ex As Exception
			l_CaughtException = ex
		End Try
		
		p_Assert.TestException(p_ExpectedExceptionType, l_CaughtException, p_AssertDescription)
	End Sub

    ''' <summary>
    ''' Reads the current percentiles first so they can be written back at the end. Nothing, 2
    ''' values and 26 values must each be rejected. An array of 15 values must be stored, and the
    ''' array read back must differ from the saved one.
    ''' </summary>
    Private Shared Sub Assert_GeneralPreferencesPercentiles(ByVal p_Assert As IAssert)
        Dim l_OldPercentiles() As Double = XDK.Risk.Preferences.GeneralPreferences.Percentiles

        Assert_GeneralPreferencesPercentiles_ExpectedException(p_Assert, Nothing, GetType(ArgumentNullException),
                                                               "Pass nothing as percentiles.")
        Assert_GeneralPreferencesPercentiles_ExpectedException(p_Assert, GetRandomPercentiles(2), GetType(ArgumentException),
                                                               "Pass too few percentile values.")
        Assert_GeneralPreferencesPercentiles_ExpectedException(p_Assert, GetRandomPercentiles(26), GetType(ArgumentException),
                                                               "Pass too many percentile values.")

        ' The 15 values are strictly increasing: the first lies between 0.001 and 0.051, each
        ' later step adds the same range, and the last stays below 0.765.
        XDK.Risk.Preferences.GeneralPreferences.Percentiles = GetRandomPercentiles(15)

        Dim l_Percentiles() As Double = XDK.Risk.Preferences.GeneralPreferences.Percentiles

        p_Assert.IsFalse(CompareArrays(l_Percentiles, l_OldPercentiles), "Test the updated percentile values.")

        ' Restores the saved array so later tests see the original percentiles.
        XDK.Risk.Preferences.GeneralPreferences.Percentiles = l_OldPercentiles
    End Sub

    ''' <summary>
    ''' Opens the model before touching the preferences and closes it without saving in Finally,
    ''' even when an assertion throws.
    ''' </summary>
    Public Shared Sub Test_GeneralPreferencesPercentiles(ByVal p_TestHelper As ITestHelper)
        Dim l_Model As Excel.Workbook = Nothing

        Try
            l_Model = OpenTestModel(p_TestHelper, False)
            Assert_GeneralPreferencesPercentiles(p_TestHelper.Assert)
        Finally
            If l_Model IsNot Nothing Then l_Model.Close(False)
        End Try
    End Sub

    ''' <summary>
    ''' p_SimulateWhenOpen is passed through to OpenTestFile; it defaults to True, but both callers
    ''' here pass False.
    ''' </summary>
    Private Shared Function OpenTestModel(ByVal p_TestHelper As ITestHelper, Optional ByVal p_SimulateWhenOpen As Boolean = True) As Excel.Workbook
        Dim l_Model As Excel.Workbook = Nothing

        ' According to the ATP, the Finance3.xls Workbook is used for these tests.
        l_Model = p_TestHelper.OpenTestFile("Finance3.xls", p_SimulateWhenOpen)

        Return l_Model
    End Function

    ''' <summary>
    ''' Excel stores a color integer with red in the low byte, while Color.FromArgb(Integer) reads
    ''' the low byte as blue; swapping R and B undoes this. For example, Excel's 255 (pure red)
    ''' first becomes a Color with B=255, and the returned Color has R=255, G=0, B=0, with alpha
    ''' forced to 255 to match the expected colors.
    ''' </summary>
    Private Shared Function GetRGBFromInteger(ByVal p_IntegerColor As Integer) As Color
        Dim l_TempColor As Color = Color.FromArgb(p_IntegerColor)

        Return Color.FromArgb(255, CInt(l_TempColor.B), CInt(l_TempColor.G), CInt(l_TempColor.R))
    End Function

    ''' <summary>
    ''' Seeding Random with 123 makes repeated calls return identical arrays, and a shorter array is
    ''' a prefix of a longer one. Each element adds a jump in [0.001, 0.051) to the previous one, so
    ''' the sequence is strictly increasing. A count of 0 gives ReDim(-1), which is an empty array.
    ''' </summary>
    Private Shared Function GetRandomPercentiles(ByVal p_NumberOfItems As Integer) As Double()
        Dim l_NewPercentiles() As Double
        Dim l_RandomNumberGenerator As New Random(123)
        Dim l_TempPercentileJump As Double

        ReDim l_NewPercentiles(p_NumberOfItems - 1)

        For i As Integer = LBound(l_NewPercentiles) To UBound(l_NewPercentiles)
            l_TempPercentileJump = l_RandomNumberGenerator.NextDouble * 0.05 + 0.001

            If i = LBound(l_NewPercentiles) Then
                l_NewPercentiles(i) = l_TempPercentileJump
            Else
                l_NewPercentiles(i) = l_NewPercentiles(i - 1) + l_TempPercentileJump
            End If
        Next

        Return l_NewPercentiles
    End Function

    ''' <summary>
    ''' Returns False when either array is Nothing (including both) or when the lengths differ.
    ''' Otherwise it compares elements pairwise with Equals, which for Double means exact equality.
    ''' The loop uses p_ArrayA's bounds, which fit p_ArrayB when both are zero-based and the same
    ''' length.
    ''' </summary>
    Private Shared Function CompareArrays(Of T)(ByVal p_ArrayA() As T, ByVal p_ArrayB() As T) As Boolean
        If (p_ArrayA Is Nothing) Or (p_ArrayB Is Nothing) Then Return False

        If p_ArrayA.Length <> p_ArrayB.Length Then
            Return False
        Else
            For i As Integer = p_ArrayA.GetLowerBound(0) To p_ArrayA.GetUpperBound(0)
                If Not p_ArrayA(i).Equals(p_ArrayB(i)) Then Return False
            Next

            Return True
        End If
    End Function
End Class
