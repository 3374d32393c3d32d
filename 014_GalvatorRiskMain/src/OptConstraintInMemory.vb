' Holds one optimizer constraint's settings in memory and turns them into the atomic constraints a
' run uses. The settings cover simple-entry bounds, a free-form formula, the efficient-frontier
' values and the penalty function. EntryMode selects the path: a simple constraint yields one or
' two atomic constraints per constrained cell, and a formula constraint yields exactly one. Each
' formula is kept in both US and local syntax, and setting either form recomputes the other
' through the model context's localization. The simple-entry accessors throw unless EntryMode is
' Simple, so EntryMode has to be set before them; ResetToFactoryDefaults avoids the guard by
' writing the fields directly.
Imports Microsoft.Office.Interop.Excel
Imports Galvator.DT.Core
Imports Galvator.DT.XLUtil
Imports Galvator.DT.Simulation.Excel

Partial Public Class OptConstraintInMemory

    Inherits OptConstraint

    ''' <summary>
    ''' Formula-mode text in US and local syntax; the indexed default property always writes both
    ''' together, so the pair stays in step.
    ''' </summary>
    Private m_FormulaEntryMode_Formula_US As String = ""
    Private m_FormulaEntryMode_Formula_Local As String = ""
    ''' <summary>
    ''' Penalty formula in both syntaxes, kept in step by PenaltyFunctionFormula the same way as the
    ''' formula-entry pair.
    ''' </summary>
    Private m_PenaltyFunctionFormula_US As String = ""
    Private m_PenaltyFunctionFormula_Local As String = ""

    ''' <summary>
    ''' Position of this constraint in its owning collection.
    ''' StoreAtomicConstraintInformation_OriginalFormulaMode adds one to it to find the workbook
    ''' formula cell, so UpdateCollectionIndex must be called whenever the collection is reordered.
    ''' </summary>
    Private m_CollectionIndex As Integer

    Private m_ConstraintType As OptimizerConstraintType
    Private m_EntryMode As OptimizerConstraintEntryMode
    Private m_Description As String
    Private m_EvaluationTime As OptimizerConstraintEvaluationTime
    ''' <summary>
    ''' A value of -1 means automatic precision; see PrecisionIsAutomatic and
    ''' ResetToFactoryDefaults.
    ''' </summary>
    Private m_Precision As Double
    Private m_Enabled As Boolean
    Private m_UseForEfficientFrontier As Boolean

    ''' <summary>
    ''' Efficient-frontier settings: either a min/max range with a count of points, a worksheet
    ''' range, or an explicit list of values.
    ''' </summary>
    Private m_EF_LocationOfConstrainingValues As OptimizerLocationOfEfficientFrontierConstrainingValues
    Private m_EF_MinimumConstrainingValue As Double
    Private m_EF_MaximumConstrainingValue As Double
    Private m_EF_NumberOfConstrainingValuesBetweenMinAndMax As Integer
    Private m_EF_ExcelRangeWithConstrainingValues As Range
    Private m_EF_NumberOfConstrainingValuesListed As Integer
    Private m_EF_ListOfConstrainingValues As List(Of Double)

    ''' <summary>
    ''' Simple-entry bounds. Each side holds either a range or a constant; when a range is set, the
    ''' matching value getter returns NaN instead of the stored constant.
    ''' </summary>
    Private m_SimpleEntry_ConstrainedRange As Range
    Private m_SimpleEntry_LeftOperator As OptimizerConstraintOperator
    Private m_SimpleEntry_LeftRange As Range
    Private m_SimpleEntry_LeftValue As Double
    Private m_SimpleEntry_RightOperator As OptimizerConstraintOperator
    Private m_SimpleEntry_RightRange As Range
    Private m_SimpleEntry_RightValue As Double
    Private m_SimpleEntry_StatisticToConstrain As OptimizerStatistic
    Private m_SimpleEntry_StatisticParameter As Double

    ''' <summary>
    ''' These flags record a range lost on start, as copied in by SetInternalFlags. Assigning a new
    ''' range or a non-NaN value clears the flag for that side.
    ''' </summary>
    Private m_ConstrainedRange_GotDeleted As Boolean = False
    Private m_LeftRange_GotDeleted As Boolean = False
    Private m_RightRange_GotDeleted As Boolean = False

    Private m_FormulaHasMissingReference As Boolean = False

    Private m_IsMetOnCurrentTrial As Boolean
    Private m_ModelInMemory As OptModelInMemory


    ''' <summary>
    ''' Keeps a typed reference to the in-memory model alongside the base class, because the formula
    ''' translation, display and macro lookups below go through members of OptModelInMemory.
    ''' </summary>
    Friend Sub New(
    ByVal p_Model As OptModelInMemory,
    ByVal p_CollectionIndex As Integer)

        MyBase.New(p_Model)

        m_ModelInMemory = p_Model
        m_CollectionIndex = p_CollectionIndex
        ' Enabled is the only setting given a non-default value here; the other settings keep
        ' language defaults until ResetToFactoryDefaults or the setters run.
        m_Enabled = True

    End Sub

    Friend Sub UpdateCollectionIndex(ByVal p_NewIndex As Integer)

        m_CollectionIndex = p_NewIndex

    End Sub

#Region " Control Information Properties "

    Public Overrides ReadOnly Property CollectionIndex As Integer
        Get
            Return m_CollectionIndex
        End Get
    End Property

    Public Overrides Property ConstraintType As OptimizerConstraintType
        Get
            Return m_ConstraintType
        End Get
        Set(value As OptimizerConstraintType)
            m_ConstraintType = value
        End Set
    End Property

    Public Overrides Property EntryMode As OptimizerConstraintEntryMode
        Get
            Return m_EntryMode
        End Get
        Set(value As OptimizerConstraintEntryMode)
            m_EntryMode = value
        End Set
    End Property

    Public Overrides Property Description As String
        Get
            Return m_Description
        End Get
        Set(ByVal value As String)
            m_Description = value
        End Set
    End Property

    Public Overrides Property EvaluationTime As OptimizerConstraintEvaluationTime
        Get
            Return m_EvaluationTime
        End Get
        Set(value As OptimizerConstraintEvaluationTime)
            m_EvaluationTime = value
        End Set
    End Property

    Public Overrides Property Precision As Double
        Get
            Return m_Precision
        End Get
        Set(value As Double)
            m_Precision = value
        End Set
    End Property

    Public Overrides ReadOnly Property PrecisionIsAutomatic As Boolean
        Get
            ' Compares the public Precision with -1 exactly; -1 is the value
            ' ResetToFactoryDefaults stores.
            Return Precision = -1
        End Get
    End Property

    Public Overrides Property Enabled As Boolean
        Get
            Return m_Enabled
        End Get
        Set(value As Boolean)
            m_Enabled = value
        End Set
    End Property

    Public Overrides Property UseForEfficientFrontier As Boolean
        Get
            Return m_UseForEfficientFrontier
        End Get
        Set(value As Boolean)
            m_UseForEfficientFrontier = value
        End Set
    End Property

#End Region
#Region " Model Specification - Simple Entry Properties "

    Public Overrides Property SimpleEntry_ConstrainedRange As Range
        Get
            ' Throws PalException rather than returning a value that has no meaning outside simple
            ' entry mode. Every simple-entry accessor below uses the same guard.
            If EntryMode <> OptimizerConstraintEntryMode.Simple Then
                Throw New PalException("Property only available for simple entry mode constraints.")
            End If
            Return m_SimpleEntry_ConstrainedRange
        End Get
        Set(value As Range)
            If EntryMode <> OptimizerConstraintEntryMode.Simple Then
                Throw New PalException("Property only available for simple entry mode constraints.")
            End If
            m_SimpleEntry_ConstrainedRange = value

            ' remove deleted state if restoring range
            If Not value Is Nothing Then
                m_ConstrainedRange_GotDeleted = False
            End If
        End Set
    End Property

    Public Overrides ReadOnly Property SimpleEntry_LeftValue As Double
        Get
            If EntryMode <> OptimizerConstraintEntryMode.Simple Then
                Throw New PalException("Property only available for simple entry mode constraints.")
            End If
            ' When a left range is set, the left constant has no meaning, so NaN is returned.
            ' Callers must check SimpleEntry_LeftRange first or test for NaN.
            If Not m_SimpleEntry_LeftRange Is Nothing Then
                Return Double.NaN
            End If
            Return m_SimpleEntry_LeftValue
        End Get
    End Property

    Public Overrides ReadOnly Property SimpleEntry_LeftRange As Range
        Get
            If EntryMode <> OptimizerConstraintEntryMode.Simple Then
                Throw New PalException("Property only available for simple entry mode constraints.")
            End If
            Return m_SimpleEntry_LeftRange
        End Get
    End Property

    Public Overrides ReadOnly Property SimpleEntry_RightValue As Double
        Get
            If EntryMode <> OptimizerConstraintEntryMode.Simple Then
                Throw New PalException("Property only available for simple entry mode constraints.")
            End If
            ' Same rule as the left side: a right range takes precedence, and the constant reads
            ' as NaN.
            If Not m_SimpleEntry_RightRange Is Nothing Then
                Return Double.NaN
            End If
            Return m_SimpleEntry_RightValue
        End Get
    End Property

    Public Overrides ReadOnly Property SimpleEntry_RightRange As Range
        Get
            If EntryMode <> OptimizerConstraintEntryMode.Simple Then
                Throw New PalException("Property only available for simple entry mode constraints.")
            End If
            Return m_SimpleEntry_RightRange
        End Get
    End Property

    Public Overrides Property SimpleEntry_LeftOperator As OptimizerConstraintOperator
        Get
            If EntryMode <> OptimizerConstraintEntryMode.Simple Then
                Throw New PalException("Property only available for simple entry mode constraints.")
            End If
            Return m_SimpleEntry_LeftOperator
        End Get
        Set(value As OptimizerConstraintOperator)
            If EntryMode <> OptimizerConstraintEntryMode.Simple Then
                Throw New PalException("Property only available for simple entry mode constraints.")
            End If
            m_SimpleEntry_LeftOperator = value
        End Set
    End Property

    Public Overrides Property SimpleEntry_RightOperator As OptimizerConstraintOperator
        Get
            If EntryMode <> OptimizerConstraintEntryMode.Simple Then
                Throw New PalException("Property only available for simple entry mode constraints.")
            End If
            Return m_SimpleEntry_RightOperator
        End Get
        Set(value As OptimizerConstraintOperator)
            If EntryMode <> OptimizerConstraintEntryMode.Simple Then
                Throw New PalException("Property only available for simple entry mode constraints.")
            End If
            m_SimpleEntry_RightOperator = value
        End Set
    End Property

    Public Overrides Property SimpleEntry_StatisticToConstrain As OptimizerStatistic
        Get
            If EntryMode <> OptimizerConstraintEntryMode.Simple Then
                Throw New PalException("Property only available for simple entry mode constraints.")
            End If
            Return m_SimpleEntry_StatisticToConstrain
        End Get
        Set(value As OptimizerStatistic)
            If EntryMode <> OptimizerConstraintEntryMode.Simple Then
                Throw New PalException("Property only available for simple entry mode constraints.")
            End If
            m_SimpleEntry_StatisticToConstrain = value
        End Set
    End Property

    Public Overrides Property SimpleEntry_StatisticParameter As Double
        Get
            If EntryMode <> OptimizerConstraintEntryMode.Simple Then
                Throw New PalException("Property only available for simple entry mode constraints.")
            End If
            Return m_SimpleEntry_StatisticParameter
        End Get
        Set(value As Double)
            If EntryMode <> OptimizerConstraintEntryMode.Simple Then
                Throw New PalException("Property only available for simple entry mode constraints.")
            End If
            m_SimpleEntry_StatisticParameter = value
        End Set
    End Property

    ''' <summary>
    ''' Reports whether the constrained range was flagged as deleted by SetInternalFlags. The setter
    ''' of SimpleEntry_ConstrainedRange resets it when a range is assigned.
    ''' </summary>
    Public ReadOnly Property SimpleEntry_ConstrainedRange_GotDeleted As Boolean
        Get
            If EntryMode <> OptimizerConstraintEntryMode.Simple Then
                Throw New PalException("Property only available for simple entry mode constraints.")
            End If
            Return m_ConstrainedRange_GotDeleted
        End Get
    End Property

    Public ReadOnly Property SimpleEntry_LeftRange_GotDeleted As Boolean
        Get
            If EntryMode <> OptimizerConstraintEntryMode.Simple Then
                Throw New PalException("Property only available for simple entry mode constraints.")
            End If
            Return m_LeftRange_GotDeleted
        End Get
    End Property

    Public ReadOnly Property SimpleEntry_RightRange_GotDeleted As Boolean
        Get
            If EntryMode <> OptimizerConstraintEntryMode.Simple Then
                Throw New PalException("Property only available for simple entry mode constraints.")
            End If
            Return m_RightRange_GotDeleted
        End Get
    End Property

    ''' <summary>
    ''' Unlike the simple-entry flags, this one has no entry-mode guard. SetInternalFlags only
    ''' writes it for formula-mode constraints, so in simple mode it keeps its last value.
    ''' </summary>
    Public ReadOnly Property Formula_HasMissingReference As Boolean
        Get
            Return m_FormulaHasMissingReference
        End Get
    End Property

#End Region
#Region " Model Specification - Formula Entry Property "

    Default Public Overrides Property Formula_FormulaEntryMode(p_LocalFormat As Boolean) As String
        Get
            ' Returns the stored string for the requested syntax with no translation at read time;
            ' both forms were produced when the property was set.
            If p_LocalFormat Then
                Return m_FormulaEntryMode_Formula_Local
            Else
                Return m_FormulaEntryMode_Formula_US
            End If
        End Get
        Set(value As String)
            If p_LocalFormat Then
                m_FormulaEntryMode_Formula_Local = value
                ' The local text is stored as given, and the US form is derived from it. For
                ' example, a local formula using semicolon separators gets its US counterpart with
                ' commas, as TranslateFormula produces it.
                m_FormulaEntryMode_Formula_US = m_ModelInMemory.Context.ExcelLocalization.TranslateFormula(value, TranslateFormulaMode.LocalToUS)
            Else
                ' The reverse case: the US text is authoritative, and the local copy is translated
                ' from it.
                m_FormulaEntryMode_Formula_Local = m_ModelInMemory.Context.ExcelLocalization.TranslateFormula(value, TranslateFormulaMode.USToLocal)
                m_FormulaEntryMode_Formula_US = value
            End If
        End Set
    End Property

    Public ReadOnly Property FormulaToDisplay(p_OmitActiveSheetName As Boolean, p_LocalFormat As Boolean) As String
        Get
            ' Chooses among three display routes. A simple constraint not used for the frontier
            ' goes through SimpleOptConstraintToDisplayFormula, with index 0 and the sheet name
            ' kept unless omission is requested. A simple frontier constraint goes through
            ' EFDisplayFormula. Formula mode uses the stored text.
            If (EntryMode = OptimizerConstraintEntryMode.Simple) And (Not UseForEfficientFrontier) Then
                Return SimpleOptConstraintToDisplayFormula(m_ModelInMemory.Context, p_LocalFormat, Not p_OmitActiveSheetName, 0, False)
            ElseIf (EntryMode = OptimizerConstraintEntryMode.Simple) And (UseForEfficientFrontier) Then
                Return EFDisplayFormula(p_LocalFormat, p_OmitActiveSheetName, False)
            Else
                If p_OmitActiveSheetName Then
                    ' Dequalifies relative to cell A1 of the active sheet, so references on that
                    ' sheet lose their sheet and workbook prefix, while references elsewhere keep
                    ' them.
                    Return RunningExcelSimLibContext.FullyDequalifyFormula(
                        XLRange.Cell(CType(m_ModelInMemory.ExcelWorkbook.ActiveSheet, Microsoft.Office.Interop.Excel.Worksheet), 1, 1),
                        Formula_FormulaEntryMode(p_LocalFormat),
                        p_LocalFormat
                        )
                Else
                    Return Formula_FormulaEntryMode(p_LocalFormat)
                End If
            End If
        End Get
    End Property

#End Region
#Region " Model Specification - Efficient Frontier / Penalty Function Tab "

    Public Overrides Property PenaltyFunctionFormula(p_LocalFormat As Boolean) As String
        Get
            If p_LocalFormat Then
                Return m_PenaltyFunctionFormula_Local
            Else
                Return m_PenaltyFunctionFormula_US
            End If
        End Get
        Set(p_Value As String)
            ' Mirrors Formula_FormulaEntryMode: whichever syntax is assigned is stored verbatim,
            ' and the other is translated from it through the model context.
            If p_LocalFormat Then
                m_PenaltyFunctionFormula_Local = p_Value
                m_PenaltyFunctionFormula_US = m_ModelInMemory.Context.ExcelLocalization.TranslateFormula(p_Value, TranslateFormulaMode.LocalToUS)
            Else
                m_PenaltyFunctionFormula_Local = m_ModelInMemory.Context.ExcelLocalization.TranslateFormula(p_Value, TranslateFormulaMode.USToLocal)
                m_PenaltyFunctionFormula_US = p_Value
            End If
        End Set
    End Property

    Public ReadOnly Property PenaltyFunctionFormulaToDisplay(p_OmitActiveSheetName As Boolean, p_LocalFormat As Boolean) As String
        Get
            ' Both branches return the local penalty text. The dequalify call is given True for
            ' local format and the active sheet's A1 as the reference cell, to match that text.
            If p_OmitActiveSheetName Then
                Return RunningExcelSimLibContext.FullyDequalifyFormula(
            XLRange.Cell(CType(m_ModelInMemory.ExcelWorkbook.ActiveSheet, Microsoft.Office.Interop.Excel.Worksheet), 1, 1),
            m_PenaltyFunctionFormula_Local, True
            )
            Else
                Return m_PenaltyFunctionFormula_Local
            End If
        End Get
    End Property

    Public Overrides Property EF_LocationOfConstrainingValues As OptimizerLocationOfEfficientFrontierConstrainingValues
        Get
            Return m_EF_LocationOfConstrainingValues
        End Get
        Set(value As OptimizerLocationOfEfficientFrontierConstrainingValues)
            m_EF_LocationOfConstrainingValues = value
        End Set
    End Property

    Public Overrides Property EF_MinimumConstrainingValue As Double
        Get
            Return m_EF_MinimumConstrainingValue
        End Get
        Set(value As Double)
            m_EF_MinimumConstrainingValue = value
        End Set
    End Property

    Public Overrides Property EF_MaximumConstrainingValue As Double
        Get
            Return m_EF_MaximumConstrainingValue
        End Get
        Set(value As Double)
            m_EF_MaximumConstrainingValue = value
        End Set
    End Property

    Public Overrides Property EF_NumberOfConstrainingValuesBetweenMinAndMax As Integer
        Get
            Return m_EF_NumberOfConstrainingValuesBetweenMinAndMax
        End Get
        Set(value As Integer)
            m_EF_NumberOfConstrainingValuesBetweenMinAndMax = value
        End Set
    End Property

    Public Overrides Property EF_ExcelRangeWithConstrainingValues As Range
        Get
            Return m_EF_ExcelRangeWithConstrainingValues
        End Get
        Set(value As Range)
            m_EF_ExcelRangeWithConstrainingValues = value
        End Set
    End Property

    Public Overrides Property EF_NumberOfConstrainingValuesListed As Integer
        Get
            Return m_EF_NumberOfConstrainingValuesListed
        End Get
        Set(value As Integer)
            m_EF_NumberOfConstrainingValuesListed = value
        End Set
    End Property

    ''' <summary>
    ''' The list object is stored and returned as is, so a caller that changes the returned list
    ''' changes this constraint's values too.
    ''' </summary>
    Public Overrides Property EF_ConstrainingValuesFromList As List(Of Double)
        Get
            Return m_EF_ListOfConstrainingValues
        End Get
        Set(value As List(Of Double))
            m_EF_ListOfConstrainingValues = value
        End Set
    End Property

#End Region
#Region " Parameter Setter "

    ' this is used as a parameter setter in a different project - it is not a VB property
    Public Overrides Sub SimpleEntry_LeftValueOrRange_Set(ByVal p_NewValue As Object)
        ' A Range argument becomes the left bound and clears the left deleted flag. Any other
        ' argument, including Nothing, is converted with CDbl, so Nothing becomes 0 and
        ' non-numeric text throws InvalidCastException.
        If TypeOf p_NewValue Is Range Then
            m_SimpleEntry_LeftRange = CType(p_NewValue, Range)

            ' remove deleted state if restoring range
            If Not p_NewValue Is Nothing Then
                m_LeftRange_GotDeleted = False
            End If
        Else
            ' The range is dropped first, so SimpleEntry_LeftValue then returns the stored
            ' constant instead of NaN.
            m_SimpleEntry_LeftRange = Nothing
            m_SimpleEntry_LeftValue = CDbl(p_NewValue)

            ' remove deleted state if restoring range
            If Not Double.IsNaN(CDbl(p_NewValue)) Then
                m_LeftRange_GotDeleted = False
            End If
        End If

    End Sub

    ' this is used as a parameter setter in a different project - it is not a VB property
    Public Overrides Sub SimpleEntry_RightValueOrRange_Set(ByVal p_NewValue As Object)
        ' Same contract as the left setter, applied to the right bound and its deleted flag.
        If TypeOf p_NewValue Is Range Then
            m_SimpleEntry_RightRange = CType(p_NewValue, Range)

            ' remove deleted state if restoring range
            If Not p_NewValue Is Nothing Then
                m_RightRange_GotDeleted = False
            End If
        Else
            ' Clearing the range makes SimpleEntry_RightValue return this constant from now on.
            m_SimpleEntry_RightRange = Nothing
            m_SimpleEntry_RightValue = CDbl(p_NewValue)

            ' remove deleted state if restoring range
            If Not Double.IsNaN(CDbl(p_NewValue)) Then
                m_RightRange_GotDeleted = False
            End If
        End If

    End Sub

#End Region
#Region " Information from Last Trial "

    ''' <summary>
    ''' A per-trial result, written from outside this class. Nothing here resets it between trials.
    ''' </summary>
    Public Property IsMetOnCurrentTrial As Boolean
        Get
            Return m_IsMetOnCurrentTrial
        End Get
        Set(ByVal value As Boolean)
            m_IsMetOnCurrentTrial = value
        End Set
    End Property

