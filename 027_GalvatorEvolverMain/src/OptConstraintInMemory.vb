' Holds one optimizer constraint's settings in memory: its type, its entry mode, the simple-entry
' bounds (a constrained range plus left and right constants or ranges with their operators), the
' entry-mode and penalty formulas in both US and local form, the efficient-frontier settings, and
' flags for references that went missing. Most properties just store to fields, but the
' simple-entry members throw PalException unless EntryMode is Simple, so the mode must be set
' before they are touched. The formula setters translate through the model context's localization
' so the US and local strings always change together. At run time StoreAtomicConstraintInformation
' expands the constraint into OptAtomicConstraint objects appended to the context's OptRunInfo:
' one for a formula constraint, and one or two per constrained cell for a simple one.
Imports Galvator.DT.Core
Imports Galvator.DT.XLUtil
Imports Galvator.DT.Simulation.Excel
Imports Microsoft.Office.Interop.Excel
Partial Public Class OptConstraintInMemory
    Inherits OptConstraint

#Region "  Construction  "

    ''' <summary>
    ''' Sets only the formula strings, the missing-reference flags, the owning model, the collection
    ''' index and Enabled; type, mode, precision, penalty formula and efficient-frontier values keep
    ''' their field defaults until ResetToFactoryDefaults or the setters fill them.
    ''' </summary>
    Friend Sub New(ByVal p_Model As OptModelInMemory, ByVal p_CollectionIndex As Integer)
        MyBase.New(p_Model)
        ' Empty strings rather than Nothing, so the formula getters and the Description-style
        ' comparisons further down never see a null formula.
        m_FormulaEntryMode_Formula_US = ""
        m_FormulaEntryMode_Formula_Local = ""
        m_PenaltyFunctionFormula_US = ""
        m_PenaltyFunctionFormula_Local = ""
        m_ConstrainedRange_GotDeleted = False
        m_LeftRange_GotDeleted = False
        m_RightRange_GotDeleted = False
        m_FormulaHasMissingReference = False
        m_ModelInMemory = p_Model
        m_CollectionIndex = p_CollectionIndex
        m_Enabled = True
    End Sub

    ''' <summary>
    ''' The stored index is what StoreAtomicConstraintInformation_OriginalFormulaMode uses to
    ''' address the matching workbook constraint, so it must be kept current whenever this
    ''' constraint's position in its collection changes.
    ''' </summary>
    Friend Sub UpdateCollectionIndex(ByVal p_NewIndex As Integer)
        m_CollectionIndex = p_NewIndex
    End Sub

    Public Overrides ReadOnly Property CollectionIndex As Integer
        Get
            Return m_CollectionIndex
        End Get
    End Property

#End Region ' Construction

