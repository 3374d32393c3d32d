' Keeps an in-memory list of constraint wrapper objects in step with the constraint records of a
' workbook model, and each wrapper holds its zero-based position. Each add path validates its
' arguments and raises the stored constraint count through the model. It then appends a wrapper
' whose index is the current list size and writes type, entry mode, operands, description,
' precision and efficient-frontier fields through that wrapper. Removal deletes the stored record,
' drops the wrapper and renumbers the wrappers after it, so positions and indices stay equal. The
' efficient-frontier adders reuse the one-sided hard path and then write frontier settings over
' the returned constraint.
Imports Galvator.DT.Core
Imports Galvator.DT.XLUtil

''' <summary>Read-write, Workbook-based implementation of OptConstraints</summary>
Public Class OptConstraintsInWorkbook
    Inherits OptConstraints
    Implements IReadOnlyCollection(Of OptConstraintInWorkbook)

    ''' <summary>
    ''' Builds one wrapper per stored constraint, indexed 0 to Constraints_Count - 1. When the model
    ''' reports no hidden sheet, the list starts empty and no stored count is read.
    ''' </summary>
    Public Sub New(ByVal p_Model As OptModelInWorkbook)
        MyBase.New(p_Model)

        ' Kept as the workbook-typed model so the add, remove and validation paths can reach
        ' Constraints_Count, Constraints_Delete, Context and ExcelWorkbook without casting the
        ' base model.
        m_ModelInWorkbook = p_Model

        If m_ModelInWorkbook.HiddenSheetExists Then
            ' The stored count is read from m_ModelInWorkbook(True), and each wrapper receives its
            ' zero-based position, so wrapper index and list position match from the start.
            For i As Integer = 0 To m_ModelInWorkbook(True).Constraints_Count - 1
                m_Collection.Add(New OptConstraintInWorkbook(p_Model, i))
            Next i
        End If
    End Sub

#Region "IEnumerable"
    ''' <summary>
    ''' Shadows the base enumerator so For Each over this collection yields items typed as
    ''' OptConstraintInWorkbook.
    ''' </summary>
    Public Shadows Function GetEnumerator() As System.Collections.Generic.IEnumerator(Of OptConstraintInWorkbook) Implements System.Collections.Generic.IEnumerable(Of OptConstraintInWorkbook).GetEnumerator
        Return m_Collection.Cast(Of OptConstraintInWorkbook)().GetEnumerator ' this works only if all items in the collection are of type OptConstraintInWorkbook.
    End Function

    ''' <summary>
    ''' Private explicit implementation. The count is the number of wrappers in memory, which the
    ''' add and remove paths raise and lower together with the stored constraint count.
    ''' </summary>
    Private ReadOnly Property IEnumerable_Count() As Integer Implements System.Collections.Generic.IReadOnlyCollection(Of OptConstraintInWorkbook).Count
        Get
            Return m_Collection.Count
        End Get
    End Property

    ''' <summary>
    ''' Default indexer over zero-based positions. The CType fails with InvalidCastException if the
    ''' item at that position is not a workbook constraint.
    ''' </summary>
    Default Public ReadOnly Property ItemInWorkbook(ByVal index As Integer) As OptConstraintInWorkbook
        Get
            Return CType(m_Collection(index), OptConstraintInWorkbook)
        End Get
    End Property
#End Region

#Region "Public interface - generic"
    ''' <summary>
    ''' Copies a definition from any OptConstraint into a new workbook-backed record. It appends a
    ''' wrapper, raises the stored count and then copies the definition's values into the wrapper.
    ''' </summary>
    Public Overloads Overrides Sub Add(ByVal p_Constraint As OptConstraint)
        Dim NewItem As OptConstraintInWorkbook = AddObjectRepresentingNewConstraint()
        m_ModelInWorkbook(True).Constraints_Count += 1 ' Will update data in hidden sheet
        ' The wrapper is already in the list when the definition is copied, so the copy writes
        ' into the new last entry.
        NewItem.CopyFromDefinition(p_Constraint)
    End Sub

    ''' <summary>
    ''' Accepts positions 0 to Count - 1 and throws ArgumentOutOfRangeException otherwise, including
    ''' for any index on an empty collection. The stored record is deleted with index + 1 while the
    ''' memory list uses the zero-based index, so removing position 2 passes 3 to
    ''' Constraints_Delete.
    ''' </summary>
    Public Overrides Sub Remove(ByVal index As Integer)
        If index < 0 Or index > m_Collection.Count - 1 Then
            Throw New ArgumentOutOfRangeException("Index")
        End If

        ' Delete item from hidden sheet
        m_ModelInWorkbook(True).Constraints_Delete(index + 1)

        ' Take item out of memory collection
        m_Collection.RemoveAt(index)

        ' Re-compute collection indices for all items that follow the one that has been deleted
        For i As Integer = index To m_Collection.Count - 1
            ' Wrappers after the removed one shift down by one position. Without renumbering, a
            ' shifted wrapper would keep its old index and no longer match its list position.
            ' Example: removing position 1 from four items renumbers the wrappers formerly at 2
            ' and 3 to 1 and 2.
            Me.ItemInWorkbook(i).UpdateCollectionIndex(i)
        Next i
    End Sub
#End Region

#Region "Public interface - Constraint entry mode: Simple"

    ''' <summary>
    ''' Public entry for a two-sided or one-sided hard constraint such as 0 &lt;= A1:A5 &lt;= 10,
    ''' and it discards the constraint returned by the internal adder. Precision defaults to
    ''' automatic, which the internal adder stores as -1.
    ''' </summary>
    Public Sub AddHardInSimpleMode(ByVal LeftValueOrCells As Object, _
                       ByVal LeftOperator As OptimizerConstraintOperator, _
                       ByVal ConstrainedRange As Microsoft.Office.Interop.Excel.Range, _
                       ByVal RightOperator As OptimizerConstraintOperator, _
                       ByVal RightValueOrCells As Object, _
                       Optional ByVal Description As String = "", _
                       Optional ByVal PrecisionIsAutomatic As Boolean = True, _
                       Optional ByVal Precision As Double = 0)

        AddHardInSimpleMode_Internal(LeftValueOrCells, LeftOperator, ConstrainedRange, RightOperator, RightValueOrCells, Description, PrecisionIsAutomatic, Precision)

    End Sub
    ''' <returns>The newly created constraint.</returns>
    Public Function AddHardInSimpleMode_Internal(ByVal LeftValueOrCells As Object, _
                       ByVal LeftOperator As OptimizerConstraintOperator, _
                       ByVal ConstrainedRange As Microsoft.Office.Interop.Excel.Range, _
                       ByVal RightOperator As OptimizerConstraintOperator, _
                       ByVal RightValueOrCells As Object, _
                       ByVal Description As String, _
                       ByVal PrecisionIsAutomatic As Boolean, _
                       ByVal Precision As Double) _
                As OptConstraintInWorkbook

        ' Each side must be an Excel Range or a value accepted by IsOptNumeric. Any other value
        ' throws ArgumentException before anything is stored.
        ValidateVariantLeftOrRight(LeftValueOrCells)
        ValidateVariantLeftOrRight(RightValueOrCells)

        ' The operator combination is checked before the number checks below, which treat None as
        ' marking an absent side.
        OptUtilsConstraints.ValidateConstraintOperators(LeftOperator, RightOperator)

        ' All validation runs before the stored count changes, so a rejected argument leaves both
        ' the workbook count and the list unchanged.
        VerifyNumbersPassedForMinAndMaxAreOK(LeftValueOrCells, RightValueOrCells, LeftOperator, RightOperator)

        ' Update number of constraints on hidden sheet (must happen before calling AddObjectRepresentingNewConstraint())
        m_ModelInWorkbook(True).Constraints_Count += 1

        ' The new wrapper's index equals the list size before appending, which after the count
        ' increase is the last stored slot. For example, with 3 constraints the count becomes 4
        ' and the wrapper gets index 3.
        Dim newItem As OptConstraintInWorkbook = AddObjectRepresentingNewConstraint()

        With newItem
            .ConstraintType = OptimizerConstraintType.Hard
            .EntryMode = OptimizerConstraintEntryMode.Simple

            .SimpleEntry_LeftValueOrRange_Set(LeftValueOrCells)

            .SimpleEntry_LeftOperator = LeftOperator

            .SimpleEntry_ConstrainedRange = ConstrainedRange

            .SimpleEntry_RightOperator = RightOperator
            .SimpleEntry_RightValueOrRange_Set(RightValueOrCells)

            .Description = Description

            ' -1 marks automatic precision. Otherwise the caller's Precision is stored as given,
            ' including the default 0 when PrecisionIsAutomatic is False and no value is passed.
            If PrecisionIsAutomatic Then
                .Precision = -1
            Else
                .Precision = Precision
            End If

            ' Plain hard constraints start excluded from the efficient frontier, and the frontier
            ' adders switch this on afterwards.
            .UseForEfficientFrontier = False
        End With

        ' Returned so the efficient-frontier adders can write their settings onto the same record.
        Return newItem
    End Function

    ''' <summary>
    ''' One-sided form, for example A1 &lt;= 100, stored with only the right operator and the right
    ''' value.
    ''' </summary>
    Public Sub AddHardInSimpleMode_OneSided(     _
                ByVal ConstrainedRange As Microsoft.Office.Interop.Excel.Range, _
                ByVal p_Operator As OptimizerConstraintOperator, _
                ByVal ConstrainingValueOrCells As Object, _
                Optional ByVal Description As String = "", _
                Optional ByVal PrecisionIsAutomatic As Boolean = True, _
                Optional ByVal Precision As Double = 0)

        ' The left side is the placeholder 0 with operator None, so
        ' VerifyNumbersPassedForMinAndMaxAreOK range-checks only ConstrainingValueOrCells.
        AddHardInSimpleMode_Internal(0, OptimizerConstraintOperator.None, ConstrainedRange, p_Operator, ConstrainingValueOrCells, Description, PrecisionIsAutomatic, Precision)

    End Sub

    ''' <summary>
    ''' The constraining values for the frontier run from EF_MinimumConstrainingValue to
    ''' EF_MaximumConstrainingValue. The constraint is stored as a one-sided hard constraint whose
    ''' right value is the minimum, for example B2 &gt;= 10 for min 10 and max 20, and the frontier
    ''' fields are then written over it.
    ''' </summary>
    Public Sub AddForEfficientFrontier_ConstrainingValuesBetweenMinAndMax( _
                        ByVal ConstrainedCell As Microsoft.Office.Interop.Excel.Range, _
                        ByVal p_Operator As OptimizerConstraintOperator, _
                        ByVal EF_MinimumConstrainingValue As Double, _
                        ByVal EF_MaximumConstrainingValue As Double, _
                        ByVal EF_NumberOfConstrainingValuesBetweenMinAndMax As Integer, _
                        Optional ByVal Description As String = "", _
                        Optional ByVal PrecisionIsAutomatic As Boolean = True, _
                        Optional ByVal Precision As Double = 0)

        ' Validate arguments
        VerifyConstrainedRange_EfficientFrontier(ConstrainedCell)

        ' Only >= and <= pass here; the general operator check inside the internal adder runs
        ' later.
        VerifyOperator_EfficientFrontier(p_Operator)

        ' Both bounds are Double parameters, so these checks act on values already converted to
        ' numbers, and the CDbl calls below leave them unchanged.
        If Not IsOptNumeric(EF_MinimumConstrainingValue) Then
            Throw New ArgumentException("EF_MinimumConstrainingValue")
        End If
        If Not IsOptNumeric(EF_MaximumConstrainingValue) Then
            Throw New ArgumentException("EF_MaximumConstrainingValue")
        End If
        ' The minimum must be strictly below the maximum, so min 5 with max 5 throws.
        If CDbl(EF_MinimumConstrainingValue) >= CDbl(EF_MaximumConstrainingValue) Then
            Throw New ArgumentException("EF_MinimumConstrainingValue > EF_MaximumConstrainingValue")
        End If

        ' Maximum number of constraining values
        If EF_NumberOfConstrainingValuesBetweenMinAndMax > 1000 Then
            Throw New PalException("The number of constraining values cannot exceed " & 1000)
        End If

        ' Add constraint
        Dim AddedConstraint As OptConstraintInWorkbook = _
                    AddHardInSimpleMode_Internal( _
                        0, _
                        OptimizerConstraintOperator.None, _
                        ConstrainedCell, _
                        p_Operator, _
                        EF_MinimumConstrainingValue, _
                        Description, _
                        PrecisionIsAutomatic, _
                        Precision)

        ' Update added constraint with Efficient Frontier properties
        With AddedConstraint
            ' Frontier fields are written only after the base constraint exists.
            ' EF_SettingsHaveBeenDefined is set last, once location, bounds and count are in
            ' place.
            .UseForEfficientFrontier = True
            .EF_LocationOfConstrainingValues = OptimizerLocationOfEfficientFrontierConstrainingValues.BetweenMinAndMax
            .EF_MinimumConstrainingValue = EF_MinimumConstrainingValue
            .EF_MaximumConstrainingValue = EF_MaximumConstrainingValue
            .EF_NumberOfConstrainingValuesBetweenMinAndMax = EF_NumberOfConstrainingValuesBetweenMinAndMax

            .EF_SettingsHaveBeenDefined = True
        End With

    End Sub

    ''' <summary>
    ''' Listed variant, which needs 2 to 50 values. The first value becomes the stored right side,
    ''' so the list {3, 5, 8} with &lt;= on C4 is stored as C4 &lt;= 3 before the list is attached.
    ''' </summary>
    Public Sub AddForEfficientFrontier_ConstrainingValuesListed( _
                        ByVal ConstrainedCell As Microsoft.Office.Interop.Excel.Range, _
                        ByVal p_Operator As OptimizerConstraintOperator, _
                        ByVal EF_ListOfConstrainingValues As List(Of Double), _
                        Optional ByVal Description As String = "", _
                        Optional ByVal PrecisionIsAutomatic As Boolean = True, _
                        Optional ByVal Precision As Double = 0)

        ' Validate arguments
        VerifyConstrainedRange_EfficientFrontier(ConstrainedCell)

        VerifyOperator_EfficientFrontier(p_Operator)

        ' A Nothing list throws ArgumentNullException, while the count problems below throw
        ' PalException.
        If EF_ListOfConstrainingValues Is Nothing Then
            Throw New ArgumentNullException("EF_ListOfConstrainingValues")
        End If
        ' The count checks run in order, so an empty list gets the "empty" message and a one-item
        ' list gets the "at least two" message.
        If EF_ListOfConstrainingValues.Count = 0 Then
            Throw New PalException("List of constraining values is empty")
        End If
        If EF_ListOfConstrainingValues.Count < 2 Then
            Throw New PalException("There must be at least two constraining values on the list")
        End If
        If EF_ListOfConstrainingValues.Count > 50 Then
            Throw New PalException("The maximum number of constraining values on the list is " & 50)
        End If

        ' Add constraint
        Dim AddedConstraint As OptConstraintInWorkbook = _
                    AddHardInSimpleMode_Internal( _
                        0, _
                        OptimizerConstraintOperator.None, _
                        ConstrainedCell, _
                        p_Operator, _
                        EF_ListOfConstrainingValues(0), _
                        Description, _
                        PrecisionIsAutomatic, _
                        Precision)

        ' Update added constraint with Efficient Frontier properties
        With AddedConstraint
            .UseForEfficientFrontier = True
            .EF_LocationOfConstrainingValues = OptimizerLocationOfEfficientFrontierConstrainingValues.Listed
            ' The whole list is handed to the constraint, including the first value already used
            ' as the right side.
            .EF_ConstrainingValuesFromList = EF_ListOfConstrainingValues

            .EF_SettingsHaveBeenDefined = True
        End With

    End Sub

    ''' <summary>
    ''' Range variant: the source range needs 2 to 1000 cells by CountLarge. The right side starts
    ''' as the top-left cell of that range, converted by XLRange.CellToDouble with Double.NaN as its
    ''' second argument.
    ''' </summary>
    Public Sub AddForEfficientFrontier_ConstrainingValuesInExcelRange( _
                       ByVal ConstrainedCell As Microsoft.Office.Interop.Excel.Range, _
                       ByVal p_Operator As OptimizerConstraintOperator, _
                       ByVal EF_ExcelRangeWithConstrainingValues As Microsoft.Office.Interop.Excel.Range, _
                       Optional ByVal Description As String = "", _
                       Optional ByVal PrecisionIsAutomatic As Boolean = True, _
                       Optional ByVal Precision As Double = 0)

        ' Validate arguments
        VerifyConstrainedRange_EfficientFrontier(ConstrainedCell)

        VerifyOperator_EfficientFrontier(p_Operator)

        If EF_ExcelRangeWithConstrainingValues Is Nothing Then
            ' A Nothing source range throws PalException, and this check runs before CountLarge is
            ' read.
            Throw New PalException("Excel range object is empty.")
        End If
        ' CountLarge comes back through interop as an Object, so it is converted with CDbl before
        ' comparing with 2 and 1000.
        If CDbl(EF_ExcelRangeWithConstrainingValues.Cells.CountLarge) < 2 Then
            Throw New PalException("The range with constraining values must contain at least two cells.")
        End If
        ' Maximum number of constraining values
        If CDbl(EF_ExcelRangeWithConstrainingValues.Cells.CountLarge) > 1000 Then
            Throw New PalException("The number of constraining values cannot exceed " & 1000)
        End If

        ' Add constraint
        Dim AddedConstraint As OptConstraintInWorkbook = _
                    AddHardInSimpleMode_Internal( _
                        0, _
                        OptimizerConstraintOperator.None, _
                        ConstrainedCell, _
                        p_Operator, _
                        XLRange.CellToDouble(XLRange.Cell(EF_ExcelRangeWithConstrainingValues, 1, 1), System.Double.NaN), _
                        Description, _
                        PrecisionIsAutomatic, _
                        Precision)

        ' Update added constraint with Efficient Frontier properties
        With AddedConstraint
            .UseForEfficientFrontier = True
            .EF_LocationOfConstrainingValues = OptimizerLocationOfEfficientFrontierConstrainingValues.InExcelRange
            ' The range reference itself is stored, not a snapshot of its cell values.
            .EF_ExcelRangeWithConstrainingValues = EF_ExcelRangeWithConstrainingValues

            .EF_SettingsHaveBeenDefined = True
        End With

    End Sub

    '------

    Public Sub AddSoftInSimpleMode(ByVal LeftValueOrCells As Object, _
                       ByVal LeftOperator As OptimizerConstraintOperator, _
                       ByVal ConstrainedRange As Microsoft.Office.Interop.Excel.Range, _
                       ByVal RightOperator As OptimizerConstraintOperator, _
                       ByVal RightValueOrCells As Object, _
                       ByVal PenaltyFunctionFormula As String, _
                       Optional ByVal PenaltyFunctionFormulaIsLocal As Boolean = False, _
                       Optional ByVal Description As String = "")

        ' Follows the same validation and write order as the hard simple adder. It also checks the
        ' penalty formula's syntax, without the separability test, before the stored count is
        ' raised.
        ValidateVariantLeftOrRight(LeftValueOrCells)
        ValidateVariantLeftOrRight(RightValueOrCells)

        OptUtilsConstraints.ValidateConstraintOperators(LeftOperator, RightOperator)

        VerifyNumbersPassedForMinAndMaxAreOK(LeftValueOrCells, RightValueOrCells, LeftOperator, RightOperator)
        ValidateFormula(PenaltyFunctionFormula, PenaltyFunctionFormulaIsLocal, False)

        ' The count is raised only after both operands and the penalty formula pass, so a bad
        ' formula adds nothing.
        m_ModelInWorkbook(True).Constraints_Count += 1

        Dim newItem As OptConstraintInWorkbook = AddObjectRepresentingNewConstraint()

        With newItem
            .ConstraintType = OptimizerConstraintType.Soft
            .EntryMode = OptimizerConstraintEntryMode.Simple

            .SimpleEntry_LeftValueOrRange_Set(LeftValueOrCells)

            .SimpleEntry_LeftOperator = LeftOperator

            .SimpleEntry_ConstrainedRange = ConstrainedRange

            .SimpleEntry_RightOperator = RightOperator
            .SimpleEntry_RightValueOrRange_Set(RightValueOrCells)

            .Description = Description

            ' The penalty formula is stored under the caller's local/non-local flag.
            .PenaltyFunctionFormula(PenaltyFunctionFormulaIsLocal) = PenaltyFunctionFormula

            ' Soft constraints always store automatic precision (-1), and this method takes no
            ' precision parameter.
            .Precision = -1

            .UseForEfficientFrontier = False
        End With

    End Sub

    ''' <summary>
    ''' One-sided soft form: the left side is 0 with operator None and the constraining value goes
    ''' on the right.
    ''' </summary>
    Public Sub AddSoftInSimpleMode_OneSided(     _
                ByVal ConstrainedRange As Microsoft.Office.Interop.Excel.Range, _
                ByVal p_Operator As OptimizerConstraintOperator, _
                ByVal ConstrainingValueOrCells As Object, _
                ByVal PenaltyFunctionFormula As String, _
                Optional ByVal PenaltyFunctionFormulaIsLocal As Boolean = False, _
                Optional ByVal Description As String = "")

        ' With the left operator None, VerifyNumbersPassedForMinAndMaxAreOK checks only the
        ' right-hand value.
        AddSoftInSimpleMode(0, OptimizerConstraintOperator.None, ConstrainedRange, p_Operator, ConstrainingValueOrCells, PenaltyFunctionFormula, PenaltyFunctionFormulaIsLocal, Description)

    End Sub