#End Region
#Region " Atomic Constraint Methods "

    ''' <summary>
    ''' Entry point that expands this constraint into atomic constraints on the run info of
    ''' p_Context. Each call appends new entries and raises the hard or soft counts, so calling it
    ''' twice in one run duplicates the constraint.
    ''' </summary>
    Friend Sub StoreAtomicConstraintInformation(ByVal p_Context As RiskContext)

        If EntryMode = OptimizerConstraintEntryMode.Simple Then
            StoreAtomicConstraintInformation_OriginalSimpleMode(p_Context)
        Else
            StoreAtomicConstraintInformation_OriginalFormulaMode(p_Context)
        End If

    End Sub

    Private Function AddAndInitializeAtomicConstraint(ByVal p_Context As RiskContext) As OptAtomicConstraint
        ' All atomic constraints of a run share this OptRunInfo; the counts and list it holds are
        ' global to the run, not to this constraint.
        Dim LocalInfo As OptRunInfo = p_Context.OptRunInfo

        ' Any type other than Hard is counted as soft.
        If ConstraintType = OptimizerConstraintType.Hard Then
            LocalInfo.AtomicConstraintHardCount += 1
        Else
            LocalInfo.AtomicConstraintSoftCount += 1
        End If

        ' The atomic index is 1-based and taken from the list size before adding. With three
        ' atomic constraints already stored, this one gets index 4 and becomes the fourth entry.
        Dim AddedConstraint As New OptAtomicConstraint(p_Context, LocalInfo.AtomicConstraintObjects.Count + 1, Me)
        LocalInfo.AtomicConstraintObjects.Add(AddedConstraint)

        LocalInfo = Nothing

        Return AddedConstraint
    End Function

    Private Sub StoreAtomicConstraintInformation_OriginalSimpleMode(ByVal p_Context As RiskContext)
        Dim rngConstrained() As Range = Nothing, rngLeft() As Range = Nothing, rngRight() As Range = Nothing
        Dim Range As Range
        Dim arrPrecedents As Array = Nothing
        Dim Iterator As Integer = 0
        Dim NewAtomicConstraint As OptAtomicConstraint = Nothing
        Dim AnyRiskFound As Boolean, Formula As String = "", Value As Double

        ' The three per-cell arrays are sized by the constrained range. The left and right ranges
        ' are read by the same index, so they are expected to have the same cell count as the
        ' constrained range.
        ReDim rngConstrained(CInt(SimpleEntry_ConstrainedRange.Cells.CountLarge) - 1)
        Dim LeftRangeIsDefined() As Boolean, rightrangeisdefined() As Boolean
        ReDim LeftRangeIsDefined(CInt(SimpleEntry_ConstrainedRange.Cells.CountLarge) - 1)
        ReDim rightrangeisdefined(CInt(SimpleEntry_ConstrainedRange.Cells.CountLarge) - 1)

        ' Copies the cells into an array so that position i can be matched across the constrained,
        ' left and right ranges in the loop below.
        For Each Range In SimpleEntry_ConstrainedRange.Cells
            rngConstrained(Iterator) = Range
            Iterator += 1
        Next Range

        If SimpleEntry_LeftRange IsNot Nothing Then
            ReDim rngLeft(CInt(SimpleEntry_LeftRange.Cells.CountLarge) - 1)
            Iterator = 0
            For Each Range In SimpleEntry_LeftRange.Cells
                rngLeft(Iterator) = Range
                ' A left cell counts as defined when it holds a formula or contains adjustable
                ' cells. Such a bound can change between trials, so it cannot be read once as a
                ' constant. If there is no left range, the flags stay False.
                LeftRangeIsDefined(Iterator) = CBool(Range.HasFormula) Or OptUtilsGeneral.RangeContainsAdjustableCells(m_ModelInMemory, Range, False)
                Iterator += 1

            Next Range
        End If
        If SimpleEntry_RightRange IsNot Nothing Then
            ReDim rngRight(CInt(SimpleEntry_RightRange.Cells.CountLarge) - 1)
            Iterator = 0
            For Each Range In SimpleEntry_RightRange.Cells
                rngRight(Iterator) = Range
                ' Same test for the right cells, giving the right-hand flags used in the branch
                ' below.
                rightrangeisdefined(Iterator) = CBool(Range.HasFormula) Or OptUtilsGeneral.RangeContainsAdjustableCells(m_ModelInMemory, Range, False)
                Iterator += 1
            Next Range
        End If

        ' When the optimization settings' Macro setting is on, every cell takes the formula path,
        ' whatever its bounds contain.
        Dim PermitMacroConstraints As Boolean = m_ModelInMemory.OptimizationSettings.Macro(p_Context)

        ' One pass per constrained cell, in the cell order of the range.
        For Iterator = 0 To CInt(SimpleEntry_ConstrainedRange.Cells.CountLarge) - 1

            ' Formula path, taken when bounds may vary or Macro is on. Each used side becomes its
            ' own one-sided formula constraint, so a cell with both operators gives two atomic
            ' constraints. For example, A1:A3 with both operators gives six atomic constraints
            ' here, but only three on the simple path.
            If PermitMacroConstraints Or LeftRangeIsDefined(Iterator) Or rightrangeisdefined(Iterator) Then
                ' constraint can't be translated to an integer based linear constraint

                ' if left hand statistic is defined, translate to what would have been a one-sided constraint had it not been for the other side
                If SimpleEntry_LeftOperator <> OptimizerConstraintOperator.None Then
                    ' the left hand statistic and value or range
                    NewAtomicConstraint = AddAndInitializeAtomicConstraint(p_Context)
                    ' Marked Formula at run time even though the user entered it in simple mode,
                    ' because the bound is now a formula rather than a fixed number.
                    NewAtomicConstraint.RuntimeMode = OptimizerConstraintEntryMode.Formula

                    ' A constant bound is passed as Value with an empty formula. A range bound is
                    ' passed as its external absolute address with Value 0, so the formula refers
                    ' to the cell instead of freezing its current contents.
                    If SimpleEntry_LeftRange Is Nothing Then
                        Formula = ""
                        Value = SimpleEntry_LeftValue
                    Else
                        ' The arguments (True, True, xlA1, True) give an absolute A1 address that
                        ' includes the workbook and sheet, so the formula still resolves when
                        ' evaluated from another sheet.
                        Formula = rngLeft(Iterator).Address(True, True, XlReferenceStyle.xlA1, True)
                        Value = 0
                    End If

                    ' Left-side call: the bound goes in the left slots with this side's operator,
                    ' and the right operator is None, which makes a one-sided constraint.
                    NewAtomicConstraint.RuntimeFormulaUS = OptUtilsGeneral.SimpleConstraintToFormula(p_Context, Formula,
                                                                                   Value,
                                                                                   SimpleEntry_LeftOperator,
                                                                                  SimpleEntry_StatisticToConstrain,
                                                                                  SimpleEntry_StatisticParameter,
                                                                                  rngConstrained(Iterator).Address(True, True, XlReferenceStyle.xlA1, True),
                                                                                  OptimizerConstraintOperator.None,
                                                                                  0,
                                                                                  "",
                                                                                  False,
                                                                                  False,
                                                                                  False)

                    ' The display text is built from the US formula, prepared against the active
                    ' sheet of the workbook model, with the leading "=" stripped.
                    NewAtomicConstraint.AtomicFormula = StringUtil.RemoveLeadingString(
                        FormulaUtil.PrepareStoredFormulaForDisplay(p_Context, NewAtomicConstraint.RuntimeFormulaUS, True, CType(p_Context.OptRunInfo.ModelInWorkbook.ExcelWorkbook.ActiveSheet, Microsoft.Office.Interop.Excel.Worksheet), False), "=")

                    NewAtomicConstraint.AtomicDescription = NewAtomicConstraint.AtomicFormula

                    ' look for adjustables or uncertainties on this cell
                    Range = rngConstrained(Iterator)
                    ' The first element of the returned array is read as the flag for whether risk
                    ' precedents were found. The bound cell is then checked as well, and either
                    ' result marks the atomic constraint.
                    arrPrecedents = Dtools.RiskOptDetectRiskPrecedentsVB(p_Context, Range)
                    AnyRiskFound = CBool(arrPrecedents.GetValue(arrPrecedents.GetLowerBound(0)))
                    If SimpleEntry_LeftRange IsNot Nothing Then
                        Range = rngLeft(Iterator)
                        arrPrecedents = Dtools.RiskOptDetectRiskPrecedentsVB(p_Context, Range)
                        AnyRiskFound = AnyRiskFound OrElse CBool(arrPrecedents.GetValue(arrPrecedents.GetLowerBound(0)))
                    End If
                    NewAtomicConstraint.HasRiskPrecedents_Set(AnyRiskFound)
                End If

                ' if right hand statistic is defined, translate to what would have been a one-sided constraint had it not been for the other side
                If SimpleEntry_RightOperator <> OptimizerConstraintOperator.None Then
                    ' the right hand statistic and value or range
                    NewAtomicConstraint = AddAndInitializeAtomicConstraint(p_Context)
                    ' Right-side counterpart: the formula, value and operator go in the right-hand
                    ' slots, and the left slots are blank with operator None.
                    NewAtomicConstraint.RuntimeMode = OptimizerConstraintEntryMode.Formula

                    ' Same choice as the left side: a constant bound gives an empty formula, and a
                    ' range bound gives the cell's external address with Value 0.
                    If SimpleEntry_RightRange Is Nothing Then
                        Formula = ""
                        Value = SimpleEntry_RightValue
                    Else
                        Formula = rngRight(Iterator).Address(True, True, XlReferenceStyle.xlA1, True)
                        Value = 0
                    End If

                    ' Right-side call with the left slots empty and the left operator None. The
                    ' bound goes in the right slots with this side's operator, so the result is a
                    ' one-sided constraint on the right.
                    NewAtomicConstraint.RuntimeFormulaUS = OptUtilsGeneral.SimpleConstraintToFormula(p_Context, "",
                                                                                   0,
                                                                                   OptimizerConstraintOperator.None,
                                                                                 SimpleEntry_StatisticToConstrain,
                                                                                  SimpleEntry_StatisticParameter,
                                                                                  rngConstrained(Iterator).Address(True, True, XlReferenceStyle.xlA1, True),
                                                                                  SimpleEntry_RightOperator,
                                                                                  Value,
                                                                                  Formula,
                                                                                  False,
                                                                                  False,
                                                                                  False)

                    ' Display text is prepared the same way as for the left side: from the US
                    ' formula, with the leading "=" removed.
                    NewAtomicConstraint.AtomicFormula = StringUtil.RemoveLeadingString(
                        FormulaUtil.PrepareStoredFormulaForDisplay(p_Context, NewAtomicConstraint.RuntimeFormulaUS, True, CType(p_Context.OptRunInfo.ModelInWorkbook.ExcelWorkbook.ActiveSheet, Microsoft.Office.Interop.Excel.Worksheet), False), "=")

                    NewAtomicConstraint.AtomicDescription = NewAtomicConstraint.AtomicFormula

                    ' look for adjustables or uncertainties on this cell
                    Range = rngConstrained(Iterator)
                    ' Risk precedents are checked on the constrained cell and, if set, on the
                    ' right bound cell, and either result marks this atomic constraint.
                    arrPrecedents = Dtools.RiskOptDetectRiskPrecedentsVB(p_Context, Range)
                    AnyRiskFound = CBool(arrPrecedents.GetValue(arrPrecedents.GetLowerBound(0)))
                    If SimpleEntry_RightRange IsNot Nothing Then
                        Range = rngRight(Iterator)
                        arrPrecedents = Dtools.RiskOptDetectRiskPrecedentsVB(p_Context, Range)
                        AnyRiskFound = AnyRiskFound OrElse CBool(arrPrecedents.GetValue(arrPrecedents.GetLowerBound(0)))
                    End If
                    NewAtomicConstraint.HasRiskPrecedents_Set(AnyRiskFound)
                End If

            Else

                ' record the constraint
                NewAtomicConstraint = AddAndInitializeAtomicConstraint(p_Context)
                ' Simple path: both bounds are fixed numbers here, so one atomic constraint per
                ' cell carries both of them directly.
                NewAtomicConstraint.RuntimeMode = OptimizerConstraintEntryMode.Simple

                NewAtomicConstraint.SimpleEntry_ConstrainedCell = rngConstrained(Iterator)

                If SimpleEntry_LeftRange Is Nothing Then
                    NewAtomicConstraint.SimpleEntry_LeftValue = SimpleEntry_LeftValue
                Else
                    Range = rngLeft(Iterator)
                    ' The bound cell's current value is read once, and NaN is used when it does
                    ' not convert to a number. The cell is also recorded as a defining cell for
                    ' the results report.
                    NewAtomicConstraint.SimpleEntry_LeftValue = XLRange.CellToDouble(Range, Double.NaN)
                    p_Context.OptRunInfo.CurrentOptModel.Results.ReportInformation.AddCellToSimpleConstraintDefiningCells(Range)
                End If

                If SimpleEntry_RightRange Is Nothing Then
                    NewAtomicConstraint.SimpleEntry_RightValue = SimpleEntry_RightValue
                Else
                    Range = rngRight(Iterator)
                    ' Same handling for the right bound: the value is read now, NaN is the
                    ' fallback, and the cell is recorded for the report.
                    NewAtomicConstraint.SimpleEntry_RightValue = XLRange.CellToDouble(Range, Double.NaN)
                    p_Context.OptRunInfo.CurrentOptModel.Results.ReportInformation.AddCellToSimpleConstraintDefiningCells(Range)
                End If

                ' Stays True only if neither the constrained cell nor the whole left or right
                ' range is date-typed. The result is passed to the display formula builder.
                Dim ContrainsNonDateTypeValues As Boolean = True

                If XLRange.IsDateType(NewAtomicConstraint.SimpleEntry_ConstrainedCell) Then
                    ContrainsNonDateTypeValues = False
                End If

                If SimpleEntry_LeftRange IsNot Nothing Then
                    ' The whole left range is tested here, not just the cell paired with this
                    ' iteration.
                    If XLRange.IsDateType(SimpleEntry_LeftRange) Then
                        ContrainsNonDateTypeValues = False
                    End If
                End If

                If SimpleEntry_RightRange IsNot Nothing Then
                    If XLRange.IsDateType(SimpleEntry_RightRange) Then
                        ContrainsNonDateTypeValues = False
                    End If
                End If

                ' Builds the display text for this cell alone, with index Iterator + 1 as its
                ' 1-based position, local syntax and no sheet name.
                NewAtomicConstraint.AtomicFormula = StringUtil.RemoveLeadingString(SimpleOptConstraintToDisplayFormula _
                (p_Context, True, False, Iterator + 1, ContrainsNonDateTypeValues), "=")

                ' The user description is used only when the constraint covers exactly one cell.
                ' With several cells, each atomic constraint is labelled by its own formula so
                ' they can be told apart.
                If CInt(SimpleEntry_ConstrainedRange.Cells.CountLarge) = 1 And Description <> "" Then
                    NewAtomicConstraint.AtomicDescription = Description
                Else
                    NewAtomicConstraint.AtomicDescription = NewAtomicConstraint.AtomicFormula
                End If

                ' look for adjustables or uncertainties
                arrPrecedents = Dtools.RiskOptDetectRiskPrecedentsVB(p_Context, rngConstrained(Iterator))
                ' Unlike the formula path, only the constrained cell is checked for risk
                ' precedents, since the bounds on this path are constants already read.
                NewAtomicConstraint.HasRiskPrecedents_Set(CBool(arrPrecedents.GetValue(arrPrecedents.GetLowerBound(0))))

            End If

            ' if any uncertainty exists, make note that there are iteration constraints treated as stochastic
            If NewAtomicConstraint.TreatAsStochasticIterationConstraint Then
                ' Sets a run-wide flag. It is only ever set to True here, so one stochastic atomic
                ' constraint is enough to mark the whole run.
                p_Context.OptRunInfo.GotIterationConstraintsTreatedAsStochastic = True
            End If

        Next Iterator

    End Sub

    Private Sub StoreAtomicConstraintInformation_OriginalFormulaMode(ByVal p_Context As RiskContext)
        Dim Range As Range
        Dim arrPrecedents As Array
        Dim PermitMacroConstraints As Boolean
        Dim Formula As String = ""

        ' Read here but not used further down this method.
        PermitMacroConstraints = m_ModelInMemory.OptimizationSettings.Macro(p_Context)

        Dim NewAtomicConstraint As OptAtomicConstraint = AddAndInitializeAtomicConstraint(p_Context)
        NewAtomicConstraint.RuntimeMode = OptimizerConstraintEntryMode.Formula

        ' Starts from the US form. The value that Formula holds after GetSeparableFormulaFromCell
        ' is what becomes the runtime formula.
        Formula = Formula_FormulaEntryMode(False)
        OptUtilsConstraints.GetSeparableFormulaFromCell(p_Context, Formula)
        NewAtomicConstraint.RuntimeFormulaUS = Formula

        ' Displayed text comes from the local form, not from the processed runtime formula, so the
        ' user sees the text as entered, minus its leading "=".
        NewAtomicConstraint.AtomicFormula = StringUtil.RemoveLeadingString(Formula_FormulaEntryMode(True), "=")

        ' An empty description falls back to the formula text, so every atomic constraint has a
        ' non-empty label.
        If Description = "" Then
            NewAtomicConstraint.AtomicDescription = NewAtomicConstraint.AtomicFormula
        Else
            NewAtomicConstraint.AtomicDescription = Description
        End If

        ' The formula cell is taken from the workbook model at CollectionIndex + 1, so the two
        ' collections must list constraints in the same order. Its risk precedents decide the flag
        ' below.
        Range = p_Context.OptRunInfo.ModelInWorkbook(True).Constraints_FormulaCell(m_CollectionIndex + 1)
        arrPrecedents = Dtools.RiskOptDetectRiskPrecedentsVB(p_Context, Range)
        NewAtomicConstraint.HasRiskPrecedents_Set(CBool(arrPrecedents.GetValue(arrPrecedents.GetLowerBound(0))))
    End Sub

#End Region
#Region " Reset To Factory Defaults "

    ''' <summary>
    ''' Resets the settings fields but leaves Enabled, UseForEfficientFrontier, the formula-entry
    ''' text and the deleted and missing-reference flags unchanged.
    ''' </summary>
    Friend Sub ResetToFactoryDefaults()
        ' this routine restores an object to its factory default state.
        m_EF_ListOfConstrainingValues = New List(Of Double)
        m_EF_NumberOfConstrainingValuesListed = 0

        m_ConstraintType = OptimizerConstraintType.Hard
        ' EntryMode is written directly; the simple-entry fields are also reset directly by
        ' ResetSimpleEntrySettings, so the mode guards are never involved.
        m_EntryMode = OptimizerConstraintEntryMode.Simple

        m_Description = ""
        ' -1 makes PrecisionIsAutomatic return True.
        m_Precision = -1
        ' Goes through the property rather than the fields, so the local copy is translated at
        ' once. This needs m_ModelInMemory and its localization to be available at reset time.
        PenaltyFunctionFormula(False) = "100*(EXP(deviation/100)-1)"

        m_EvaluationTime = OptimizerConstraintEvaluationTime.Automatic
        m_EF_LocationOfConstrainingValues = OptimizerLocationOfEfficientFrontierConstrainingValues.BetweenMinAndMax
        ' Default frontier spread: six constraining values between 0 and 5.
        m_EF_MinimumConstrainingValue = 0
        m_EF_MaximumConstrainingValue = 5
        m_EF_NumberOfConstrainingValuesBetweenMinAndMax = 6


        ' reset simple entry settings
        ResetSimpleEntrySettings()

    End Sub

    ''' <summary>
    ''' Writes fields directly, so it works in any entry mode. After it, the left side is unused
    ''' (None), the right operator is LessOrEqual against 0, and the statistic is _NotDefined. The
    ''' deleted flags are left as they are.
    ''' </summary>
    Public Sub ResetSimpleEntrySettings()

        m_SimpleEntry_ConstrainedRange = Nothing
        m_SimpleEntry_LeftOperator = OptimizerConstraintOperator.None
        m_SimpleEntry_LeftRange = Nothing
        m_SimpleEntry_LeftValue = 0
        m_SimpleEntry_RightOperator = OptimizerConstraintOperator.LessOrEqual
        m_SimpleEntry_RightRange = Nothing
        m_SimpleEntry_RightValue = 0
        m_SimpleEntry_StatisticToConstrain = OptimizerStatistic._NotDefined
        m_SimpleEntry_StatisticParameter = 0

    End Sub

