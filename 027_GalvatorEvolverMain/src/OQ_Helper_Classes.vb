' Models an objective, constraint or efficient-frontier item as a possibly linear function of the
' recipe/budget cells. It fits that linear model from slope pairs and an intercept, and keeps
' checking it against real cell values within a tolerance based on rounding error. Once a function
' is found nonlinear, the flag is never cleared here, and for an atomic constraint the objective
' is marked nonlinear too. OptGroupingManager keeps a flat list of group interface IDs. For groups
' using the Grouping solving method, it maps cell values between those IDs and 1-based positions
' in the list, in both directions.
Imports System
Imports System.Runtime.InteropServices
Imports Galvator.DT.Core
Imports Galvator.DT.Reporting

Public Partial Class OptFunctionOfAdjustableCells
    Inherits Object

    ''' <summary>
    ''' Holds the absolute values of sample results, gathered only while the function still counts
    ''' as linear; its median sets RoundingErrorEstimate.
    ''' </summary>
    Public OQValuesCollectedForRoundingErrorEstimate As New System.Collections.Generic.List(Of Double)
    ''' <summary>
    ''' Stays 0 until a median has been computed; the linearity test then falls back to a fixed
    ''' tolerance of 0.00001.
    ''' </summary>
    Public RoundingErrorEstimate As Double
    Public Median As Double
    ''' <summary>
    ''' Has one slot per recipe/budget cell, indexed from 0, and is left unallocated when the cell
    ''' count is 0; every loop over it then runs zero times.
    ''' </summary>
    Private m_OQ_LinearCoefficients() As Double
    ''' <summary>
    ''' Starts at 0, so the first intercept fit gives the actual value minus the weighted sum alone.
    ''' </summary>
    Private m_OQ_LinearIntercept As Double
    Private m_ParentConstraint As OptAtomicConstraint
    Private m_ParentEFConstrainedItem As OptEFConstrainedItem
    Private m_ParentObjectiveFunction As OptObjectiveFunction
    Private m_OQ_DecidedToNotTreatAsLinear As Boolean


    Public Sub New(ByVal p_Context As EvolverContext, ByVal p_OQ_DecidedToNotTreatAsLinear As Boolean, ByVal p_ParentConstraint As OptAtomicConstraint, ByVal p_ParentObjectiveFunction As OptObjectiveFunction, ByVal p_ParentEFConstrainedItem As OptEFConstrainedItem)
        MyBase.New()

        m_Context = p_Context
        m_OQ_DecidedToNotTreatAsLinear = p_OQ_DecidedToNotTreatAsLinear
        m_ParentConstraint = p_ParentConstraint
        m_ParentEFConstrainedItem = p_ParentEFConstrainedItem
        m_ParentObjectiveFunction = p_ParentObjectiveFunction

        ' A cell count of 0 allocates no coefficients, and the loops bounded by that count do
        ' nothing.
        If m_Context.OptRunInfo.OQRecipeBudgetCellCount > 0 Then
            ReDim m_OQ_LinearCoefficients(m_Context.OptRunInfo.OQRecipeBudgetCellCount - 1)
        End If
    End Sub
    ''' <summary>
    ''' Drops the sample list; storing more values afterwards would fail on the missing list.
    ''' </summary>
    Friend Sub Dispose_VB6()
        OQValuesCollectedForRoundingErrorEstimate = Nothing
    End Sub
    ''' <summary>
    ''' The setter keeps run-wide counts in step, and only the false-to-true change has side
    ''' effects.
    ''' </summary>
    Public Property OQ_DecidedToNotTreatAsLinear() As Boolean
        Get

            Return m_OQ_DecidedToNotTreatAsLinear
        End Get
        Set(ByVal Value As Boolean)

            If m_ParentObjectiveFunction IsNot Nothing Then
                If Value And (Not m_OQ_DecidedToNotTreatAsLinear) Then
                    If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("OQ_DecidedToNotTreatAsLinear getting set to True for the Objective Function")
                End If
            ElseIf m_ParentEFConstrainedItem IsNot Nothing Then
                If Value And (Not m_OQ_DecidedToNotTreatAsLinear) Then
                    If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("OQ_DecidedToNotTreatAsLinear getting set to True for the Efficient Frontier constraint")
                End If
            Else
                If Value And (Not m_OQ_DecidedToNotTreatAsLinear) Then
                    If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("OQ_DecidedToNotTreatAsLinear getting set to True for constraint " & m_ParentConstraint.AtomicConstraintIndex & ", Atomic Formula: " & m_ParentConstraint.AtomicFormula)
                    ' Only an atomic constraint reaches this branch, because objective and
                    ' efficient-frontier parents are checked first. The potential-linear count
                    ' drops once per constraint, and a nonlinear constraint also forces the
                    ' objective function to nonlinear.
                    m_Context.OptRunInfo.AtomicConstraints_NumPotentialLinear -= 1
                    m_Context.OptRunInfo.OptQuestObjectiveFunction.TheFunction.OQ_DecidedToNotTreatAsLinear = True
                End If
            End If

            m_OQ_DecidedToNotTreatAsLinear = Value
        End Set
    End Property
    ''' <summary>
    ''' Goes through the property rather than the field, so a NaN value on a constraint also updates
    ''' the run counts and the objective.
    ''' </summary>
    Public Sub OQ_SetToNonlinearIfErrorValue(ByVal p_CellValue As Double)

        If Not Me.OQ_DecidedToNotTreatAsLinear Then
            If Double.IsNaN(p_CellValue) Then
                If m_ParentEFConstrainedItem IsNot Nothing Then
                    If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("OQ_DecidedToNotTreatAsLinear, error value passed for Efficient Frontier constraint.")
                ElseIf m_ParentConstraint IsNot Nothing Then
                    If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("OQ_SetToNonlinearIfErrorValue, error value passed for constraint " & m_ParentConstraint.AtomicConstraintIndex & ", Atomic Formula: " & m_ParentConstraint.AtomicFormula)
                Else
                    If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("OQ_SetToNonlinearIfErrorValue, error value passed for objective function.")
                End If
                Me.OQ_DecidedToNotTreatAsLinear = True
            End If
        End If
    End Sub

    Friend Sub OQ_SetLinearCoefficient(ByVal p_RecipeBudgetCellIndex As Integer, ByVal p_Coefficient As Double)

        If m_ParentEFConstrainedItem IsNot Nothing Then
            If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("Setting coefficient for Efficient Frontier constraint, p_RecipeBudgetCellIndex: " & p_RecipeBudgetCellIndex & ", p_Coefficient: " & p_Coefficient)
        ElseIf m_ParentConstraint IsNot Nothing Then
            If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("Setting coefficient for constraint (constraint index: " & m_ParentConstraint.AtomicConstraintIndex & ", Atomic Formula: " & m_ParentConstraint.AtomicFormula & "), p_RecipeBudgetCellIndex: " & p_RecipeBudgetCellIndex & ", p_Coefficient: " & p_Coefficient)
        Else
            If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("Setting coefficient for objective function, p_RecipeBudgetCellIndex: " & p_RecipeBudgetCellIndex & ", p_Coefficient: " & p_Coefficient)

        End If

        ' The index must lie in 0 to OQRecipeBudgetCellCount - 1, or the array access throws.
        Me.m_OQ_LinearCoefficients(p_RecipeBudgetCellIndex) = p_Coefficient
    End Sub
    Public Function OQ_GetLinearCoefficient(ByVal p_RecipeBudgetCellIndex As Integer) As Double
        Return m_OQ_LinearCoefficients(p_RecipeBudgetCellIndex)
    End Function

    ''' <summary>
    ''' Stores the slope between two samples that differ only in this cell's value, for example y 10
    ''' and 4 at x 5 and 2, giving (10-4)/(5-2) = 2. If x1 equals x2, the coefficient is set to 0
    ''' instead of dividing.
    ''' </summary>
    Public Sub OQ_CalculateAndSetLinearCoefficient(ByVal p_RecipeBudgetCellIndex As Integer, ByVal y1 As Double, ByVal y2 As Double, ByVal x1 As Double, ByVal x2 As Double)
        Dim l_Coefficient As Double

        If x1 - x2 = 0 Then
            l_Coefficient = 0
        Else
            l_Coefficient = CalculateCoefficient(y1, y2, x1, x2)
        End If

        OQ_SetLinearCoefficient(p_RecipeBudgetCellIndex, l_Coefficient)
    End Sub


    Private Function CalculateCoefficient(ByVal y1 As Double, ByVal y2 As Double, ByVal x1 As Double, ByVal x2 As Double) As Double

        ' If the division raises an error, control jumps to the label and the function returns its
        ' default of 0.
        On Error GoTo Error_Handler

        CalculateCoefficient = (y1 - y2) / (x1 - x2)

Error_Handler:
    End Function

    Friend Property OQ_LinearIntercept() As Double
        Get
            Return m_OQ_LinearIntercept
        End Get
        Set(ByVal Value As Double)

            If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("Setting intercept to " & Value)

            m_OQ_LinearIntercept = Value
        End Set
    End Property

    ''' <summary>
    ''' Evaluates the sum of each coefficient times its cell value, plus the stored intercept. With
    ''' coefficients [2, 3], intercept 1 and values [4, 5], the result is 8 + 15 + 1 = 24.
    ''' </summary>
    Friend Function OQ_CalculateLinearFunction(ByRef p_RecipeBudgetCellValues() As Double) As Double
        Dim l_CellIndex As Integer

        OQ_CalculateLinearFunction = 0.0#

        For l_CellIndex = 0 To m_Context.OptRunInfo.OQRecipeBudgetCellCount - 1
            OQ_CalculateLinearFunction = OQ_CalculateLinearFunction + m_OQ_LinearCoefficients(l_CellIndex) * p_RecipeBudgetCellValues(l_CellIndex)
        Next l_CellIndex

        OQ_CalculateLinearFunction = OQ_CalculateLinearFunction + m_OQ_LinearIntercept
    End Function
    Public Sub OQ_CalculateAndSetIntercept(ByRef p_RecipeBudgetCellValues() As Double, ByVal l_ActualFunctionValue As Double)
        Dim l_CalculatedFunctionValue As Double

        l_CalculatedFunctionValue = OQ_CalculateLinearFunction(p_RecipeBudgetCellValues)

        ' The calculated value already includes the stored intercept, so the result is the
        ' leftover gap between the actual value and the current model.
        Dim l_Intercept As Double = l_ActualFunctionValue - l_CalculatedFunctionValue
        Me.OQ_LinearIntercept = l_Intercept
    End Sub

    Public Sub OQ_StoreFunctionValueForRoundingErrorEstimate(ByVal p_FunctionValue As Double)

        If Not Me.OQ_DecidedToNotTreatAsLinear Then
            If Not Double.IsNaN(p_FunctionValue) Then
                If m_ParentConstraint IsNot Nothing Then
                    If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("OQ_StoreFunctionValueForRoundingErrorEstimate, Requirement " & m_ParentConstraint.AtomicConstraintIndex & ", Atomic Formula: " & m_ParentConstraint.AtomicFormula & ", Function Value: " & p_FunctionValue)
                ElseIf m_ParentEFConstrainedItem IsNot Nothing Then
                    If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("OQ_StoreFunctionValueForRoundingErrorEstimate, EF Constraint: " & p_FunctionValue)
                Else
                    If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("OQ_StoreFunctionValueForRoundingErrorEstimate, objective function: " & p_FunctionValue)
                End If

                ' The absolute value is stored so that negative results give a magnitude for the
                ' median.
                Me.OQValuesCollectedForRoundingErrorEstimate.Add(Math.Abs(p_FunctionValue))
            End If
        End If

    End Sub

    ''' <summary>
    ''' Decides whether a freshly computed cell value still matches the fitted linear model. A
    ''' mismatch or a NaN marks the function nonlinear. During optimization, a parent constraint
    ''' then also has its linear constraints removed from the OptQuest engine.
    ''' </summary>
    Public Sub OQ_TestIfCellValueCorrespondsToLinearFunction(ByVal p_AdjustableCellValues() As Double, ByVal p_CellValue As Double, ByVal p_TestingDuringOptimization As Boolean, Optional ByVal p_Optimization As com.opttek.optquest.COptQuestOptimization = Nothing)

        ' An engine object is required whenever testing happens during optimization, because
        ' removing constraints needs it.
        If p_TestingDuringOptimization AndAlso p_Optimization Is Nothing Then Throw New ArgumentNullException("p_Optimization")

        If Not Me.OQ_DecidedToNotTreatAsLinear Then

            If Double.IsNaN(p_CellValue) Then
                Me.OQ_DecidedToNotTreatAsLinear = True
                If p_TestingDuringOptimization AndAlso m_ParentConstraint IsNot Nothing Then
                    Me.m_ParentConstraint.OQ_RemoveLinearConstraintsFromOptQuest(p_Optimization)
                End If
                Exit Sub
            End If
            Dim l_CalculatedFunctionValue As Double = OQ_CalculateLinearFunction(p_AdjustableCellValues)

            If m_ParentConstraint IsNot Nothing Then
                If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("OQ_TestIfCellValueCorrespondsToLinearFunction, Requirement " & m_ParentConstraint.AtomicConstraintIndex & ", Atomic Formula:" & m_ParentConstraint.AtomicFormula & " l_CalculatedFunctionValue: " & l_CalculatedFunctionValue & ", p_CellValue: " & p_CellValue)
            ElseIf m_ParentEFConstrainedItem IsNot Nothing Then
                If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("OQ_TestIfCellValueCorrespondsToLinearFunction, Efficient Frontier constraint, l_CalculatedFunctionValue: " & l_CalculatedFunctionValue & ", p_CellValue: " & p_CellValue)
            Else
                If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("OQ_TestIfCellValueCorrespondsToLinearFunction, objective function, l_CalculatedFunctionValue: " & l_CalculatedFunctionValue & ", p_CellValue: " & p_CellValue)
            End If

            Dim l_RoundingError As Double
            If Me.RoundingErrorEstimate = 0 Then
                If m_ParentConstraint IsNot Nothing Then
                    If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("!!OQ_TestIfCellValueCorrespondsToLinearFunction, Requirement " & m_ParentConstraint.AtomicConstraintIndex & ", Atomic Formula:" & m_ParentConstraint.AtomicFormula & ", RoundingErrorEstimate = 0!!")
                ElseIf m_ParentEFConstrainedItem IsNot Nothing Then
                    If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("!!OQ_TestIfCellValueCorrespondsToLinearFunction, Efficient Frontier constraint, RoundingErrorEstimate = 0!!")
                Else
                    If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("!!OQ_TestIfCellValueCorrespondsToLinearFunction, objective function, RoundingErrorEstimate = 0!!")
                End If
                l_RoundingError = 0.00001
            Else
                ' The tolerance is a million times the estimated rounding error. For a median of
                ' 1000, the estimate is 2.22E-13 and the tolerance is 2.22E-7.
                l_RoundingError = 1000000.0# * Me.RoundingErrorEstimate
            End If

            ' A gap of exactly the tolerance still counts as linear; only a larger one flips the
            ' flag.
            If Math.Abs(l_CalculatedFunctionValue - p_CellValue) > l_RoundingError Then
                If m_ParentConstraint IsNot Nothing Then
                    If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("OQ_TestIfCellValueCorrespondsToLinearFunction, Requirement " & m_ParentConstraint.AtomicConstraintIndex & ", Atomic Formula:" & m_ParentConstraint.AtomicFormula & " determined to be non-linear.")
                ElseIf m_ParentEFConstrainedItem IsNot Nothing Then
                    If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("OQ_TestIfCellValueCorrespondsToLinearFunction, Efficient Frontier constraint determined to be non-linear.")
                Else
                    If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("OQ_TestIfCellValueCorrespondsToLinearFunction, objective function determined to be non-linear.")
                End If

                Me.OQ_DecidedToNotTreatAsLinear = True

                If p_TestingDuringOptimization AndAlso m_ParentConstraint IsNot Nothing Then
                    Me.m_ParentConstraint.OQ_RemoveLinearConstraintsFromOptQuest(p_Optimization)
                End If

            End If
        End If

    End Sub

    ''' <summary>
    ''' Writes either the nonlinear verdict or the intercept and comma-separated coefficients. It
    ''' always ends by calling IndentSubtract when logging is enabled, whichever branch ran.
    ''' </summary>
    Public Sub OQ_LogLinearFunction()

        Dim l_ReturnString As String = ""

        If m_ParentConstraint IsNot Nothing Then
            If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("OQ_LogLinearFunction for atomic constraint " & m_ParentConstraint.AtomicConstraintIndex & ", AtomicFormula: " & m_ParentConstraint.AtomicFormula, True)
        ElseIf m_ParentEFConstrainedItem IsNot Nothing Then
            If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("OQ_LogLinearFunction for EF constraint.", True)
        Else
            If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("OQ_LogLinearFunction for objective function.", True)
        End If

        If m_OQ_DecidedToNotTreatAsLinear Then
            If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("Determined to be nonlinear")
        Else
            l_ReturnString = "Intercept: " & m_OQ_LinearIntercept & ", Coefficients: "

            Dim l_CellIndex As Integer

            For l_CellIndex = 0 To m_Context.OptRunInfo.OQRecipeBudgetCellCount - 1
                l_ReturnString = l_ReturnString & m_OQ_LinearCoefficients(l_CellIndex)
                If l_CellIndex < m_Context.OptRunInfo.OQRecipeBudgetCellCount - 1 Then
                    l_ReturnString = l_ReturnString & ", "
                End If
            Next l_CellIndex

            If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText(l_ReturnString)
        End If

        If m_Context.DebugLog.Enabled Then m_Context.DebugLog.IndentSubtract()

    End Sub
    ''' <summary>
    ''' Stops at the first nonzero coefficient. With no cells, the loop never runs and the result is
    ''' True.
    ''' </summary>
    Public Function OQ_AllCoefficientsEqualZero() As Boolean

        Dim l_AllCoefficientsEqualZero As Boolean = True
        Dim l_CellIndex As Integer

        For l_CellIndex = 0 To m_Context.OptRunInfo.OQRecipeBudgetCellCount - 1

            If m_OQ_LinearCoefficients(l_CellIndex) <> 0 Then
                l_AllCoefficientsEqualZero = False
                Exit For
            End If

        Next l_CellIndex

        OQ_AllCoefficientsEqualZero = l_AllCoefficientsEqualZero

    End Function
    ''' <summary>
    ''' If the sample list is empty or anything throws, both Median and RoundingErrorEstimate keep
    ''' their earlier values.
    ''' </summary>
    Public Sub OQ_CalculateMedianAndRoundingErrorEstimateFromCollectionOfValues()

        Try
            If OQValuesCollectedForRoundingErrorEstimate.Count = 0 Then Exit Sub

            Dim l_ValuesArray() As Double
            ReDim l_ValuesArray(OQValuesCollectedForRoundingErrorEstimate.Count - 1)
            Dim l_Index As Integer

            For l_Index = 0 To OQValuesCollectedForRoundingErrorEstimate.Count - 1
                l_ValuesArray(l_Index) = OQValuesCollectedForRoundingErrorEstimate(l_Index)
            Next l_Index

            ' The median comes from Excel's worksheet Median function, applied to a copy of the
            ' list as an array.
            Median = m_Context.ExcelApplication.WorksheetFunction.Median(l_ValuesArray)
            ' 2.22E-16 is about the machine epsilon of a double, so the estimate scales the
            ' typical magnitude by the smallest relative step.
            RoundingErrorEstimate = Median * 2.22E-16

            If m_ParentConstraint IsNot Nothing Then
                If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("OQ_CalculateRoundingErrorEstimateFromCollectionOfValues, AtomicConstraintIndex: " & m_ParentConstraint.AtomicConstraintIndex & ", AtomicFormula: " & m_ParentConstraint.AtomicFormula & ", RoundingErrorEstimate: " & RoundingErrorEstimate & ", Median: " & Median)
            Else
                If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("OQ_CalculateRoundingErrorEstimateFromCollectionOfValues, Efficient Frontier constraint, RoundingErrorEstimate: " & RoundingErrorEstimate & ", Median: " & Median)
            End If

        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' Returns the same value as OQ_GetLinearCoefficient, boxed as an Object.
    ''' </summary>
    Friend Function GetLinearCoefficient(ByVal p_CellIndex As Integer) As Object

        Return Me.m_OQ_LinearCoefficients(p_CellIndex)

    End Function
End Class

Public Partial Class OptGroupingManager
    ''' <summary>
    ''' Holds the interface IDs of all groups in the order they were added. An ID's 1-based position
    ''' in this list is the value the engine works with.
    ''' </summary>
    Private m_GroupInterfaceIDs() As Double
    Private m_GroupInterfaceIDCount As Integer
    ''' <summary>
    ''' Per group, indexed by group ID minus 1, this holds the list position of that group's first
    ''' ID, or -1 until one is added.
    ''' </summary>
    Private m_StartingIndices() As Integer
    ''' <summary>
    ''' Per group, this holds how many IDs were added. Together with the starting index, it marks
    ''' the group's range in the list, so each group's IDs must be added one after another.
    ''' </summary>
    Private m_GroupCounts() As Integer
    Private m_ThereAreGroupsWithGroupingSolvingMethod As Boolean

    Public Sub New(ByVal p_Context As EvolverContext, ByVal p_AdjustableCellGroupCount As Integer)
        MyBase.new()
        m_Context = p_Context

        m_ThereAreGroupsWithGroupingSolvingMethod = (m_Context.OptRunInfo.ModelInWorkbook.AdjustableCellGroups.CountGroupsWithGivenSolvingMethod(OptimizerSolvingMethod.Grouping) > 0)
        If m_ThereAreGroupsWithGroupingSolvingMethod Then
            ' The per-group arrays exist only when some group uses the Grouping method;
            ' AddInterfaceID assumes they were allocated.
            ReDim m_StartingIndices(p_AdjustableCellGroupCount - 1)
            ReDim m_GroupCounts(p_AdjustableCellGroupCount - 1)

            For l_GroupIndex As Integer = 0 To p_AdjustableCellGroupCount - 1
                m_StartingIndices(l_GroupIndex) = -1
            Next l_GroupIndex
        End If
    End Sub

    ''' <summary>
    ''' p_GroupID is 1-based. Adding IDs 10 and 20 for group 1 and then 5, 7 and 9 for group 2 gives
    ''' the list [10, 20, 5, 7, 9], starting indices [0, 2] and counts [2, 3].
    ''' </summary>
    Public Sub AddInterfaceID(ByVal p_GroupInterfaceID As Double, ByVal p_GroupID As Integer)
        m_GroupInterfaceIDCount += 1
        ReDim Preserve m_GroupInterfaceIDs(m_GroupInterfaceIDCount - 1)
        m_GroupInterfaceIDs(m_GroupInterfaceIDCount - 1) = p_GroupInterfaceID

        If m_StartingIndices(p_GroupID - 1) < 0 Then
            m_StartingIndices(p_GroupID - 1) = m_GroupInterfaceIDCount - 1
        End If

        m_GroupCounts(p_GroupID - 1) += 1

    End Sub

    Public ReadOnly Property GroupInterfaceIDCount() As Integer
        Get
            Return m_GroupInterfaceIDCount
        End Get
    End Property

    Public ReadOnly Property ThereAreGroupsWithGroupingSolvingMethod() As Boolean
        Get
            Return m_ThereAreGroupsWithGroupingSolvingMethod
        End Get
    End Property

    ''' <summary>
    ''' Replaces each engine value in Grouping groups with the interface ID at that 1-based list
    ''' position. The array is changed in place.
    ''' </summary>
    Public Sub OptQuest_TransformArrayBeforeWritingToAdjustableCells(ByVal p_Array() As Double)

        Dim l_Index As Integer
        Dim l_InGroupIndex As Integer

        For l_Index = 0 To m_Context.OptRunInfo.CurrentOptModel.AdjustableCellGroups.CountEnabled - 1
            If m_Context.OptRunInfo.GroupSolvingMethods(l_Index) = OptimizerSolvingMethod.Grouping Then
                For l_InGroupIndex = m_Context.OptRunInfo.GroupStartingIndices(l_Index) To m_Context.OptRunInfo.GroupStartingIndices(l_Index) + m_Context.OptRunInfo.GroupCellCounts(l_Index) - 1
                    ' The engine value is a position in the whole list, not within the group. In
                    ' the example above, a value of 4 maps to index Int(3 + 0.2) = 3, which is ID
                    ' 7.
                    p_Array(l_InGroupIndex) = m_GroupInterfaceIDs(ConvertDoubleRepresentationOfIntegerToInteger(p_Array(l_InGroupIndex) - 1))
                Next l_InGroupIndex
            End If
        Next l_Index

    End Sub
    'Adds a small offset before truncating, so that a value stored slightly below
    'a whole number still maps to that whole number.
    Private Function ConvertDoubleRepresentationOfIntegerToInteger(ByVal p_Double As Double) As Integer

        ConvertDoubleRepresentationOfIntegerToInteger = Int(p_Double + 0.2)

    End Function

    ''' <summary>
    ''' Does the reverse of the write transform: each interface ID in a Grouping group is replaced
    ''' by its 1-based position in the whole list.
    ''' </summary>
    Public Sub OptQuest_TransformArrayBeforeSuggestingToEngine(ByVal p_Array() As Double)

        Dim l_GroupIndex As Integer
        Dim l_InGroupIndex As Integer
        Dim l_LookingForValue As Double
        Dim l_IDIndex As Integer

        For l_GroupIndex = 0 To m_Context.OptRunInfo.CurrentOptModel.AdjustableCellGroups.CountEnabled - 1
            If m_Context.OptRunInfo.GroupSolvingMethods(l_GroupIndex) = OptimizerSolvingMethod.Grouping Then

                For l_InGroupIndex = 1 To m_Context.OptRunInfo.GroupCellCounts(l_GroupIndex)
                    l_LookingForValue = p_Array(m_Context.OptRunInfo.GroupStartingIndices(l_GroupIndex) + l_InGroupIndex - 1)

                    ' Only the group's own range is searched. A value with no match stays
                    ' unchanged, and if an ID appears twice, the later position wins because the
                    ' loop does not stop.
                    For l_IDIndex = m_StartingIndices(l_GroupIndex) To m_StartingIndices(l_GroupIndex) + m_GroupCounts(l_GroupIndex) - 1
                        If m_GroupInterfaceIDs(l_IDIndex) = l_LookingForValue Then
                            ' In the example above, ID 7 at index 3 becomes 4, so writing it back
                            ' yields 7 again.
                            p_Array(m_Context.OptRunInfo.GroupStartingIndices(l_GroupIndex) + l_InGroupIndex - 1) = 1 + l_IDIndex
                        End If
                    Next l_IDIndex
                Next l_InGroupIndex
            End If
        Next l_GroupIndex

    End Sub

End Class