#End Region

#Region "Public interface - Constraint entry mode: Formula"

    ''' <summary>
    ''' A hard formula is only checked for validity; only soft constraint formulas must be separable.
    ''' </summary>
    Public Sub AddHardInFormulaMode(ByVal ConstraintFormula As String, _
                       Optional ByVal ConstraintFormulaIsLocal As Boolean = False, _
                       Optional ByVal Description As String = "", _
                       Optional ByVal PrecisionIsAutomatic As Boolean = True, _
                       Optional ByVal Precision As Double = 0)
        ' Passing False skips the separability test, so only syntax is validated.
        ValidateFormula(ConstraintFormula, ConstraintFormulaIsLocal, False)
        m_ModelInWorkbook(True).Constraints_Count += 1
        With AddObjectRepresentingNewConstraint()
            .ConstraintType = OptimizerConstraintType.Hard
            .EntryMode = OptimizerConstraintEntryMode.Formula
            .Formula_FormulaEntryMode(ConstraintFormulaIsLocal) = ConstraintFormula
            .Description = Description
            ' -1.0 selects automatic precision, the same marker the simple-mode adders use.
            .Precision = If(PrecisionIsAutomatic, -1.0, Precision)
            .UseForEfficientFrontier = False
        End With
    End Sub

    Public Sub AddSoftInFormulaMode(ByVal ConstraintFormula As String, _
                       ByVal PenaltyFunctionFormula As String, _
                       Optional ByVal ConstraintFormulaIsLocal As Boolean = False, _
                       Optional ByVal PenaltyFunctionFormulaIsLocal As Boolean = False, _
                       Optional ByVal Description As String = "")
        ' The separability test is run against the workbook's active sheet, while the penalty
        ' formula on the next line is only checked for syntax.
        ValidateFormula(ConstraintFormula, ConstraintFormulaIsLocal, True)
        ValidateFormula(PenaltyFunctionFormula, PenaltyFunctionFormulaIsLocal, False)
        m_ModelInWorkbook(True).Constraints_Count += 1
        With AddObjectRepresentingNewConstraint()
            .ConstraintType = OptimizerConstraintType.Soft
            .EntryMode = OptimizerConstraintEntryMode.Formula
            .Formula_FormulaEntryMode(ConstraintFormulaIsLocal) = ConstraintFormula
            .PenaltyFunctionFormula(PenaltyFunctionFormulaIsLocal) = PenaltyFunctionFormula
            .Description = Description
            .Precision = -1
            .UseForEfficientFrontier = False
        End With
    End Sub
#End Region

#Region "Internal  interface"

    ''' <summary>
    ''' Accepts either an Excel Range or a value that passes IsOptNumeric; anything else throws
    ''' ArgumentException.
    ''' </summary>
    Private Sub ValidateVariantLeftOrRight(ByVal p_ValueOrRange As Object)
        If TypeOf p_ValueOrRange Is Microsoft.Office.Interop.Excel.Range Then
            If p_ValueOrRange Is Nothing Then
                Throw New ArgumentNullException("p_ValueOrRange null")
            End If
        ElseIf Not (IsOptNumeric(p_ValueOrRange)) Then
            Throw New ArgumentException("NewValue does not have correct type")
        End If
    End Sub

    ''' <summary>
    ''' The wrapper's index is the list size before the append, so index and list position stay
    ''' equal: appending to a list of 3 gives index 3 at position 3.
    ''' </summary>
    Private Function AddObjectRepresentingNewConstraint() _
                        As OptConstraintInWorkbook

        ' Add object representing it in memory
        Dim AddedOptConstraint As OptConstraintInWorkbook = New OptConstraintInWorkbook(m_ModelInWorkbook, m_Collection.Count)
        m_Collection.Add(AddedOptConstraint)

        ' Return added cell object
        Return AddedOptConstraint
    End Function

#End Region

#Region "Validations - Formulas"

    ''' <param name="p_CheckIfSeparableToComputeDeviation">For objective and constraint types only.  Ignored for other types of formulas.</param>
    Private Sub ValidateFormula(ByVal p_Formula As String, ByVal p_IsLocal As Boolean, _
                                ByVal p_CheckIfSeparableToComputeDeviation As Boolean)
        ' Check syntax (valid/invalid)
        If Not FormulaUtil.FormulaIsValid(m_ModelInWorkbook.Context, p_Formula, p_IsLocal) Then Throw New ArgumentException("Invalid formula.")
        ' Check if it is "separable" (i.e., can be used afterwards to reliably compute deviation of constraint value from left/right limit)
        If p_CheckIfSeparableToComputeDeviation Then
            ' The workbook's currently active sheet is passed as the sheet the separability check
            ' works against.
            If Not OptUtilsConstraints.CheckIfFormulaSeparable(p_Formula, p_IsLocal, m_ModelInWorkbook.ExcelWorkbook.ActiveSheet) Then
                Throw New ArgumentException("Invalid formula: cannot be used to compute deviation.")
            End If
        End If

    End Sub

