Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Excel

Imports Galvator.DT.Core
Imports Galvator.DT.CoreUI.Optimizer
Imports Galvator.DT.XLUtil
Imports Galvator.DT.Optimizer
Imports O = Galvator.DT.Optimizer

''' <summary>An optimizer constraint</summary>
Partial Public Class OptConstraintInMemory
    Inherits OptConstraint

    ''' <summary>
    ''' Only Enabled is initialised here. Callers use ResetToFactoryDefaults for the remaining
    ''' settings.
    ''' </summary>
    Friend Sub New(p_Model As OptModelInMemory, p_CollectionIndex As Integer)
        MyBase.New(p_Model)
        ' A typed reference to the in-memory model is kept for its settings, workbook and context.
        Me.m_ModelInMemory = p_Model
        Me.m_CollectionIndex = p_CollectionIndex
        Me.m_Enabled = True
    End Sub

    ''' <summary>
    ''' Call this whenever the constraint moves within the collection. Formula mode uses the index
    ''' to find its formula cell in the workbook.
    ''' </summary>
    Friend Sub UpdateCollectionIndex(ByVal p_NewIndex As Integer)
        Me.m_CollectionIndex = p_NewIndex
    End Sub

    Public Overrides ReadOnly Property CollectionIndex As Integer
        Get
            Return m_CollectionIndex
        End Get
    End Property

    Public Overrides Property ConstraintType() As OptimizerConstraintType
        Get
            Return Me.m_ConstraintType
        End Get
        Set(ByVal value As OptimizerConstraintType)
            Me.m_ConstraintType = value
        End Set
    End Property

    Public Overrides Property EntryMode() As OptimizerConstraintEntryMode
        Get
            Return Me.m_EntryMode
        End Get
        Set(ByVal value As OptimizerConstraintEntryMode)
            Me.m_EntryMode = value
        End Set
    End Property

    Public Overrides Property Description() As String
        Get
            Return Me.m_Description
        End Get
        Set(ByVal value As String)
            Me.m_Description = value
        End Set
    End Property

    Public Overrides Property EvaluationTime() As OptimizerConstraintEvaluationTime
        Get
            Return Me.m_EvaluationTime
        End Get
        Set(ByVal value As OptimizerConstraintEvaluationTime)
            Me.m_EvaluationTime = value
        End Set
    End Property

    Public Overrides Property Precision() As Double
        Get
            Return Me.m_Precision
        End Get
        Set(ByVal value As Double)
            Me.m_Precision = value
        End Set
    End Property

    Public ReadOnly Property PrecisionIsAutomatic() As Boolean
        Get
            ' -1 marks automatic precision, and ResetToFactoryDefaults sets it.
            Return (Precision = -1)
        End Get
    End Property

    Public Overrides Property Enabled() As Boolean
        Get
            Return Me.m_Enabled
        End Get
        Set(ByVal value As Boolean)
            Me.m_Enabled = value
        End Set
    End Property

    Public Overrides Property UseForEfficientFrontier() As Boolean
        Get
            Return Me.m_UseForEfficientFrontier
        End Get
        Set(ByVal value As Boolean)
            Me.m_UseForEfficientFrontier = value
        End Set
    End Property

    Public Overrides Property SimpleEntry_ConstrainedRange() As Excel.Range
        Get
            ' All simple-entry accessors throw outside simple mode, so EntryMode must be set
            ' before these are read or written.
            If EntryMode <> OptimizerConstraintEntryMode.Simple Then Throw New PalException("Property only available for simple entry mode constraints.")
            Return m_SimpleEntry_ConstrainedRange
        End Get
        Set(ByVal value As Excel.Range)
            If EntryMode <> OptimizerConstraintEntryMode.Simple Then Throw New PalException("Property only available for simple entry mode constraints.")
            m_SimpleEntry_ConstrainedRange = value
        End Set
    End Property

    Public Overrides ReadOnly Property SimpleEntry_LeftValue() As Double
        Get
            If EntryMode <> OptimizerConstraintEntryMode.Simple Then Throw New PalException("Property only available for simple entry mode constraints.")
            ' While a left range is stored, the value reads as NaN even if a number was set
            ' earlier.
            If m_SimpleEntry_LeftRange IsNot Nothing Then Return Double.NaN
            Return (m_SimpleEntry_LeftValue)
        End Get
    End Property

    Public Overrides ReadOnly Property SimpleEntry_LeftRange() As Excel.Range
        Get
            If EntryMode <> OptimizerConstraintEntryMode.Simple Then Throw New PalException("Property only available for simple entry mode constraints.")
            Return (m_SimpleEntry_LeftRange)
        End Get
    End Property

    Public Overrides ReadOnly Property SimpleEntry_RightValue() As Double
        Get
            If EntryMode <> OptimizerConstraintEntryMode.Simple Then Throw New PalException("Property only available for simple entry mode constraints.")
            ' While a right range is stored, the value reads as NaN even if a number was set
            ' earlier.
            If m_SimpleEntry_RightRange IsNot Nothing Then Return Double.NaN
            Return (m_SimpleEntry_RightValue)
        End Get
    End Property

    Public Overrides ReadOnly Property SimpleEntry_RightRange() As Excel.Range
        Get
            If EntryMode <> OptimizerConstraintEntryMode.Simple Then Throw New PalException("Property only available for simple entry mode constraints.")
            Return (m_SimpleEntry_RightRange)
        End Get
    End Property

    Public Overrides Property SimpleEntry_LeftOperator() As OptimizerConstraintOperator
        Get
            If EntryMode <> OptimizerConstraintEntryMode.Simple Then Throw New PalException("Property only available for simple entry mode constraints.")
            Return Me.m_SimpleEntry_LeftOperator
        End Get
        Set(ByVal value As OptimizerConstraintOperator)
            If EntryMode <> OptimizerConstraintEntryMode.Simple Then Throw New PalException("Property only available for simple entry mode constraints.")
            Me.m_SimpleEntry_LeftOperator = value
        End Set
    End Property

    Public Overrides Property SimpleEntry_RightOperator() As OptimizerConstraintOperator
        Get
            If EntryMode <> OptimizerConstraintEntryMode.Simple Then Throw New PalException("Property only available for simple entry mode constraints.")
            Return (m_SimpleEntry_RightOperator)
        End Get
        Set(ByVal value As OptimizerConstraintOperator)
            If EntryMode <> OptimizerConstraintEntryMode.Simple Then Throw New PalException("Property only available for simple entry mode constraints.")
            Me.m_SimpleEntry_RightOperator = value
        End Set
    End Property

    Public Overrides Property SimpleEntry_StatisticToConstrain() As OptimizerStatistic
        Get
            If (EntryMode <> OptimizerConstraintEntryMode.Simple) Then Throw New PalException("Property only available for simple entry mode constraints.")
            Return Me.m_SimpleEntry_StatisticToConstrain
        End Get
        Set(ByVal value As OptimizerStatistic)
            If EntryMode <> OptimizerConstraintEntryMode.Simple Then Throw New PalException("Property only available for simple entry mode constraints.")
            Me.m_SimpleEntry_StatisticToConstrain = value
        End Set
    End Property

    Public Overrides Property SimpleEntry_StatisticParameter() As Double
        Get
            If EntryMode <> OptimizerConstraintEntryMode.Simple Then Throw New PalException("Property only available for simple entry mode constraints.")
            Return Me.m_SimpleEntry_StatisticParameter
        End Get
        Set(ByVal value As Double)
            If EntryMode <> OptimizerConstraintEntryMode.Simple Then Throw New PalException("Property only available for simple entry mode constraints.")
            Me.m_SimpleEntry_StatisticParameter = value
        End Set
    End Property

    Default Public Overrides Property Formula_FormulaEntryMode(p_LocalFormat As Boolean) As String
        Get
            Return m_FormulaEntryMode_Formula
        End Get
        Set(ByVal value As String)
            m_FormulaEntryMode_Formula = value
        End Set
    End Property

    Public ReadOnly Property FormulaToDisplay(ByVal p_OmitActiveSheetName As Boolean, ByVal p_LocalFormat As Boolean) As String
        Get
            ' A simple constraint shows either its generated formula or its efficient-frontier
            ' form. Formula-mode constraints show the stored formula text.
            If Me.EntryMode = OptimizerConstraintEntryMode.Simple And Me.UseForEfficientFrontier = False Then
                Return SimpleOptConstraintToDisplayFormula(Me.m_ModelInMemory.Context, p_LocalFormat, Not p_OmitActiveSheetName, 0, False)
            ElseIf Me.EntryMode = OptimizerConstraintEntryMode.Simple And Me.UseForEfficientFrontier = True Then
                Return Me.EFDisplayFormula(p_LocalFormat, p_OmitActiveSheetName, False)
            Else
                If p_OmitActiveSheetName Then
                    ' Cell A1 of the active sheet is the reference point, so references to the
                    ' active sheet lose their sheet name.
                    Return Galvator.DT.Simulation.Excel.RunningExcelSimLibContext.FullyDequalifyFormula(XLRange.Cell(CType(m_ModelInMemory.ExcelWorkbook.ActiveSheet, Excel.Worksheet), 1, 1), Me.m_FormulaEntryMode_Formula, True)
                Else
                    Return Me.m_FormulaEntryMode_Formula
                End If
            End If
        End Get
    End Property

    Public Overrides Property PenaltyFunctionFormula(p_LocalFormat As Boolean) As String
        Get
            Return Me.m_PenaltyFunctionFormula
        End Get
        Set(ByVal p_Value As String)
            Me.m_PenaltyFunctionFormula = p_Value
        End Set
    End Property

    Public ReadOnly Property PenaltyFunctionFormulaToDisplay(p_OmitActiveSheetName As Boolean, p_LocalFormat As Boolean) As String
        Get
            If p_OmitActiveSheetName Then
                Return Galvator.DT.Simulation.Excel.RunningExcelSimLibContext.FullyDequalifyFormula(XLRange.Cell(CType(m_ModelInMemory.ExcelWorkbook.ActiveSheet, Excel.Worksheet), 1, 1), Me.m_PenaltyFunctionFormula, False)
            Else
                Return Me.m_PenaltyFunctionFormula
            End If
        End Get
    End Property

    Public Overrides Property EF_LocationOfConstrainingValues() As OptimizerLocationOfEfficientFrontierConstrainingValues
        Get
            Return Me.m_EF_LocationOfConstrainingValues
        End Get
        Set(ByVal value As OptimizerLocationOfEfficientFrontierConstrainingValues)
            Me.m_EF_LocationOfConstrainingValues = value
        End Set
    End Property

    Public Overrides Property EF_MinimumConstrainingValue() As Double
        Get
            Return Me.m_EF_MinimumConstrainingValue
        End Get
        Set(ByVal value As Double)
            Me.m_EF_MinimumConstrainingValue = value
        End Set
    End Property

    Public Overrides Property EF_MaximumConstrainingValue() As Double
        Get
            Return Me.m_EF_MaximumConstrainingValue
        End Get
        Set(ByVal value As Double)
            Me.m_EF_MaximumConstrainingValue = value
        End Set
    End Property

    Public Overrides Property EF_NumberOfConstrainingValuesBetweenMinAndMax() As Integer
        Get
            Return Me.m_EF_NumberOfConstrainingValuesBetweenMinAndMax
        End Get
        Set(ByVal value As Integer)
            Me.m_EF_NumberOfConstrainingValuesBetweenMinAndMax = value
        End Set
    End Property

    Public Overrides Property EF_ExcelRangeWithConstrainingValues() As Excel.Range
        Get
            Return Me.m_EF_ExcelRangeWithConstrainingValues
        End Get
        Set(ByVal value As Excel.Range)
            Me.m_EF_ExcelRangeWithConstrainingValues = value
        End Set
    End Property

    Public Overrides Property EF_NumberOfConstrainingValuesListed() As Integer
        Get
            Return Me.m_EF_NumberOfConstrainingValuesListed
        End Get
        Set(ByVal value As Integer)
            Me.m_EF_NumberOfConstrainingValuesListed = value
        End Set
    End Property

    Public Overrides Property EF_ListOfConstrainingValues() As List(Of Double)
        Get
            Return Me.m_EF_ListOfConstrainingValues
        End Get
        Set(ByVal value As List(Of Double))
            Me.m_EF_ListOfConstrainingValues = value
        End Set
    End Property

    ''' <summary>
    ''' A Range replaces the stored range. Anything else goes through CType to Double and throws if
    ''' it cannot convert; Nothing becomes 0. Setting a value leaves any stored range in place.
    ''' Unlike the properties, this does not check the entry mode.
    ''' </summary>
    Public Overrides Sub SimpleEntry_LeftValueOrRange_Set(p_NewValue As Object)
        If TypeOf p_NewValue Is Excel.Range Then
            Me.m_SimpleEntry_LeftRange = CType(p_NewValue, Excel.Range)
        Else
            Me.m_SimpleEntry_LeftValue = CType(p_NewValue, Double)
        End If
    End Sub

    Public Overrides Sub SimpleEntry_RightValueOrRange_Set(p_NewValue As Object)
        If TypeOf p_NewValue Is Excel.Range Then
            Me.m_SimpleEntry_RightRange = CType(p_NewValue, Excel.Range)
        Else
            Me.m_SimpleEntry_RightValue = CType(p_NewValue, Double)
        End If
    End Sub

    ''' <summary>Store atomic constraint information, including determination of the Monte carlo vs. iteration categories of the constraint, etc.</summary>
    ''' <param name="p_Context">Current Riskcontext variable</param>
    Friend Sub StoreAtomicConstraintInformation(ByVal p_Context As RiskContext)

        If EntryMode = OptimizerConstraintEntryMode.Simple Then
            StoreAtomicConstraintInformation_OriginalSimpleMode(p_Context)
        Else
            StoreAtomicConstraintInformation_OriginalFormulaMode(p_Context)
        End If

    End Sub

    Private Function AddAndInitializeAtomicConstraint(p_Context As RiskContext) As OptAtomicConstraint

        Dim oRunInfo As OptRunInfo = p_Context.OptRunInfo
        ' Any constraint type other than Hard is counted as soft.
        If Me.ConstraintType = OptimizerConstraintType.Hard Then
            oRunInfo.AtomicConstraintHardCount += 1
        Else
            oRunInfo.AtomicConstraintSoftCount += 1
        End If

        ' Atomic constraint numbers are 1-based and follow creation order across all constraints
        ' of the run. Example: with 3 objects already in the list, this one gets 4. The count must
        ' therefore be read before the Add below.
        Dim oAtomicConstraint As New OptAtomicConstraint(p_Context, oRunInfo.AtomicConstraintObjects.Count + 1, Me) ' INC 49-4208

        oRunInfo.AtomicConstraintObjects.Add(oAtomicConstraint)
        ' This clears only the local reference; the run info and its list are unchanged.
        oRunInfo = Nothing

        Return oAtomicConstraint

    End Function

    ''' <summary>Store atomic constraint information, including determination of the Monte carlo vs. iteration categories of the constraint, etc. Simple entry mode.</summary>
    ''' <param name="p_Context">Current Riskcontext variable</param>
    Private Sub StoreAtomicConstraintInformation_OriginalSimpleMode(ByVal p_Context As RiskContext)

        Dim oCurrentRange As Excel.Range
        Dim cLeftRangeArray As Excel.Range() = Nothing
        Dim cRightRangeArray As Excel.Range() = Nothing
        Dim iRangeCounter As Integer = 0
        Dim oAtomicConstraint As OptAtomicConstraint = Nothing
        Dim oArray As Array = Nothing
        Dim bDualPrecedents As Boolean
        Dim bIterationConstraint As Boolean
        Dim sLeftFormula As String = ""
        Dim dLeftValue As Double
        Dim sRightFormula As String = ""
        Dim dRightValue As Double

        ' Extract arrays from ranges, cell by cell

        Dim oConstrainedRangeArray(CInt(SimpleEntry_ConstrainedRange.Cells.CountLarge) - 1) As Excel.Range
        For Each oCurrentRange In SimpleEntry_ConstrainedRange.Cells
            oConstrainedRangeArray(iRangeCounter) = oCurrentRange
            iRangeCounter += 1
        Next oCurrentRange
        Dim oLeftAdjustableCellsArray(CInt(SimpleEntry_ConstrainedRange.Cells.CountLarge) - 1) As Boolean  ' Group 31-3115
        Dim oRightAdjustableCellsArray(CInt(SimpleEntry_ConstrainedRange.Cells.CountLarge) - 1) As Boolean ' Group 31-3115
        ' The counter is shared by all the fills, so it is reset before each range is read.
        iRangeCounter = 0
        If Not SimpleEntry_LeftRange Is Nothing Then
            cLeftRangeArray = New Excel.Range(CInt(SimpleEntry_LeftRange.Cells.CountLarge) - 1) {}
            For Each oCurrentRange In SimpleEntry_LeftRange.Cells
                cLeftRangeArray(iRangeCounter) = oCurrentRange
                ' A bound cell that holds a formula or contains adjustable cells can change during
                ' the run, so its cell is flagged for the formula route. Constant bound cells are
                ' read once in the simple route instead.
                oLeftAdjustableCellsArray(iRangeCounter) = CBool(oCurrentRange.HasFormula) Or OptUtilsGeneral.RangeContainsAdjustableCells(m_ModelInMemory, oCurrentRange, False) ' Group 31-3115
                iRangeCounter += 1
            Next oCurrentRange
        End If
        If Not SimpleEntry_RightRange Is Nothing Then
            cRightRangeArray = New Excel.Range(CInt(SimpleEntry_RightRange.Cells.CountLarge) - 1) {}
            ' The counter is reset before the right range, which is filled into its own arrays
            ' from position 0.
            iRangeCounter = 0
            For Each oCurrentRange In SimpleEntry_RightRange.Cells
                cRightRangeArray(iRangeCounter) = oCurrentRange
                oRightAdjustableCellsArray(iRangeCounter) = CBool(oCurrentRange.HasFormula) Or OptUtilsGeneral.RangeContainsAdjustableCells(m_ModelInMemory, oCurrentRange, False) ' Group 31-3115
                iRangeCounter += 1
            Next oCurrentRange
        End If

        ' Decide that if left or right or both reference probabilistic cells this is a Monte Carlo or iteration based constraint

        Dim bCalculateIteration As Boolean = m_ModelInMemory.OptimizationSettings.Macro(p_Context)

        For iRangeCounter = 0 To CInt(SimpleEntry_ConstrainedRange.Cells.CountLarge) - 1

            ' The formula route creates one atomic constraint per operator that is not None, so up
            ' to two per cell; the simple route creates exactly one. Example: a 3-cell range with
            ' both operators gives 6 atomic constraints on the formula route and 3 on the simple
            ' route.
            If bCalculateIteration Or oLeftAdjustableCellsArray(iRangeCounter) Or oRightAdjustableCellsArray(iRangeCounter) Then  ' Group 19-3115

                ' Create an atomic constraint for the left range if applicable

                If SimpleEntry_LeftOperator <> OptimizerConstraintOperator.None Then  ' Group 19-3115
                    oAtomicConstraint = Me.AddAndInitializeAtomicConstraint(p_Context)
                    ' The cell was entered in simple mode, but it is evaluated through a generated
                    ' formula at run time.
                    oAtomicConstraint.RuntimeMode = OptimizerConstraintEntryMode.Formula
                    If SimpleEntry_LeftRange Is Nothing Then
                        sLeftFormula = ""
                        dLeftValue = SimpleEntry_LeftValue
                    Else
                        ' The absolute external address includes the workbook and sheet, so the
                        ' generated formula stays valid whichever sheet is active.
                        sLeftFormula = cLeftRangeArray(iRangeCounter).Address(True, True, Excel.XlReferenceStyle.xlA1, True)
                        dLeftValue = 0  ' Will not be used
                    End If
                    ' Only the left side is filled in here. The right-side operator, value and
                    ' formula are passed as None, 0 and empty so that each atomic constraint
                    ' carries a single bound. The right-side branch mirrors this.
                    oAtomicConstraint.RuntimeFormulaUS = OptUtilsGeneral.SimpleConstraintToFormula(p_Context, sLeftFormula, dLeftValue, SimpleEntry_LeftOperator, SimpleEntry_StatisticToConstrain, SimpleEntry_StatisticParameter, oConstrainedRangeArray(iRangeCounter).Address(True, True, Excel.XlReferenceStyle.xlA1, True), OptimizerConstraintOperator.None, 0, "", False, False, False)

                    ' Storing a description formula, and checking for dual precedents (located in constrained cell and one other).
                    ' This is used for marking simple constrained cells on the report.

                    oAtomicConstraint.AtomicFormula = StringUtil.RemoveLeadingString(FormulaUtil.PrepareStoredFormulaForDisplay(p_Context, oAtomicConstraint.RuntimeFormulaUS, True, CType(p_Context.OptRunInfo.ModelInWorkbook.ExcelWorkbook.ActiveSheet, Excel.Worksheet), False), "=")
                    oAtomicConstraint.AtomicDescription = oAtomicConstraint.AtomicFormula

                    ' Precedents are checked on the constrained cell first, then on the paired
                    ' bound cell if one is given.
                    oCurrentRange = oConstrainedRangeArray(iRangeCounter)
                    oArray = Dtools.RiskOptDetectRiskPrecedentsVB(p_Context, oCurrentRange)
                    ' The flag is the first element of the returned array. The lower bound is used
                    ' because the array need not start at zero.
                    bDualPrecedents = CBool(oArray.GetValue(oArray.GetLowerBound(0)))
                    If Not SimpleEntry_LeftRange Is Nothing Then
                        oCurrentRange = cLeftRangeArray(iRangeCounter)
                        oArray = Dtools.RiskOptDetectRiskPrecedentsVB(p_Context, oCurrentRange)
                        ' The constraint counts as having precedents if either the constrained
                        ' cell or its paired bound cell has them.
                        bDualPrecedents = bDualPrecedents OrElse CBool(oArray.GetValue(oArray.GetLowerBound(0)))
                    End If
                    oAtomicConstraint.HasRiskPrecedents_Set(bDualPrecedents)
                End If

                ' Create an atomic constraint for the right range if applicable

                If SimpleEntry_RightOperator <> OptimizerConstraintOperator.None Then  ' Group 19-3115
                    oAtomicConstraint = Me.AddAndInitializeAtomicConstraint(p_Context)
                    oAtomicConstraint.RuntimeMode = OptimizerConstraintEntryMode.Formula
                    ' With no right range, the fixed right value is used and the formula text
                    ' stays empty.
                    If SimpleEntry_RightRange Is Nothing Then
                        sRightFormula = ""
                        dRightValue = SimpleEntry_RightValue
                    Else
                        ' When a range supplies the bound, the value argument is ignored, so 0 is
                        ' passed.
                        sRightFormula = cRightRangeArray(iRangeCounter).Address(True, True, Excel.XlReferenceStyle.xlA1, True)
                        dRightValue = 0  ' Will not be used
                    End If
                    ' Only the right side is filled in; the left-side arguments are passed as
                    ' empty, 0 and None.
                    oAtomicConstraint.RuntimeFormulaUS = OptUtilsGeneral.SimpleConstraintToFormula(p_Context, "", 0, OptimizerConstraintOperator.None, SimpleEntry_StatisticToConstrain, SimpleEntry_StatisticParameter, oConstrainedRangeArray(iRangeCounter).Address(True, True, Excel.XlReferenceStyle.xlA1, True), SimpleEntry_RightOperator, dRightValue, sRightFormula, False, False, False)

                    ' Storing a description formula, and checking for dual precedents (located in constrained cell and one other).
                    ' This is used for marking simple constrained cells on the report.

                    oAtomicConstraint.AtomicFormula = StringUtil.RemoveLeadingString(FormulaUtil.PrepareStoredFormulaForDisplay(p_Context, oAtomicConstraint.RuntimeFormulaUS, True, CType(p_Context.OptRunInfo.ModelInWorkbook.ExcelWorkbook.ActiveSheet, Excel.Worksheet), False), "=")
                    oAtomicConstraint.AtomicDescription = oAtomicConstraint.AtomicFormula

                    oCurrentRange = oConstrainedRangeArray(iRangeCounter)
                    oArray = Dtools.RiskOptDetectRiskPrecedentsVB(p_Context, oCurrentRange)
                    bDualPrecedents = CBool(oArray.GetValue(oArray.GetLowerBound(0)))
                    If Not SimpleEntry_RightRange Is Nothing Then
                        oCurrentRange = cRightRangeArray(iRangeCounter)
                        oArray = Dtools.RiskOptDetectRiskPrecedentsVB(p_Context, oCurrentRange)
                        bDualPrecedents = bDualPrecedents OrElse CBool(oArray.GetValue(oArray.GetLowerBound(0)))
                    End If
                    oAtomicConstraint.HasRiskPrecedents_Set(bDualPrecedents)
                End If

            Else

                ' This involves creation of a separate atomic constraint for each cell in the constraint range (for cases of 2+ cells).

                oAtomicConstraint = Me.AddAndInitializeAtomicConstraint(p_Context)
                oAtomicConstraint.RuntimeMode = OptimizerConstraintEntryMode.Simple
                oAtomicConstraint.SimpleEntry_ConstrainedCell = oConstrainedRangeArray(iRangeCounter)
                ' With no left range, every cell shares the one fixed left value.
                If SimpleEntry_LeftRange Is Nothing Then
                    oAtomicConstraint.SimpleEntry_LeftValue = SimpleEntry_LeftValue
                Else
                    oCurrentRange = cLeftRangeArray(iRangeCounter)
                    ' The bound is read once at setup. A cell that does not convert to a number
                    ' yields NaN. The cell is also recorded so the report can mark it as defining
                    ' a simple constraint.
                    oAtomicConstraint.SimpleEntry_LeftValue = XLRange.CellToDouble(oCurrentRange, Double.NaN)
                    p_Context.OptRunInfo.CurrentOptModel.Results.ReportInformation.AddCellToSimpleConstraintDefiningCells(oCurrentRange)
                End If
                If SimpleEntry_RightRange Is Nothing Then
                    oAtomicConstraint.SimpleEntry_RightValue = SimpleEntry_RightValue
                Else
                    oCurrentRange = cRightRangeArray(iRangeCounter)
                    oAtomicConstraint.SimpleEntry_RightValue = XLRange.CellToDouble(oCurrentRange, Double.NaN)
                    p_Context.OptRunInfo.CurrentOptModel.Results.ReportInformation.AddCellToSimpleConstraintDefiningCells(oCurrentRange)
                End If

                ' Decide whether this constraint is integer only - only meaningful for the original constraint entry mode.

                bIterationConstraint = True
                If XLRange.IsDateType(oAtomicConstraint.SimpleEntry_ConstrainedCell) Then bIterationConstraint = False ' No integer constraints for date range ' INC 49-4208
                If Not Me.SimpleEntry_LeftRange Is Nothing Then If XLRange.IsDateType(Me.SimpleEntry_LeftRange) Then bIterationConstraint = False ' INC 49-4208
                If Not Me.SimpleEntry_RightRange Is Nothing Then If XLRange.IsDateType(Me.SimpleEntry_RightRange) Then bIterationConstraint = False ' INC 49-4208
                ' The cell position is passed 1-based, together with the integer flag computed
                ' above.
                oAtomicConstraint.AtomicFormula = StringUtil.RemoveLeadingString(SimpleOptConstraintToDisplayFormula(p_Context, True, False, iRangeCounter + 1, bIterationConstraint), "=")
                ' Only a single-cell constraint uses the user's description. Multi-cell
                ' constraints use the generated formula so that each atomic constraint can be told
                ' apart.
                If CInt(Me.SimpleEntry_ConstrainedRange.Cells.CountLarge) = 1 And Not Description = "" Then ' INC 07-3288
                    oAtomicConstraint.AtomicDescription = Description
                Else
                    oAtomicConstraint.AtomicDescription = oAtomicConstraint.AtomicFormula ' INC 07-3288
                End If
                ' In the simple route only the constrained cell is checked for precedents.
                oArray = Dtools.RiskOptDetectRiskPrecedentsVB(p_Context, oConstrainedRangeArray(iRangeCounter))
                bDualPrecedents = CBool(oArray.GetValue(oArray.GetLowerBound(0)))
                oAtomicConstraint.HasRiskPrecedents_Set(bDualPrecedents)

            End If

            ' This checks only the atomic constraint created most recently. On the formula route
            ' with both operators, that is the right-side one. The run-wide flag is only ever set
            ' here, never cleared.
            If oAtomicConstraint.TreatAsStochasticIterationConstraint Then p_Context.OptRunInfo.GotIterationConstraintsTreatedAsStochastic = True

        Next iRangeCounter

    End Sub

    ''' <summary>Store atomic constraint information, including determination of the Monte carlo vs. iteration categories of the constraint, etc. Formula entry mode.</summary>
    ''' <param name="p_Context">Current Riskcontext variable</param>
    Private Sub StoreAtomicConstraintInformation_OriginalFormulaMode(ByVal p_Context As RiskContext)

        Dim bCalculateIteration As Boolean = m_ModelInMemory.OptimizationSettings.Macro(p_Context)
        Dim oFormulaCell As Excel.Range
        Dim oAtomicConstraint As OptAtomicConstraint
        Dim oArray As Array
        Dim sFormulaUS As String = ""

        ' Create an atomic constraint

        oAtomicConstraint = Me.AddAndInitializeAtomicConstraint(p_Context)
        ' Formula mode always yields exactly one atomic constraint, whatever the formula
        ' references.
        oAtomicConstraint.RuntimeMode = OptimizerConstraintEntryMode.Formula
        sFormulaUS = Me.Formula_FormulaEntryMode(False)
        ' The stored formula passes through GetSeparableFormulaFromCell before it becomes the
        ' runtime formula. The display formula below is taken from the stored text instead.
        OptUtilsConstraints.GetSeparableFormulaFromCell(p_Context, sFormulaUS)
        oAtomicConstraint.RuntimeFormulaUS = sFormulaUS
        oAtomicConstraint.AtomicFormula = StringUtil.RemoveLeadingString(Me.Formula_FormulaEntryMode(True), "=")

        ' An empty description falls back to the formula text, without its leading "=".
        If Me.Description = "" Then
            oAtomicConstraint.AtomicDescription = oAtomicConstraint.AtomicFormula
        Else
            oAtomicConstraint.AtomicDescription = Me.Description
        End If

        ' The formula cell is looked up by collection index, so m_CollectionIndex must match this
        ' constraint's current slot in the model.
        oFormulaCell = p_Context.OptRunInfo.ModelInWorkbook(True).Constraints_FormulaCell(m_CollectionIndex)
        oArray = Dtools.RiskOptDetectRiskPrecedentsVB(p_Context, oFormulaCell)
        oAtomicConstraint.HasRiskPrecedents_Set(CBool(oArray.GetValue(oArray.GetLowerBound(0))))

    End Sub

    Friend Sub ResetToFactoryDefaults()
        ' A fresh list is created, so no list is shared with values set earlier.
        Me.m_EF_ListOfConstrainingValues = New List(Of Double)
        Me.m_EF_NumberOfConstrainingValuesListed = 0
        Me.m_ConstraintType = OptimizerConstraintType.Hard
        Me.m_EntryMode = OptimizerConstraintEntryMode.Simple
        Me.m_Description = ""
        Me.m_Precision = -1
        ' The default penalty is written in terms of deviation and grows exponentially as the
        ' deviation increases.
        Me.m_PenaltyFunctionFormula = "100*(EXP(deviation/100)-1)"
        Me.m_EvaluationTime = OptimizerConstraintEvaluationTime.Automatic
        Me.m_EF_LocationOfConstrainingValues = OptimizerLocationOfEfficientFrontierConstrainingValues.BetweenMinAndMax
        Me.m_EF_MinimumConstrainingValue = 0
        ' The efficient frontier defaults to 6 constraining values between 0 and 5.
        Me.m_EF_MaximumConstrainingValue = 5
        Me.m_EF_NumberOfConstrainingValuesBetweenMinAndMax = 6
        ' ResetSimpleEntrySettings writes the fields directly, so it bypasses the simple-mode
        ' checks and works in any entry mode.
        Me.ResetSimpleEntrySettings()
    End Sub

    Public Sub ResetSimpleEntrySettings()
        Me.m_SimpleEntry_ConstrainedRange = Nothing
        Me.m_SimpleEntry_LeftOperator = OptimizerConstraintOperator.None
        Me.m_SimpleEntry_LeftRange = Nothing
        Me.m_SimpleEntry_LeftValue = 0
        ' By default only the right bound is active, as less-or-equal 0, with no left operator.
        Me.m_SimpleEntry_RightOperator = OptimizerConstraintOperator.LessOrEqual
        Me.m_SimpleEntry_RightRange = Nothing
        Me.m_SimpleEntry_RightValue = 0
        Me.m_SimpleEntry_StatisticToConstrain = OptimizerStatistic.Value
        Me.m_SimpleEntry_StatisticParameter = 0
    End Sub

End Class
