' Keeps a list of constraint wrappers in step with the constraint records stored on the model's
' hidden sheet, where each wrapper is tied to a record by its position. The constructor builds one
' wrapper per stored record. Each add method validates its inputs, raises the sheet's record
' count, appends a wrapper at the next index and then writes the constraint's settings through
' that wrapper. Remove deletes the sheet record and renumbers the wrappers after it, so list
' position and sheet position keep matching. The efficient frontier adds reuse the hard
' simple-mode path and then set their extra settings on the wrapper it returns.
Imports System.Collections.Generic
Imports Galvator.DT.Core
Imports Galvator.DT.XLUtil

''' <summary>
''' Typed view over the base class's m_Collection. Both the constructor and
''' AddObjectRepresentingNewConstraint put only OptConstraintInWorkbook objects there, and the
''' enumerator and indexer rely on that.
''' </summary>
Public Class OptConstraintsInWorkbook
    Inherits OptConstraints
    Implements IReadOnlyCollection(Of OptConstraintInWorkbook)
    ''' <summary>
    ''' Same object as the model handed to the base constructor, kept with its workbook type so the
    ''' hidden sheet can be reached.
    ''' </summary>
    Private m_ModelInWorkbook As OptModelInWorkbook

    Public Sub New(p_Model As OptModelInWorkbook)
        MyBase.New(p_Model)
        m_ModelInWorkbook = p_Model
        ' Without a hidden sheet the list starts empty. Otherwise wrapper i refers to stored
        ' record i, so a stored count of 3 yields wrappers for indexes 0, 1 and 2.
        If m_ModelInWorkbook.HiddenSheetExists Then
            For i = 0 To m_ModelInWorkbook.HiddenSheet(True).Constraints_Count - 1
                m_Collection.Add(New OptConstraintInWorkbook(p_Model, i))
            Next
        End If
    End Sub

    ''' <summary>
    ''' Returns the number of optimization constraints
    ''' </summary>
    Private ReadOnly Property Count_InWorkbook As Integer Implements IReadOnlyCollection(Of OptConstraintInWorkbook).Count
        Get
            ' Because the property is private, it is reachable only through the interface. It
            ' reports the size of the in-memory list, which the add and remove methods grow and
            ' shrink together with the sheet's count.
            Return m_Collection.Count
        End Get
    End Property

    ''' <summary>
    ''' Returns an enumerator that iterates through the collection
    ''' </summary>
    Public Overloads Function GetEnumerator() As IEnumerator(Of OptConstraintInWorkbook) Implements IEnumerable(Of OptConstraintInWorkbook).GetEnumerator
        ' Cast converts each stored item as enumeration proceeds, giving the typed sequence the
        ' interface asks for.
        Return m_Collection.Cast(Of OptConstraintInWorkbook).GetEnumerator
    End Function

    ''' <summary>OptConstraint object</summary>
    Default Public Overloads ReadOnly Property ItemInWorkbook(index As Integer) As OptConstraintInWorkbook
        Get
            ' The index goes straight to the underlying collection, so a value outside 0 to
            ' Count-1 fails there. Remove uses this to reach the wrappers it renumbers.
            Return m_Collection(index)
        End Get
    End Property

    ''' <summary>
    ''' Adds the constraint passed to the collection of constraints.  A real copy of 
    ''' the constraint is added.  The new constraint is added after the last one in 
    ''' the list.  No error checking is performed (except on the constraint being 
    ''' valid).  This method should only be used interally.
    ''' </summary>
    ''' <param name="p_Constraint">Constraint to add</param>
    Public Overrides Sub Add(p_Constraint As OptConstraint)
        ' The wrapper takes index Count, the slot just past the last record. The sheet count is
        ' then raised so that slot exists as a stored record before CopyFromDefinition writes the
        ' source constraint's settings into it.
        Dim r_NewConstraint As OptConstraintInWorkbook = AddObjectRepresentingNewConstraint()
        m_ModelInWorkbook.HiddenSheet(True).Constraints_Count += 1
        r_NewConstraint.CopyFromDefinition(p_Constraint)
    End Sub

    ''' <summary>
    ''' Removes the constraint at the specified index.
    ''' Throws an exception if the index passed is invalid.
    ''' </summary>
    Public Overrides Sub Remove(index As Integer)
        ' Valid indexes run from 0 to Count-1. A bad index throws before the sheet or the list is
        ' touched.
        If index < 0 Or index > m_Collection.Count - 1 Then Throw New System.ArgumentOutOfRangeException("Index")
        ' The sheet's delete call takes a position one higher than the list index, so list index 0
        ' removes sheet entry 1.
        m_ModelInWorkbook.HiddenSheet(True).Constraints_Delete(index + 1)
        m_Collection.RemoveAt(index)
        ' Every wrapper after the removed one has moved down a slot and must learn its new index.
        ' Removing index 1 of four wrappers renumbers the former 2 and 3 as 1 and 2.
        For i = index To m_Collection.Count - 1
            Me.ItemInWorkbook(i).UpdateCollectionIndex(i)
        Next
    End Sub

    ''' <summary>
    ''' Public entry for a hard simple-mode constraint of the form left operator statistic operator
    ''' right. The wrapper returned by the internal method is discarded.
    ''' </summary>
    Public Sub AddHardInSimpleMode(EvaluationTime As OptimizerConstraintEvaluationTime,
                                   LeftValueOrCells As Object,
                                   LeftOperator As OptimizerConstraintOperator,
                                   ConstrainedRange As Microsoft.Office.Interop.Excel.Range,
                                   StatisticToConstrain As OptimizerStatistic,
                                   StatisticParameter As Double,
                                   RightOperator As OptimizerConstraintOperator,
                                   RightValueOrCells As Object,
                                   Optional Description As String = "",
                                   Optional PrecisionIsAutomatic As Boolean = True,
                                   Optional Precision As Double = 0)

        AddHardInSimpleMode_Internal(EvaluationTime, LeftValueOrCells, LeftOperator, ConstrainedRange, StatisticToConstrain,
                                     StatisticParameter, RightOperator, RightValueOrCells, Description, PrecisionIsAutomatic, Precision)

    End Sub

    ''' <summary>
    ''' Shared by the public hard simple-mode adds and the efficient frontier adds, which need the
    ''' returned wrapper to set further fields.
    ''' </summary>
    Public Function AddHardInSimpleMode_Internal(EvaluationTime As OptimizerConstraintEvaluationTime,
                                                 LeftValueOrCells As Object,
                                                 LeftOperator As OptimizerConstraintOperator,
                                                 ConstrainedRange As Microsoft.Office.Interop.Excel.Range,
                                                 StatisticToConstrain As OptimizerStatistic,
                                                 StatisticParameter As Double,
                                                 RightOperator As OptimizerConstraintOperator,
                                                 RightValueOrCells As Object,
                                                 Description As String,
                                                 PrecisionIsAutomatic As Boolean,
                                                 Precision As Double) As OptConstraintInWorkbook

        ' All checks run before the sheet count is raised, so rejected input leaves the stored
        ' constraints as they were.
        ValidateVariantLeftOrRight(LeftValueOrCells)
        ValidateVariantLeftOrRight(RightValueOrCells)
        OptUtilsConstraints.ValidateConstraintOperators(LeftOperator, RightOperator)
        VerifyNumbersPassedForMinAndMaxAreOK(LeftValueOrCells, RightValueOrCells, LeftOperator, RightOperator)

        ' Per-iteration evaluation is accepted only when the constrained statistic is Formula. Any
        ' other statistic combined with EachIteration throws.
        If EvaluationTime = OptimizerConstraintEvaluationTime.EachIteration And
            StatisticToConstrain <> OptimizerStatistic.Formula Then Throw New ArgumentException("Invalid evaluation time.")

        ' Raising the count first makes a record exist at the index the new wrapper receives,
        ' which equals the old count.
        m_ModelInWorkbook.HiddenSheet(True).Constraints_Count += 1
        Dim r_NewConstraint As OptConstraintInWorkbook = Me.AddObjectRepresentingNewConstraint()

        ' Each field is written through the wrapper into the new record, left side first, then the
        ' statistic, then the right side.
        With r_NewConstraint
            .ConstraintType = OptimizerConstraintType.Hard
            .EntryMode = OptimizerConstraintEntryMode.Simple
            .EvaluationTime = EvaluationTime
            .SimpleEntry_LeftValueOrRange_Set(LeftValueOrCells)
            .SimpleEntry_LeftOperator = LeftOperator
            .SimpleEntry_ConstrainedRange = ConstrainedRange
            .SimpleEntry_StatisticToConstrain = StatisticToConstrain
            .SimpleEntry_StatisticParameter = StatisticParameter
            .SimpleEntry_RightOperator = RightOperator
            .SimpleEntry_RightValueOrRange_Set(RightValueOrCells)
            .Description = Description
            ' Automatic precision is stored as -1.0, so when PrecisionIsAutomatic is True the
            ' Precision argument is ignored.
            If PrecisionIsAutomatic Then
                .Precision = -1.0
            Else
                .Precision = Precision
            End If
            ' Plain hard constraints are marked as not used for efficient frontier analysis. The
            ' efficient frontier adds switch this to True after this method returns.
            .UseForEfficientFrontier = False
        End With

        Return r_NewConstraint

    End Function

    ''' <summary>
    ''' One-sided form: the left side gets value 0 and operator None, and the single operator and
    ''' value go on the right. As a result, the min and max check tests only the right value.
    ''' </summary>
    Public Sub AddHardInSimpleMode_OneSided(EvaluationTime As OptimizerConstraintEvaluationTime,
                                            ConstrainedRange As Microsoft.Office.Interop.Excel.Range,
                                            StatisticToConstrain As OptimizerStatistic,
                                            StatisticParameter As Double,
                                            p_Operator As OptimizerConstraintOperator,
                                            ConstrainingValueOrCells As Object,
                                            Optional Description As String = "",
                                            Optional PrecisionIsAutomatic As Boolean = True,
                                            Optional Precision As Double = 0)

        AddHardInSimpleMode_Internal(EvaluationTime, 0, OptimizerConstraintOperator.None, ConstrainedRange, StatisticToConstrain, StatisticParameter,
                                     p_Operator, ConstrainingValueOrCells, Description, PrecisionIsAutomatic, Precision)

    End Sub

    ''' <summary>
    ''' Adds a hard constraint whose efficient frontier constraining values are given by a minimum,
    ''' a maximum and a count of values between them.
    ''' </summary>
    Public Sub AddForEfficientFrontier_ConstrainingValuesBetweenMinAndMax(ConstrainedCell As Microsoft.Office.Interop.Excel.Range,
                                                                          StatisticToConstrain As OptimizerStatistic,
                                                                          StatisticParameter As Double,
                                                                          p_Operator As OptimizerConstraintOperator,
                                                                          EF_MinimumConstrainingValue As Double,
                                                                          EF_MaximumConstrainingValue As Double,
                                                                          EF_NumberOfConstrainingValuesBetweenMinAndMax As Integer,
                                                                          Optional Description As String = "",
                                                                          Optional PrecisionIsAutomatic As Boolean = True,
                                                                          Optional Precision As Double = 0)

        VerifyConstrainedRange_EfficientFrontier(ConstrainedCell)
        VerifyOperator_EfficientFrontier(p_Operator)

        ' Both bounds must pass IsOptNumeric before they are compared.
        If Not IsOptNumeric(EF_MinimumConstrainingValue) Then Throw New ArgumentException("EF_MinimumConstrainingValue")
        If Not IsOptNumeric(EF_MaximumConstrainingValue) Then Throw New ArgumentException("EF_MaximumConstrainingValue")
        ' The minimum must be strictly below the maximum, so equal bounds such as 5 and 5 are
        ' rejected.
        If EF_MinimumConstrainingValue >= EF_MaximumConstrainingValue Then Throw New ArgumentException("EF_MinimumConstrainingValue > EF_MaximumConstrainingValue")
        ' Counts above 1000 are refused with a PalException rather than an ArgumentException.
        If EF_NumberOfConstrainingValuesBetweenMinAndMax > 1000 Then Throw New PalException("The number of constraining values cannot exceed " & 1000)

        ' Evaluation time is fixed to Automatic, and the left side is passed as value 0 with
        ' operator value 0. The minimum seeds the right-hand value, so for a minimum of 0.05 the
        ' stored constraint starts as statistic operator 0.05.
        Dim NewConstraint As OptConstraintInWorkbook = AddHardInSimpleMode_Internal(OptimizerConstraintEvaluationTime.Automatic, 0, 0, ConstrainedCell,
                                                                                    StatisticToConstrain, StatisticParameter, p_Operator,
                                                                                    EF_MinimumConstrainingValue, Description, PrecisionIsAutomatic, Precision)

        ' Frontier-only settings are written after the base record exists, and
        ' EF_SettingsHaveBeenDefined is set last.
        With NewConstraint
            .UseForEfficientFrontier = True
            .EF_LocationOfConstrainingValues = OptimizerLocationOfEfficientFrontierConstrainingValues.BetweenMinAndMax
            .EF_MinimumConstrainingValue = EF_MinimumConstrainingValue
            .EF_MaximumConstrainingValue = EF_MaximumConstrainingValue
            .EF_NumberOfConstrainingValuesBetweenMinAndMax = EF_NumberOfConstrainingValuesBetweenMinAndMax
            .EF_SettingsHaveBeenDefined = True
        End With

    End Sub

    ''' <summary>
    ''' Same as the min/max variant, except the constraining values come from an explicit list of
    ''' doubles.
    ''' </summary>
    Public Sub AddForEfficientFrontier_ConstrainingValuesListed(ConstrainedCell As Microsoft.Office.Interop.Excel.Range,
                                                                StatisticToConstrain As OptimizerStatistic,
                                                                StatisticParameter As Double,
                                                                p_Operator As OptimizerConstraintOperator,
                                                                EF_ListOfConstrainingValues As System.Collections.Generic.List(Of Double),
                                                                Optional Description As String = "",
                                                                Optional PrecisionIsAutomatic As Boolean = True,
                                                                Optional Precision As Double = 0)

        VerifyConstrainedRange_EfficientFrontier(ConstrainedCell)
        VerifyOperator_EfficientFrontier(p_Operator)

        If EF_ListOfConstrainingValues Is Nothing Then Throw New ArgumentNullException("EF_ListOfConstrainingValues")
        ' An empty list gets its own message before the general at-least-two rule. Accepted lists
        ' hold 2 to 50 values.
        If EF_ListOfConstrainingValues.Count = 0 Then Throw New PalException("List of constraining values is empty")
        If EF_ListOfConstrainingValues.Count < 2 Then Throw New PalException("There must be at least two constraining values on the list")
        If EF_ListOfConstrainingValues.Count > 50 Then Throw New PalException("The maximum number of constraining values on the list is " & 50)

        ' The first listed value seeds the right-hand value, so a list of 0.1, 0.2 and 0.3 starts
        ' the constraint at 0.1.
        Dim r_NewConstraint As OptConstraintInWorkbook = AddHardInSimpleMode_Internal(OptimizerConstraintEvaluationTime.Automatic, 0, 0, ConstrainedCell,
                                                                                      StatisticToConstrain, StatisticParameter, p_Operator,
                                                                                      EF_ListOfConstrainingValues(0), Description, PrecisionIsAutomatic,
                                                                                      Precision)

        With r_NewConstraint
            .UseForEfficientFrontier = True
            .EF_LocationOfConstrainingValues = OptimizerLocationOfEfficientFrontierConstrainingValues.Listed
            .EF_ConstrainingValuesFromList = EF_ListOfConstrainingValues
            .EF_SettingsHaveBeenDefined = True
        End With

    End Sub

    ''' <summary>
    ''' Same as the other frontier adds, except the constraining values are read from cells of an
    ''' Excel range.
    ''' </summary>
    Public Sub AddForEfficientFrontier_ConstrainingValuesInExcelRange(ConstrainedCell As Microsoft.Office.Interop.Excel.Range,
                                                                      StatisticToConstrain As OptimizerStatistic,
                                                                      StatisticParameter As Double,
                                                                      p_Operator As OptimizerConstraintOperator,
                                                                      EF_ExcelRangeWithConstrainingValues As Microsoft.Office.Interop.Excel.Range,
                                                                      Optional Description As String = "",
                                                                      Optional PrecisionIsAutomatic As Boolean = True,
                                                                      Optional Precision As Double = 0)

        VerifyConstrainedRange_EfficientFrontier(ConstrainedCell)
        VerifyOperator_EfficientFrontier(p_Operator)

        If EF_ExcelRangeWithConstrainingValues Is Nothing Then Throw New PalException("Excel range object is empty.")
        ' CountLarge is converted to Double for the comparison, so ranges larger than an Integer
        ' can count are still compared. Between 2 and 1000 cells are accepted.
        If CDbl(EF_ExcelRangeWithConstrainingValues.Cells.CountLarge) < 2 Then Throw New PalException("The range with constraining values must contain at least two cells.")
        If CDbl(EF_ExcelRangeWithConstrainingValues.Cells.CountLarge) > 1000 Then Throw New PalException("The number of constraining values cannot exceed " & 1000)

        ' The top-left cell of the values range seeds the right-hand value, read through
        ' XLRange.CellToDouble with Double.NaN passed as the fallback.
        Dim r_NewConstraint As OptConstraintInWorkbook = AddHardInSimpleMode_Internal(OptimizerConstraintEvaluationTime.Automatic, 0, 0, ConstrainedCell,
                                                                                      StatisticToConstrain, StatisticParameter, p_Operator,
                                                                                      XLRange.CellToDouble(XLRange.Cell(EF_ExcelRangeWithConstrainingValues, 1, 1), Double.NaN), Description, PrecisionIsAutomatic, Precision)

        With r_NewConstraint
            .UseForEfficientFrontier = True
            .EF_LocationOfConstrainingValues = OptimizerLocationOfEfficientFrontierConstrainingValues.InExcelRange
            .EF_ExcelRangeWithConstrainingValues = EF_ExcelRangeWithConstrainingValues
            .EF_SettingsHaveBeenDefined = True
        End With

    End Sub

    ''' <summary>
    ''' Soft simple-mode constraints go through the same operand checks as the hard ones, plus a
    ''' validity check on the penalty formula.
    ''' </summary>
    Public Sub AddSoftInSimpleMode(LeftValueOrCells As Object,
                                   LeftOperator As OptimizerConstraintOperator,
                                   ConstrainedRange As Microsoft.Office.Interop.Excel.Range,
                                   StatisticToConstrain As OptimizerStatistic,
                                   StatisticParameter As Double,
                                   RightOperator As OptimizerConstraintOperator,
                                   RightValueOrCells As Object,
                                   PenaltyFunctionFormula As String,
                                   Optional PenaltyFunctionFormulaIsLocal As Boolean = False,
                                   Optional Description As String = "")

        ValidateVariantLeftOrRight(LeftValueOrCells)
        ValidateVariantLeftOrRight(RightValueOrCells)
        OptUtilsConstraints.ValidateConstraintOperators(LeftOperator, RightOperator)
        VerifyNumbersPassedForMinAndMaxAreOK(LeftValueOrCells, RightValueOrCells, LeftOperator, RightOperator)
        ' The penalty formula must be valid but is not tested for separability.
        ValidateFormula(PenaltyFunctionFormula, PenaltyFunctionFormulaIsLocal, False)

        ' The count is raised only after every check has passed, for the same reason as in the
        ' hard path.
        m_ModelInWorkbook.HiddenSheet(True).Constraints_Count += 1
        Dim r_NewConstraint As OptConstraintInWorkbook = AddObjectRepresentingNewConstraint()

        With r_NewConstraint
            .ConstraintType = OptimizerConstraintType.Soft
            .EntryMode = OptimizerConstraintEntryMode.Simple
            .SimpleEntry_LeftValueOrRange_Set(LeftValueOrCells)
            .SimpleEntry_LeftOperator = LeftOperator
            .SimpleEntry_ConstrainedRange = ConstrainedRange
            .SimpleEntry_StatisticToConstrain = StatisticToConstrain
            .SimpleEntry_StatisticParameter = StatisticParameter
            .SimpleEntry_RightOperator = RightOperator
            .SimpleEntry_RightValueOrRange_Set(RightValueOrCells)
            .Description = Description
            .PenaltyFunctionFormula(PenaltyFunctionFormulaIsLocal) = PenaltyFunctionFormula
            ' Soft constraints take no precision argument and store the automatic marker -1.0. No
            ' evaluation time is set for them either.
            .Precision = -1.0
            .UseForEfficientFrontier = False
        End With

    End Sub

    Public Sub AddSoftInSimpleMode_OneSided(ConstrainedRange As Microsoft.Office.Interop.Excel.Range,
                                            StatisticToConstrain As OptimizerStatistic,
                                            StatisticParameter As Double,
                                            p_Operator As OptimizerConstraintOperator,
                                            ConstrainingValueOrCells As Object,
                                            PenaltyFunctionFormula As String,
                                            Optional PenaltyFunctionFormulaIsLocal As Boolean = False,
                                            Optional Description As String = "")

        ' The left side is filled with value 0 and operator value 0 before delegating to the
        ' two-sided soft add.
        AddSoftInSimpleMode(0, 0, ConstrainedRange, StatisticToConstrain, StatisticParameter, p_Operator, ConstrainingValueOrCells, PenaltyFunctionFormula,
                            PenaltyFunctionFormulaIsLocal, Description)

    End Sub

    ''' <summary>
    ''' Hard constraint written as a whole formula instead of left, statistic and right parts.
    ''' </summary>
    Public Sub AddHardInFormulaMode(EvaluationTime As OptimizerConstraintEvaluationTime,
                                    ConstraintFormula As String,
                                    Optional ConstraintFormulaIsLocal As Boolean = False,
                                    Optional Description As String = "",
                                    Optional PrecisionIsAutomatic As Boolean = True,
                                    Optional Precision As Double = 0)

        ' Only validity is checked here. Separability is required just for the constraint formula
        ' of a soft constraint.
        ValidateFormula(ConstraintFormula, ConstraintFormulaIsLocal, False)

        ' The count is raised before the wrapper is created so the wrapper's index names an
        ' existing record.
        m_ModelInWorkbook.HiddenSheet(True).Constraints_Count += 1
        Dim r_NewConstraint As OptConstraintInWorkbook = AddObjectRepresentingNewConstraint()

        With r_NewConstraint
            .ConstraintType = OptimizerConstraintType.Hard
            .EntryMode = OptimizerConstraintEntryMode.Formula
            .EvaluationTime = EvaluationTime
            .Formula_FormulaEntryMode(ConstraintFormulaIsLocal) = ConstraintFormula
            .Description = Description
            ' Same precision rule as the simple mode: automatic is stored as -1.0.
            If PrecisionIsAutomatic Then
                .Precision = -1.0
            Else
                .Precision = Precision
            End If
            .UseForEfficientFrontier = False
        End With

    End Sub

    ''' <summary>
    ''' A value given as cells needs only to be a Range. Any other value, such as the number 5, must
    ''' pass IsOptNumeric.
    ''' </summary>
    Private Sub ValidateVariantLeftOrRight(p_ValueOrRange As Object)
        If TypeOf p_ValueOrRange Is Microsoft.Office.Interop.Excel.Range Then
            If p_ValueOrRange Is Nothing Then Throw New ArgumentNullException("p_ValueOrRange null")
        Else
            If Not IsOptNumeric(p_ValueOrRange) Then Throw New ArgumentException("NewValue does not have correct type")
        End If
    End Sub

    Public Sub AddSoftInFormulaMode(ConstraintFormula As String,
                                    PenaltyFunctionFormula As String,
                                    Optional ConstraintFormulaIsLocal As Boolean = False,
                                    Optional PenaltyFunctionFormulaIsLocal As Boolean = False,
                                    Optional Description As String = "")

        ' The constraint formula of a soft constraint must also be separable so a deviation can be
        ' computed from it. The penalty formula only has to be valid.
        ValidateFormula(ConstraintFormula, ConstraintFormulaIsLocal, True)
        ValidateFormula(PenaltyFunctionFormula, PenaltyFunctionFormulaIsLocal, False)

        m_ModelInWorkbook.HiddenSheet(True).Constraints_Count += 1
        Dim r_NewConstraint As OptConstraintInWorkbook = AddObjectRepresentingNewConstraint()

        With r_NewConstraint
            .ConstraintType = OptimizerConstraintType.Soft
            .EntryMode = OptimizerConstraintEntryMode.Formula
            .Formula_FormulaEntryMode(ConstraintFormulaIsLocal) = ConstraintFormula
            .PenaltyFunctionFormula(PenaltyFunctionFormulaIsLocal) = PenaltyFunctionFormula
            .Description = Description
            .Precision = -1.0
            .UseForEfficientFrontier = False
        End With

    End Sub

    ''' <summary>
    ''' The new wrapper's index is the current list count, the slot just past the last wrapper.
    ''' Callers raise the sheet count around this call so that slot exists on the sheet.
    ''' </summary>
    Private Function AddObjectRepresentingNewConstraint() As OptConstraintInWorkbook
        Dim r_ConstraintToInsert As New OptConstraintInWorkbook(m_ModelInWorkbook, m_Collection.Count)
        m_Collection.Add(r_ConstraintToInsert)
        Return r_ConstraintToInsert
    End Function

    Private Sub ValidateFormula(p_Formula As String,
                                p_IsLocal As Boolean,
                                p_CheckIfSeparableToComputeDeviation As Boolean)

        ' Validity is judged by FormulaUtil in the model's context, using the p_IsLocal flag to
        ' read the formula.
        If Not FormulaUtil.FormulaIsValid(m_ModelInWorkbook.Context, p_Formula, p_IsLocal) Then Throw New ArgumentException("Invalid formula.")

        If p_CheckIfSeparableToComputeDeviation Then
            ' Separability is tested against the workbook's active sheet.
            If Not OptUtilsConstraints.CheckIfFormulaSeparable(p_Formula, p_IsLocal, m_ModelInWorkbook.ExcelWorkbook.ActiveSheet) Then
                Throw New ArgumentException("Invalid formula: cannot be used to compute deviation.")
            End If
        End If

    End Sub

    ''' <summary>
    ''' For simple constraints, verifies that the limits (min, max, or both) specified by the
    '''	user are valid.
    ''' For this to be true, both value passed (if both passed are numeric), the left must be less
    ''' than or equal to the right.
    ''' Test only applies if one value is not given as a cell reference.
    ''' </summary>
    Private Sub VerifyNumbersPassedForMinAndMaxAreOK(LeftValueOrRange As Object, RightValueOrRange As Object,
                                                     LeftOperator As OptimizerConstraintOperator, RightOperator As OptimizerConstraintOperator)
        Dim r_ErrorIdentifier As String

        r_ErrorIdentifier = ""

        ' If one side's operator is None, only the other side's number is range-checked. When both
        ' sides are in use and both are non-Range numbers, both are range-checked and then
        ' compared; if either is a Range, no check is made.
        If LeftOperator = OptimizerConstraintOperator.None Then
            Me.VerifyNumberPassedForMinOrMaxIsOK(RightValueOrRange)
        ElseIf RightOperator = OptimizerConstraintOperator.None Then
            Me.VerifyNumberPassedForMinOrMaxIsOK(LeftValueOrRange)
        Else
            If Not TypeOf LeftValueOrRange Is Microsoft.Office.Interop.Excel.Range And
                Not TypeOf RightValueOrRange Is Microsoft.Office.Interop.Excel.Range Then
                If IsOptNumeric(LeftValueOrRange) And IsOptNumeric(RightValueOrRange) Then
                    ' Each limit must lie between DoubleUtil.VB6NegativeInfinity and
                    ' DoubleUtil.VB6PositiveInfinity inclusive. A limit beyond either bound throws
                    ' a message naming the permitted range.
                    If CDbl(LeftValueOrRange) < DoubleUtil.VB6NegativeInfinity Or CDbl(LeftValueOrRange) > DoubleUtil.VB6PositiveInfinity _
                        Or CDbl(RightValueOrRange) < DoubleUtil.VB6NegativeInfinity Or CDbl(RightValueOrRange) > DoubleUtil.VB6PositiveInfinity Then _
                        Throw New ArgumentException("Limit out of range.  Permitted range: " &
                                                    DoubleUtil.VB6NegativeInfinity & " to " & DoubleUtil.VB6PositiveInfinity)
                    ' r_ErrorIdentifier is handed over to receive an identifier, but only the
                    ' Boolean result decides whether an exception is thrown.
                    If Not OptUtilsConstraints.VerifyMinAndMaxAreOK(m_ModelInWorkbook.Context, LeftValueOrRange, RightValueOrRange,
                                                                    LeftOperator, RightOperator,
                                                                    r_ErrorIdentifier) Then
                        Throw New ArgumentException("Invalid numbers passed for left and right constraint values.")
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Frontier analysis needs exactly one constrained cell, so Nothing or a multi-cell range
    ''' throws.
    ''' </summary>
    Private Sub VerifyConstrainedRange_EfficientFrontier(p_ConstrainedRange As Microsoft.Office.Interop.Excel.Range)
        If p_ConstrainedRange Is Nothing Then Throw New PalException("Empty range passed as the constrained range for the Efficient Frontier Analysis")
        If CDbl(p_ConstrainedRange.Cells.CountLarge) > 1 Then Throw New PalException("For Efficient Frontier Analysis, the constrained range must be a single cell")
    End Sub

    ''' <summary>
    ''' Only GreaterOrEqual and LessOrEqual pass. Any other operator, including equality, throws.
    ''' </summary>
    Private Sub VerifyOperator_EfficientFrontier(p_Operator As OptimizerConstraintOperator)
        If p_Operator <> OptimizerConstraintOperator.GreaterOrEqual And
            p_Operator <> OptimizerConstraintOperator.LessOrEqual _
        Then Throw New PalException("Efficient Frontier analysis only supports constraints defined with >= or <= operators.")
    End Sub

    ''' <summary>
    '''	For simple constraints, verifies that the constraining value or both value passed is valid. 
    '''	For this to be true, the number in both cases must fall between the VB6 max and min double values.
    ''' Test applies only when constraining value is a number (doesn't apply to cell references).
    ''' </summary>
    Private Sub VerifyNumberPassedForMinOrMaxIsOK(ConstrainingValueOrRange As Object)
        ' Cell references and non-numeric values pass through untouched. Rejecting values of the
        ' wrong type is left to ValidateVariantLeftOrRight.
        If Not (TypeOf ConstrainingValueOrRange Is Microsoft.Office.Interop.Excel.Range) Then
            If IsOptNumeric(ConstrainingValueOrRange) Then
                If CDbl(ConstrainingValueOrRange) < DoubleUtil.VB6NegativeInfinity _
                    Or CDbl(ConstrainingValueOrRange) > DoubleUtil.VB6PositiveInfinity Then _
                    Throw New ArgumentException("Limit out of range.  Permitted range: " &
                                                DoubleUtil.VB6NegativeInfinity & " to " & DoubleUtil.VB6PositiveInfinity)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Convert constraints entered as 5<=A5<=5 to the form A5<=5.
    ''' (The original description is incorrect.)
    ''' (Specifically, the Eff Front VBA code enters constraints of this form.
    ''' We've converted this into an Eff Front UI which allows constraints in this form.
    ''' In Eff Front, however, this is expected as input.)
    ''' </summary>
    Friend Sub ConvertLeftHandOnlyIntoRightHandOnly()
        ' Any exception ends the loop and is only written to the debug log. Constraints converted
        ' before the failure stay converted, and the caller sees no error.
        Try
            For Each l_Constraint As OptConstraint In Me
                ' Only hard simple-mode constraints whose right side is unused are rewritten. All
                ' other constraints are left as they are.
                If l_Constraint.ConstraintType = OptimizerConstraintType.Hard AndAlso
                    l_Constraint.EntryMode = OptimizerConstraintEntryMode.Simple AndAlso
                    l_Constraint.SimpleEntry_RightOperator = OptimizerConstraintOperator.None Then ' Probably 5<=A5<=5 as just described above.
                    ' The left operator is inverted so the relation keeps its meaning when its
                    ' operand moves from the left of the statistic to the right.
                    l_Constraint.SimpleEntry_RightOperator = OptUtilsConstraints.OperatorInvert(l_Constraint.SimpleEntry_LeftOperator) ' => <=
                    ' A left side with no range holds a number, which is copied across. Otherwise
                    ' the left range is moved to the right side.
                    If l_Constraint.SimpleEntry_LeftRange Is Nothing Then ' E.g., 5
                        l_Constraint.SimpleEntry_RightValueOrRange_Set(l_Constraint.SimpleEntry_LeftValue) ' 5
                    Else ' => should be a range but not sure.
                        l_Constraint.SimpleEntry_RightValueOrRange_Set(l_Constraint.SimpleEntry_LeftRange)
                    End If
                    ' The left side is then cleared to operator None and value 0, the same shape
                    ' the one-sided add methods produce.
                    l_Constraint.SimpleEntry_LeftOperator = OptimizerConstraintOperator.None
                    l_Constraint.SimpleEntry_LeftValueOrRange_Set(0) ' Rather that throw off our down-wind overhanging code.
                End If
            Next
            ' The success message is written only when debug logging is enabled.
            If m_ModelInWorkbook.Context.DebugLog.Enabled Then m_ModelInWorkbook.Context.DebugLog.WriteText("ConvertLeftHandOnlyIntoRightHandOnly: no error", False)

        Catch l_Exception As Exception
            If m_ModelInWorkbook.Context.DebugLog.Enabled Then m_ModelInWorkbook.Context.DebugLog.WriteText("ConvertLeftHandOnlyIntoRightHandOnly, error: " & l_Exception.Message, False)
        End Try

    End Sub

End Class