#End Region

#Region "Validations - General"

    ''' <summary>
    ''' Range limits apply only to numeric sides. With the left operator None only the right side is
    ''' checked, and with the right operator None only the left. A two-sided constraint is checked
    ''' only when neither side is a Range and both are numeric: each value must lie between
    ''' VB6NegativeInfinity and VB6PositiveInfinity, and the pair must pass
    ''' OptUtilsConstraints.VerifyMinAndMaxAreOK.
    ''' </summary>
    Private Sub VerifyNumbersPassedForMinAndMaxAreOK(ByVal LeftValueOrRange As Object, _
                    ByVal RightValueOrRange As Object, _
                    ByVal LeftOperator As OptimizerConstraintOperator, ByVal RightOperator As OptimizerConstraintOperator)

        ' Receives the corrected right-hand text from VerifyMinAndMaxAreOK; only the Boolean
        ' result is acted on here.
        Dim CorrectedRightHandSide As String = ""

        If LeftOperator = OptimizerConstraintOperator.None Then
            ' one-sided constraint
            VerifyNumberPassedForMinOrMaxIsOK(RightValueOrRange)
        ElseIf RightOperator = OptimizerConstraintOperator.None Then
            ' one-sided constraint
            VerifyNumberPassedForMinOrMaxIsOK(LeftValueOrRange)
        ElseIf (Not TypeOf LeftValueOrRange Is Microsoft.Office.Interop.Excel.Range) And _
           (Not TypeOf RightValueOrRange Is Microsoft.Office.Interop.Excel.Range) Then
            ' both left and right sides not ranges
            If IsOptNumeric(LeftValueOrRange) And IsOptNumeric(RightValueOrRange) Then
                ' both left and right sides are numbers
                If CDbl(LeftValueOrRange) < DoubleUtil.VB6NegativeInfinity Or CDbl(LeftValueOrRange) > DoubleUtil.VB6PositiveInfinity Or _
                        CDbl(RightValueOrRange) < DoubleUtil.VB6NegativeInfinity Or CDbl(RightValueOrRange) > DoubleUtil.VB6PositiveInfinity Then
                    Throw New ArgumentException("Limit out of range.  Permitted range: " & DoubleUtil.VB6NegativeInfinity & " to " & DoubleUtil.VB6PositiveInfinity)
                End If
                If Not OptUtilsConstraints.VerifyMinAndMaxAreOK(m_ModelInWorkbook.Context, CDbl(LeftValueOrRange), CDbl(RightValueOrRange), _
                            LeftOperator, RightOperator, CorrectedRightHandSide) Then
                    Throw New ArgumentException("Invalid numbers passed for left and right constraint values.")
                End If
            End If
        End If
    End Sub
#End Region

#Region "Validations - Efficient Frontier"

    ''' <summary>
    ''' Frontier constraints take exactly one cell. Nothing throws PalException rather than
    ''' ArgumentNullException, and any multi-cell range throws as well.
    ''' </summary>
    Private Sub VerifyConstrainedRange_EfficientFrontier(ByVal p_ConstrainedRange As Microsoft.Office.Interop.Excel.Range)
        If p_ConstrainedRange Is Nothing Then
            Throw New PalException("Empty range passed as the constrained range for the Efficient Frontier Analysis")
        End If
        If CDbl(p_ConstrainedRange.Cells.CountLarge) > 1 Then
            Throw New PalException("For Efficient Frontier Analysis, the constrained range must be a single cell")
        End If
    End Sub

    Private Sub VerifyOperator_EfficientFrontier(ByVal p_Operator As OptimizerConstraintOperator)
        ' Efficient Frontier analysis only supports constraints defined with >= or <= operators.
        If p_Operator <> OptimizerConstraintOperator.GreaterOrEqual And p_Operator <> OptimizerConstraintOperator.LessOrEqual Then
            ' Every other operator, including None, is rejected.
            Throw New PalException("Efficient Frontier analysis only supports constraints defined with >= or <= operators.")
        End If
    End Sub

    ''' <summary>
    ''' Used for one-sided constraints. Range values and values that IsOptNumeric rejects pass
    ''' through unchecked, and numeric values outside the VB6 infinity bounds throw
    ''' ArgumentException.
    ''' </summary>
    Private Sub VerifyNumberPassedForMinOrMaxIsOK(ByVal ConstrainingValueOrRange As Object)
        If Not TypeOf ConstrainingValueOrRange Is Microsoft.Office.Interop.Excel.Range Then
            If IsOptNumeric(ConstrainingValueOrRange) Then
                If CDbl(ConstrainingValueOrRange) < DoubleUtil.VB6NegativeInfinity Or CDbl(ConstrainingValueOrRange) > DoubleUtil.VB6PositiveInfinity Then
                    Throw New ArgumentException("Limit out of range.  Permitted range: " & DoubleUtil.VB6NegativeInfinity & " to " & DoubleUtil.VB6PositiveInfinity)
                End If
            End If
        End If
    End Sub

