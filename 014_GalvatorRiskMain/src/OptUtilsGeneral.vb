' Shared helpers for the optimizer side of the add-in. They build worksheet formula text for
' constraints and map optimizer enums to English or localized display text. They also read trial
' records from the optimization log through the EvLib wrapper calls, do floating-point step
' arithmetic for discrete adjustable cells, and decide whether a command has a workbook and run
' results to act on. The class keeps no state of its own; every method reads what it needs from
' the RiskContext or ProductContext passed in. Constraint text is built in layers:
' RiskOptCreateFuncFormula wraps a cell reference in a statistic function,
' SimpleConstraintToFormulaShared adds bounds and operators, and SimpleConstraintToFormula may
' wrap the whole in AND. Most display mappers go through GetOptimizerLocalizedString, which adds
' the key prefix before the resource lookup.
Imports System.Globalization
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports Galvator.DT.Core
Imports Galvator.DT.Core.EvLib
Imports Galvator.DT.Reporting
Imports Galvator.DT.XLUtil

''' <summary>
''' All members are Shared, so the class is used without creating an instance.
''' </summary>
Public Class OptUtilsGeneral

    ''' <summary>
    ''' True when VB's IsNumeric or IsDate accepts the value, so a date string or a Date value also
    ''' counts as numeric here. Or does not short-circuit, so IsDate is also evaluated when
    ''' IsNumeric already returned True; the result is the same.
    ''' </summary>
    Public Shared Function IsOptNumeric(p_Val As Object) As Boolean
        Return IsNumeric(p_Val) Or IsDate(p_Val)
    End Function


    ''' <summary>
    ''' Builds the expression for one statistic of a cell reference, without a leading '='. Value
    ''' returns the reference unchanged, the single-argument statistics wrap it as Name(ref), and
    ''' Percentile and Target add p_Param as a second argument. Example: Target, p_Param 10, ref A1,
    ''' invariant format gives 'RiskTarget(A1, 10)', where the space before 10 comes from Str.
    ''' </summary>
    Public Shared Function RiskOptCreateFuncFormula(
            ByVal p_Context As RiskContext,
            ByVal p_Statistic As OptimizerStatistic,
            ByVal p_Param As Double,
            ByVal p_CellRefString As String,
            ByVal p_ReturnInLocalFormat As Boolean,
            ByVal p_ForDisplayPurposesOnly As Boolean) As String


        ' Every branch below either assigns this variable or throws, so the empty start value is
        ' never returned.
        Dim l_ConstraintFormula As String = ""


        Dim l_ListSeparator As String
        If p_ReturnInLocalFormat Then
            ' In local format the separator comes from Excel's international settings, so it
            ' matches what the user's Excel expects in a typed formula (a semicolon in locales
            ' that use a decimal comma). Otherwise the comma of invariant formulas is used.
            l_ListSeparator = p_Context.ExcelApplication.International(Microsoft.Office.Interop.Excel.XlApplicationInternational.xlListSeparator)
        Else
            l_ListSeparator = ","
        End If

        ' The statistic decides only the function name and whether a second argument is needed;
        ' the cell reference is inserted as given, without any checking.
        Select Case p_Statistic
            Case OptimizerStatistic.Value
                l_ConstraintFormula = p_CellRefString
            Case OptimizerStatistic.Mean
                l_ConstraintFormula = "RiskMean(" & p_CellRefString & ")"
            Case OptimizerStatistic.StdDeviation
                l_ConstraintFormula = "RiskStdDev(" & p_CellRefString & ")"
            Case OptimizerStatistic.Variance
                l_ConstraintFormula = "RiskVariance(" & p_CellRefString & ")"
            Case OptimizerStatistic.Skewness
                l_ConstraintFormula = "RiskSkewness(" & p_CellRefString & ")"
            Case OptimizerStatistic.Kurtosis
                l_ConstraintFormula = "RiskKurtosis(" & p_CellRefString & ")"
            Case OptimizerStatistic.Minimum
                l_ConstraintFormula = "RiskMin(" & p_CellRefString & ")"
            Case OptimizerStatistic.Maximum
                l_ConstraintFormula = "RiskMax(" & p_CellRefString & ")"
            Case OptimizerStatistic.Range
                l_ConstraintFormula = "RiskRange(" & p_CellRefString & ")"
            Case OptimizerStatistic.Mode
                l_ConstraintFormula = "RiskMode(" & p_CellRefString & ")"
            Case OptimizerStatistic.Percentile
                ' The parameter is formatted with the same local/invariant and display flags as
                ' the separator, so number format and separator agree.
                l_ConstraintFormula = "RiskPercentile(" & p_CellRefString & l_ListSeparator & FormatDoubleForRiskOptimizerFormula(p_Param, p_Context, p_ReturnInLocalFormat, p_ForDisplayPurposesOnly) & ")"
            Case OptimizerStatistic.Target
                l_ConstraintFormula = "RiskTarget(" & p_CellRefString & l_ListSeparator & FormatDoubleForRiskOptimizerFormula(p_Param, p_Context, p_ReturnInLocalFormat, p_ForDisplayPurposesOnly) & ")"
            Case Else
                ' Any enum value not listed raises PalException instead of returning partial text.
                Throw New PalException("Unexpected enum value")
        End Select
        Return l_ConstraintFormula
    End Function


    ''' <summary>
    ''' Produces a complete constraint formula starting with '=' from a statistic of the constrained
    ''' range, bounded on one or both sides. Example: left range A1 with LessOrEqual, Mean of B2:B5,
    ''' right LessOrEqual with right range C1 gives '=A1 &lt;= RiskMean(B2:B5) &lt;= C1'.
    ''' </summary>
    Public Shared Function SimpleConstraintToFormula(
            ByVal p_Context As RiskContext,
            ByVal p_LeftRange As String,
            ByVal p_LeftValue As Double,
            ByVal p_LeftOperator As OptimizerConstraintOperator,
            ByVal p_Statistic As OptimizerStatistic,
            ByVal p_StatisticParameter As Double,
            ByVal p_ConstrainedRange As String,
            ByVal p_RightOperator As OptimizerConstraintOperator,
            ByVal p_RightValue As Double,
            ByVal p_RightRange As String,
            ByVal p_IsSimpleMulticellConstraintWithStatistic As Boolean,
            ByVal p_ReturnInLocalFormat As Boolean,
            ByVal p_ForDisplayPurposesOnly As Boolean) As String

        Dim l_ConstraintFormula As String = ""

        ' The statistic part is built first and passed on as finished text;
        ' SimpleConstraintToFormulaShared never sees the statistic or its parameter.
        Dim l_ConstrainedPart As String = RiskOptCreateFuncFormula(
            p_Context,
            p_Statistic,
            p_StatisticParameter,
            p_ConstrainedRange,
            p_ReturnInLocalFormat,
            p_ForDisplayPurposesOnly)


        ' The bounds, operators and leading '=' are all added here, so the result already starts
        ' with '='.
        l_ConstraintFormula = SimpleConstraintToFormulaShared(
            p_Context,
            p_LeftRange,
            p_LeftValue,
            p_LeftOperator,
            l_ConstrainedPart,
            p_RightOperator,
            p_RightValue,
            p_RightRange,
            p_ReturnInLocalFormat,
            p_ForDisplayPurposesOnly)


        ' For a multicell constraint with a statistic, the leading '=' is passed to
        ' StringUtil.RemoveLeadingString and the rest wrapped in AND, so the cell yields one
        ' TRUE/FALSE. Example: '=A1 <= RiskMean(B2:B5)' becomes '=AND(A1 <= RiskMean(B2:B5))'.
        If p_IsSimpleMulticellConstraintWithStatistic Then
            l_ConstraintFormula = "=" & "AND(" &
                StringUtil.RemoveLeadingString(l_ConstraintFormula, "=") & ")"
        End If


        Return l_ConstraintFormula
    End Function


    ''' <summary>
    ''' Assembles '=' plus an optional left bound and operator, the given constrained expression,
    ''' and an optional right operator and bound. A side is written only when its operator is not
    ''' None. For that side a non-empty range string takes priority, and the numeric value is
    ''' formatted only when the range is null or empty. Spaces surround each operator.
    ''' </summary>
    Public Shared Function SimpleConstraintToFormulaShared(
             ByVal p_Context As RiskContext,
             ByVal p_LeftRange As String,
             ByVal p_LeftValue As Double,
             ByVal p_LeftOperator As OptimizerConstraintOperator,
             ByVal p_ConstrainedPart As String,
             ByVal p_RightOperator As OptimizerConstraintOperator,
             ByVal p_RightValue As Double,
             ByVal p_RightRange As String,
             ByVal p_ReturnInLocalFormat As Boolean,
             ByVal p_ForDisplayPurposesOnly As Boolean
        ) As String


        ' The leading '=' is part of every result; SimpleConstraintToFormula depends on it when it
        ' wraps the text in AND.
        Dim l_ConstraintFormula As String = "="


        ' A left operator of None drops the whole left side, giving one-sided forms such as
        ' '=RiskMax(A1) <= C1'.
        If p_LeftOperator <> OptimizerConstraintOperator.None Then
            l_ConstraintFormula = l_ConstraintFormula & If(
                String.IsNullOrEmpty(p_LeftRange),
                FormatDoubleForRiskOptimizerFormula(p_LeftValue, p_Context, p_ReturnInLocalFormat, p_ForDisplayPurposesOnly),
                p_LeftRange) & " " & ConstraintOperatorToString(p_LeftOperator) & " "
        End If


        ' The constrained part is inserted as given, so an empty string here produces a formula
        ' with nothing between the operators.
        l_ConstraintFormula = l_ConstraintFormula & p_ConstrainedPart


        ' A right operator of None drops the whole right side, so a formula with both operators
        ' None is just '=' plus the constrained part.
        If p_RightOperator <> OptimizerConstraintOperator.None Then
            l_ConstraintFormula = l_ConstraintFormula & " " & ConstraintOperatorToString(p_RightOperator) & " " & If(
                String.IsNullOrEmpty(p_RightRange),
                FormatDoubleForRiskOptimizerFormula(p_RightValue, p_Context, p_ReturnInLocalFormat, p_ForDisplayPurposesOnly),
                p_RightRange)
        End If


        Return l_ConstraintFormula

    End Function

    ''' <summary>
    ''' Three outcomes. Local and for display gives FormatUtil.FormatSimpleValue text in the
    ''' context's language. Local but not for display assigns the Double to a String, which VB
    ''' converts with the current culture. Invariant uses Str, which always writes '.' as the
    ''' decimal separator and puts a space before non-negative numbers, so Str(2.5) is ' 2.5'.
    ''' </summary>
    Public Shared Function FormatDoubleForRiskOptimizerFormula(
            p_Value As Double,
            p_Context As RiskContext,
            p_ReturnInLocalFormat As Boolean,
            p_ForDisplayPurposesOnly As Boolean) As String

        Dim l_Text As String

        If p_ReturnInLocalFormat Then
            If p_ForDisplayPurposesOnly Then
                l_Text = FormatUtil.FormatSimpleValue(p_Value, False, p_Context.Language, "", True)
            Else
                ' Implicit Double-to-String conversion: the decimal separator follows the current
                ' culture, so 2.5 may come out as '2,5'. This line needs Option Strict to be off.
                l_Text = p_Value
            End If
        Else
            ' Str ignores the user's locale, so invariant formulas always use '.'; its leading
            ' space for non-negative numbers shows up inside formulas, as in '= 3 <= A1'.
            l_Text = Str(p_Value)
        End If

        Return l_Text
    End Function


    ''' <summary>
    ''' Maps an operator to its Excel comparison symbol. None maps to a single space rather than an
    ''' empty string. The only caller in this class skips None before calling. The parameter is
    ''' ByRef but never assigned.
    ''' </summary>
    Public Shared Function ConstraintOperatorToString(ByRef p_Operator As OptimizerConstraintOperator) As String

        Dim l_CharRep As String = ""

        Select Case p_Operator
            Case OptimizerConstraintOperator.Greater
                l_CharRep = ">"
            Case OptimizerConstraintOperator.GreaterOrEqual
                l_CharRep = ">="
            Case OptimizerConstraintOperator.Less
                l_CharRep = "<"
            Case OptimizerConstraintOperator.LessOrEqual
                l_CharRep = "<="
            Case OptimizerConstraintOperator.Equal
                l_CharRep = "="
            Case OptimizerConstraintOperator.None
                l_CharRep = " "
            Case Else
                Throw New PalException("Unexpected enum value")
        End Select

        Return l_CharRep
    End Function


    ''' <summary>
    ''' Inverse of SolvingMethodToEnglishString. It compares s, ignoring case under the invariant
    ''' culture, with each English name in turn, so 'budget' and 'BUDGET' both give Budget. Any
    ''' other text, including Nothing, raises PalException. The names come from
    ''' SolvingMethodToEnglishString, so changing one there changes what this accepts.
    ''' </summary>
    Public Shared Function SolvingMethodFromEnglishString(ByRef s As String) As OptimizerSolvingMethod
        If (String.Compare(s, SolvingMethodToEnglishString(OptimizerSolvingMethod.Budget), True, CultureInfo.InvariantCulture) = 0) Then
            Return OptimizerSolvingMethod.Budget
        ElseIf (String.Compare(s, SolvingMethodToEnglishString(OptimizerSolvingMethod.Grouping), True, CultureInfo.InvariantCulture) = 0) Then
            Return OptimizerSolvingMethod.Grouping
        ElseIf (String.Compare(s, SolvingMethodToEnglishString(OptimizerSolvingMethod.Order), True, CultureInfo.InvariantCulture) = 0) Then
            Return OptimizerSolvingMethod.Order
        ElseIf (String.Compare(s, SolvingMethodToEnglishString(OptimizerSolvingMethod.Project), True, CultureInfo.InvariantCulture) = 0) Then
            Return OptimizerSolvingMethod.Project
        ElseIf (String.Compare(s, SolvingMethodToEnglishString(OptimizerSolvingMethod.Recipe), True, CultureInfo.InvariantCulture) = 0) Then
            Return OptimizerSolvingMethod.Recipe
        ElseIf (String.Compare(s, SolvingMethodToEnglishString(OptimizerSolvingMethod.Schedule), True, CultureInfo.InvariantCulture) = 0) Then
            Return OptimizerSolvingMethod.Schedule
        Else
            Throw New PalException("String not recognized in SolvingMethodFromEnglishString.")
        End If
    End Function

    ''' <summary>
    ''' Fixed English names, independent of the user's language, that SolvingMethodFromEnglishString
    ''' parses back. Localized UI text comes from SolvingMethodToDisplayString instead.
    ''' </summary>
    Public Shared Function SolvingMethodToEnglishString(
            ByRef p_Method As OptimizerSolvingMethod) As String

        Dim s As String = ""
        Select Case p_Method
            Case OptimizerSolvingMethod.Budget
                s = "Budget"
            Case OptimizerSolvingMethod.Grouping
                s = "Grouping"
            Case OptimizerSolvingMethod.Order
                s = "Order"
            Case OptimizerSolvingMethod.Project
                s = "Project"
            Case OptimizerSolvingMethod.Recipe
                s = "Recipe"
            Case OptimizerSolvingMethod.Schedule
                s = "Schedule"
            Case Else
                Throw New PalException("Solving method not recognized.")
        End Select
        Return s
    End Function


    ''' <summary>
    ''' Localized label for a solving method. GetOptimizerLocalizedString adds the prefix, so
    ''' 'SolvingMethod_Budget' is looked up as 'RiskOptimizer_SolvingMethod_Budget'.
    ''' </summary>
    Public Shared Function SolvingMethodToDisplayString(
        ByVal p_Context As RiskContext,
        ByVal p_Value As OptimizerSolvingMethod) As String

        Dim l_DisplayString = ""

        Select Case p_Value
            Case OptimizerSolvingMethod.Budget
                l_DisplayString = GetOptimizerLocalizedString(p_Context, "SolvingMethod_Budget")
            Case OptimizerSolvingMethod.Grouping
                l_DisplayString = GetOptimizerLocalizedString(p_Context, "SolvingMethod_Grouping")
            Case OptimizerSolvingMethod.Order
                l_DisplayString = GetOptimizerLocalizedString(p_Context, "SolvingMethod_Order")
            Case OptimizerSolvingMethod.Project
                l_DisplayString = GetOptimizerLocalizedString(p_Context, "SolvingMethod_Project")
            Case OptimizerSolvingMethod.Recipe
                l_DisplayString = GetOptimizerLocalizedString(p_Context, "SolvingMethod_Recipe")
            Case OptimizerSolvingMethod.Schedule
                l_DisplayString = GetOptimizerLocalizedString(p_Context, "SolvingMethod_Schedule")
            Case Else
                Throw New PalException("Solving method not recognized.")
        End Select
        Return l_DisplayString
    End Function



    ''' <summary>
    ''' Converts a Boolean written either in a form VB's CType accepts or as one of the fixed
    ''' true/false words below, compared ignoring case. Null or empty raises ArgumentException, and
    ''' an unmatched word raises InvalidOperationException.
    ''' </summary>
    Public Shared Function StringInUnknownLanguageToBoolean(s As String) As Boolean

        If String.IsNullOrEmpty(s) Then
            Throw New ArgumentException("s is null or empty.")
        End If

        Dim value As Boolean
        Dim conversionFailed As Boolean
        'SEE IF WE CAN CONVERT AS IS
        Try
            ' CType to Boolean accepts 'True' and 'False' in any case, and numeric strings, where
            ' zero is False and any other number True: '0' gives False and '2' gives True.
            value = CType(s, Boolean)
        Catch ex As Exception
            ' A failed conversion only sets this flag, so the word table below is tried before the
            ' method gives up.
            conversionFailed = True
        End Try
        If Not conversionFailed Then
            Return value
        End If


        'SEE IF THE STRING MATCHES TRUE OR FALSE IN ONE OF THE SUPPORTED LANGUAGES
        If (StrComp(s, "true", CompareMethod.Text) = 0) Then
            value = True
        ElseIf (StrComp(s, "false", CompareMethod.Text) = 0) Then
            value = False
        ElseIf (StrComp(s, "vrai", CompareMethod.Text) = 0) Then
            value = True
        ElseIf (StrComp(s, "faux", CompareMethod.Text) = 0) Then
            value = False
        ElseIf (StrComp(s, "wahr", CompareMethod.Text) = 0) Then
            value = True
        ElseIf (StrComp(s, "falsch", CompareMethod.Text) = 0) Then
            value = False
        ElseIf (StrComp(s, "vero", CompareMethod.Text) = 0) Then
            value = True
        ElseIf (StrComp(s, "falso", CompareMethod.Text) = 0) Then
            value = False
        ElseIf (StrComp(s, "verdadero", CompareMethod.Text) = 0) Then
            value = True
        ElseIf (StrComp(s, "falso", CompareMethod.Text) = 0) Then
            value = False
        Else
            ' Reached only when neither CType nor any listed word matched.
            Throw New InvalidOperationException("String cannot be converted to Boolean")
        End If

        Return value
    End Function

    ''' <summary>
    ''' Localized label for a goal type. Any value other than the three listed raises PalException.
    ''' </summary>
    Public Shared Function GoalTypeToDisplayString(
            ByVal p_Context As RiskContext,
            ByVal p_Type As OptimizerGoalType) As String

        Dim l_DisplayString = ""

        Select Case p_Type
            Case OptimizerGoalType.Maximize
                l_DisplayString = GetOptimizerLocalizedString(p_Context, "OptimizationGoal_Maximum")
            Case OptimizerGoalType.Minimize
                l_DisplayString = GetOptimizerLocalizedString(p_Context, "OptimizationGoal_Minimum")
            Case OptimizerGoalType.TargetValue
                l_DisplayString = GetOptimizerLocalizedString(p_Context, "OptimizationGoal_TargetValue")
            Case Else
                Throw New PalException("p_Type not recognized.")
        End Select

        Return l_DisplayString

    End Function


    ''' <summary>
    ''' The Percentile and Target labels name the pair of quantities involved (X for a given P, P
    ''' for a given X), matching the extra parameter RiskOptCreateFuncFormula adds for those two
    ''' statistics.
    ''' </summary>
    Public Shared Function StatisticToDisplayString(
            ByVal p_Context As RiskContext,
            ByVal p_Statistic As OptimizerStatistic) As String

        Select Case p_Statistic
            Case OptimizerStatistic.Value
                Return GetOptimizerLocalizedString(p_Context, "Statistic_Value")
            Case OptimizerStatistic.Mean
                Return GetOptimizerLocalizedString(p_Context, "Statistic_Mean")
            Case OptimizerStatistic.StdDeviation
                Return GetOptimizerLocalizedString(p_Context, "Statistic_StandardDeviation")
            Case OptimizerStatistic.Variance
                Return GetOptimizerLocalizedString(p_Context, "Statistic_Variance")
            Case OptimizerStatistic.Skewness
                Return GetOptimizerLocalizedString(p_Context, "Statistic_Skewness")
            Case OptimizerStatistic.Kurtosis
                Return GetOptimizerLocalizedString(p_Context, "Statistic_Kurtosis")
            Case OptimizerStatistic.Minimum
                Return GetOptimizerLocalizedString(p_Context, "Statistic_Minimum")
            Case OptimizerStatistic.Maximum
                Return GetOptimizerLocalizedString(p_Context, "Statistic_Maximum")
            Case OptimizerStatistic.Range
                Return GetOptimizerLocalizedString(p_Context, "Statistic_Range")
            Case OptimizerStatistic.Mode
                Return GetOptimizerLocalizedString(p_Context, "Statistic_Mode")
            Case OptimizerStatistic.Percentile
                Return GetOptimizerLocalizedString(p_Context, "Statistic_PercentileXForGivenP")
            Case OptimizerStatistic.Target
                Return GetOptimizerLocalizedString(p_Context, "Statistic_TargetPForGivenX")
            Case Else
                Throw New PalException("p_Type not recognized")
        End Select
    End Function


    ''' <summary>
    ''' Localized unit name for time spans. Units other than hours, minutes and seconds raise
    ''' PalException.
    ''' </summary>
    Public Shared Function TimeSpanUnitToDisplayText(
        ByVal p_Context As RiskContext,
        ByVal p_Value As OptimizerTimeSpanUnit) As String

        Select Case p_Value
            Case OptimizerTimeSpanUnit.Hours
                Return GetOptimizerLocalizedString(p_Context, "TimeSpanUnit_Hours")
            Case OptimizerTimeSpanUnit.Minutes
                Return GetOptimizerLocalizedString(p_Context, "TimeSpanUnit_Minutes")
            Case OptimizerTimeSpanUnit.Seconds
                Return GetOptimizerLocalizedString(p_Context, "TimeSpanUnit_Seconds")
            Case Else
                Throw New PalException("Time Span Unit not recognized")
        End Select
    End Function



    ''' <summary>
    ''' Builds the short text for the values an adjustable cell may take. Integer takes priority
    ''' over any step size. A positive step gives the step term followed by the step in parentheses,
    ''' formatted with the current culture: step 0.5 appends '(0.5)'. Zero or a negative step gives
    ''' the term for any value.
    ''' </summary>
    Public Shared Function PermittedVariableValuesString_Create(
            ByVal p_Context As RiskContext,
            ByVal p_IsInteger As Boolean,
            ByVal p_DiscreteStepSize As Double) As String

        Dim l_RetVal As String = ""

        If p_IsInteger Then
            l_RetVal = GetOptimizerLocalizedString(p_Context, "AdjustableCellValues_TermForInteger")
            Return l_RetVal
        End If

        If p_DiscreteStepSize > 0 Then
            l_RetVal = GetOptimizerLocalizedString(p_Context, "AdjustableCellValues_TermForStep") & "(" & p_DiscreteStepSize & ")"
            Return l_RetVal
        Else
            l_RetVal = GetOptimizerLocalizedString(p_Context, "AdjustableCellValues_TermForAny")
            Return l_RetVal
        End If

    End Function


    ''' <summary>
    ''' Reports whether a discrete variable from p_Min to p_Max in steps of p_DiscreteStep needs
    ''' more steps than an Int32 can count. Example: 0 to 1E6 with step 0.0001 is 1E10 steps, above
    ''' Int32.MaxValue (2147483647), so True. 0 to 100 with step 0.5 is 200 steps, so False.
    ''' </summary>
    Public Shared Function DiscreteVariable_ThereAreTooManySteps(
            ByVal p_Min As Double, ByVal p_Max As Double,
            ByVal p_DiscreteStep As Double) As Boolean

        ' Max equal to min is allowed and gives zero steps.
        If p_Max < p_Min Then
            Throw New PalException("DiscreteVariable_ThereAreTooManySteps: p_Max < p_Min")
        End If

        ' The minimum step is checked before dividing, so the division below never divides by zero
        ' or by a negative step.
        If p_DiscreteStep < 0.0001 Then
            Throw New PalException("DiscreteVariable_CheckIfThereArentTooManySteps: p_DiscreteStep < MIN_DISCRETE_STEP_SIZE")
        End If

        Try
            ' Double division does not throw on overflow; a quotient of positive infinity still
            ' compares greater than Int32.MaxValue and returns True.
            If ((p_Max - p_Min) / p_DiscreteStep > System.Int32.MaxValue) Then
                Return True
            End If
        Catch ex As Exception
            ' Any exception that does occur is also treated as too many steps.
            Return True
        End Try


        Return False
    End Function


    ''' <summary>
    ''' Localized engine name. An unknown engine raises PalException rather than returning blank
    ''' text.
    ''' </summary>
    Public Shared Function OptimizationEngineToDisplayString(
                ByVal p_Context As RiskContext,
                ByVal p_Value As OptimizerEngine) As String

        Select Case p_Value
            Case OptimizerEngine.Automatic
                Return GetOptimizerLocalizedString(p_Context, "OptimizerEngine_Automatic")
            Case OptimizerEngine.OptQuest
                Return GetOptimizerLocalizedString(p_Context, "OptimizerEngine_OptQuest")
            Case OptimizerEngine.GeneticAlgorithm
                Return GetOptimizerLocalizedString(p_Context, "OptimizerEngine_GeneticAlgorithm")
            Case OptimizerEngine.GRG
                Return GetOptimizerLocalizedString(p_Context, "OptimizerEngine_GRG")
            Case OptimizerEngine.Classic
                Return GetOptimizerLocalizedString(p_Context, "OptimizerEngine_Classic")
            Case Else
                Throw New PalException("Optimization Engine not recognized")
        End Select
    End Function

    ''' <summary>
    ''' Unlike most mappers in this class, an unknown value raises ArgumentOutOfRangeException
    ''' rather than PalException, so callers that catch only one exception type must allow for both.
    ''' </summary>
    Public Shared Function ExcelRecalculationsToDisplayString(
        p_Context As RiskContext,
        ByVal p_OptimizerShowRecalculations As OptimizerShowRecalculations) As String
        Select Case p_OptimizerShowRecalculations
            Case OptimizerShowRecalculations.ShowRecalcBest
                Return GetOptimizerLocalizedString(p_Context, "ShowExcelRecalculationsOption_EveryNewBestTrial")
            Case OptimizerShowRecalculations.ShowRecalcOn
                Return GetOptimizerLocalizedString(p_Context, "ShowExcelRecalculationsOption_EveryTrial")
            Case OptimizerShowRecalculations.ShowRecalcOff
                Return GetOptimizerLocalizedString(p_Context, "ShowExcelRecalculationsOption_DoNotShow")
            Case Else
                Throw New ArgumentOutOfRangeException("p_OptimizerShowRecalculation")
        End Select
    End Function

    ''' <summary>
    ''' Localized name for how a maximum change is expressed. An unknown value raises
    ''' ArgumentOutOfRangeException.
    ''' </summary>
    Public Shared Function OptimizationMaximumChangeFormatToDisplayString(
            ByVal p_Context As RiskContext,
            ByVal p_Value As OptimizerMaximumChangeFormat) As String

        Select Case p_Value
            Case OptimizerMaximumChangeFormat.Percentage
                Return GetOptimizerLocalizedString(p_Context, "MaximumChangeFormat_Percentage")
            Case OptimizerMaximumChangeFormat.Absolute
                Return GetOptimizerLocalizedString(p_Context, "MaximumChangeFormat_Absolute")
            Case Else
                Throw New ArgumentOutOfRangeException()
        End Select
    End Function


    ''' <summary>
    ''' Localized label for hard and soft constraints. Anything else raises PalException.
    ''' </summary>
    Public Shared Function ConstraintTypeToDisplayString(
                ByVal p_Context As RiskContext,
                ByVal p_Value As OptimizerConstraintType) As String

        Select Case p_Value
            Case OptimizerConstraintType.Hard
                Return GetOptimizerLocalizedString(p_Context, "ConstraintType_Hard")
            Case OptimizerConstraintType.Soft
                Return GetOptimizerLocalizedString(p_Context, "ConstraintType_Soft")
            Case Else
                Throw New PalException("Constraint Type not recognized")
        End Select
    End Function


    ''' <summary>
    ''' Localized label for each constraint format, including the efficient-frontier form. Anything
    ''' else raises PalException.
    ''' </summary>
    Public Shared Function ConstraintFormatToDisplayText(
                ByVal p_Context As RiskContext,
                ByVal p_Value As OptimizerConstraintFormat) As String

        Select Case p_Value
            Case OptimizerConstraintFormat.OneSided
                Return GetOptimizerLocalizedString(p_Context, "ConstraintFormat_OneSided")
            Case OptimizerConstraintFormat.TwoSided
                Return GetOptimizerLocalizedString(p_Context, "ConstraintFormat_TwoSided")
            Case OptimizerConstraintFormat.Formula
                Return GetOptimizerLocalizedString(p_Context, "ConstraintFormat_Formula")
            Case OptimizerConstraintFormat.EfficientFrontier
                Return GetOptimizerLocalizedString(p_Context, "ConstraintFormat_EfficientFrontier")
            Case Else
                Throw New PalException("Constraint Format not recognized")
        End Select
    End Function


    ''' <summary>
    ''' Localized label for where the efficient-frontier constraining values come from: a min-max
    ''' span, a table or an Excel range.
    ''' </summary>
    Public Shared Function OptimizerLocationOfEfficientFrontierConstrainingValuesToDisplayString(
            ByVal p_Context As RiskContext,
            ByVal p_Value As OptimizerLocationOfEfficientFrontierConstrainingValues) As String


        Select Case p_Value
            Case OptimizerLocationOfEfficientFrontierConstrainingValues.BetweenMinAndMax
                Return GetOptimizerLocalizedString(p_Context, "LocationOfEfficientFrontierConstrainingValues_BetweenMinMax")
            Case OptimizerLocationOfEfficientFrontierConstrainingValues.Listed
                Return GetOptimizerLocalizedString(p_Context, "LocationOfEfficientFrontierConstrainingValues_InTable")
            Case OptimizerLocationOfEfficientFrontierConstrainingValues.InExcelRange
                Return GetOptimizerLocalizedString(p_Context, "LocationOfEfficientFrontierConstrainingValues_ExcelRange")
            Case Else
                Throw New PalException("Optimizer Location of Efficient Frontier Constraining Values not recognized")
        End Select

    End Function


    ''' <summary>
    ''' English names for optimizer operators. There is no Case Else, so an unlisted value returns
    ''' the empty string instead of throwing.
    ''' </summary>
    Public Shared Function OperatorToEnglishString(ByRef TheValue As OptimizerOperator) As String


        Dim l_TheString As String = ""
        Select Case TheValue
            Case OptimizerOperator.ArithmeticCrossover
                l_TheString = "Arithmetic crossover"
            Case OptimizerOperator.BoundaryMutation
                l_TheString = "Boundary mutation"
            Case OptimizerOperator.CauchyMutation
                l_TheString = "Cauchy mutation"
            Case OptimizerOperator.DefaultBacktrack
                l_TheString = "Default backtrack"
            Case OptimizerOperator.DefaultCrossover
                l_TheString = "Default crossover"
            Case OptimizerOperator.DefaultMutation
                l_TheString = "Default mutation"
            Case OptimizerOperator.DefaultParentSelection
                l_TheString = "Default parent selection"
            Case OptimizerOperator.HeuristicCrossover
                l_TheString = "Heuristic crossover"
            Case OptimizerOperator.Linear
                l_TheString = "Linear"
            Case OptimizerOperator.LocalSearch
                l_TheString = "Local search"
            Case OptimizerOperator.NonUniformMutation
                l_TheString = "Non-uniform mutation"
        End Select
        Return l_TheString
    End Function

    ''' <summary>
    ''' Localized operator names read from keys with the 'GAOperator_' prefix. An unlisted value
    ''' returns the empty l_TheString rather than throwing, the same as OperatorToEnglishString.
    ''' </summary>
    Public Shared Function OperatorToDisplayString(ByVal p_Context As RiskContext, ByRef TheValue As OptimizerOperator) As String


        Dim l_TheString As String = ""
        Select Case TheValue
            Case OptimizerOperator.ArithmeticCrossover
                Return GetOptimizerLocalizedString(p_Context, "GAOperator_ArithmeticCrossover")
            Case OptimizerOperator.BoundaryMutation
                Return GetOptimizerLocalizedString(p_Context, "GAOperator_BoundaryMutation")
            Case OptimizerOperator.CauchyMutation
                Return GetOptimizerLocalizedString(p_Context, "GAOperator_CauchyMutation")
            Case OptimizerOperator.DefaultBacktrack
                Return GetOptimizerLocalizedString(p_Context, "GAOperator_DefaultBacktrack")
            Case OptimizerOperator.DefaultCrossover
                Return GetOptimizerLocalizedString(p_Context, "GAOperator_DefaultCrossover")
            Case OptimizerOperator.DefaultMutation
                Return GetOptimizerLocalizedString(p_Context, "GAOperator_DefaultMutation")
            Case OptimizerOperator.DefaultParentSelection
                Return GetOptimizerLocalizedString(p_Context, "GAOperator_DefaultParentSelection")
            Case OptimizerOperator.HeuristicCrossover
                Return GetOptimizerLocalizedString(p_Context, "GAOperator_HeuristicCrossover")
            Case OptimizerOperator.Linear
                Return GetOptimizerLocalizedString(p_Context, "GAOperator_Linear")
            Case OptimizerOperator.LocalSearch
                Return GetOptimizerLocalizedString(p_Context, "GAOperator_LocalSearch")
            Case OptimizerOperator.NonUniformMutation
                Return GetOptimizerLocalizedString(p_Context, "GAOperator_NonUniformMutation")
            Case Else
                Return l_TheString
        End Select
    End Function

    ''' <summary>
    ''' Full localized labels for the three constraint evaluation times. Anything else raises
    ''' PalException.
    ''' </summary>
    Public Shared Function EvaluationTimeToDisplayString(
            ByVal p_Context As RiskContext,
            ByVal p_Value As OptimizerConstraintEvaluationTime) As String

        Select Case p_Value
            Case OptimizerConstraintEvaluationTime.Automatic
                Return GetOptimizerLocalizedString(p_Context, "ConstraintEvaluationTime_Automatic")
            Case OptimizerConstraintEvaluationTime.EachIteration
                Return GetOptimizerLocalizedString(p_Context, "ConstraintEvaluationTime_EachIteration")
            Case OptimizerConstraintEvaluationTime.EachSimulation
                Return GetOptimizerLocalizedString(p_Context, "ConstraintEvaluationTime_EachSimulation")
            Case Else
                Throw New PalException("Evaluation Time not recognized")
        End Select
    End Function


    ''' <summary>
    ''' Shorter labels for the same three evaluation times, read from the keys with the 'Short'
    ''' suffix in their group name.
    ''' </summary>
    Public Shared Function EvaluationTimeShortToDisplayString(
            ByVal p_Context As RiskContext,
            ByVal p_Value As OptimizerConstraintEvaluationTime) As String

        Select Case p_Value
            Case OptimizerConstraintEvaluationTime.Automatic
                Return GetOptimizerLocalizedString(p_Context, "ConstraintEvaluationTimeShort_Automatic")
            Case OptimizerConstraintEvaluationTime.EachIteration
                Return GetOptimizerLocalizedString(p_Context, "ConstraintEvaluationTimeShort_EachIteration")
            Case OptimizerConstraintEvaluationTime.EachSimulation
                Return GetOptimizerLocalizedString(p_Context, "ConstraintEvaluationTimeShort_EachSimulation")
            Case Else
                Throw New PalException("Evaluation Time not recognized")
        End Select
    End Function


    ''' <summary>
    ''' Central lookup for optimizer text: it uses the RISKOptimizer category and prepends
    ''' 'RiskOptimizer_', so callers pass the ID without the prefix. Up to three substitution
    ''' strings are passed on unchanged; no caller in this class supplies any.
    ''' </summary>
    Private Shared Function GetOptimizerLocalizedString(
        p_context As RiskContext,
        p_StringID As String,
        Optional p_SubstitutionString0 As String = Nothing,
        Optional p_SubstitutionString1 As String = Nothing,
        Optional p_SubstitutionString2 As String = Nothing) As String

        Return p_context.ResourceString(
            LocalizedStringCategory.RISKOptimizer, "RiskOptimizer_" & p_StringID,
            p_SubstitutionString0, p_SubstitutionString1, p_SubstitutionString2)
    End Function

    ''' <summary>
    ''' Keeps the workbook-level defined name 'OptimizationAdjustableCellAddresses' in step with the
    ''' model's adjustable cells. The method itself changes only that defined name.
    ''' </summary>
    Public Shared Sub HandleAdjustableCellColoring(
            p_OptimizationModelInWorkbook As OptModelInWorkbook)


        Dim l_AdjustableRange As Microsoft.Office.Interop.Excel.Range
        l_AdjustableRange = p_OptimizationModelInWorkbook.AdjustableCellGroups.AdjustableCellsToSingleRange()
        ' When the groups combine into no range at all, the name is deleted so that it does not
        ' point at cells that are no longer adjustable.
        If l_AdjustableRange Is Nothing Then

            XLWorkbook.DefinedNameDeleteIfExists(
                p_OptimizationModelInWorkbook.ExcelWorkbook,
                "OptimizationAdjustableCellAddresses")

        Else
            XLWorkbook.DefinedNameSetRange(
                p_OptimizationModelInWorkbook.ExcelWorkbook,
                "OptimizationAdjustableCellAddresses",
                l_AdjustableRange)
        End If
    End Sub

    ''' <summary>
    ''' Reads the adjustable cell values of one logged solution into p_AdjustableCellValues and
    ''' returns whether it succeeded. It first gets the trial and recalc counts from the log, then
    ''' reads a single record chosen from whichSolution. It returns False when the needed count is
    ''' zero or less, when the read fails, or on any exception.
    ''' </summary>
    Public Shared Function Log_GetAdjustableCellValuesForBestOriginalLast(
                p_Context As RiskContext,
                p_LogPath As String,
                ByVal whichSolution As OptimizerWhichSolution,
                ByRef p_AdjustableCellValues() As Double) As Boolean

        Dim l_TrialCount As Integer
        Dim l_RecalcCount As Integer

        Dim l_TrialOrProgressStepNumber As Integer
        Dim l_RecordNumber As Integer
        Dim l_ElapsedTimeInMilliseconds As Integer
        Dim l_Feasibility As Integer
        Dim l_ObjectiveFunctionValueWithPenalties As Double
        Dim l_ObjectiveFunctionValueWithoutPenalties As Double

        Dim l_ConstraintValues() As Double = {}
        Dim l_ConstrainedCellValues() As Double = {}
        Dim l_SensitivityCellValues() As Double = {}
        ' Reset before any log access, so an early False return leaves the caller's array empty
        ' instead of holding earlier values.
        p_AdjustableCellValues = {}
        Dim l_ExtraLogData As ExtraLogDataType
        Dim rc1 As Integer

        Try
            rc1 = EvLogGetRecordCountsWVB(p_Context, p_LogPath, l_TrialCount, l_RecalcCount)
            ' A failed count call is only logged. The counts then stay zero unless the call set
            ' them, and the checks below return False.
            If rc1 <> 0 Then
                LogEvLibError(p_Context, "Log_GetAdjustableCellValuesForBestOriginalLast", "EvLogGetRecordCountsWVB", rc1, True)
            End If


            ' Best reads the last recalc record with step number 0; Original reads trial record 0;
            ' any other choice reads the last trial record, both with step number -1. Example: 40
            ' trials and 7 recalcs give record 6 for Best, 0 for Original and 39 for the last
            ' trial.
            If whichSolution = OptimizerWhichSolution.Best Then
                If l_RecalcCount <= 0 Then
                    Return False
                End If
                l_RecordNumber = l_RecalcCount - 1
                l_TrialOrProgressStepNumber = 0
            Else
                If l_TrialCount <= 0 Then
                    Return False
                End If
                If whichSolution = OptimizerWhichSolution.Original Then
                    l_RecordNumber = 0
                Else
                    l_RecordNumber = l_TrialCount - 1
                End If
                l_TrialOrProgressStepNumber = -1
            End If
            If p_Context.DebugLog.Enabled Then
                p_Context.DebugLog.WriteText("About to call EvLogReadRecordVB with LogPath=" & p_LogPath & ", recordNumber=" & l_RecordNumber & ", TrialOrProgressStepNumber=" & l_TrialOrProgressStepNumber)
            End If
            rc1 = EvLogReadRecordWVB(p_Context, p_LogPath, l_RecordNumber, l_TrialOrProgressStepNumber, l_ElapsedTimeInMilliseconds,
                l_ObjectiveFunctionValueWithPenalties, l_ObjectiveFunctionValueWithoutPenalties, l_Feasibility, l_ConstraintValues,
                    l_ConstrainedCellValues, l_SensitivityCellValues, p_AdjustableCellValues, l_ExtraLogData)
            ' Unlike the count call, a failed read both logs the code and returns False, because
            ' the values in the array cannot be relied on.
            If rc1 <> 0 Then
                LogEvLibError(p_Context, "Log_GetAdjustableCellValuesForBestOriginalLast", "EvLogReadRecordVB", rc1, True)
                Return False
            End If
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Finds the one workbook whose current optimizer model has completed an optimization. The
    ''' active workbook is checked first and returned at once. Otherwise every open workbook is
    ''' scanned: exactly one match is returned, and no match or two or more give Nothing.
    ''' </summary>
    Public Shared Function GetWorkbookWithCompletedOptimization(p_Context As RiskContext) As OptModelInWorkbook

        Dim l_ReturnVal As OptModelInWorkbook = Nothing

        Dim l_ModelInWorkbook = p_Context.KnownWorkbooks.Item(p_Context.ExcelApplication.ActiveWorkbook).OptimizerModel
        If l_ModelInWorkbook.CurrentOptModel IsNot Nothing AndAlso
                l_ModelInWorkbook.CurrentOptModel.Results.CompletedOptimization Then
            Return l_ModelInWorkbook
        End If

        ' The scan may meet the active workbook again; it was already checked above and did not
        ' match, so it adds nothing.
        For Each wb As Microsoft.Office.Interop.Excel.Workbook In p_Context.ExcelApplication.Workbooks
            l_ModelInWorkbook = p_Context.KnownWorkbooks.Item(wb).OptimizerModel
            If l_ModelInWorkbook.CurrentOptModel IsNot Nothing AndAlso
                        l_ModelInWorkbook.CurrentOptModel.Results.CompletedOptimization Then
                ' A second match clears the result and stops the scan, so two completed workbooks,
                ' neither of them active, give Nothing rather than an arbitrary choice.
                If l_ReturnVal Is Nothing Then
                    l_ReturnVal = l_ModelInWorkbook
                Else
                    l_ReturnVal = Nothing
                    Exit For
                End If
            End If
        Next

        Return l_ReturnVal
    End Function


    ''' <summary>
    ''' None maps to empty text without a resource lookup. Every other known reason maps to a
    ''' localized sentence, and an unknown one raises PalException.
    ''' </summary>
    Public Shared Function StopReasonToDisplayString(
            ByVal p_Context As RiskContext,
            ByVal p_Value As OptimizerStopReason) As String

        Select Case p_Value
            Case OptimizerStopReason.None
                Return ""
            Case OptimizerStopReason.Trials
                Return GetOptimizerLocalizedString(p_Context, "StoppingReason_NumberTrials")
            Case OptimizerStopReason.Time
                Return GetOptimizerLocalizedString(p_Context, "StoppingReason_ElapsedTime")
            Case OptimizerStopReason.Formula
                Return GetOptimizerLocalizedString(p_Context, "StoppingReason_FormulaWasTrue")
            Case OptimizerStopReason.Progress
                Return GetOptimizerLocalizedString(p_Context, "StoppingReason_ProgressCondition")
            Case OptimizerStopReason.ButtonPressed
                Return GetOptimizerLocalizedString(p_Context, "StoppingReason_StopButtonPressed")
            Case OptimizerStopReason.TargetReached
                Return GetOptimizerLocalizedString(p_Context, "StoppingReason_TargetValueReached")
            Case OptimizerStopReason.Other
                Return GetOptimizerLocalizedString(p_Context, "StoppingReason_UnspecifiedReason")
            Case OptimizerStopReason.AnError
                Return GetOptimizerLocalizedString(p_Context, "StoppingReason_ErrorOccurred")
            Case OptimizerStopReason.Automation
                Return GetOptimizerLocalizedString(p_Context, "StoppingReason_StoppedByMacro")
            Case OptimizerStopReason.OptimalSolutionFound
                Return GetOptimizerLocalizedString(p_Context, "StoppingReason_BestSolutionFound")
            Case OptimizerStopReason.NewDifferentSolutionsCannotBeFound
                Return GetOptimizerLocalizedString(p_Context, "StoppingReason_NewDifferentSolutionsNotFound")
            Case OptimizerStopReason.NextOptimizationButtonPressed
                Return GetOptimizerLocalizedString(p_Context, "StoppingReason_ButtonPressedNextOptimization")
            Case OptimizerStopReason.TimeToMoveOnToTheNextConstrainingValue
                Return GetOptimizerLocalizedString(p_Context, "StoppingReason_TimeMoveNextConstrainingValue")
            Case Else
                Throw New PalException("Stop reason not recognized.")
        End Select
    End Function


    ''' <summary>
    ''' Returns whether p_Val1 is strictly better than p_Val2 for the goal, so equal values return
    ''' False. Maximize prefers the larger value, Minimize the smaller, and TargetValue the one
    ''' closer to p_TargetValue. Any comparison with NaN is False, so a NaN p_Val1 is never better.
    ''' </summary>
    Public Shared Function ObjectiveFunctionValueIsBetter(
            p_Val1 As Double, p_Val2 As Double,
            p_GoalType As OptimizerGoalType,
            Optional p_TargetValue As Double = Double.NaN) As Boolean

        ' The target is required only for TargetValue; the NaN default means it was not given, and
        ' that raises ArgumentException.
        If p_GoalType = OptimizerGoalType.TargetValue AndAlso
                Double.IsNaN(p_TargetValue) Then
            Throw New ArgumentException("p_TargetValue")
        End If

        Select Case p_GoalType
            Case OptimizerGoalType.Maximize : Return p_Val1 > p_Val2
            Case OptimizerGoalType.Minimize : Return p_Val1 < p_Val2
            ' Example: target 10, values 9 and 12 give 1 < 2, so True; swapping the values gives
            ' False.
            Case OptimizerGoalType.TargetValue : Return Math.Abs(p_Val1 - p_TargetValue) < Math.Abs(p_Val2 - p_TargetValue)
            Case Else
                Throw New PalException("p_GoalType not recognized.")
        End Select
    End Function

    ''' <summary>
    ''' Reads one log record by index and copies its fields into a new OptTrialInfo. A non-zero
    ''' return code is logged with False as the last flag and gives Nothing, so callers must test
    ''' for Nothing.
    ''' </summary>
    Public Shared Function Log_GetRecordFromIndex(
            p_Context As ProductContext,
            p_LogPath As String,
            p_RecordIndex As Integer,
            p_IDForEvLogReadRecordVB As Integer) As OptTrialInfo

        ' These defaults (zero, NaN, empty arrays, a new ExtraLogDataType) are what any field
        ' keeps if the read does not set it.
        Dim elapsedTime As Integer = 0
        Dim ObjectiveFunctionValueWithoutPenalties As Double = Double.NaN
        Dim ObjectiveFunctionValueWithPenalties As Double = Double.NaN
        Dim trialOrProgressStepNumber As Integer = 0
        Dim constraintValues() As Double = {}
        Dim constrainedCells() As Double = {}
        Dim sensitivityCells() As Double = {}
        Dim adjustableCells() As Double = {}
        Dim l_ExtraLogData As New ExtraLogDataType

        If p_Context.DebugLog.Enabled Then p_Context.DebugLog.WriteText("About to call EvLogReadRecordVB with LogPath=" & p_LogPath & ", recordNum=" & p_RecordIndex & ", IDForEvLogReadRecordVB=" & p_IDForEvLogReadRecordVB)
        Dim rc1 As Integer = EvLogReadRecordWVB(p_Context, p_LogPath, p_RecordIndex, p_IDForEvLogReadRecordVB,
            elapsedTime, ObjectiveFunctionValueWithoutPenalties, ObjectiveFunctionValueWithPenalties, trialOrProgressStepNumber,
            constraintValues, constrainedCells, sensitivityCells, adjustableCells, l_ExtraLogData)
        If p_Context.DebugLog.Enabled Then p_Context.DebugLog.WriteText("EvLogReadRecordVB returned valueWithPenalties=" & ObjectiveFunctionValueWithPenalties &
            ", recalcNum=" & trialOrProgressStepNumber & ", rc=" & rc1)

        If rc1 <> 0 Then
            ' The method name comes from reflection, so the log entry names this method without a
            ' literal to keep in step.
            LogEvLibError(p_Context, System.Reflection.MethodBase.GetCurrentMethod().Name, "EvLogReadRecordVB", rc1, False)
            Return Nothing
        End If

        Dim l_ReturnVal As New OptTrialInfo
        With l_ReturnVal
            ' Trial is trialOrProgressStepNumber plus one; a value of 0 is reported as trial 1.
            .Trial = trialOrProgressStepNumber + 1
            ' Integer / Integer with '/' gives a Double in VB, so 2500 ms becomes 2.5 seconds
            ' rather than 2.
            .ElapsedTime = TimeSpan.FromSeconds(elapsedTime / 1000)
            .Iterations = l_ExtraLogData.Iters
            .ValueWithPenalties = ObjectiveFunctionValueWithPenalties
            .OutputMean = l_ExtraLogData.Mean
            .OutputStdDev = l_ExtraLogData.Stdev
            .OutputMin = l_ExtraLogData.Min
            .OutputMax = l_ExtraLogData.Max
            .GeneValues = adjustableCells
            .ConstrainValues = constraintValues
            .ConstrainedCellsValues = constrainedCells
            .EFConstrainedValue = l_ExtraLogData.EFConstrainedValue
            .EFConstraintMetForSomeConstrainingValue =
                    l_ExtraLogData.EFConstraintMetForSomeConstrainingValue
        End With
        Return l_ReturnVal


    End Function


    ''' <summary>
    ''' Returns the number of progress steps the log holds for one efficient-frontier constraining
    ''' value, selected by index. The function's own return variable is passed to
    ''' EvLogGetRecordCounts2WVB as its output argument, so the result is whatever that call writes
    ''' there, and 0 otherwise.
    ''' </summary>
    Public Shared Function Log_EFGetProgressStepCount(
            p_Context As ProductContext,
            p_LogPath As String,
            p_ConstrainingValueIndex As Integer) As Integer

        Dim l_TrialCount As Integer

        ' Any runtime error jumps to ErrorHandler at the end, so the caller gets the value set so
        ' far instead of an exception.
        On Error GoTo ErrorHandler

        ' These debug lines are written without checking DebugLog.Enabled, unlike other methods in
        ' this class.
        p_Context.DebugLog.WriteText(String.Format("Log_EFGetProgressStepCount, About to call EvLogGetRecordCounts2WVB with log path: {0}", p_LogPath))
        Dim rc1 As Integer = EvLogGetRecordCounts2WVB(p_Context, p_LogPath, l_TrialCount, p_ConstrainingValueIndex, Log_EFGetProgressStepCount)
        p_Context.DebugLog.WriteText("EvLogGetRecordCounts2WVB returned TrialCount=" & l_TrialCount &
                         ", l_TrialOrProgressStepNumber=" & Log_EFGetProgressStepCount &
                         ", rc=" & rc1)
        ' A non-zero code is only logged; the count is still returned.
        If rc1 <> 0 Then
            LogEvLibError(p_Context, "Log_EFGetProgressStepCount", "EvLogGetRecordCounts2WVB",
                rc1, True)
        End If

' The normal path and the error path both reach End Function here.
ErrorHandler:
    End Function


    'RANGE MEMBERS


    Public Shared Function RangeContainsAdjustableCells(
            p_Model As OptModel,
            p_Range As Microsoft.Office.Interop.Excel.Range,
            p_IncludeDisabled As Boolean) As Boolean


        ' Returns True as soon as p_Range overlaps any adjustable cell range in any group.
        ' Disabled ranges count only when p_IncludeDisabled is True. A model with no groups
        ' returns False.
        With p_Model
            For Each l_Group As OptAdjustableCellGroup In .AdjustableCellGroups
                For Each l_AdjustableCellRange As OptAdjustableCellRange In l_Group.AdjustableCellRanges
                    If (l_AdjustableCellRange.Enabled Or p_IncludeDisabled) Then
                        If (XLRange.Overlap(p_Range, l_AdjustableCellRange.AdjustableCells)) Then
                            Return True
                        End If
                    End If
                Next
            Next
        End With

        Return False
    End Function

    ''' <summary>
    ''' Returns a value just below x by multiplying by a factor one machine epsilon below 1, so 100
    ''' gives a number slightly under 100. Zero gives -1E-300. Negative x is multiplied by a factor
    ''' above 1, which makes it more negative. NaN matches no Case, so the function returns the
    ''' Double default, 0.
    ''' </summary>
    Public Shared Function GetJustBarelySmallerValue(x As Double) As Double
        Select Case x
            Case 0.0 : Return -1.0E-300
            Case Is > 0 : Return x * 0.9999999999999998
            Case Is < 0 : Return x * 1.0000000000000002
        End Select
    End Function

    ''' <summary>
    ''' Mirror of GetJustBarelySmallerValue. Positive x is multiplied by a factor just above 1 and
    ''' negative x by a factor just below 1, which moves it toward zero. Zero gives 1E-300, and NaN
    ''' falls through to 0.
    ''' </summary>
    Public Shared Function GetJustBarelyGreaterValue(x As Double) As Double
        Select Case x
            Case 0.0 : Return 1.0E-300
            Case Is > 0 : Return x * 1.0000000000000002
            Case Is < 0 : Return x * 0.9999999999999998
        End Select
    End Function

    'RETURNS THE BIGGEST VALUE X IN RANGE MIN <= X <= MAX
    'FOR WHICH THERE IS A STEP VALUE THAT CREATES A PERMITTED 
    'STEP
    Public Shared Function DiscreteVariable_GetBiggestPermittedValueInRange(
            p_Min As Double, p_Max As Double,
            p_DiscreteStep As Double) As Double

        ' k is the number of whole steps that fit between min and max; Int rounds down. Example:
        ' min 1, max 2, step 0.3 gives 3.33, so k is 3 and the result is about 1.9. The step must
        ' be positive, and the quotient must fit in an Integer, which is the limit
        ' DiscreteVariable_ThereAreTooManySteps tests.
        Dim k As Integer = Int((p_Max - p_Min) / p_DiscreteStep)
        Return p_Min + p_DiscreteStep * k
    End Function


    ''' <summary>
    ''' Tests whether p_ValueToTest lies on the grid p_Min + n × p_DiscreteStep and, if so, writes n
    ''' to p_WhichStep. On False, p_WhichStep is left unchanged. The value must be strictly above
    ''' p_Min, so step 0 is never reported.
    ''' </summary>
    Public Shared Function DiscreteVariable_ValueCoincidesWithAStep(
            p_Min As Double, p_DiscreteStep As Double,
            p_ValueToTest As Double,
            ByRef p_WhichStep As Integer) As Boolean

        If p_ValueToTest <= p_Min Then
            Throw New PalException("DiscreteVariable_ValueCoincidesWithStep: p_ValueToTest <= p_Min")
        End If
        If p_DiscreteStep <= 0.0 Then
            Throw New PalException("DiscreteVariable_ValueCoincidesWithStep: p_DiscreteStep <= 0")
        End If

        ' value is the distance from p_Min measured in steps. Example: min 1, step 0.25 and value
        ' 1.6 give 2.4, which is 0.4 from 2 and so returns False.
        Dim value As Double = (p_ValueToTest - p_Min) / p_DiscreteStep
        ' The tolerance scales with the largest magnitude involved. For value 1.5, min 0 and step
        ' 0.5 it is 2.22E-13 × 1.5 = 3.33E-13. The test is value - Math.Round(value), so a fraction
        ' just above or just below a whole number is accepted.
        Dim tolerance As Double = 2.22E-13 * Math.Max(Math.Abs(p_ValueToTest), Math.Max(Math.Abs(p_Min), Math.Abs(p_DiscreteStep)))
        Dim retval As Boolean
        If Math.Abs(value - Math.Round(value)) <= tolerance Then
            ' Math.Round uses banker's rounding, but the quotient is within tolerance of a whole
            ' number here, so a .5 tie cannot occur.
            p_WhichStep = CInt(Math.Round(value))
            retval = True
        Else
            retval = False
        End If
        Return retval
    End Function


    ''' <summary>
    ''' Collects the distinct numeric values in the enabled adjustable cells of a Grouping group, in
    ''' the order they are first seen. A group whose solving method is not Grouping, or one with no
    ''' enabled range, raises PalException before any cell is read.
    ''' </summary>
    Public Shared Function GetGroupIDsFromAdjustableCells(p_Group As OptAdjustableCellGroup) As List(Of Double)

        If p_Group.SolvingMethod <> OptimizerSolvingMethod.Grouping Then
            Throw New PalException("Solving method is not Grouping.")
        End If
        If (p_Group.AdjustableCellRanges.CountEnabled = 0) Then
            Throw New PalException("No adjustable cell ranges.")
        End If

        Dim l_IDs As New Dictionary(Of String, Double)()
        Dim l_IDList As New List(Of Double)()

        For Each l_Range As OptAdjustableCellRange In p_Group.AdjustableCellRanges
            If l_Range.Enabled Then
                For Each cell As Microsoft.Office.Interop.Excel.Range In l_Range.AdjustableCells.Cells
                    ' Only non-empty cells are checked. A non-empty value that cannot be converted
                    ' to Double aborts the whole collection with PalException.
                    If Not XLRange.IsEmpty(cell) Then
                        If Not XLRange.CellIsConvertibleToDouble(cell) Then
                            Throw New PalException("Cell value not numeric.")
                        End If
                    End If
                    ' Empty cells are read with Double.NaN passed as the default, so they also
                    ' produce an entry.
                    Dim d As Double = XLRange.CellToDouble(cell, Double.NaN)

                    ' Duplicates are detected on the text form of the number, so every NaN from
                    ' empty cells gives the same key and appears only once in the list.
                    If Not l_IDs.ContainsKey("" & d) Then
                        l_IDs.Add("" & d, d)
                        l_IDList.Add(d)
                    End If
                Next
            End If
        Next

        Return l_IDList
    End Function


    ''' <summary>
    ''' Returns one fixed localized message. The full key, spelled 'RISKOptimizer_', is passed
    ''' straight to ResourceString instead of going through GetOptimizerLocalizedString.
    ''' </summary>
    Public Shared Function ListingOfSituationsInWhichOptQuestCannotBeUsed(p_Context As RiskContext) As String
        Return p_Context.ResourceString(LocalizedStringCategory.RISKOptimizer,
                 "RISKOptimizer_S2609_ListingOfSituationsInWhichOptQuestCannotBeUsed")

    End Function

    ''' <summary>
    ''' Formats a duration in whole seconds with the 'g' TimeSpan format. CInt rounds half to even,
    ''' so 65.6 seconds gives '0:01:06' and 2.5 seconds rounds to 2. A duration whose seconds
    ''' overflow an Integer throws, and the method returns ''.
    ''' </summary>
    Public Shared Function StandardTimeSpanText(ByVal p_TimeSpan As TimeSpan) As String
        Try
            Return TimeSpan.FromSeconds(CInt(p_TimeSpan.TotalSeconds)).ToString("g")
        Catch ex As Exception
            Return ""
        End Try
    End Function 'StandardTimeSpanText()

    ''' <summary>
    ''' Same output from a count of milliseconds: 65600 ms is 65.6 s, rounded to 66, giving
    ''' '0:01:06'. NaN or an out-of-range value makes CInt throw, and the method returns ''.
    ''' </summary>
    Public Shared Function StandardTimeSpanText(ByVal p_Milliseconds As Double) As String
        Try
            Return TimeSpan.FromSeconds(CInt(p_Milliseconds / 1000.0)).ToString("g")
        Catch ex As Exception
            Return ""
        End Try
    End Function


    ''' <summary>
    ''' Decides whether the efficient-frontier solutions dialog may open. The checks run in order,
    ''' and the first failure sets False and chooses the message. When p_Interactive is True, that
    ''' message is shown to the user.
    ''' </summary>
    Public Shared Function EfficientFrontierSolutionsDialogCanBeShown(
            p_Context As RiskContext,
            p_Interactive As Boolean) As Boolean

        Dim l_ErrorMessage As String = ""

        ' Assigning to the function name sets the return value; it starts as True, and each failed
        ' check overwrites it.
        EfficientFrontierSolutionsDialogCanBeShown = True

        ' Any runtime error jumps to ErrorHandler, where the result is reset to True and no
        ' message is shown.
        On Error GoTo ErrorHandler

        If p_Context.DebugLog.Enabled Then p_Context.DebugLog.WriteText("EfficientFrontierSolutionsDialogCanBeShown_Internal, entering with p_Interactive=" & p_Interactive)


        ' The first three checks all use the same message: no run info or results, no trials, or
        ' an analysis that was not an efficient frontier.
        If (p_Context.OptRunInfo Is Nothing) OrElse
                (p_Context.OptRunInfo.CurrentOptModel Is Nothing) OrElse
                (p_Context.OptRunInfo.CurrentOptModel.Results Is Nothing) Then
            EfficientFrontierSolutionsDialogCanBeShown = False
            l_ErrorMessage = p_Context.ResourceString(LocalizedStringCategory.RISKOptimizer,
                "RiskOptimizer_Message_ThisCommandCanOnlyBeSelectedAfterEFAnalysis")

        ElseIf (p_Context.OptRunInfo.CurrentOptModel.Results.NumTrials <= 0) Then
            EfficientFrontierSolutionsDialogCanBeShown = False
            l_ErrorMessage = p_Context.ResourceString(LocalizedStringCategory.RISKOptimizer,
                "RiskOptimizer_Message_ThisCommandCanOnlyBeSelectedAfterEFAnalysis")

        ElseIf p_Context.OptRunInfo.CurrentOptModel.AnalysisType <> OptimizerAnalysisType.EfficientFrontier Then
            EfficientFrontierSolutionsDialogCanBeShown = False
            l_ErrorMessage = p_Context.ResourceString(LocalizedStringCategory.RISKOptimizer,
                "RiskOptimizer_Message_ThisCommandCanOnlyBeSelectedAfterEFAnalysis")

        ElseIf Not CheckIfValuesCanBeRestored(p_Context, True) Then
            EfficientFrontierSolutionsDialogCanBeShown = False
            l_ErrorMessage = p_Context.ResourceString(LocalizedStringCategory.RISKOptimizer,
                "RiskOptimizer_Message_TheWorkbookWithEfficientFrontierAnalysisMustBeActive")

        ElseIf Log_EFGetProgressStepCount(p_Context,
                p_Context.OptRunInfo.CurrentOptModel.Results.ReportInformation.LogPath,
                p_Context.OptRunInfo.CurrentOptModel.EFRunInfo.EFCollectionOfConstrainingValues_OptimizationOrder_Final.Count - 1) <= 0 Then
            ' The index Count - 1 selects the last constraining value in the final optimization
            ' order. Zero or fewer logged steps for it selects the message about finding valid
            ' solutions.
            EfficientFrontierSolutionsDialogCanBeShown = False
            l_ErrorMessage = p_Context.ResourceString(LocalizedStringCategory.RISKOptimizer,
                "RiskOptimizer_Message_CanSelectOnlyIfEFFindsValidSolutions")
        End If

ErrorHandler:
        ' Err.Number is non-zero only when the error path was taken. The dialog is then allowed,
        ' whichever check was running.
        If Err.Number <> 0 Then
            EfficientFrontierSolutionsDialogCanBeShown = True
        ElseIf l_ErrorMessage <> "" And p_Interactive Then
            If p_Context.DebugLog.Enabled Then p_Context.DebugLog.WriteText("EfficientFrontierSolutionsDialogCanBeShown_Internal, l_ErrorMessage=" & l_ErrorMessage)
            p_Context.DisplayAppMessage(l_ErrorMessage)
        End If

    End Function

    ''' <summary>
    ''' True only when the run info has a model workbook that is still open and, if
    ''' p_CheckIfWorkbookActive is True, is also the active workbook. With no model workbook, l_OK
    ''' keeps its default of False. p_context.OptRunInfo must be set before calling.
    ''' </summary>
    Public Shared Function CheckIfValuesCanBeRestored(
        p_context As RiskContext,
        p_CheckIfWorkbookActive As Boolean) As Boolean

        Dim l_OK As Boolean

        If p_context.OptRunInfo.ModelInWorkbook IsNot Nothing Then
            l_OK = True
            If Not XLApplication.ItemStillExists(p_context.OptRunInfo.ModelInWorkbook.ExcelWorkbook) Then
                l_OK = False
            ElseIf p_CheckIfWorkbookActive AndAlso (p_context.ExcelApplication.ActiveWorkbook Is Nothing OrElse
                    Not p_context.OptRunInfo.ModelInWorkbook.ExcelWorkbook.Name.Equals(
                        p_context.ExcelApplication.ActiveWorkbook.Name)) Then
                ' Workbooks are compared by Name, not as objects. No active workbook at all counts
                ' as not active.
                l_OK = False
            End If
        End If

        Return l_OK
    End Function

    ''' <summary>
    ''' If the value is NaN, -1.001E+300, +inf, or -inf,
    ''' this function returns the text for infeasible constraints;
    ''' otherwise, it returns the constraint count as a phrase,
    ''' except if p_AsAPhrase is false, in which case it returns
    ''' the constraint count as a string.
    ''' </summary>
    Public Shared Function ConstraintSolver_ObjFuncValToDisplayString(
            ByVal p_Context As ProductContext,
            ByVal p_Value As Double,
            ByVal p_AsAPhrase As Boolean) As String

        ' -1.001E+300 is compared for exact equality, so only that value, NaN and the two
        ' infinities select the infeasible text.
        If Double.IsNaN(p_Value) Or p_Value = -1.001E+300 Or
            p_Value >= Double.PositiveInfinity Or p_Value <= Double.NegativeInfinity Then

            Return p_Context.CommonString(CommonString.ConstraintSolver_InfeasibleConstraintsSeem)
        End If

        ' Local lambda that prepends 'OptimizationReports_' to the item and passes one
        ' substitution value, followed by empty strings.
        Dim l_GetString = Function(p_Item As String, p_SubstitutionValue As String) p_Context.ResourceString(LocalizedStringCategory.RISKOptimizer, "OptimizationReports_" & p_Item, p_SubstitutionValue, "", "", "")

        ' Fix truncates toward zero, so 2.9 becomes 2 and -2.9 becomes -2 before a phrase is
        ' chosen or the number is shown.
        p_Value = Fix(p_Value)

        ' Only exactly 1 uses the singular phrase; 0 and every other count use the plural. Without
        ' p_AsAPhrase the truncated number alone is returned, so 3.7 gives '3'.
        Select Case p_Value
            Case 0 : Return If(p_AsAPhrase, l_GetString("TableItem_MultipleConstraintsMet", CStr(p_Value)), CStr(p_Value))
            Case 1 : Return If(p_AsAPhrase, l_GetString("TableItem_OneConstraintMet", CStr(p_Value)), CStr(p_Value))
            Case Else : Return If(p_AsAPhrase, l_GetString("TableItem_MultipleConstraintsMet", CStr(p_Value)), CStr(p_Value))
        End Select

    End Function

    ''' <summary>
    ''' This function returns true iff results are available that can be reported on.
    ''' </summary>
    Public Shared Function HasValidResultsToReport(
            ByVal p_Context As RiskContext) As Boolean

        ' Starts False and becomes True only after every check passes; any exception is swallowed
        ' by the empty Catch and also gives False.
        Dim l_Return As Boolean = False

        Try
            If (p_Context.OptRunInfo Is Nothing) OrElse
                    (p_Context.OptRunInfo.ModelInWorkbook Is Nothing) Then
                Return False
            End If
            ' A workbook that has been closed since the run counts as having no results.
            If Not XLApplication.ItemStillExists(p_Context.OptRunInfo.ModelInWorkbook.ExcelWorkbook) Then
                Return False
            End If
            ' Also requires that exactly one workbook, or the active one, holds a completed
            ' optimization.
            If OptUtilsGeneral.GetWorkbookWithCompletedOptimization(p_Context) Is Nothing Then
                Return False
            End If
            If p_Context.OptRunInfo.ModelInWorkbook.CurrentOptModel.Results Is Nothing Then
                Return False
            End If
            l_Return = True
        Catch
        End Try

        Return l_Return
    End Function


    ''' <summary>
    ''' Chooses the core count for a run. It returns 1 when OptimizationSettings.Macro(p_Context) is
    ''' True, when stop-on-errors is set for a standard analysis, or when multi-CPU mode is not
    ''' Enabled. Example: mode Enabled, estimate 4 and user count -1 give 4, while a user count of 2
    ''' gives 2.
    ''' </summary>
    Public Shared Function GetNumberOfCoresToUse_Final(p_Context As RiskContext) As Integer
        If p_Context.OptRunInfo.CurrentOptModel.OptimizationSettings.Macro(p_Context) Then
            Return 1
        End If
        If p_Context.OptRunInfo.CurrentOptModel.OptimizationSettings.Runtime.StopOnErrors And
                p_Context.OptRunInfo.CurrentOptModel.AnalysisType = OptimizerAnalysisType.Standard Then
            Return 1
        End If

        ' The estimate is computed even when the user has given a count, because its -1 result is
        ' checked first.
        If p_Context.OptRunInfo.CurrentOptModel.OptimizationSettings.Runtime.MultiCPUMode = OptimizerMultiCPUMode.Enabled Then
            Dim theCount As Integer = GetNumberOfCoresToUse_FromDtools(p_Context)

            ' An estimate of -1 forces one core, even when the user gave a count.
            If theCount = -1 Then
                Return 1
            ElseIf p_Context.OptRunInfo.CurrentOptModel.OptimizationSettings.Runtime.MultiCPUCount <> -1 Then
                'USER HAS SPECIFIED HOW MANY CPUS TO USE
                Return p_Context.OptRunInfo.CurrentOptModel.OptimizationSettings.Runtime.MultiCPUCount
            Else
                Return theCount
            End If
        Else
            Return 1
        End If

    End Function

    ''' <summary>
    ''' Gathers two estimates and passes them to Dtools.RiskOptEstimateNumCores, then returns the
    ''' count it writes to l_CoresToUse. The first is the simulation iteration count. The second is
    ''' positive for a trial budget, negative seconds for a time budget, and 0 when neither stopping
    ''' condition is on.
    ''' </summary>
    Public Shared Function GetNumberOfCoresToUse_FromDtools(p_Context As RiskContext) As Integer
        Dim l_EstimatedTrials As Integer
        ' Both branches store the same number, so an iteration count of -1 is passed on as -1.
        If p_Context.SimulationSettings.NumIterations = -1 Then
            l_EstimatedTrials = -1
        Else
            l_EstimatedTrials = p_Context.SimulationSettings.NumIterations
        End If

        Dim l_EstimatedMaxOptimizerTrials As Integer
        ' Efficient-frontier runs take their limits from EfficientFrontierRuntime; every other
        ' analysis uses Runtime.
        If p_Context.OptRunInfo.CurrentOptModel.AnalysisType = OptimizerAnalysisType.EfficientFrontier Then
            With p_Context.OptRunInfo.CurrentOptModel.OptimizationSettings.EfficientFrontierRuntime
                If .EFTrialCountStoppingConditionEnabled Then
                    ' The trial budget is trials per constraining value times the number of
                    ' constraining values, so 500 × 8 gives 4000.
                    l_EstimatedMaxOptimizerTrials = CInt(.EFTrialCountPerConstrainingValue * p_Context.OptRunInfo.CurrentOptModel.Constraints.GetEfficientFrontierConstraint().EF_ConstrainingValues.Count)
                ElseIf .EFTimeSpanStoppingConditionEnabled Then
                    ' A time budget is passed as negated seconds, so 90000 ms gives -90. Here the
                    ' negated Double goes through CInt, while the branch below negates after CInt;
                    ' banker's rounding is symmetric, so both give the same number.
                    l_EstimatedMaxOptimizerTrials = CInt(-.EFTimeSpanInMilliseconds / 1000)
                Else
                    l_EstimatedMaxOptimizerTrials = 0
                End If
            End With
        Else
            With p_Context.OptRunInfo.CurrentOptModel.OptimizationSettings.Runtime
                If .TrialCountStoppingCondition Then
                    l_EstimatedMaxOptimizerTrials = CInt(.TrialCount)
                ElseIf .TimeSpanStoppingCondition Then
                    l_EstimatedMaxOptimizerTrials = -CInt(.TimeSpanInMilliseconds / 1000)
                Else
                    l_EstimatedMaxOptimizerTrials = 0
                End If
            End With
        End If
        Dim l_CoresToUse As Integer
        ' The core count comes back through l_CoresToUse, passed as an output argument; it stays 0
        ' if the call does not set it.
        Dtools.RiskOptEstimateNumCores(l_EstimatedTrials, l_EstimatedMaxOptimizerTrials, l_CoresToUse)
        Return l_CoresToUse
    End Function


End Class