#End Region
#Region " Pre/Post Runtime-on-Start Functionality "

    ' this sub is used to store cross workbook reference errors that were NOT corrected on start
    Friend Sub SetInternalFlags(ByVal p_Constraint As OptConstraintInWorkbook)

        ' Copies the deleted-range flags from the workbook constraint. A side is copied only when
        ' that constraint uses it (operator not None); otherwise the current value of that flag is
        ' kept.
        If p_Constraint.EntryMode = OptimizerConstraintEntryMode.Simple Then
            m_ConstrainedRange_GotDeleted = p_Constraint.SimpleEntry_ConstrainedRange_GotDeleted
            If p_Constraint.SimpleEntry_LeftOperator <> OptimizerConstraintOperator.None Then
                m_LeftRange_GotDeleted = p_Constraint.SimpleEntry_LeftRange_GotDeleted
            End If
            If p_Constraint.SimpleEntry_RightOperator <> OptimizerConstraintOperator.None Then
                m_RightRange_GotDeleted = p_Constraint.SimpleEntry_RightRange_GotDeleted
            End If
        Else
            ' Formula-mode constraints carry one flag for a missing reference instead of the
            ' per-range flags.
            m_FormulaHasMissingReference = p_Constraint.FormulaHasMissingReference
        End If

    End Sub

#End Region

End Class