#End Region

#Region "Private methods"

    Friend Sub ConvertLeftHandOnlyIntoRightHandOnly()
        ' Affects hard constraints only.
        ' Left-side only constraints (example: 7 <= A1) are migrated to the right side (A1 >= 7).

        Try
            ' Walks every constraint through the shadowed enumerator and rewrites hard simple
            ' constraints that have no right operator. The right operator becomes OperatorInvert
            ' of the left operator, the left operand moves to the right side, and the left side is
            ' cleared.
            For Each constraint As OptConstraint In Me
                If constraint.ConstraintType = OptimizerConstraintType.Hard And constraint.EntryMode = OptimizerConstraintEntryMode.Simple And constraint.SimpleEntry_RightOperator = OptimizerConstraintOperator.None Then
                    constraint.SimpleEntry_RightOperator = OptUtilsConstraints.OperatorInvert(constraint.SimpleEntry_LeftOperator)
                    ' A left Range takes precedence when present; otherwise the numeric left value
                    ' is moved.
                    If constraint.SimpleEntry_LeftRange Is Nothing Then
                        constraint.SimpleEntry_RightValueOrRange_Set(constraint.SimpleEntry_LeftValue)
                    Else
                        constraint.SimpleEntry_RightValueOrRange_Set(constraint.SimpleEntry_LeftRange)
                    End If
                    constraint.SimpleEntry_LeftOperator = OptimizerConstraintOperator.None
                    ' The left side is reset to the same placeholder the one-sided adders use: 0
                    ' with operator None.
                    constraint.SimpleEntry_LeftValueOrRange_Set(0)
                End If
            Next
            ' Any exception stops the loop, leaving earlier constraints converted and later ones
            ' unchanged. The error is never rethrown and is written only when the debug log is
            ' enabled.
            If m_ModelInWorkbook.Context.DebugLog.Enabled Then m_ModelInWorkbook.Context.DebugLog.WriteText("ConvertLeftHandOnlyIntoRightHandOnly: no error", False)
        Catch ex As Exception
            If m_ModelInWorkbook.Context.DebugLog.Enabled Then m_ModelInWorkbook.Context.DebugLog.WriteText("ConvertLeftHandOnlyIntoRightHandOnly, error: " & ex.Message, False)
        End Try
    End Sub

#End Region

End Class