#Region "  Retrieving and setting  "

    Public Overrides Property ConstraintType() As OptimizerConstraintType
        Get
            Return m_ConstraintType
        End Get
        Set(ByVal value As OptimizerConstraintType)
            m_ConstraintType = value
        End Set
    End Property

    Public Overrides Property EntryMode() As OptimizerConstraintEntryMode
        Get
            Return m_EntryMode
        End Get

        Set(ByVal value As OptimizerConstraintEntryMode)
            m_EntryMode = value
        End Set
    End Property

    Public Overrides Property Description() As String
        Get
            Return m_Description
        End Get
        Set(ByVal value As String)
            m_Description = value
        End Set
    End Property

    Public Overrides Property Precision() As Double
        Get
            Return m_Precision
        End Get
        Set(ByVal value As Double)
            m_Precision = value
        End Set
    End Property

    ''' <summary>
    ''' -1 is the marker for automatic precision, and ResetToFactoryDefaults stores exactly -1, so a
    ''' freshly reset constraint reports True here until Precision is set to another value.
    ''' </summary>
    Public Overrides ReadOnly Property PrecisionIsAutomatic() As Boolean
        Get
            Return Precision = -1
        End Get
    End Property

    Public Overrides Property Enabled() As Boolean
        Get
            Return m_Enabled
        End Get

        Set(ByVal value As Boolean)
            m_Enabled = value
        End Set
    End Property

    Public Overrides Property UseForEfficientFrontier As Boolean
        Get
            Return m_UseForEfficientFrontier
        End Get
        Set(ByVal value As Boolean)
            m_UseForEfficientFrontier = value
        End Set
    End Property

    ''' <summary>
    ''' Both getter and setter throw unless EntryMode is already Simple, so callers must set
    ''' EntryMode first and then the ranges.
    ''' </summary>
    Public Overrides Property SimpleEntry_ConstrainedRange() As Range
        Get
            Dim p_Message As String = "Property only available for simple entry mode constraints."
            If Me.EntryMode <> OptimizerConstraintEntryMode.Simple Then Throw New PalException(p_Message)
            Return m_SimpleEntry_ConstrainedRange
        End Get

        Set(ByVal value As Range)
            Dim p_Message As String = "Property only available for simple entry mode constraints."
            If Me.EntryMode <> OptimizerConstraintEntryMode.Simple Then Throw New PalException(p_Message)
            m_SimpleEntry_ConstrainedRange = value
            ' Assigning a real range clears the deleted flag, while assigning Nothing leaves the
            ' flag as it was, so a constraint can report a deleted range and hold Nothing at the
            ' same time.
            If value IsNot Nothing Then
                m_ConstrainedRange_GotDeleted = False
            End If
        End Set
    End Property

    ''' <summary>
    ''' Returns NaN whenever a left range is set, so a caller can tell a constant bound from a range
    ''' bound; for example, after SimpleEntry_LeftValueOrRange_Set receives a Range, this property
    ''' reads NaN even though an older constant is still stored in the field.
    ''' </summary>
    Public Overrides ReadOnly Property SimpleEntry_LeftValue() As Double
        Get
            Dim p_Message As String = "Property only available for simple entry mode constraints."
            If Me.EntryMode <> OptimizerConstraintEntryMode.Simple Then Throw New PalException(p_Message)
            If m_SimpleEntry_LeftRange IsNot Nothing Then Return Double.NaN
            Return m_SimpleEntry_LeftValue
        End Get
    End Property

    Public Overrides ReadOnly Property SimpleEntry_LeftRange() As Range
        Get
            Dim p_Message As String = "Property only available for simple entry mode constraints."
            If Me.EntryMode <> OptimizerConstraintEntryMode.Simple Then Throw New PalException(p_Message)
            Return m_SimpleEntry_LeftRange
        End Get
    End Property

    ''' <summary>
    ''' Mirrors SimpleEntry_LeftValue for the right bound: NaN while a right range is set, otherwise
    ''' the stored constant.
    ''' </summary>
    Public Overrides ReadOnly Property SimpleEntry_RightValue() As Double
        Get
            Dim p_Message As String = "Property only available for simple entry mode constraints."
            If Me.EntryMode <> OptimizerConstraintEntryMode.Simple Then Throw New PalException(p_Message)
            If m_SimpleEntry_RightRange IsNot Nothing Then Return Double.NaN
            Return m_SimpleEntry_RightValue
        End Get
    End Property

    Public Overrides ReadOnly Property SimpleEntry_RightRange() As Range
        Get
            Dim p_Message As String = "Property only available for simple entry mode constraints."
            If Me.EntryMode <> OptimizerConstraintEntryMode.Simple Then Throw New PalException(p_Message)
            Return m_SimpleEntry_RightRange
        End Get
    End Property

    Public Overrides Property SimpleEntry_LeftOperator() As OptimizerConstraintOperator
        Get
            Dim p_Message As String = "Property only available for simple entry mode constraints."
            If Me.EntryMode <> OptimizerConstraintEntryMode.Simple Then Throw New PalException(p_Message)
            Return m_SimpleEntry_LeftOperator
        End Get
        Set(ByVal value As OptimizerConstraintOperator)
            Dim p_Message As String = "Property only available for simple entry mode constraints."
            If Me.EntryMode <> OptimizerConstraintEntryMode.Simple Then Throw New PalException(p_Message)
            m_SimpleEntry_LeftOperator = value
        End Set
    End Property

    Public Overrides Property SimpleEntry_RightOperator() As OptimizerConstraintOperator
        Get
            Dim p_Message As String = "Property only available for simple entry mode constraints."
            If Me.EntryMode <> OptimizerConstraintEntryMode.Simple Then Throw New PalException(p_Message)
            Return m_SimpleEntry_RightOperator
        End Get
        Set(ByVal value As OptimizerConstraintOperator)
            Dim p_Message As String = "Property only available for simple entry mode constraints."
            If Me.EntryMode <> OptimizerConstraintEntryMode.Simple Then Throw New PalException(p_Message)
            m_SimpleEntry_RightOperator = value
        End Set
    End Property

    ''' <summary>
    ''' The three GotDeleted flags are written by the constructor, by the range setters and by
    ''' SetInternalFlags; reading them is also limited to simple-mode constraints.
    ''' </summary>
    Public ReadOnly Property SimpleEntry_ConstrainedRange_GotDeleted As Boolean
        Get
            Dim p_Message As String = "Property only available for simple entry mode constraints."
            If Me.EntryMode <> OptimizerConstraintEntryMode.Simple Then Throw New PalException(p_Message)
            Return m_ConstrainedRange_GotDeleted
        End Get
    End Property

    Public ReadOnly Property SimpleEntry_LeftRange_GotDeleted As Boolean
        Get
            Dim p_Message As String = "Property only available for simple entry mode constraints."
            If Me.EntryMode <> OptimizerConstraintEntryMode.Simple Then Throw New PalException(p_Message)
            Return m_LeftRange_GotDeleted
        End Get
    End Property

    Public ReadOnly Property SimpleEntry_RightRange_GotDeleted As Boolean
        Get
            Dim p_Message As String = "Property only available for simple entry mode constraints."
            If Me.EntryMode <> OptimizerConstraintEntryMode.Simple Then Throw New PalException(p_Message)
            Return m_RightRange_GotDeleted
        End Get
    End Property

    ''' <summary>
    ''' Set only by SetInternalFlags from a formula-mode workbook constraint; it has no simple-mode
    ''' guard.
    ''' </summary>
    Public ReadOnly Property Formula_HasMissingReference As Boolean
        Get
            Return m_FormulaHasMissingReference
        End Get
    End Property

    ''' <summary>
    ''' The default property lets callers write constraint(True) for the local-format formula and
    ''' constraint(False) for the US one.
    ''' </summary>
    Default Public Overrides Property Formula_FormulaEntryMode(ByVal p_LocalFormat As Boolean) As String
        Get
            If p_LocalFormat Then Return m_FormulaEntryMode_Formula_Local Else Return m_FormulaEntryMode_Formula_US
        End Get
        Set(ByVal value As String)
            ' Whichever format is written, the other is recomputed through ExcelLocalization, so
            ' the two fields stay a translated pair; this needs m_ModelInMemory.Context to be
            ' available at the time of the call.
            If (p_LocalFormat) Then
                m_FormulaEntryMode_Formula_Local = value
                m_FormulaEntryMode_Formula_US = m_ModelInMemory.Context.ExcelLocalization.TranslateFormula(value, TranslateFormulaMode.LocalToUS)
            Else
                m_FormulaEntryMode_Formula_Local = m_ModelInMemory.Context.ExcelLocalization.TranslateFormula(value, TranslateFormulaMode.USToLocal)
                m_FormulaEntryMode_Formula_US = value
            End If
        End Set
    End Property

    Public Overloads ReadOnly Property FormulaToDisplay(ByVal p_OmitActiveSheetName As Boolean, ByVal p_LocalFormat As Boolean) As String
        Get
            ' Both operands of And are always evaluated here. Plain simple constraints pass index
            ' 0 and no date check, whereas the atomic path in
            ' StoreAtomicConstraintInformation_OriginalSimpleMode passes a 1-based cell index and
            ' a computed date flag.
            If Me.EntryMode = OptimizerConstraintEntryMode.Simple And Not Me.UseForEfficientFrontier Then
                Return SimpleOptConstraintToDisplayFormula(m_ModelInMemory.Context, p_LocalFormat, Not p_OmitActiveSheetName, 0, False)
            Else
                ' A simple constraint used for the efficient frontier takes a separate display
                ' path, even though its stored entry mode is still Simple.
                If Me.EntryMode = OptimizerConstraintEntryMode.Simple And Me.UseForEfficientFrontier Then
                    Return EFDisplayFormula(p_LocalFormat, p_OmitActiveSheetName, False)
                ElseIf p_OmitActiveSheetName Then
                    ' Need to remove sheet name from reference.
                    Return RunningExcelSimLibContext.FullyDequalifyFormula(XLRange.Cell(CType(m_ModelInMemory.ExcelWorkbook.ActiveSheet, Microsoft.Office.Interop.Excel.Worksheet), 1, 1), Formula_FormulaEntryMode(p_LocalFormat), p_LocalFormat)
                Else
                    ' Formula-mode text is returned exactly as stored in the requested format,
                    ' with sheet names left in.
                    Return Formula_FormulaEntryMode(p_LocalFormat)
                End If
            End If
        End Get
    End Property

    ''' <summary>
    ''' Works like Formula_FormulaEntryMode: setting either format recomputes the other through the
    ''' context's localization, so ResetToFactoryDefaults can set only the US text and still get the
    ''' local one.
    ''' </summary>
    Public Overrides Property PenaltyFunctionFormula(ByVal p_LocalFormat As Boolean) As String
        Get
            If p_LocalFormat Then Return m_PenaltyFunctionFormula_Local Else Return m_PenaltyFunctionFormula_US
        End Get
        Set(ByVal value As String)
            If p_LocalFormat Then
                m_PenaltyFunctionFormula_Local = value
                m_PenaltyFunctionFormula_US = m_ModelInMemory.Context.ExcelLocalization.TranslateFormula(value, TranslateFormulaMode.LocalToUS)
            Else
                m_PenaltyFunctionFormula_Local = m_ModelInMemory.Context.ExcelLocalization.TranslateFormula(value, TranslateFormulaMode.USToLocal)
                m_PenaltyFunctionFormula_US = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Both branches read the local-format penalty formula, and the dequalify call is told the text
    ''' is local; the relative reference is cell A1 of the active worksheet.
    ''' </summary>
    Public Overloads ReadOnly Property PenaltyFunctionFormulaToDisplay(ByVal p_OmitActiveSheetName As Boolean, ByVal p_LocalFormat As Boolean) As String
        Get
            If p_OmitActiveSheetName Then
                ' Need to remove sheet name from reference.
                Return RunningExcelSimLibContext.FullyDequalifyFormula(XLRange.Cell(CType(m_ModelInMemory.ExcelWorkbook.ActiveSheet, Microsoft.Office.Interop.Excel.Worksheet), 1, 1), m_PenaltyFunctionFormula_Local, True)
            Else
                Return m_PenaltyFunctionFormula_Local
            End If
        End Get
    End Property

    Public Overrides Property EF_LocationOfConstrainingValues As OptimizerLocationOfEfficientFrontierConstrainingValues
        Get
            Return m_EF_LocationOfConstrainingValues
        End Get
        Set(ByVal value As OptimizerLocationOfEfficientFrontierConstrainingValues)
            m_EF_LocationOfConstrainingValues = value
        End Set
    End Property

    Public Overrides Property EF_MinimumConstrainingValue As Double
        Get
            Return m_EF_MinimumConstrainingValue
        End Get
        Set(ByVal value As Double)
            m_EF_MinimumConstrainingValue = value
        End Set
    End Property

    Public Overrides Property EF_MaximumConstrainingValue As Double
        Get
            Return m_EF_MaximumConstrainingValue
        End Get
        Set(ByVal value As Double)
            m_EF_MaximumConstrainingValue = value
        End Set
    End Property

    Public Overrides Property EF_NumberOfConstrainingValuesBetweenMinAndMax As Integer
        Get
            Return m_EF_NumberOfConstrainingValuesBetweenMinAndMax
        End Get
        Set(ByVal value As Integer)
            m_EF_NumberOfConstrainingValuesBetweenMinAndMax = value
        End Set
    End Property

    Public Overrides Property EF_ExcelRangeWithConstrainingValues As Range
        Get
            Return m_EF_ExcelRangeWithConstrainingValues
        End Get
        Set(ByVal value As Range)
            m_EF_ExcelRangeWithConstrainingValues = value
        End Set
    End Property

    Public Overrides Property EF_NumberOfConstrainingValuesListed As Integer
        Get
            Return m_EF_NumberOfConstrainingValuesListed
        End Get
        Set(ByVal value As Integer)
            m_EF_NumberOfConstrainingValuesListed = value
        End Set
    End Property

    ''' <summary>
    ''' Returns and stores the list reference itself, so a caller that edits the returned list
    ''' changes this constraint's list.
    ''' </summary>
    Public Overrides Property EF_ConstrainingValuesFromList As List(Of Double)
        Get
            Return m_EF_ListOfConstrainingValues
        End Get
        Set(ByVal value As List(Of Double))
            m_EF_ListOfConstrainingValues = value
        End Set
    End Property

    ''' <summary>
    ''' A Range argument replaces the left range and leaves the stored constant alone; any other
    ''' argument clears the range and stores the value as the constant. The deleted flag is cleared
    ''' only by a real range or a non-NaN number, so passing Double.NaN keeps an earlier deletion
    ''' visible.
    ''' </summary>
    Public Overrides Sub SimpleEntry_LeftValueOrRange_Set(ByVal p_NewValue As Object)
        ' Called by the UI to record what the user enters.  Nothing is being copied here.
        If TypeOf p_NewValue Is Range Then
            m_SimpleEntry_LeftRange = CType(p_NewValue, Range)
            If CType(p_NewValue, Range) IsNot Nothing Then
                m_LeftRange_GotDeleted = False
            End If
        Else
            m_SimpleEntry_LeftRange = Nothing
            m_SimpleEntry_LeftValue = p_NewValue
            If Not Double.IsNaN(CType(p_NewValue, Double)) Then
                m_LeftRange_GotDeleted = False
            End If
        End If
    End Sub ' SimpleEntry_LeftValueOrRange_Set

    ''' <summary>
    ''' Same rules as SimpleEntry_LeftValueOrRange_Set, applied to the right bound and its deleted
    ''' flag.
    ''' </summary>
    Public Overrides Sub SimpleEntry_RightValueOrRange_Set(ByVal p_NewValue As Object)
        ' Called by the UI to record what the user enters.  Nothing is being copied here.
        If TypeOf p_NewValue Is Range Then
            m_SimpleEntry_RightRange = CType(p_NewValue, Range)
            If CType(p_NewValue, Range) IsNot Nothing Then
                m_RightRange_GotDeleted = False
            End If
        Else
            m_SimpleEntry_RightRange = Nothing
            m_SimpleEntry_RightValue = p_NewValue
            If Not Double.IsNaN(CType(p_NewValue, Double)) Then
                m_RightRange_GotDeleted = False
            End If
        End If
    End Sub ' SimpleEntry_RightValueOrRange_Set

