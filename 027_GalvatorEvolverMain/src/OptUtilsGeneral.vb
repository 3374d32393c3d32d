' Converts optimizer settings and enum values into constraint formula text, fixed English names
' and localized display strings, and reads trial records back from the engine's log through EvLib.
' Most display conversions go through GetOptimizerLocalizedString, which puts
' "EvolverApplication_" in front of each resource ID before asking the context for the text.
' Constraint formulas are built by SimpleConstraintToFormulaShared, which uses
' ConstraintOperatorToString and FormatDoubleForEvolverFormula for each side. The log readers
' report failure either as False or as Nothing when EvLib returns a nonzero code. The Efficient
' Frontier dialog check calls GetWorkbookWithCompletedOptimization, CheckIfValuesCanBeRestored and
' Log_EFGetProgressStepCount in a fixed order, and each later step relies on the ones before it.
Option Strict On
Imports Microsoft.Office.Interop.Excel

Imports Galvator.DT.Core
Imports Galvator.DT.CoreUI
Imports System.Globalization
Imports Galvator.DT.XLUtil
Imports System.Reflection

''' <summary>
''' Every member is Shared and the class has no fields, so nothing is kept between calls; all state
''' comes from the context, model, range or log path passed in.
''' </summary>
Public Class OptUtilsGeneral

    ''' <summary>
    ''' True for anything that IsNumeric or IsDate accepts, so a date string or a Date value also
    ''' counts as numeric here. Or evaluates both tests even when the first is already True.
    ''' </summary>
    Public Shared Function IsOptNumeric(p_Val As Object) As Boolean
        Return IsNumeric(p_Val) Or IsDate(p_Val)
    End Function

    Public Shared Function SimpleConstraintToFormula(p_Context As EvolverContext,
            ByVal p_LeftRange As String,
            ByVal p_LeftValue As Double,
            ByVal p_LeftOperator As OptimizerConstraintOperator,
            ByVal p_ConstrainedRange As String,
            ByVal p_RightOperator As OptimizerConstraintOperator,
            ByVal p_RightValue As Double,
            ByVal p_RightRange As String,
            ByVal p_ReturnInLocalFormat As Boolean,
            ByVal p_ForDisplayPurposesOnly As Boolean) As String

        ' Forwards every argument unchanged and in the same order; the constrained range becomes
        ' the constrained part of the shared builder.
        Return SimpleConstraintToFormulaShared(p_Context, p_LeftRange, p_LeftValue, p_LeftOperator, p_ConstrainedRange, p_RightOperator, p_RightValue, p_RightRange, p_ReturnInLocalFormat, p_ForDisplayPurposesOnly)
    End Function

    Public Shared Function SimpleConstraintToFormulaShared(p_Context As EvolverContext,
            ByVal p_LeftRange As String,
            ByVal p_LeftValue As Double,
            ByVal p_LeftOperator As OptimizerConstraintOperator,
            ByVal p_ConstrainedPart As String,
            ByVal p_RightOperator As OptimizerConstraintOperator,
            ByVal p_RightValue As Double,
            ByVal p_RightRange As String,
            ByVal p_ReturnInLocalFormat As Boolean,
            ByVal p_ForDisplayPurposesOnly As Boolean) As String

        Dim l_Result As String
        Dim l_FormattedDouble As String

        ' The result always starts with "=", then the optional left bound and operator, the
        ' constrained part, and the optional right operator and bound.
        l_Result = "="

        ' A side is written only when its operator is not None. On that side a non-empty range
        ' wins over the numeric value, so the number is ignored whenever a range is given.
        If p_LeftOperator <> OptimizerConstraintOperator.None Then
            If String.IsNullOrEmpty(p_LeftRange) Then
                ' Example with p_ReturnInLocalFormat False, left value 0 with LessOrEqual,
                ' constrained part "A1", and right operator Less with range "B1": Str(0) gives "
                ' 0", so the result is "= 0 <= A1 < B1".
                l_FormattedDouble = FormatDoubleForEvolverFormula(p_LeftValue, p_Context, p_ReturnInLocalFormat, p_ForDisplayPurposesOnly)
                l_Result = l_Result + l_FormattedDouble + " " + ConstraintOperatorToString(p_LeftOperator) + " "
            Else
                l_Result = l_Result + p_LeftRange + " " + ConstraintOperatorToString(p_LeftOperator) + " "
            End If
        End If

        ' The constrained part is appended as given. When both operators are None, the result is
        ' just "=" followed by it.
        l_Result = l_Result + p_ConstrainedPart

        ' Mirrors the left side, except that here the operator comes before the bound instead of
        ' after it.
        If p_RightOperator <> OptimizerConstraintOperator.None Then
            If String.IsNullOrEmpty(p_RightRange) Then
                l_FormattedDouble = FormatDoubleForEvolverFormula(p_RightValue, p_Context, p_ReturnInLocalFormat, p_ForDisplayPurposesOnly)
                l_Result = l_Result + " " + ConstraintOperatorToString(p_RightOperator) + " " + l_FormattedDouble
            Else
                l_Result = l_Result + " " + ConstraintOperatorToString(p_RightOperator) + " " + p_RightRange
            End If
        End If

        Return l_Result

    End Function

    Public Shared Function FormatDoubleForEvolverFormula(ByVal p_Value As Double, p_Context As EvolverContext, ByVal p_ReturnInLocalFormat As Boolean, ByVal p_ForDisplayPurposesOnly As Boolean) As String
        ' Three formats are possible. Display text comes from FormatUtil in the context language.
        ' CStr uses the current culture. Str always uses a period and puts a leading space before
        ' non-negative numbers. For 1.5 under a comma-decimal culture, CStr gives "1,5" and Str
        ' gives " 1.5".
        If p_ReturnInLocalFormat Then
            If p_ForDisplayPurposesOnly Then
                Return FormatUtil.FormatSimpleValue(p_Value, False, p_Context.Language, "", True, False)
            Else
                Return CStr(p_Value)
            End If
        Else
            Return Str(p_Value)
        End If
    End Function

    ''' <summary>
    ''' Maps each comparison operator to its Excel symbol. None maps to a single space rather than
    ''' an empty string, and any value outside the named cases throws PalException. The ByRef
    ''' parameter is only read.
    ''' </summary>
    Public Shared Function ConstraintOperatorToString(ByRef p_Operator As OptimizerConstraintOperator) As String
        Dim l_Result As String = ""
        Select Case p_Operator
            Case OptimizerConstraintOperator.Greater
                l_Result = ">"
            Case OptimizerConstraintOperator.GreaterOrEqual
                l_Result = ">="
            Case OptimizerConstraintOperator.Less
                l_Result = "<"
            Case OptimizerConstraintOperator.LessOrEqual
                l_Result = "<="
            Case OptimizerConstraintOperator.Equal
                l_Result = "="
            Case OptimizerConstraintOperator.None
                l_Result = " "
            Case Else
                Throw New PalException("Unexpected enum value")
        End Select
        Return l_Result
    End Function

    ''' <summary>
    ''' Matches case-insensitively with the invariant culture against the output of
    ''' SolvingMethodToEnglishString, so the two functions always agree: "schedule" and "SCHEDULE"
    ''' both return Schedule. Anything else, including an empty or null string, reaches Case Else
    ''' and throws.
    ''' </summary>
    Public Shared Function SolvingMethodFromEnglishString(ByRef s As String) As OptimizerSolvingMethod
        Select Case True
            Case String.Compare(s, SolvingMethodToEnglishString(OptimizerSolvingMethod.Budget), True, CultureInfo.InvariantCulture) = 0
                Return OptimizerSolvingMethod.Budget
            Case String.Compare(s, SolvingMethodToEnglishString(OptimizerSolvingMethod.Grouping), True, CultureInfo.InvariantCulture) = 0
                Return OptimizerSolvingMethod.Grouping
            Case String.Compare(s, SolvingMethodToEnglishString(OptimizerSolvingMethod.Order), True, CultureInfo.InvariantCulture) = 0
                Return OptimizerSolvingMethod.Order
            Case String.Compare(s, SolvingMethodToEnglishString(OptimizerSolvingMethod.Project), True, CultureInfo.InvariantCulture) = 0
                Return OptimizerSolvingMethod.Project
            Case String.Compare(s, SolvingMethodToEnglishString(OptimizerSolvingMethod.Recipe), True, CultureInfo.InvariantCulture) = 0
                Return OptimizerSolvingMethod.Recipe
            Case String.Compare(s, SolvingMethodToEnglishString(OptimizerSolvingMethod.Schedule), True, CultureInfo.InvariantCulture) = 0
                Return OptimizerSolvingMethod.Schedule
            Case Else
                Throw New PalException("String not recognized in SolvingMethodFromEnglishString.")
        End Select
    End Function

    ''' <summary>
    ''' Returns fixed English names that do not depend on the user language.
    ''' SolvingMethodFromEnglishString compares against these strings, so changing a name here also
    ''' changes what that parser accepts.
    ''' </summary>
    Public Shared Function SolvingMethodToEnglishString(ByRef p_Method As OptimizerSolvingMethod) As String
        Dim l_Result As String = ""
        Select Case p_Method
            Case OptimizerSolvingMethod.Budget
                l_Result = "Budget"
            Case OptimizerSolvingMethod.Grouping
                l_Result = "Grouping"
            Case OptimizerSolvingMethod.Order
                l_Result = "Order"
            Case OptimizerSolvingMethod.Project
                l_Result = "Project"
            Case OptimizerSolvingMethod.Recipe
                l_Result = "Recipe"
            Case OptimizerSolvingMethod.Schedule
                l_Result = "Schedule"
            Case Else
                Throw New PalException("Solving method not recognized.")
        End Select
        Return l_Result
    End Function

    ''' <summary>
    ''' Covers the same six methods as the English version, but looks each up as a "SolvingMethod_"
    ''' resource, so the text follows the context language. Unknown values throw.
    ''' </summary>
    Public Shared Function SolvingMethodToDisplayString(p_Context As EvolverContext, ByVal p_Value As OptimizerSolvingMethod) As String
        Dim l_Result As String = ""
        Select Case p_Value
            Case OptimizerSolvingMethod.Budget
                l_Result = GetOptimizerLocalizedString(p_Context, "SolvingMethod_Budget")
            Case OptimizerSolvingMethod.Grouping
                l_Result = GetOptimizerLocalizedString(p_Context, "SolvingMethod_Grouping")
            Case OptimizerSolvingMethod.Order
                l_Result = GetOptimizerLocalizedString(p_Context, "SolvingMethod_Order")
            Case OptimizerSolvingMethod.Project
                l_Result = GetOptimizerLocalizedString(p_Context, "SolvingMethod_Project")
            Case OptimizerSolvingMethod.Recipe
                l_Result = GetOptimizerLocalizedString(p_Context, "SolvingMethod_Recipe")
            Case OptimizerSolvingMethod.Schedule
                l_Result = GetOptimizerLocalizedString(p_Context, "SolvingMethod_Schedule")
            Case Else
                Throw New PalException("Solving method not recognized.")
        End Select
        Return l_Result
    End Function

    Public Shared Function StringInUnknownLanguageToBoolean(ByVal s As String) As Boolean
        ' Null or empty input is rejected before any parsing is tried.
        If String.IsNullOrEmpty(s) Then
            Throw New ArgumentException("s is null or empty.")
        End If

        Try
            ' CBool on a string accepts "True" and "False" in any case and also numeric text,
            ' where "0" gives False and any other number gives True. Any other input throws, and
            ' the exception is swallowed here so the word list below gets a chance.
            Return CBool(s)
        Catch ex As Exception
            ' if it is anything else (not a boolean value in current locale) support also values that can come from excel
        End Try

        ' A text comparison ignores case, so "VRAI" or "Falsch" also match. The words are tested
        ' in order and the first match decides the result.
        Select Case True
            Case StrComp(s, "true", CompareMethod.Text) = 0
                Return True
            Case StrComp(s, "false", CompareMethod.Text) = 0
                Return False
            Case StrComp(s, "vrai", CompareMethod.Text) = 0 'true in french
                Return True
            Case StrComp(s, "faux", CompareMethod.Text) = 0 'false in french
                Return False
            Case StrComp(s, "wahr", CompareMethod.Text) = 0 'true in german
                Return True
            Case StrComp(s, "falsch", CompareMethod.Text) = 0 'false in german
                Return False
            Case StrComp(s, "vero", CompareMethod.Text) = 0 'true in italian
                Return True
            Case StrComp(s, "falso", CompareMethod.Text) = 0 'false in italian
                Return False
            Case StrComp(s, "verdadero", CompareMethod.Text) = 0 'true in spanish
                Return True
            Case StrComp(s, "falso", CompareMethod.Text) = 0 'false in spanish
                Return False
        End Select

        ' Reached only when neither CBool nor any listed word matched, for example "yes" or "ja".
        Throw New InvalidOperationException("String cannot be converted to Boolean")
    End Function

    ''' <summary>
    ''' Converts the goal type given as parameter to a localized string. Throws an exception if the goal type is unknown (or is not specified).
    ''' <param name="p_Type">Goal Type to convert to string. The result will be a localized form of the string representation of the goal taken from the resources, 
    ''' e.g. "minimization", "maximization", etc.</param>
    ''' 
    ''' </summary>
    ''' <returns>Localized string representation of a specified goal type.</returns>
    Public Shared Function GoalTypeToDisplayString(p_Context As EvolverContext, ByVal p_Type As OptimizerGoalType) As String
        Dim l_Result As String = ""
        Select Case p_Type
            Case OptimizerGoalType.Maximize
                l_Result = GetOptimizerLocalizedString(p_Context, "OptimizationGoal_Maximum")
            Case OptimizerGoalType.Minimize
                l_Result = GetOptimizerLocalizedString(p_Context, "OptimizationGoal_Minimum")
            Case OptimizerGoalType.TargetValue
                l_Result = GetOptimizerLocalizedString(p_Context, "OptimizationGoal_TargetValue")
            Case Else
                Throw New PalException("p_Type not recognized.")
        End Select
        Return l_Result
    End Function

    ''' <summary>
    ''' Only hours, minutes and seconds have resource text; any other unit throws PalException.
    ''' </summary>
    Public Shared Function TimeSpanUnitToDisplayText(p_Context As EvolverContext, ByVal p_Value As OptimizerTimeSpanUnit) As String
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

    Public Shared Function PermittedVariableValuesString_Create(p_Context As EvolverContext,
            ByVal p_IsInteger As Boolean,
            ByVal p_DiscreteStepSize As Double) As String
        Dim l_s As String

        l_s = ""

        ' The integer flag takes precedence over any step size, and a step is used only when it is
        ' greater than zero. For a step of 0.25 the result is the step term followed by "(0.25)".
        ' CStr uses the current culture, so some locales show "(0,25)". A zero or negative step
        ' gives the "any value" term.
        If p_IsInteger Then
            l_s = GetOptimizerLocalizedString(p_Context, "AdjustableCellValues_TermForInteger")
        ElseIf p_DiscreteStepSize > 0 Then
            l_s = GetOptimizerLocalizedString(p_Context, "AdjustableCellValues_TermForStep") + "(" + CStr(p_DiscreteStepSize) + ")"
        Else
            l_s = GetOptimizerLocalizedString(p_Context, "AdjustableCellValues_TermForAny")
        End If

        Return l_s
    End Function

    Public Shared Function DiscreteVariable_ThereAreTooManySteps(p_Min As Double, p_Max As Double, p_DiscreteStep As Double) As Boolean
        ' Preconditions: max must not be below min, and the step must be at least 0.0001,
        ' otherwise PalException. Equal min and max are allowed; they give zero steps and a result
        ' of False.
        If p_Max < p_Min Then
            Throw New PalException("DiscreteVariable_ThereAreTooManySteps: p_Max < p_Min")
        ElseIf p_DiscreteStep < 0.0001 Then
            Throw New PalException("DiscreteVariable_CheckIfThereArentTooManySteps: p_DiscreteStep < MIN_DISCRETE_STEP_SIZE")
        End If

        Try
            ' Counts the step intervals as a Double and compares them with Integer.MaxValue, the
            ' largest count DiscreteVariable_GetBiggestPermittedValueInRange can pass through
            ' CInt. Example: min 0, max 1,000,000 and step 0.0001 give 1e10 intervals, more than
            ' 2,147,483,647, so the result is True. With step 1 there are 1e6 intervals and the
            ' result is False.
            If (p_Max - p_Min) / p_DiscreteStep > Integer.MaxValue Then
                Return True
            End If
        Catch ex As Exception
            ' Any exception during the check is treated as meaning there are too many steps.
            Return True
        End Try
        Return False
    End Function

    Public Shared Function OptimizationEngineToDisplayString(p_Context As EvolverContext, ByVal p_Value As OptimizerEngine) As String
        ' Only the five listed engines have display text; any other value throws PalException.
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

    Public Shared Function OptimizationMaximumChangeFormatToDisplayString(p_Context As EvolverContext, ByVal p_Value As OptimizerMaximumChangeFormat) As String
        ' Only Percentage and Absolute are accepted. Other values throw
        ' ArgumentOutOfRangeException instead of the PalException the neighbouring converters use.
        Select Case p_Value
            Case OptimizerMaximumChangeFormat.Percentage
                Return GetOptimizerLocalizedString(p_Context, "MaximumChangeFormat_Percentage")
            Case OptimizerMaximumChangeFormat.Absolute
                Return GetOptimizerLocalizedString(p_Context, "MaximumChangeFormat_Absolute")
            Case Else
                Throw New ArgumentOutOfRangeException()
        End Select
    End Function

    Public Shared Function ConstraintTypeToDisplayString(p_Context As EvolverContext, ByVal p_Value As OptimizerConstraintType) As String
        ' Hard and soft are the only constraint types with display text; anything else throws.
        Select Case p_Value

            Case OptimizerConstraintType.Hard
                Return GetOptimizerLocalizedString(p_Context, "ConstraintType_Hard")
            Case OptimizerConstraintType.Soft
                Return GetOptimizerLocalizedString(p_Context, "ConstraintType_Soft")
            Case Else
                Throw New PalException("Constraint Type not recognized")
        End Select
    End Function

    Public Shared Function ConstraintFormatToDisplayText(p_Context As EvolverContext, ByVal p_Value As OptimizerConstraintFormat) As String
        ' Each of the four constraint formats has its own "ConstraintFormat_" resource; unknown
        ' values throw.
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

    Public Shared Function OptimizerLocationOfEfficientFrontierConstrainingValuesToDisplayString(p_Context As EvolverContext, ByVal p_Value As OptimizerLocationOfEfficientFrontierConstrainingValues) As String
        ' The resource IDs do not follow the enum names: BetweenMinAndMax maps to "_BetweenMinMax"
        ' and Listed maps to "_InTable".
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

    ''' <summary>Converts the specified <code>OptimizerOperator</code> to the English string describing it.</summary>
    ''' <param name="TheValue">An <code>OptimizerOperator</code> to convert to string.</param>
    ''' <returns>String specifying the optimizer operator.</returns>
    Public Shared Function OperatorToEnglishString(ByRef TheValue As OptimizerOperator) As String
        Dim l_Strn As String = ""
        ' Values not named here leave the result as an empty string instead of throwing, unlike
        ' most converters in this class.
        Select Case TheValue
            Case OptimizerOperator.ArithmeticCrossover
                l_Strn = "Arithmetic crossover"
            Case OptimizerOperator.BoundaryMutation
                l_Strn = "Boundary mutation"
            Case OptimizerOperator.CauchyMutation
                l_Strn = "Cauchy mutation"
            Case OptimizerOperator.DefaultBacktrack
                l_Strn = "Default backtrack"
            Case OptimizerOperator.DefaultCrossover
                l_Strn = "Default crossover"
            Case OptimizerOperator.DefaultMutation
                l_Strn = "Default mutation"
            Case OptimizerOperator.DefaultParentSelection
                l_Strn = "Default parent selection"
            Case OptimizerOperator.HeuristicCrossover
                l_Strn = "Heuristic crossover"
            Case OptimizerOperator.Linear
                l_Strn = "Linear"
            Case OptimizerOperator.LocalSearch
                l_Strn = "Local search"
            Case OptimizerOperator.NonUniformMutation
                l_Strn = "Non-uniform mutation"
        End Select
        Return l_Strn
    End Function

    Public Shared Function OperatorToDisplayString(p_Context As EvolverContext, ByRef TheValue As OptimizerOperator) As String
        Dim l_s As String = ""
        ' The localized counterpart of OperatorToEnglishString, using "GAOperator_" resource IDs.
        ' Unmatched values also return an empty string.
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
                Return l_s
        End Select
    End Function

    Public Shared Function GetOptimizerLocalizedString(p_context As WinFormsProductContext, p_StringID As String,
            Optional p_SubstitutionString0 As String = Nothing,
            Optional p_SubstitutionString1 As String = Nothing,
            Optional p_SubstitutionString2 As String = Nothing) As String

        ' Adds the "EvolverApplication_" prefix to the ID and looks it up in the Evolver category.
        ' Up to three substitution strings are passed through, and the fourth slot is always
        ' Nothing. Under Option Strict the EvolverContext that the other methods pass must widen
        ' to WinFormsProductContext.
        Return p_context.ResourceString(LocalizedStringCategory.Evolver,
            "EvolverApplication_" & p_StringID, p_SubstitutionString0, p_SubstitutionString1, p_SubstitutionString2, Nothing)
    End Function

    Public Shared Function Log_GetAdjustableCellValuesForBestOriginalLast(
    ByVal p_Context As EvolverContext,
    ByVal p_LogPath As String,
    ByVal whichSolution As OptimizerWhichSolution,
    ByRef p_AdjustableCellValues() As Double) As Boolean
        ' Reads one record from the log and returns its adjustable cell values through the ByRef
        ' array. Returns False when the relevant count is zero or less, when the read returns a
        ' nonzero code, or when any exception is thrown.
        Dim l_RecCount As Integer
        Dim l_TrialCount As Integer
        Dim l_WhichRecordIndex As Integer
        Dim rc As Integer, l_RecalcNum As Integer
        Dim l_OK As Boolean, l_TrialOrProgressStepNumber As Integer
        Dim l_ElapsedMilliseconds As Integer, l_ObjectiveWithoutPenalties As Double, l_Objective As Double
        Dim l_ExtraLogData As EvLib.ExtraLogDataType
        Dim l_ConstrainedValues() As Double = New Double() {}
        Dim l_BenchmarksTrialNumbers() As Double = New Double() {}
        Dim l_BenchmarkValuesWithPenalties() As Double = New Double() {}

        ' The array is reset first, so the early exits for an empty log give back an empty array
        ' instead of the caller's old values.
        p_AdjustableCellValues = New Double() {}

        Try
            rc = EvLib.EvLogGetRecordCountsWVB(p_Context, p_LogPath, l_RecCount, l_TrialCount)
            ' A nonzero code here is logged but the function continues. The counts keep whatever
            ' the call left in them, and a count of zero or less ends the function with False
            ' below.
            If rc <> 0 Then
                EvLib.LogEvLibError(p_Context, NameOf(Log_GetAdjustableCellValuesForBestOriginalLast), "EvLogGetRecordCountsWVB", rc, True)
            End If

            ' Best uses the trial count and picks the last trial record, while Original and Last
            ' use the total record count. Example with 40 records and 12 trials: Best reads index
            ' 11, Original reads 0 and Last reads 39.
            If whichSolution = OptimizerWhichSolution.Best Then
                If l_TrialCount <= 0 Then
                    Log_GetAdjustableCellValuesForBestOriginalLast = False
                    Exit Function
                End If
                l_WhichRecordIndex = l_TrialCount - 1
                l_TrialOrProgressStepNumber = 0 ' Note: WhichOriginalVsLast is ignored in i_EvLogReadRecord if TrialOrProgressStepNumber = 0
            Else
                If l_RecCount <= 0 Then
                    Log_GetAdjustableCellValuesForBestOriginalLast = False
                    Exit Function
                End If
                If whichSolution = OptimizerWhichSolution.Original Then
                    l_WhichRecordIndex = 0
                Else
                    l_WhichRecordIndex = l_RecCount - 1
                End If
                l_TrialOrProgressStepNumber = -1    ' Indicates that values are not restored from the log; WhichOriginalVsLast will be used to determine which solution should be returned
            End If

            ' The trace text is built only when debug logging is on.
            If p_Context.DebugLog.Enabled Then p_Context.DebugLog.WriteText("About to call EvLogReadRecordVB with LogPath=" & p_LogPath & ", recordNumber=" & l_WhichRecordIndex &
                                                            ", TrialOrProgressStepNumber=" & l_TrialOrProgressStepNumber, False)
            rc = EvLib.EvLogReadRecordWVB(p_Context, p_LogPath, l_WhichRecordIndex, l_TrialOrProgressStepNumber,
                                       l_ElapsedMilliseconds, l_ObjectiveWithoutPenalties, l_Objective, l_RecalcNum,
                                       l_ConstrainedValues, l_BenchmarksTrialNumbers, l_BenchmarkValuesWithPenalties, p_AdjustableCellValues,
                                       l_ExtraLogData)

            ' On a failed read the error is logged and the function returns False.
            If rc <> 0 Then
                EvLib.LogEvLibError(p_Context, NameOf(Log_GetAdjustableCellValuesForBestOriginalLast), "EvLogReadRecordVB", rc, True)
                Log_GetAdjustableCellValuesForBestOriginalLast = False
                Exit Function
            End If
            l_OK = True
        Catch
            ' Any exception raised inside the Try block gives False instead of reaching the
            ' caller.
            l_OK = False
        End Try

        Log_GetAdjustableCellValuesForBestOriginalLast = l_OK
    End Function

    Public Shared Function GetWorkbookWithCompletedOptimization(ByVal p_Context As EvolverContext) As OptModelInWorkbook
        ' Finds the one workbook whose current model has a completed optimization. The active
        ' workbook is preferred; otherwise all open workbooks are scanned and the result is
        ' Nothing when none qualifies or when more than one does.
        Dim l_OMIW As OptModelInWorkbook

        Dim l_Result As OptModelInWorkbook = Nothing
        Dim l_KnownWorkbook As EvolverWorkbook

        Dim l_CurrentWkb As Workbook

        l_OMIW = p_Context.KnownWorkbooks(p_Context.ExcelApplication.ActiveWorkbook).OptimizerModel

        ' When the active workbook qualifies it is returned at once, even if other open workbooks
        ' also have completed optimizations.
        If l_OMIW.CurrentOptModel IsNot Nothing Then
            If l_OMIW.CurrentOptModel.Results.CompletedOptimization Then
                Return l_OMIW
            End If
        End If

        ' The scan visits the active workbook again, but it has already failed the test and so
        ' cannot be counted. A second match ends the search with Nothing instead of picking one of
        ' them.
        For Each l_CurrentWkb In p_Context.ExcelApplication.Workbooks
            l_KnownWorkbook = p_Context.KnownWorkbooks(l_CurrentWkb)
            l_OMIW = l_KnownWorkbook.OptimizerModel
            If l_OMIW.CurrentOptModel IsNot Nothing Then
                If l_OMIW.CurrentOptModel.Results.CompletedOptimization Then
                    If l_Result Is Nothing Then
                        l_Result = l_OMIW
                    Else
                        'More than one workbook has completed optimization
                        Return Nothing
                    End If
                End If
            End If
        Next

        Return l_Result
    End Function

    Public Shared Function StopReasonToDisplayString(p_Context As EvolverContext, ByVal p_Value As OptimizerStopReason) As String
        Select Case p_Value
            ' None returns an empty string with no resource lookup. Every other named reason maps
            ' to a "StoppingReason_" resource, and unknown values throw.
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
            Case OptimizerStopReason.NoSolutionsSatisfyConstraints
                Return GetOptimizerLocalizedString(p_Context, "StoppingReason_NoSolutionsSatisfyConstraints")
            Case OptimizerStopReason.SystemRanOutOfMemory
                Return GetOptimizerLocalizedString(p_Context, "StoppingReason_SystemRanOutOfMemory")
            Case OptimizerStopReason.StoppedDueToException
                Return GetOptimizerLocalizedString(p_Context, "StoppingReason_StoppedDueToException")
            Case OptimizerStopReason.StoppedByAnotherProcess
                Return GetOptimizerLocalizedString(p_Context, "StoppingReason_StoppedByAnotherProcess")
            Case OptimizerStopReason.UserCanceled
                Return GetOptimizerLocalizedString(p_Context, "StoppingReason_UserCanceled")
            Case OptimizerStopReason.OptimizationConverged
                Return GetOptimizerLocalizedString(p_Context, "StoppingReason_OptimizationConverged")
            Case OptimizerStopReason.OptimizationStop_LinearModel_LittleImprovement
                Return GetOptimizerLocalizedString(p_Context, "StoppingReason_OptimizationStop_LinearModel_LittleImprovement")
            Case OptimizerStopReason.OptimizationStop_LimitReached
                Return GetOptimizerLocalizedString(p_Context, "StoppingReason_OptimizationStop_LimitReached")
            Case OptimizerStopReason.OptimizationStop_MaxFailsReached
                Return GetOptimizerLocalizedString(p_Context, "StoppingReason_OptimizationStop_MaxFailsReached")
            Case OptimizerStopReason.OptimizationStop_InCallback
                Return GetOptimizerLocalizedString(p_Context, "StoppingReason_OptimizationStop_InCallback")
            Case Else
                Throw New PalException("Stop reason not recognized.")
        End Select
    End Function

    Public Shared Function ObjectiveFunctionValueIsBetter(ByVal p_Val1 As Double, ByVal p_Val2 As Double, ByVal p_GoalType As OptimizerGoalType,
            Optional ByVal p_TargetValue As Double = Double.NaN) As Boolean

        ' A target value is needed only for the TargetValue goal. The NaN default marks it as not
        ' supplied, and in that case the function throws ArgumentException.
        If p_GoalType = OptimizerGoalType.TargetValue AndAlso Double.IsNaN(p_TargetValue) Then
            Throw New ArgumentException(NameOf(p_TargetValue))
        End If

        ' Every comparison is strict, so equal values give False under each goal. Example with
        ' target 10: 9 against 12 compares 1 with 2 and gives True, while 8 against 12 compares 2
        ' with 2 and gives False.
        Select Case p_GoalType
            Case OptimizerGoalType.Maximize
                Return p_Val1 > p_Val2
            Case OptimizerGoalType.Minimize
                Return p_Val1 < p_Val2
            Case OptimizerGoalType.TargetValue
                Return Math.Abs(p_Val1 - p_TargetValue) < Math.Abs(p_Val2 - p_TargetValue)
            Case Else
                Throw New PalException("p_GoalType not recognized.")
        End Select
    End Function

    Public Shared Function Log_GetRecordFromIndex(
    p_Context As ProductContext,
    p_LogPath As String,
    p_RecordIndex As Integer,
    p_IDForEvLogReadRecordVB As Integer) As OptTrialInfo

        ' Reads one record by index and packs it into an OptTrialInfo, or returns Nothing after
        ' logging a nonzero EvLib code. The last parameter is passed unchanged to the read as its
        ' trial or progress-step selector.
        Dim l_ElapsedMilliseconds As Integer,
            l_ValueWithoutPenalties As Double = Double.NaN,
            l_ValueWithPenalties As Double = Double.NaN,
            l_RecalcNum As Integer

        Dim l_ConstrainValues() As Double = New Double() {}
        Dim l_ConstrainedCellsValues() As Double = New Double() {}
        Dim l_BenchmarkValuesWithPenalties() As Double = New Double() {}
        Dim l_ExtraLogData As New EvLib.ExtraLogDataType
        Dim l_GenesValues() As Double = New Double() {}

        Dim l_rc As Integer

        If p_Context.DebugLog.Enabled Then p_Context.DebugLog.WriteText("About to call EvLogReadRecordVB with LogPath=" & p_LogPath & ", recordNum=" & p_RecordIndex &
                                        ", IDForEvLogReadRecordVB=" & p_IDForEvLogReadRecordVB, False)
        l_rc = EvLib.EvLogReadRecordWVB(p_Context, p_LogPath, p_RecordIndex, p_IDForEvLogReadRecordVB, l_ElapsedMilliseconds,
            l_ValueWithoutPenalties, l_ValueWithPenalties, l_RecalcNum, l_ConstrainValues, l_ConstrainedCellsValues,
            l_BenchmarkValuesWithPenalties, l_GenesValues, l_ExtraLogData)
        If p_Context.DebugLog.Enabled Then p_Context.DebugLog.WriteText("EvLogReadRecordVB returned valueWithPenalties=" & l_ValueWithPenalties & ", recalcNum=" & l_RecalcNum & ", rc=" & l_rc, False)
        ' Unlike Log_GetAdjustableCellValuesForBestOriginalLast, this logs with the flag False and
        ' returns Nothing, so callers must test for Nothing.
        If l_rc <> 0 Then
            EvLib.LogEvLibError(p_Context, MethodBase.GetCurrentMethod().Name, "EvLogReadRecordVB", l_rc, False)
            Return Nothing
        End If

        ' The trial number is the recalculation number plus one, so RecalcNum 0 becomes trial 1.
        ' The elapsed milliseconds are divided by 1000 before conversion, so 2500 becomes 2.5
        ' seconds.
        Return New OptTrialInfo() With {
            .Trial = l_RecalcNum + 1,
            .ElapsedTime = System.TimeSpan.FromSeconds(l_ElapsedMilliseconds / 1000),
            .ValueWithPenalties = l_ValueWithPenalties,
            .GeneValues = l_GenesValues,
            .ConstrainValues = l_ConstrainValues,
            .ConstrainedCellsValues = l_ConstrainedCellsValues,
            .EFConstrainedValue = l_ExtraLogData.EFConstrainedValue,
            .EFConstraintMetForSomeConstrainingValue = l_ExtraLogData.EFConstraintMetForSomeConstrainingValue
        }

    End Function

    Public Shared Function Log_EFGetProgressStepCount(
            ByVal p_Context As ProductContext,
            ByVal p_LogPath As String,
            ByVal p_ConstrainingValueIndex As Integer) As Integer
        ' Asks EvLib for the record count and the progress-step number of one constraining value,
        ' and returns only the step number.
        Dim l_RecCount As Integer
        Dim rc As Integer
        Dim l_TrialOrProgressStepNumber As Integer

        ' Any runtime error jumps to the label, and the step number is returned as it stood at
        ' that point. It is still 0 if the error came before the call set it.
        On Error GoTo bye

        p_Context.DebugLog.WriteText(String.Format("Log_EFGetProgressStepCount, About to call EvLogGetRecordCounts2WVB with log path: {0}",
                                                   p_LogPath), False)
        rc = EvLib.EvLogGetRecordCounts2WVB(p_Context, p_LogPath, l_RecCount, p_ConstrainingValueIndex, l_TrialOrProgressStepNumber)
        p_Context.DebugLog.WriteText("EvLogGetRecordCounts2WVB returned TrialCount=" &
            l_RecCount & ", l_TrialOrProgressStepNumber=" & l_TrialOrProgressStepNumber & ", rc=" & rc, False)

        ' A nonzero code is logged, but the step number is still returned afterwards.
        If rc <> 0 Then
            EvLib.LogEvLibError(p_Context, NameOf(Log_EFGetProgressStepCount), "EvLogGetRecordCounts2WVB", rc, True)
        End If
bye:
        Return l_TrialOrProgressStepNumber
    End Function

    Public Shared Function RangeContainsAdjustableCells(
            ByVal p_Model As OptModel,
            ByVal p_Range As Range,
            ByVal p_IncludeDisabled As Boolean) As Boolean

        ' Walks every range of every group and returns True at the first overlap with an enabled
        ' range, or with any range when p_IncludeDisabled is set. When nothing overlaps, the
        ' function ends without a Return and so yields False, the default Boolean value.
        For Each l_AdjustableCellGroup As OptAdjustableCellGroup In p_Model.AdjustableCellGroups
            For Each l_AdjustableCellRange As OptAdjustableCellRange In l_AdjustableCellGroup.AdjustableCellRanges
                If l_AdjustableCellRange.Enabled Or p_IncludeDisabled Then
                    If XLRange.Overlap(p_Range, l_AdjustableCellRange.AdjustableCells) Then Return True
                End If
            Next
        Next

    End Function

    Public Shared Function GetJustBarelySmallerValue(x As Double) As Double
        ' Returns a value just below x by scaling its magnitude. Positive values shrink toward
        ' zero, negative values grow in magnitude, and zero gives a tiny negative constant.
        ' Example: 10 gives slightly less than 10, and -10 gives slightly less than -10.
        Select Case x
            Case 0
                Return -1.0E-300
            Case Is > 0
                Return x * 0.9999999999999998
            Case Is < 0
                Return x * 1.0000000000000002
        End Select
    End Function

    Public Shared Function GetJustBarelyGreaterValue(x As Double) As Double
        ' The mirror of GetJustBarelySmallerValue. Positive values grow, negative values move
        ' toward zero, and zero gives a tiny positive constant, so the result is always a hair
        ' above x.
        Select Case x
            Case 0
                Return 1.0E-300
            Case Is > 0
                Return x * 1.0000000000000002
            Case Is < 0
                Return x * 0.9999999999999998
        End Select
    End Function

    Public Shared Function DiscreteVariable_GetBiggestPermittedValueInRange(p_Min As Double, p_Max As Double, p_DiscreteStep As Double) As Double
        Dim l_Result As Integer
        ' Finds the largest min + k × step that does not exceed max, with Int rounding k down.
        ' Example: min 1, max 2.3 and step 0.5 give 1.3 / 0.5 = 2.6, Int makes k 2, and the result
        ' is 2.0. CInt overflows when k is above Integer.MaxValue, which
        ' DiscreteVariable_ThereAreTooManySteps tests for beforehand.
        l_Result = CInt(Int((p_Max - p_Min) / p_DiscreteStep))
        Return p_Min + (p_DiscreteStep * l_Result)
    End Function

    Public Shared Function DiscreteVariable_ValueCoincidesWithAStep(p_Min As Double, p_DiscreteStep As Double, p_ValueToTest As Double, ByRef p_WhichStep As Integer) As Boolean
        Dim l_Quotient As Double, l_Tolerance As Double, l_Result As Boolean

        ' The value must be strictly above min and the step must be positive, otherwise
        ' PalException. So min itself is never tested as step 0. p_WhichStep is written only when
        ' the result is True.
        If p_ValueToTest <= p_Min Then
            Throw New PalException("DiscreteVariable_ValueCoincidesWithStep: p_ValueToTest <= p_Min")
        ElseIf p_DiscreteStep <= 0 Then
            Throw New PalException("DiscreteVariable_ValueCoincidesWithStep: p_DiscreteStep <= 0")
        End If

        l_Quotient = (p_ValueToTest - p_Min) / p_DiscreteStep
        ' The tolerance scales with the largest magnitude among the value, min and step, so large
        ' inputs get wider slack. Example: value 1000, min 0 and step 0.1 give a tolerance of
        ' about 2.22e-10 on the quotient's distance from a whole number.
        l_Tolerance = 2.22E-13 * Math.Max(Math.Abs(p_ValueToTest), Math.Max(Math.Abs(p_Min), Math.Abs(p_DiscreteStep)))
        ' The distance to the nearest whole number is tested, so a quotient just below or just
        ' above it matches. With min 0, step 0.5 and value 1.5, the quotient is 3 with fraction
        ' 0, so the result is True and the step is 3.
        l_Result = (Math.Abs(l_Quotient - Math.Round(l_Quotient)) <= l_Tolerance)
        If l_Result Then p_WhichStep = CInt(Math.Round(l_Quotient))
        Return l_Result
    End Function

    ' Get the list of all the distinct Groups IDs specified in the p_Group object.<br/>
    ' Note: p_Group must have a solving method of <b>Grouping</b> and must contains at leat one
    ' enabled <b>adjustable cell range</b>.
    ' <param name="p_Group">The <see cref="OptAdjustableCellGroup"/> from wich we want to extract the values.</param>
    ' Returns The list of all the distinct Groups IDs specified in the p_Group object.
    Public Shared Function GetGroupIDsFromAdjustableCells(p_Group As OptAdjustableCellGroup) As List(Of Double)
        ' The dictionary is keyed on the CStr text of each value and is used to drop duplicates.
        ' The list keeps the values in first-seen order, so cells 3, 1, 3, 2 give [3, 1, 2].
        Dim l_Dict As IDictionary(Of String, Double)
        Dim l_Result As List(Of Double)

        Dim l_ValAsDouble As Double

        If p_Group.SolvingMethod <> OptimizerSolvingMethod.Grouping Then
            Throw New PalException("Solving method is not Grouping.")
        End If

        ' CountEnabled counts only enabled ranges. A group whose ranges are all disabled is
        ' rejected here before any cell is read.
        If p_Group.AdjustableCellRanges.CountEnabled = 0 Then
            Throw New PalException("No adjustable cell ranges.")
        End If

        l_Dict = New Dictionary(Of String, Double)
        l_Result = New List(Of Double)

        For Each l_AdjCellRange As OptAdjustableCellRange In p_Group.AdjustableCellRanges
            If l_AdjCellRange.Enabled Then
                For Each l_Cell As Range In l_AdjCellRange.AdjustableCells.Cells
                    ' A non-empty cell that is not numeric aborts the whole scan. Empty cells pass
                    ' this test and are converted with NaN as the fallback; where that yields NaN,
                    ' each one gives the same CStr text, so together they add at most one entry.
                    If (Not XLRange.IsEmpty(l_Cell)) AndAlso (Not XLRange.CellIsConvertibleToDouble(l_Cell)) Then
                        Throw New PalException("Cell value not numeric.")
                    End If
                    l_ValAsDouble = XLRange.CellToDouble(l_Cell, Double.NaN)
                    ' Because the key is text, two doubles that print the same way count as one
                    ' group ID.
                    If Not l_Dict.ContainsKey(CStr(l_ValAsDouble)) Then
                        l_Dict.Add(CStr(l_ValAsDouble), l_ValAsDouble)
                        l_Result.Add(l_ValAsDouble)
                    End If
                Next l_Cell
            End If
        Next l_AdjCellRange

        Return l_Result
    End Function

    Public Shared Function ListingOfSituationsInWhichOptQuestCannotBeUsed(p_Context As EvolverContext) As String
        ' Does the same lookup as GetOptimizerLocalizedString would, with the prefix already
        ' written into the ID and no substitutions.
        Return p_Context.ResourceString(LocalizedStringCategory.Evolver,
            "EvolverApplication_S2609_ListingOfSituationsInWhichOptQuestCannotBeUsed",
            Nothing, Nothing, Nothing, Nothing)
    End Function

    Public Shared Function StandardTimeSpanText(p_TimeSpan As TimeSpan) As String
        Try
            ' CInt rounds to whole seconds, taking halves to the even neighbour. The "g" pattern
            ' then gives the culture-sensitive short general form: 90.6 seconds becomes 91 and is
            ' shown as "0:01:31". A span too large for Integer makes CInt throw, and the function
            ' returns an empty string.
            Return System.TimeSpan.FromSeconds(CInt(p_TimeSpan.TotalSeconds)).ToString("g")
        Catch
            Return ""
        End Try
    End Function

    Public Shared Function StandardTimeSpanText(p_Milliseconds As Double) As String
        Try
            ' Takes milliseconds and otherwise behaves like the TimeSpan overload. Because of even
            ' rounding, 1500 ms becomes 2 seconds and 2500 ms also becomes 2 seconds.
            Return System.TimeSpan.FromSeconds(CInt(p_Milliseconds / 1000)).ToString("g")
        Catch
            Return ""
        End Try
    End Function

    Public Shared Function ConstraintSolver_ObjFuncValToDisplayString(
        p_Context As ProductContext,
        ByVal p_Value As Double,
        ByVal p_AsAPhrase As Boolean) As String

        ' NaN, either infinity and the specific value -1.001E+300 are all shown as the common N/A
        ' string instead of a number.
        If Double.IsNaN(p_Value) Or p_Value = -1.001E+300 Or p_Value >= Double.PositiveInfinity Or p_Value <= Double.NegativeInfinity Then
            Return p_Context.CommonString(CommonString.NA, Nothing, Nothing, Nothing)
        End If

        ' Resource IDs here use the "OptimizationReports_" prefix, and the value is passed as the
        ' first substitution string.
        Dim resourceReader = Function(p_Item As String, p_SubstitutionValue As String) p_Context.ResourceString(LocalizedStringCategory.Evolver, "OptimizationReports_" & p_Item, p_SubstitutionValue, "", "", "")

        ' Fix drops the fraction toward zero, so 2.7 becomes 2 and -0.5 becomes 0, which is then
        ' handled by the zero case.
        p_Value = Fix(p_Value)
        Select Case p_Value
            ' Only exactly 1 uses the single-constraint phrase; 0 and every other value use the
            ' multiple-constraints phrase with the number substituted in. Without a phrase, every
            ' case returns plain CStr of the value.
            Case 0
                If p_AsAPhrase Then
                    Return resourceReader("TableItem_MultipleConstraintsMet", CStr(p_Value))
                Else
                    Return CStr(p_Value)
                End If
            Case 1
                If p_AsAPhrase Then
                    Return resourceReader("TableItem_OneConstraintMet", CStr(p_Value))
                Else
                    Return CStr(p_Value)
                End If
            Case Else
                If p_AsAPhrase Then
                    Return resourceReader("TableItem_MultipleConstraintsMet", CStr(p_Value))
                Else
                    Return CStr(p_Value)
                End If
        End Select
    End Function

    Public Shared Function StorageCategoryName(ByVal p_AppSettingsCategory As AddInSettingsCategory) As String
        Dim l_Result As String
        ' Returns fixed English category names regardless of the context language. Any category
        ' not listed throws ArgumentOutOfRangeException.
        Select Case p_AppSettingsCategory
            Case AddInSettingsCategory.GeneralSettings : l_Result = "General Settings"
            Case AddInSettingsCategory.Reports : l_Result = "Reports"
            Case AddInSettingsCategory.StoppingDefaults : l_Result = "Stopping Defaults"
            Case AddInSettingsCategory.RuntimeDefaults : l_Result = "Runtime Defaults"
            Case AddInSettingsCategory.EFRuntimeDefaults : l_Result = "Efficient Frontier Runtime Defaults"
            Case AddInSettingsCategory.EngineDefaults : l_Result = "Engine Defaults"
            Case AddInSettingsCategory.ViewDefaults : l_Result = "View Defaults"
            Case Else : Throw New ArgumentOutOfRangeException(NameOf(p_AppSettingsCategory))
        End Select
        Return l_Result
    End Function

    Public Shared Function ExcelRecalculationsToDisplayString(
        p_Context As EvolverContext,
        ByVal p_OptimizerShowRecalculations As OptimizerShowRecalculations) As String
        ' Each of the three recalculation display options maps to its own resource; any other
        ' value throws ArgumentOutOfRangeException.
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
    ''' Prefixes the string specifying a formula, so the formula will name for example required code
    ''' (like QuikValidator) in form 'excelIDestinF!QuikValidator(123)' (if required code is
    ''' stored in workbook "ExcelIDestinF.xla").
    ''' </summary>
    ''' <param name="p_Context">Add-in context.</param>
    ''' <param name="p_Formula">String specifying a formula to call function/macro from required
    '''   code.</param>
    Public Shared Sub QualifyFunctionCallWithXLAName(p_Context As AddinContext, ByRef p_Formula As String)
        ' Precondition: the formula must begin with "=", otherwise PalException. Example:
        ' "=Foo(1)" with an add-in workbook named "Addin.xla" becomes "=Addin.xla!Foo(1)". Only
        ' the leading "=" is replaced, and the caller's variable is rewritten through ByRef.
        If Not p_Formula.StartsWith("=") Then Throw New PalException("Formula must start with =")
        p_Formula = "=" & p_Context.AddinWorkbook.Name & "!" & p_Formula.Substring(1)
    End Sub

    Public Shared Function CheckIfValuesCanBeRestored(ByVal p_Context As EvolverContext,
                                                ByVal p_CheckIfWorkbookActive As Boolean) As Boolean
        'Returns true if the values can be restored
        Dim l_Result As Boolean = False
        ' Requires a current model whose workbook still exists. When p_CheckIfWorkbookActive is
        ' set, it also requires an open active workbook with the same name.
        If p_Context.OptRunInfo.CurrentOptModel IsNot Nothing Then
            l_Result = True 'If we have a Workbook, then true, unless...
            If Not XLApplication.ItemStillExists(p_Context.OptRunInfo.CurrentOptModel.ExcelWorkbook) Then 'Take care of the case where there was one but it no longer exists
                l_Result = False
            End If

            ' This check runs only after the existence test has passed, so the name of a workbook
            ' that no longer exists is never read. HasActiveWorkbook is tested first, so
            ' ActiveWorkbook is not read when no workbook is active.
            If p_CheckIfWorkbookActive AndAlso l_Result Then
                If Not XLApplication.HasActiveWorkbook(p_Context.ExcelApplication) Then
                    l_Result = False
                ElseIf p_Context.OptRunInfo.CurrentOptModel.ExcelWorkbook.Name.CompareTo(p_Context.ExcelApplication.ActiveWorkbook.Name) <> 0 Then
                    l_Result = False
                End If
            End If
        End If
        Return l_Result
    End Function

    Public Shared Function EfficientFrontierSolutionsDialogCanBeShown(
        p_Context As EvolverContext,
        ByVal p_Interactive As Boolean) As Boolean

        Dim l_ErrorMessage As String = Nothing

        ' Starts as True, and the first failed check below sets it to False and picks the message
        ' to show.
        EfficientFrontierSolutionsDialogCanBeShown = True

        ' Any runtime error jumps to ErrHandler. The return value keeps whatever it held at that
        ' moment, and the message is shown only if one had already been chosen.
        On Error GoTo ErrHandler

        Dim l_OMIW As OptModelInWorkbook = GetWorkbookWithCompletedOptimization(p_Context)

        If p_Context.DebugLog.Enabled Then p_Context.DebugLog.WriteText("EfficientFrontierSolutionsDialogCanBeShown_Internal, entering with p_Interactive=" & p_Interactive, False)

        ' The checks run in order and stop at the first failure. Later checks use CurrentOptModel,
        ' which this first check guarantees is set, because GetWorkbookWithCompletedOptimization
        ' returns only a model whose current model exists.
        If l_OMIW Is Nothing OrElse l_OMIW.CurrentOptModel.Results.NumTrials <= 0 Then
            EfficientFrontierSolutionsDialogCanBeShown = False
            l_ErrorMessage = GetOptimizerLocalizedString(p_Context, "S2684_ValidationError_ThisCommandCanOnlyBeSelectedAfterEFAnalysis")
        ElseIf l_OMIW.CurrentOptModel.AnalysisType <> OptimizerAnalysisType.EfficientFrontier Then
            EfficientFrontierSolutionsDialogCanBeShown = False
            l_ErrorMessage = GetOptimizerLocalizedString(p_Context, "S2684_ValidationError_ThisCommandCanOnlyBeSelectedAfterEFAnalysis")
        ElseIf Not CheckIfValuesCanBeRestored(p_Context, True) Then
            EfficientFrontierSolutionsDialogCanBeShown = False
            l_ErrorMessage = GetOptimizerLocalizedString(p_Context, "S2685_ValidationError_TheWorkbookWithEfficientFrontierAnalysisMustBeActive")
        ElseIf Log_EFGetProgressStepCount(p_Context,
                    l_OMIW.CurrentOptModel.Results.ReportInformation.LogPath,
                    l_OMIW.CurrentOptModel.EFRunInfo.EFCollectionOfConstrainingValues_OptimizationOrder_Final.Count - 1) <= 0 Then
            EfficientFrontierSolutionsDialogCanBeShown = False
            l_ErrorMessage = GetOptimizerLocalizedString(p_Context, "S2686_ValidationError_CanSelectOnlyIfEFFindsValidSolutions")
        End If

ErrHandler:
        ' Normal flow also falls through into this label, so success and failure share one display
        ' path. In a VB string comparison Nothing equals "", so nothing is shown when no message
        ' was chosen. The message appears only for interactive callers; others get only the return
        ' value.
        If l_ErrorMessage <> "" And p_Interactive Then
            If p_Context.DebugLog.Enabled Then p_Context.DebugLog.WriteText("EfficientFrontierSolutionsDialogCanBeShown_Internal, l_ErrorMessage=" & l_ErrorMessage, False)
            p_Context.DisplayAppMessage(l_ErrorMessage, False, Nothing)
        End If

        Exit Function
    End Function

End Class
