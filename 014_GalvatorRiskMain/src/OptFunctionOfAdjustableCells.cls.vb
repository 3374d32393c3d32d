' Models one constraint's function of the OptQuest recipe/budget cells as a linear function (an
' intercept plus one coefficient per cell) and tracks whether the function has been ruled
' nonlinear. Coefficients are built from pairs of samples by OQ_CalculateAndSetLinearCoefficient,
' and the intercept is then fitted from one actual value by OQ_CalculateAndSetIntercept. Absolute
' function values gathered by OQ_StoreFunctionValueForRoundingErrorEstimate are reduced to a
' median-based rounding error estimate. That estimate sets the tolerance
' OQ_TestIfCellValueCorrespondsToLinearFunction uses to compare later cell values with the linear
' prediction. Once the nonlinear flag turns True, testing stops, and during an optimization the
' parent atomic constraint's linear constraints are removed from OptQuest.
Option Strict On
Imports System.Collections.Generic
Imports com.opttek.optquest

Partial Public Class OptFunctionOfAdjustableCells
    Private m_Context As RiskContext

    ''' <summary>Collects values from OQ test to estimate roudning error</summary>
    Public OQValuesCollectedForRoundingErrorEstimate As New List(Of Double)
    ''' <summary>Estimate of the rounding error: the median of the collected absolute function values times 2.22E-16.
    ''' This is then used as a scale for the tolerance to detect rounding error.
    ''' </summary>
    Public RoundingErrorEstimate As Double
    'for log file
    Public Median As Double
    ''' <summary>
    ''' Index i holds the slope for recipe/budget cell i. The array stays Nothing when the cell
    ''' count is 0, and every loop over it then runs zero times.
    ''' </summary>
    Private m_OQ_LinearCoefficients() As Double ' dimensioned from 0 to OQRecipeBudgetCellCount - 1
    Private m_OQ_LinearIntercept As Double
    ''' <summary>
    ''' The counter and some logging branches treat the owner as an Efficient Frontier item when
    ''' m_ParentEFConstrainedItem is set and use m_ParentConstraint otherwise. Other methods branch
    ''' on m_ParentConstraint being Nothing, so one of the two is expected to be set.
    ''' </summary>
    Private m_ParentConstraint As OptAtomicConstraint
    Private m_ParentEFConstrainedItem As OptEFConstrainedItem
    Private m_OQ_DecidedToNotTreatAsLinear As Boolean


    Public Sub New(p_Context As RiskContext, p_OQ_DecidedToNotTreatAsLinear As Boolean,
                   p_ParentConstraint As OptAtomicConstraint, p_ParentEFConstrainedItem As OptEFConstrainedItem)
        m_Context = p_Context
        ' Assigned to the field directly, so an initial True does not decrement
        ' AtomicConstraints_NumPotentialLinear the way the property setter does.
        m_OQ_DecidedToNotTreatAsLinear = p_OQ_DecidedToNotTreatAsLinear
        m_ParentConstraint = p_ParentConstraint
        m_ParentEFConstrainedItem = p_ParentEFConstrainedItem
        If m_Context.OptRunInfo.OQRecipeBudgetCellCount > 0 Then
            ReDim m_OQ_LinearCoefficients(0 To m_Context.OptRunInfo.OQRecipeBudgetCellCount - 1)
        End If
    End Sub

    ''' <summary>Clean up VB6 COM object references.</summary>
    Friend Sub Dispose_VB6()
        ' After this, methods that read or add to the list, such as
        ' OQ_StoreFunctionValueForRoundingErrorEstimate, can no longer be called on this instance.
        OQValuesCollectedForRoundingErrorEstimate = Nothing
    End Sub

    Public Property OQ_DecidedToNotTreatAsLinear As Boolean
        Get
            Return m_OQ_DecidedToNotTreatAsLinear
        End Get
        Set(value As Boolean)
            If Me.m_ParentEFConstrainedItem IsNot Nothing Then
                If value And Not m_OQ_DecidedToNotTreatAsLinear Then
                    If Me.m_Context.DebugLog.Enabled Then Me.m_Context.DebugLog.WriteText("OQ_DecidedToNotTreatAsLinear getting set to True for the Efficient Frontier constraint")
                End If
            Else
                ' Only a False-to-True change for an atomic constraint lowers the run-wide count
                ' of potentially linear constraints. Repeated True assignments decrement it once,
                ' and setting False again does not restore it.
                If value And Not m_OQ_DecidedToNotTreatAsLinear Then
                    If Me.m_Context.DebugLog.Enabled Then Me.m_Context.DebugLog.WriteText("OQ_DecidedToNotTreatAsLinear getting set to True for constraint " _
                                                                                          & CStr(m_ParentConstraint.AtomicConstraintIndex) _
                                                                                          & ", Atomic Formula: " & m_ParentConstraint.AtomicFormula)
                    m_Context.OptRunInfo.AtomicConstraints_NumPotentialLinear -= 1
                End If
            End If
            m_OQ_DecidedToNotTreatAsLinear = value
        End Set
    End Property

    Public Sub OQ_SetToNonlinearIfErrorValue(p_CellValue As Double)
        ' NaN marks an error cell value; setting the flag through the property keeps the
        ' potential-linear count in step.
        If Not OQ_DecidedToNotTreatAsLinear AndAlso Double.IsNaN(p_CellValue) Then
            If Me.m_ParentEFConstrainedItem IsNot Nothing Then
                If Me.m_Context.DebugLog.Enabled Then Me.m_Context.DebugLog.WriteText("OQ_DecidedToNotTreatAsLinear, error value passed for Efficient Frontier constraint.")
            Else
                If Me.m_Context.DebugLog.Enabled Then Me.m_Context.DebugLog.WriteText("OQ_SetToNonlinearIfErrorValue, error value passed for constraint " _
                                                                                  & CStr(m_ParentConstraint.AtomicConstraintIndex) _
                                                                                  & ", Atomic Formula: " & m_ParentConstraint.AtomicFormula)
            End If
            OQ_DecidedToNotTreatAsLinear = True
        End If
    End Sub

    Friend Sub OQ_SetLinearCoefficient(p_RecipeBudgetCellIndex As Integer, p_Coefficient As Double)

        If m_ParentEFConstrainedItem IsNot Nothing Then
            If m_Context.DebugLog.Enabled Then Me.m_Context.DebugLog.WriteText("Setting coefficient for Efficient Frontier constraint, p_RecipeBudgetCellIndex: " & CStr(p_RecipeBudgetCellIndex) _
                                                        & ", p_Coefficient: " & CStr(p_Coefficient))
        Else
            If m_Context.DebugLog.Enabled Then Me.m_Context.DebugLog.WriteText("Setting coefficient for constraint (constraint index: " & CStr(m_ParentConstraint.AtomicConstraintIndex) &
                                                        ", Atomic Formula: " & m_ParentConstraint.AtomicFormula & "), p_RecipeBudgetCellIndex: " & CStr(p_RecipeBudgetCellIndex) _
                                                        & ", p_Coefficient: " & CStr(p_Coefficient))
        End If
        ' The index is 0-based and must be below OQRecipeBudgetCellCount, since the array is sized
        ' to exactly that count.
        m_OQ_LinearCoefficients(p_RecipeBudgetCellIndex) = p_Coefficient
    End Sub

    Public Function OQ_GetLinearCoefficient(p_RecipeBudgetCellIndex As Integer) As Double
        Return m_OQ_LinearCoefficients(p_RecipeBudgetCellIndex)
    End Function

    ''' <summary>
    ''' Stores the slope between the two points (x1, y1) and (x2, y2) as the coefficient of the
    ''' given cell.
    ''' </summary>
    Public Sub OQ_CalculateAndSetLinearCoefficient(p_RecipeBudgetCellIndex As Integer, y1 As Double, y2 As Double, x1 As Double, x2 As Double)

        Dim l_Coefficient As Double

        ' Equal x values would divide by zero, so the slope is taken as 0 instead. For example, y1
        ' = 10, y2 = 4, x1 = 5, x2 = 2 gives (10 - 4) / (5 - 2) = 2.
        If x1 - x2 = 0.0 Then
            l_Coefficient = 0.0
        Else
            l_Coefficient = CalculateCoefficient(y1, y2, x1, x2)
        End If

        OQ_SetLinearCoefficient(p_RecipeBudgetCellIndex, l_Coefficient)

    End Sub

    Private Function CalculateCoefficient(y1 As Double, y2 As Double, x1 As Double, x2 As Double) As Double

        ' If the division raises an error, control jumps to Err_Section and the function returns
        ' its default value, 0.
        On Error GoTo Err_Section

        CalculateCoefficient = (y1 - y2) / (x1 - x2)

Err_Section:
    End Function

    Friend Property OQ_LinearIntercept As Double
        Get
            Return m_OQ_LinearIntercept
        End Get
        Set(value As Double)
            If Me.m_Context.DebugLog.Enabled Then Me.m_Context.DebugLog.WriteText("Setting intercept to " & CStr(value))
            m_OQ_LinearIntercept = value
        End Set
    End Property

    ''' <summary>
    ''' Starts from 0 and adds coefficient times cell value for each cell, then the intercept.
    ''' Coefficients 2 and 3, cells 4 and 5 and intercept 1 give 8 + 15 + 1 = 24. The array must
    ''' hold at least OQRecipeBudgetCellCount values.
    ''' </summary>
    Friend Function OQ_CalculateLinearFunction(ByRef p_RecipeBudgetCellValues() As Double) As Double

        Dim l_RecipeBudgetCellIndex As Integer


        For l_RecipeBudgetCellIndex = 0 To m_Context.OptRunInfo.OQRecipeBudgetCellCount - 1
            OQ_CalculateLinearFunction = OQ_CalculateLinearFunction + m_OQ_LinearCoefficients(l_RecipeBudgetCellIndex) * p_RecipeBudgetCellValues(l_RecipeBudgetCellIndex)
        Next l_RecipeBudgetCellIndex
        OQ_CalculateLinearFunction = OQ_CalculateLinearFunction + m_OQ_LinearIntercept

    End Function


    Public Sub OQ_CalculateAndSetIntercept(ByRef p_RecipeBudgetCellValues() As Double, l_ActualFunctionValue As Double)

        ' l_LinFuncCalculated already includes the current intercept, so the new intercept is the
        ' residual on top of it. Starting from intercept 0, with coefficients 2 and 3, cells 4 and
        ' 5 and an actual value of 30, the result is 30 - 23 = 7.
        Dim l_LinFuncCalculated As Double = OQ_CalculateLinearFunction(p_RecipeBudgetCellValues)
        Dim l_NewIntercept As Double = l_ActualFunctionValue - l_LinFuncCalculated
        OQ_LinearIntercept = l_NewIntercept

    End Sub


    Public Sub OQ_StoreFunctionValueForRoundingErrorEstimate(p_FunctionValue As Double)

        ' Values from a function already ruled nonlinear and NaN values are skipped. Absolute
        ' values are stored so the median reflects magnitude regardless of sign.
        If (Not OQ_DecidedToNotTreatAsLinear) AndAlso (Not Double.IsNaN(p_FunctionValue)) Then
            If m_ParentConstraint IsNot Nothing Then
                If Me.m_Context.DebugLog.Enabled Then Me.m_Context.DebugLog.WriteText("OQ_StoreFunctionValueForRoundingErrorEstimate, Requirement " _
                                                                                  & CStr(m_ParentConstraint.AtomicConstraintIndex) _
                                  & ", Atomic Formula: " & m_ParentConstraint.AtomicFormula & ", Function Value: " _
                                  & CStr(p_FunctionValue))
            Else
                If Me.m_Context.DebugLog.Enabled Then Me.m_Context.DebugLog.WriteText("OQ_StoreFunctionValueForRoundingErrorEstimate, EF Constraint: " & CStr(p_FunctionValue))
            End If
            OQValuesCollectedForRoundingErrorEstimate.Add(Math.Abs(p_FunctionValue))
        End If
    End Sub

    ''' <summary>Called after collecting values for rounding error estimate; tests if new value corresponds to linear function; if not, sets to nonlinear.
    '''  p_Optimization is required if, and only if, p_TestingDuringOptimization is true</summary>
    ''' <param name="p_AdjustableCellValues"></param>
    ''' <param name="p_CellValue"></param>
    ''' <param name="p_TestingDuringOptimization"></param>
    ''' <param name="p_Optimization"></param>
    Public Sub OQ_TestIfCellValueCorrespondsToLinearFunction(p_AdjustableCellValues() As Double, p_CellValue As Double,
                                                             p_TestingDuringOptimization As Boolean,
                                                             Optional p_Optimization As COptQuestOptimization = Nothing)

        ' Removing linear constraints needs the optimization object, so its absence is rejected
        ' before any state changes.
        If p_TestingDuringOptimization AndAlso (p_Optimization Is Nothing) Then Throw New ArgumentNullException("p_Optimization")

        ' Once a function is ruled nonlinear, no further test is made.
        If OQ_DecidedToNotTreatAsLinear Then Exit Sub

        If Double.IsNaN(p_CellValue) Then
            OQ_DecidedToNotTreatAsLinear = True
            ' Only atomic constraints have linear constraints to remove from OptQuest; an
            ' Efficient Frontier item is just flagged.
            If p_TestingDuringOptimization AndAlso (m_ParentConstraint IsNot Nothing) Then
                m_ParentConstraint.OQ_RemoveLinearConstraintsFromOptQuest(p_Optimization)
            End If
            Exit Sub
        End If

        Dim l_CalculatedFunctionValue As Double = OQ_CalculateLinearFunction(p_AdjustableCellValues)
        If m_ParentConstraint IsNot Nothing Then
            If Me.m_Context.DebugLog.Enabled Then Me.m_Context.DebugLog.WriteText("OQ_TestIfCellValueCorrespondsToLinearFunction, Requirement " & CStr(m_ParentConstraint.AtomicConstraintIndex) &
                                    ", Atomic Formula:" & m_ParentConstraint.AtomicFormula & " l_CalculatedFunctionValue: " & CStr(l_CalculatedFunctionValue) _
                                    & ", p_CellValue: " & CStr(p_CellValue))
        Else
            If Me.m_Context.DebugLog.Enabled Then Me.m_Context.DebugLog.WriteText("OQ_TestIfCellValueCorrespondsToLinearFunction, Efficient Frontier constraint, l_CalculatedFunctionValue: " & CStr(l_CalculatedFunctionValue) _
                                    & ", p_CellValue: " & CStr(p_CellValue))
        End If
        Dim l_ToleranceToDetectRoundingError As Double
        ' The estimate is 0 when nothing was collected, the median was 0 or the estimate was never
        ' computed; a fixed tolerance of 1E-5 is then used.
        If RoundingErrorEstimate = 0.0 Then
            If m_ParentConstraint IsNot Nothing Then
                If Me.m_Context.DebugLog.Enabled Then Me.m_Context.DebugLog.WriteText("!!OQ_TestIfCellValueCorrespondsToLinearFunction, Requirement " & CStr(m_ParentConstraint.AtomicConstraintIndex) &
                                        ", Atomic Formula:" & m_ParentConstraint.AtomicFormula & ", RoundingErrorEstimate = 0!!")
            Else
                If Me.m_Context.DebugLog.Enabled Then Me.m_Context.DebugLog.WriteText("!!OQ_TestIfCellValueCorrespondsToLinearFunction, Efficient Frontier constraint, RoundingErrorEstimate = 0!!")
            End If
            l_ToleranceToDetectRoundingError = 0.00001
        Else
            ' The tolerance is one million times the estimate. A median of 100 gives an estimate
            ' of 100 * 2.22E-16 = 2.22E-14 and a tolerance of 2.22E-8.
            l_ToleranceToDetectRoundingError = 1000000.0 * RoundingErrorEstimate
        End If

        ' A gap larger than the tolerance is not treated as rounding error, so the function is
        ' declared nonlinear.
        If Math.Abs(l_CalculatedFunctionValue - p_CellValue) > l_ToleranceToDetectRoundingError Then
            If m_ParentConstraint IsNot Nothing Then
                If Me.m_Context.DebugLog.Enabled Then Me.m_Context.DebugLog.WriteText("OQ_TestIfCellValueCorrespondsToLinearFunction, Requirement " & CStr(m_ParentConstraint.AtomicConstraintIndex) &
                                        ", Atomic Formula:" & m_ParentConstraint.AtomicFormula & " determined to be non-linear.")
            Else
                If Me.m_Context.DebugLog.Enabled Then Me.m_Context.DebugLog.WriteText("OQ_TestIfCellValueCorrespondsToLinearFunction, Efficient Frontier constraint determined to be non-linear.")
            End If
            OQ_DecidedToNotTreatAsLinear = True
            If p_TestingDuringOptimization AndAlso (m_ParentConstraint IsNot Nothing) Then
                m_ParentConstraint.OQ_RemoveLinearConstraintsFromOptQuest(p_Optimization)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Writes either the nonlinear verdict or the intercept and every coefficient to the debug log.
    ''' </summary>
    Public Sub OQ_LogLinearFunction()
        Dim l_Linear As String = ""
        Dim l_RecipeBudgetIndex As Integer
        If m_ParentConstraint IsNot Nothing Then
            If Me.m_Context.DebugLog.Enabled Then Me.m_Context.DebugLog.WriteText("OQ_LogLinearFunction for atomic constraint " & CStr(m_ParentConstraint.AtomicConstraintIndex) & ", AtomicFormula: " & m_ParentConstraint.AtomicFormula, True)
        Else
            If Me.m_Context.DebugLog.Enabled Then Me.m_Context.DebugLog.WriteText("OQ_LogLinearFunction for EF constraint.", True)
        End If
        If m_OQ_DecidedToNotTreatAsLinear Then
            If Me.m_Context.DebugLog.Enabled Then Me.m_Context.DebugLog.WriteText("Determined to be nonlinear")
        Else
            l_Linear = "Intercept: " & CStr(m_OQ_LinearIntercept) & ", Coefficients: "
            For l_RecipeBudgetIndex = 0 To m_Context.OptRunInfo.OQRecipeBudgetCellCount - 1
                l_Linear = l_Linear & CStr(m_OQ_LinearCoefficients(l_RecipeBudgetIndex))
                ' A separator follows every coefficient except the last.
                If l_RecipeBudgetIndex < m_Context.OptRunInfo.OQRecipeBudgetCellCount - 1 Then l_Linear = l_Linear & ", "
            Next l_RecipeBudgetIndex
            If Me.m_Context.DebugLog.Enabled Then Me.m_Context.DebugLog.WriteText(l_Linear)
        End If
        ' Runs after either branch, lowering the log indentation once per call.
        If Me.m_Context.DebugLog.Enabled Then Me.m_Context.DebugLog.IndentSubtract()

    End Sub

    ''' <summary>
    ''' Returns True when the cell count is 0, since the loop never runs. Otherwise it stops at the
    ''' first non-zero coefficient.
    ''' </summary>
    Public Function OQ_AllCoefficientsEqualZero() As Boolean

        Dim l_RecipeBudgetCellIndex As Integer
        OQ_AllCoefficientsEqualZero = True
        For l_RecipeBudgetCellIndex = 0 To m_Context.OptRunInfo.OQRecipeBudgetCellCount - 1
            If m_OQ_LinearCoefficients(l_RecipeBudgetCellIndex) <> 0.0 Then
                OQ_AllCoefficientsEqualZero = False
                Exit For
            End If
        Next l_RecipeBudgetCellIndex

    End Function

    Public Sub OQ_CalculateMedianAndRoundingErrorEstimateFromCollectionOfValues()

        'make a list of values to find the median of
        Dim l_Index As Integer

        ' Any exception, including one from the Excel call, is discarded, leaving whichever of
        ' Median and RoundingErrorEstimate were already assigned.
        Try
            ' With nothing collected, Median and RoundingErrorEstimate keep their previous values.
            If OQValuesCollectedForRoundingErrorEstimate.Count = 0 Then
                Exit Sub
            End If

            ' The list is copied into a plain Double array, which is then passed to Excel's
            ' WorksheetFunction.Median.
            Dim l_ArrayOfValues(0 To OQValuesCollectedForRoundingErrorEstimate.Count - 1) As Double
            For l_Index = 0 To OQValuesCollectedForRoundingErrorEstimate.Count - 1
                l_ArrayOfValues(l_Index) = OQValuesCollectedForRoundingErrorEstimate.Item(l_Index)
            Next l_Index

            'calculate the median of the values
            Median = m_Context.ExcelApplication.WorksheetFunction.Median(l_ArrayOfValues)

            'estimate the rounding error
            RoundingErrorEstimate = Median * 0.000000000000000222

            'report results in debug log
            If m_ParentConstraint IsNot Nothing Then
                If Me.m_Context.DebugLog.Enabled Then Me.m_Context.DebugLog.WriteText("OQ_CalculateRoundingErrorEstimateFromCollectionOfValues, AtomicConstraintIndex: " & CStr(m_ParentConstraint.AtomicConstraintIndex) & ", AtomicFormula: " & m_ParentConstraint.AtomicFormula & ", RoundingErrorEstimate: " & CStr(RoundingErrorEstimate) &
                                ", Median: " & CStr(Median))
            Else
                If Me.m_Context.DebugLog.Enabled Then Me.m_Context.DebugLog.WriteText("OQ_CalculateRoundingErrorEstimateFromCollectionOfValues, Efficient Frontier constraint, RoundingErrorEstimate: " & CStr(RoundingErrorEstimate) &
                                ", Median: " & CStr(Median))
            End If

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Does the same lookup as OQ_GetLinearCoefficient but returns the Double boxed as Object.
    ''' </summary>
    Friend Function GetLinearCoefficient(p_CellIndex As Integer) As Object
        Return m_OQ_LinearCoefficients(p_CellIndex)
    End Function


End Class