#End Region ' Retrieving and Setting

    ''' <summary>
    ''' A per-trial flag with no mode guard; this class never writes it itself.
    ''' </summary>
    Public Property IsMetOnCurrentTrial As Boolean
        Get
            Return m_IsMetOnCurrentTrial
        End Get
        Set(ByVal value As Boolean)
            m_IsMetOnCurrentTrial = value
        End Set
    End Property

#Region "  Storing atomic constraint information  "

    ''' <summary>
    ''' Dispatches on the stored EntryMode, so a simple constraint that is shown with the
    ''' efficient-frontier formula still expands through the simple-mode routine.
    ''' </summary>
    Friend Sub StoreAtomicConstraintInformation(ByVal p_Context As EvolverContext)
        ' Converts vectors to array constraints if not already done, then converts arrays to atomic constraints and puts them into OptRunInfo.AtomicConstraintObjects

        If EntryMode = OptimizerConstraintEntryMode.Simple Then 'remember the optconstraint is simple even if for the ef it looks like an entry mode formula constraint
            StoreAtomicConstraintInformation_OriginalSimpleMode(p_Context)
        Else
            StoreAtomicConstraintInformation_OriginalFormulaMode(p_Context)
        End If

    End Sub ' StoreAtomicConstraintInformation

    ''' <summary>
    ''' Counts the new constraint as hard or soft, then numbers it Count + 1 before appending it, so
    ''' numbers start at 1 and match the object's 1-based position in AtomicConstraintObjects; for
    ''' example, with 4 objects already stored the new one gets number 5.
    ''' </summary>
    Private Function AddAndInitializeAtomicConstraint(ByVal p_Context As EvolverContext) As OptAtomicConstraint
        Dim p_OptRunInfo As OptRunInfo = p_Context.OptRunInfo

        If ConstraintType = OptimizerConstraintType.Hard Then
            p_OptRunInfo.AtomicConstraintHardCount += 1
        Else
            p_OptRunInfo.AtomicConstraintSoftCount += 1
        End If

        Dim p_AtomicConstraint As New OptAtomicConstraint(p_Context, p_OptRunInfo.AtomicConstraintObjects.Count + 1, Me)
        p_OptRunInfo.AtomicConstraintObjects.Add(p_AtomicConstraint)

        p_OptRunInfo = Nothing
        AddAndInitializeAtomicConstraint = p_AtomicConstraint
    End Function ' AddAndInitializeAtomicConstraint

    ''' <summary>
    ''' Expands the simple constraint cell by cell. Each constrained cell becomes either one
    ''' simple-mode atomic constraint holding numeric bounds, or up to two formula-mode atomic
    ''' constraints (one per operator that is not None) that refer to the bound cells by address.
    ''' </summary>
    Private Sub StoreAtomicConstraintInformation_OriginalSimpleMode(ByVal p_Context As EvolverContext)

        Dim p_LeftRanges() As Range = Nothing, p_RightRanges() As Range = Nothing
        Dim p_CurrentCell As Range, p_CurrentIndex As Integer, p_AtomicConstraint As OptAtomicConstraint = Nothing, p_DoMacrosExist As Boolean
        Dim p_LeftFormula As String = "", p_LeftValue As Double, p_RightFormula As String, p_RightValue As Double

        ' All three per-cell arrays are sized from the constrained range. The left and right
        ' ranges are paired with it cell by cell in enumeration order, so they are expected to
        ' have the same cell count as the constrained range. CInt raises an overflow if CountLarge
        ' exceeds the Integer range.
        Dim p_ConstrainedCells(CInt(SimpleEntry_ConstrainedRange.Cells.CountLarge) - 1) As Range
        Dim p_FormulasOrAdjustablesInLeft(CInt(SimpleEntry_ConstrainedRange.Cells.CountLarge) - 1) As Boolean, p_FormulasOrAdjustablesInRight(CInt(SimpleEntry_ConstrainedRange.Cells.CountLarge) - 1) As Boolean,
            p_DoDateCheck As Boolean

        ' Copies the enumerated cells into an array so the main loop below can pair them by
        ' position with the left and right bound cells.
        p_CurrentIndex = 0
        For Each p_CurrentCell In SimpleEntry_ConstrainedRange.Cells
            p_ConstrainedCells(p_CurrentIndex) = p_CurrentCell
            p_CurrentIndex += 1
        Next

        If SimpleEntry_LeftRange IsNot Nothing Then
            ReDim p_LeftRanges(CInt(SimpleEntry_LeftRange.Cells.CountLarge) - 1)
            p_CurrentIndex = 0
            For Each p_CurrentCell In SimpleEntry_LeftRange.Cells
                p_LeftRanges(p_CurrentIndex) = p_CurrentCell
                ' A bound cell is flagged when it holds a formula or contains adjustable cells;
                ' either one forces that constrained cell onto the formula path below.
                p_FormulasOrAdjustablesInLeft(p_CurrentIndex) = CBool(p_CurrentCell.HasFormula) Or OptUtilsGeneral.RangeContainsAdjustableCells(m_ModelInMemory, p_CurrentCell, False)
                p_CurrentIndex += 1
            Next
        End If
        If SimpleEntry_RightRange IsNot Nothing Then
            ReDim p_RightRanges(CInt(SimpleEntry_RightRange.Cells.CountLarge) - 1)
            p_CurrentIndex = 0
            For Each p_CurrentCell In SimpleEntry_RightRange.Cells
                p_RightRanges(p_CurrentIndex) = p_CurrentCell
                p_FormulasOrAdjustablesInRight(p_CurrentIndex) = CBool(p_CurrentCell.HasFormula) Or OptUtilsGeneral.RangeContainsAdjustableCells(m_ModelInMemory, p_CurrentCell, False)
                p_CurrentIndex += 1
            Next
        End If

        ' One flag for the whole constraint: when such macros exist, every constrained cell goes
        ' through the formula path.
        p_DoMacrosExist = m_ModelInMemory.OptimizationSettings.Macro.ThereAreMacrosNotCountingFinishMacro

        For p_CurrentIndex = 0 To CInt(SimpleEntry_ConstrainedRange.Cells.CountLarge) - 1 ' Do each constrained range cell.

            ' The formula path writes the bound as a cell address into a formula, while the simple
            ' path at the end of the loop reads the bound cell's value once, now. For example,
            ' with constrained range A1:A3, both operators set and constant bounds, this yields 3
            ' simple atomics; if the left bounds are formulas, each cell becomes 2 formula
            ' atomics, giving 6.
            If p_DoMacrosExist Or p_FormulasOrAdjustablesInLeft(p_CurrentIndex) Or p_FormulasOrAdjustablesInRight(p_CurrentIndex) Then

                ' Need to break up the original constraint into two atomic constraints, left and right.  Write formulas for both.
                If SimpleEntry_LeftOperator <> OptimizerConstraintOperator.None Then
                    p_AtomicConstraint = AddAndInitializeAtomicConstraint(p_Context)
                    p_AtomicConstraint.RuntimeMode = OptimizerConstraintEntryMode.Formula
                    ' A constant bound goes in as a number with an empty formula string; a range
                    ' bound goes in as the address of the paired cell with 0 as the unused number.
                    If SimpleEntry_LeftRange Is Nothing Then
                        p_LeftFormula = ""
                        p_LeftValue = SimpleEntry_LeftValue
                    Else
                        ' The external, absolute A1 address includes the workbook and sheet, so
                        ' the generated formula still resolves regardless of which sheet is
                        ' active.
                        p_LeftFormula = p_LeftRanges(p_CurrentIndex).Address(True, True, XlReferenceStyle.xlA1, True)
                        p_LeftValue = 0
                    End If
                    ' Only the left half is filled in; the right operator is None with an empty
                    ' formula, so this atomic constraint checks a single bound.
                    p_AtomicConstraint.RuntimeFormulaUS = OptUtilsGeneral.SimpleConstraintToFormula(p_Context, p_LeftFormula, p_LeftValue, SimpleEntry_LeftOperator, p_ConstrainedCells(p_CurrentIndex).Address(True, True, XlReferenceStyle.xlA1, True), OptimizerConstraintOperator.None, 0, "", False, False)

                    ' The display text is built from the US runtime formula with the active
                    ' worksheet as reference, and its leading "=" is removed; it also serves as
                    ' the description.
                    p_AtomicConstraint.AtomicFormula = StringUtil.RemoveLeadingString(FormulaUtil.PrepareStoredFormulaForDisplay(p_Context, p_AtomicConstraint.RuntimeFormulaUS, True, CType(p_Context.OptRunInfo.ModelInWorkbook.ExcelWorkbook.ActiveSheet, Microsoft.Office.Interop.Excel.Worksheet), False), "=")
                    p_AtomicConstraint.AtomicDescription = p_AtomicConstraint.AtomicFormula
                End If
                If SimpleEntry_RightOperator <> OptimizerConstraintOperator.None Then
                    p_AtomicConstraint = AddAndInitializeAtomicConstraint(p_Context)
                    p_AtomicConstraint.RuntimeMode = OptimizerConstraintEntryMode.Formula
                    If SimpleEntry_RightRange Is Nothing Then
                        p_RightFormula = ""
                        p_RightValue = SimpleEntry_RightValue
                    Else
                        p_RightFormula = p_RightRanges(p_CurrentIndex).Address(True, True, XlReferenceStyle.xlA1, True)
                        p_RightValue = 0
                    End If
                    ' The mirror of the left case: the left slots are blanked and only the right
                    ' operator, value or address is filled in.
                    p_AtomicConstraint.RuntimeFormulaUS = OptUtilsGeneral.SimpleConstraintToFormula(p_Context, "", 0, OptimizerConstraintOperator.None, p_ConstrainedCells(p_CurrentIndex).Address(True, True, XlReferenceStyle.xlA1, True), SimpleEntry_RightOperator, p_RightValue, p_RightFormula, False, False)
                    p_AtomicConstraint.AtomicFormula = StringUtil.RemoveLeadingString(FormulaUtil.PrepareStoredFormulaForDisplay(p_Context, p_AtomicConstraint.RuntimeFormulaUS, True, CType(p_Context.OptRunInfo.ModelInWorkbook.ExcelWorkbook.ActiveSheet, Microsoft.Office.Interop.Excel.Worksheet), False), "=")
                    p_AtomicConstraint.AtomicDescription = p_AtomicConstraint.AtomicFormula
                End If

            Else

                ' Just work directly with left value and right value.
                p_AtomicConstraint = AddAndInitializeAtomicConstraint(p_Context)
                ' Simple mode keeps numeric bounds on the atomic constraint instead of a formula.
                p_AtomicConstraint.RuntimeMode = OptimizerConstraintEntryMode.Simple
                p_AtomicConstraint.SimpleEntry_ConstrainedCell = p_ConstrainedCells(p_CurrentIndex)
                If SimpleEntry_LeftRange Is Nothing Then
                    p_AtomicConstraint.SimpleEntry_LeftValue = SimpleEntry_LeftValue
                Else
                    p_CurrentCell = p_LeftRanges(p_CurrentIndex)
                    ' Range bounds are read as numbers here, with NaN as the fallback; the
                    ' defining cell is also recorded in the report information.
                    p_AtomicConstraint.SimpleEntry_LeftValue = XLRange.CellToDouble(p_CurrentCell, Double.NaN)
                    ' Add the cell to the list of cells (in EvolverResults) that contain simple constraint limits.
                    ' The translation from sheet name to index will be done later.
                    p_Context.OptRunInfo.CurrentOptModel.Results.ReportInformation.AddCellToSimpleConstraintDefiningCells(p_CurrentCell)
                End If
                If SimpleEntry_RightRange Is Nothing Then
                    p_AtomicConstraint.SimpleEntry_RightValue = SimpleEntry_RightValue
                Else
                    p_CurrentCell = p_RightRanges(p_CurrentIndex)
                    p_AtomicConstraint.SimpleEntry_RightValue = XLRange.CellToDouble(p_CurrentCell, Double.NaN)
                    ' Add the cell to the list of cells (in EvolverResults) that contain simple constraint limits.
                    ' The translation from sheet name to index will be done later.
                    p_Context.OptRunInfo.CurrentOptModel.Results.ReportInformation.AddCellToSimpleConstraintDefiningCells(p_CurrentCell)
                End If

                ' The date check starts on and is turned off if the constrained cell, or any part
                ' of the left or right range, is date-typed; the left and right tests look at the
                ' whole range, not just the paired cell.
                p_DoDateCheck = True
                If XLRange.IsDateType(p_AtomicConstraint.SimpleEntry_ConstrainedCell) Then p_DoDateCheck = False
                If SimpleEntry_LeftRange IsNot Nothing Then
                    If XLRange.IsDateType(SimpleEntry_LeftRange) Then
                        p_DoDateCheck = False
                    End If
                End If
                If SimpleEntry_RightRange IsNot Nothing Then
                    If XLRange.IsDateType(SimpleEntry_RightRange) Then
                        p_DoDateCheck = False
                    End If
                End If

                ' The 1-based cell index selects which constrained cell the display formula
                ' describes; for example, the third cell passes 3.
                p_AtomicConstraint.AtomicFormula = StringUtil.RemoveLeadingString(SimpleOptConstraintToDisplayFormula(p_Context, True, False, CInt(p_CurrentIndex + 1), p_DoDateCheck), "=")
                ' The user's description is used only when the constraint covers exactly one cell
                ' and the description is not empty; multi-cell constraints always show the
                ' per-cell formula.
                If (CInt(SimpleEntry_ConstrainedRange.Cells.CountLarge) = 1) And Description <> "" Then
                    p_AtomicConstraint.AtomicDescription = Description
                Else
                    p_AtomicConstraint.AtomicDescription = p_AtomicConstraint.AtomicFormula
                End If

            End If

        Next p_CurrentIndex

    End Sub ' StoreAtomicConstraintInformation_OriginalSimpleMode

    ''' <summary>
    ''' A formula constraint always becomes exactly one formula-mode atomic constraint. Its runtime
    ''' formula starts from the US text, while its display text comes from the stored local text.
    ''' </summary>
    Private Sub StoreAtomicConstraintInformation_OriginalFormulaMode(ByVal p_Context As EvolverContext)
        ' Converts formula constraint into atomic constraint.
        Dim p_DoMacrosExist As Boolean = m_ModelInMemory.OptimizationSettings.Macro.ThereAreMacrosNotCountingFinishMacro
        Dim p_StoredFormula As String = ""
        Dim p_AtomicConstraint As OptAtomicConstraint = Nothing

        p_AtomicConstraint = AddAndInitializeAtomicConstraint(p_Context)
        p_AtomicConstraint.RuntimeMode = OptimizerConstraintEntryMode.Formula
        ' The US-format text is handed to GetSeparableFormulaFromCell before it becomes the
        ' runtime formula.
        p_StoredFormula = Formula_FormulaEntryMode(False)
        OptUtilsConstraints.GetSeparableFormulaFromCell(p_Context, p_StoredFormula)
        p_AtomicConstraint.RuntimeFormulaUS = p_StoredFormula
        p_AtomicConstraint.AtomicFormula = StringUtil.RemoveLeadingString(Formula_FormulaEntryMode(True), "=") ' Don't call PrepareStoredFormulaForDisplay because the local formula was already computed and we would lose localization.
        ' An empty description falls back to the local formula without its "=".
        If Description = "" Then
            p_AtomicConstraint.AtomicDescription = p_AtomicConstraint.AtomicFormula
        Else
            p_AtomicConstraint.AtomicDescription = Description
        End If

        ' The workbook collection is addressed at m_CollectionIndex + 1, so this object's index 0
        ' reaches entry 1 there.
        Dim p_FormulaCell = p_Context.OptRunInfo.ModelInWorkbook(True).Constraints_FormulaCell(m_CollectionIndex + 1) '(Ignore the value -- call just to update the entry.)

    End Sub ' StoreAtomicConstraintInformation_OriginalFormulaMode

#End Region ' Storing atomic constrain information

#Region "  Misc private routines  "

    ''' <summary>
    ''' Establishes the defaults for every stored setting and finishes by resetting the simple-entry
    ''' fields. Because the penalty formula is assigned through its property, the model context must
    ''' already be usable when this runs.
    ''' </summary>
    Friend Sub ResetToFactoryDefaults()
        m_EF_ListOfConstrainingValues = New List(Of Double)
        m_EF_NumberOfConstrainingValuesListed = 0
        m_ConstraintType = OptimizerConstraintType.Hard
        m_EntryMode = OptimizerConstraintEntryMode.Simple
        m_Description = ""
        ' -1 is the value PrecisionIsAutomatic tests for, so the reset state is automatic
        ' precision.
        m_Precision = -1
        ' Written in US format and translated to local by the property setter. As a worked value,
        ' deviation 0 gives 100*(EXP(0)-1) = 0, and deviation 100 gives 100*(e-1), about 171.8.
        Me.PenaltyFunctionFormula(False) = "100*(EXP(deviation/100)-1)"
        ' Default efficient-frontier setup: values between 0 and 5, with 6 as the
        ' between-min-and-max count.
        m_EF_LocationOfConstrainingValues = OptimizerLocationOfEfficientFrontierConstrainingValues.BetweenMinAndMax
        m_EF_MinimumConstrainingValue = 0
        m_EF_MaximumConstrainingValue = 5
        m_EF_NumberOfConstrainingValuesBetweenMinAndMax = 6
        ResetSimpleEntrySettings()
    End Sub

    ''' <summary>
    ''' After this reset the constraint has no constrained range, no left bound, and a right
    ''' operator of LessOrEqual with constant 0.
    ''' </summary>
    Public Sub ResetSimpleEntrySettings()
        m_SimpleEntry_ConstrainedRange = Nothing
        m_SimpleEntry_LeftOperator = OptimizerConstraintOperator.None
        m_SimpleEntry_LeftRange = Nothing
        m_SimpleEntry_LeftValue = 0
        m_SimpleEntry_RightOperator = OptimizerConstraintOperator.LessOrEqual
        m_SimpleEntry_RightRange = Nothing
        m_SimpleEntry_RightValue = 0
        m_SimpleEntry_StatisticToConstrain = OptimizerStatistic.Value
        m_SimpleEntry_StatisticParameter = 0
    End Sub

    ''' <summary>
    ''' Copies only the flags from the workbook constraint. For simple mode, a side's deleted flag
    ''' is copied only when that side's operator is not None; otherwise the flag keeps its current
    ''' value. For formula mode, only the missing-reference flag is copied.
    ''' </summary>
    Friend Sub SetInternalFlags(ByVal p_Constraint As OptConstraintInWorkbook)
        ' The FormulaMode and PenaltyFunction related work was done as part of the constructor of
        '   the OptConstraintInMemory object passed in.  This routine was called from just before
        '   that in SolverModelInMemory.New and didn't exist in the model in workbook so IT is
        '   the one that has to implement interpreting the constraint formulas.
        If p_Constraint.EntryMode = OptimizerConstraintEntryMode.Simple Then
            ' The constrained-range flag is copied unconditionally, since every simple constraint
            ' has a constrained range.
            m_ConstrainedRange_GotDeleted = p_Constraint.SimpleEntry_ConstrainedRange_GotDeleted
            If p_Constraint.SimpleEntry_LeftOperator <> OptimizerConstraintOperator.None Then
                m_LeftRange_GotDeleted = p_Constraint.SimpleEntry_LeftRange_GotDeleted
            End If
            If p_Constraint.SimpleEntry_RightOperator <> OptimizerConstraintOperator.None Then
                m_RightRange_GotDeleted = p_Constraint.SimpleEntry_RightRange_GotDeleted
            End If
        Else
            m_FormulaHasMissingReference = p_Constraint.FormulaHasMissingReference
        End If
    End Sub

#End Region ' Misc private routines

End Class
