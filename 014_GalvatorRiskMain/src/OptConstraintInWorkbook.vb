''' <summary>
''' An optimizer constraint that keeps its settings in the owning workbook model instead of in
''' fields of its own. Almost every property reads or writes one of the model's indexed
''' Constraints_* members at slot m_CollectionIndex + 1, so the object itself holds only its
''' zero-based position and the model reference. m_ModelInWorkbook(True) is evaluated again before
''' each access. Simple-entry members refuse to work unless EntryMode is Simple, and the formula
''' getter refuses to work unless EntryMode is Formula. Formula setters store a fully qualified
''' US-English form resolved against the active sheet, and the display properties turn that stored
''' text back into something readable. Efficient-frontier getters return fixed defaults until
''' EF_SettingsHaveBeenDefined is True.
''' </summary>
Public Class OptConstraintInWorkbook
    Inherits OptConstraint
    ''' <summary>
    ''' Zero-based position of this constraint in its collection, while the model's storage is
    ''' one-based. Every access therefore adds 1, so index 0 reads slot 1. If this value falls out
    ''' of step with the collection, the object silently reads and writes another constraint's
    ''' settings.
    ''' </summary>
    Private m_CollectionIndex As Integer
    ''' <summary>
    ''' Typed copy of the model also handed to the base constructor. It is kept at the
    ''' workbook-specific type so that ExcelWorkbook, Context and the Constraints_* members are
    ''' reachable without casting.
    ''' </summary>
    Private m_ModelInWorkbook As OptModelInWorkbook

    Public Sub New(p_Model As OptModelInWorkbook, ByVal p_CollectionIndex As Integer)
        MyBase.New(p_Model)
        m_ModelInWorkbook = p_Model
        m_CollectionIndex = p_CollectionIndex
    End Sub

    ''' <summary>
    ''' Lets the owning collection renumber this constraint after entries before it move. No range
    ''' check is made, so the caller must pass the constraint's real zero-based position.
    ''' </summary>
    Friend Sub UpdateCollectionIndex(NewIndex As Integer)
        m_CollectionIndex = NewIndex
    End Sub

#Region "Properties"

    Public Overrides ReadOnly Property CollectionIndex As Integer
        Get
            Return m_CollectionIndex
        End Get
    End Property

    Public Overrides Property ConstraintType As OptimizerConstraintType
        Get
            ' The type is read live from the model on each call. EvaluationTime and
            ' PenaltyFunctionFormula depend on it, so changing it changes what those members
            ' report.
            Return m_ModelInWorkbook(True).Constraints_Type(m_CollectionIndex + 1)
        End Get
        Set(value As OptimizerConstraintType)
            m_ModelInWorkbook(True).Constraints_Type(m_CollectionIndex + 1) = value
        End Set
    End Property

    Public Overrides Property EntryMode As OptimizerConstraintEntryMode
        Get
            ' Entry mode is read fresh from the model. Every simple-entry guard and formula guard
            ' below consults this value at call time, so switching the mode immediately changes
            ' which members throw.
            Return m_ModelInWorkbook(True).Constraints_EntryMode(m_CollectionIndex + 1)
        End Get
        Set(value As OptimizerConstraintEntryMode)
            m_ModelInWorkbook(True).Constraints_EntryMode(m_CollectionIndex + 1) = value
        End Set
    End Property

    Public Overrides Property Description As String
        Get
            Return m_ModelInWorkbook(True).Constraints_Description(m_CollectionIndex + 1)
        End Get
        Set(value As String)
            m_ModelInWorkbook(True).Constraints_Description(m_CollectionIndex + 1) = value
        End Set
    End Property

    ''' <summary>
    ''' Check is Hard Constraint first. 
    ''' </summary>
    Public Overrides Property EvaluationTime As OptimizerConstraintEvaluationTime
        Get
            ' Only hard constraints report the stored evaluation time. For soft constraints
            ' Automatic is returned whatever the slot holds.
            If Me.ConstraintType = OptimizerConstraintType.Hard Then
                Return m_ModelInWorkbook(True).Constraints_EvaluationTime(m_CollectionIndex + 1)
            Else
                Return OptimizerConstraintEvaluationTime.Automatic
            End If
        End Get
        Set(value As OptimizerConstraintEvaluationTime)
            ' For a non-hard constraint the requested value is discarded and Automatic is written
            ' instead. This keeps the stored slot equal to what the getter reports.
            If Me.ConstraintType = OptimizerConstraintType.Hard Then
                m_ModelInWorkbook(True).Constraints_EvaluationTime(
                                m_CollectionIndex + 1) = value
            Else
                m_ModelInWorkbook(True).Constraints_EvaluationTime(
                                m_CollectionIndex + 1) = OptimizerConstraintEvaluationTime.Automatic
            End If
        End Set
    End Property

    Public Overrides Property Precision As Double
        Get
            Return m_ModelInWorkbook(True).Constraints_Precision(m_CollectionIndex + 1)
        End Get
        Set(value As Double)
            ' Accepted values are zero, any positive number, or exactly -1, which marks automatic
            ' precision. For example, 0.001 and -1 are stored, while -0.5 raises PalException
            ' before anything is written.
            If value < 0 And value <> -1 Then
                Throw New Galvator.DT.Core.PalException("OptConstraint.Precision: invalid value passed")
            End If

            m_ModelInWorkbook(True).Constraints_Precision(m_CollectionIndex + 1) = value
        End Set
    End Property

    Public Overrides ReadOnly Property PrecisionIsAutomatic As Boolean
        Get
            ' True only when the stored value equals the -1 marker that the Precision setter lets
            ' through.
            Return Me.Precision = -1
        End Get
    End Property
    ''' <summary>
    ''' Writes the -1 marker through the Precision setter, which accepts it as its one allowed
    ''' negative value.
    ''' </summary>
    Public Sub PrecisionSetToAutomatic()
        Me.Precision = -1
    End Sub

    Public Overrides Property Enabled As Boolean
        Get
            ' The model stores a disabled flag, so the value is inverted on read and again on
            ' write. Enabled = True stores IsDisabled = False.
            Return Not m_ModelInWorkbook(True).Constraints_IsDisabled(m_CollectionIndex + 1)
        End Get
        Set(value As Boolean)
            m_ModelInWorkbook(True).Constraints_IsDisabled(m_CollectionIndex + 1) = Not value
        End Set
    End Property

    Public Overrides Property UseForEfficientFrontier As Boolean
        Get
            ' Marks whether the constraint is driven by efficient-frontier values instead of its
            ' own bounds. The in-memory collection's EF switch and atomic-information step both
            ' test this flag.
            Return m_ModelInWorkbook(True).Constraints_UseForEfficientFrontier(m_CollectionIndex + 1)
        End Get
        Set(value As Boolean)
            m_ModelInWorkbook(True).Constraints_UseForEfficientFrontier(m_CollectionIndex + 1) = value
        End Set
    End Property


#Region "Simple Entry Mode Properties"

    Public Overrides Property SimpleEntry_ConstrainedRange As Microsoft.Office.Interop.Excel.Range
        Get
            ' The same guard opens every simple-entry member. It reads EntryMode from the model
            ' first, so the entry mode must be set to Simple before these members are used.
            If Me.EntryMode <> OptimizerConstraintEntryMode.Simple Then
                Throw New Galvator.DT.Core.PalException("Property only available for simple entry mode constraints.")
            End If

            Return m_ModelInWorkbook(True).Constraints_ConstrainedRange(m_CollectionIndex + 1)
        End Get
        Set(value As Microsoft.Office.Interop.Excel.Range)
            If Me.EntryMode <> OptimizerConstraintEntryMode.Simple Then
                Throw New Galvator.DT.Core.PalException("Property only available for simple entry mode constraints.")
            End If

            ' The target workbook is found through ParentWorkbook, and the comparison is by
            ' workbook name. A range whose workbook name differs raises ArgumentException and
            ' nothing is stored.
            If DT.XLUtil.XLRange.ParentWorkbook(value).Name <> m_ModelInWorkbook.ExcelWorkbook.Name Then
                Throw New System.ArgumentException("ConstrainedRange must be in model workbook.")
            End If
            m_ModelInWorkbook(True).Constraints_ConstrainedRange(m_CollectionIndex + 1) = value
        End Set
    End Property

    Public ReadOnly Property SimpleEntry_ConstrainedRange_GotDeleted As Boolean
        Get
            If Me.EntryMode <> OptimizerConstraintEntryMode.Simple Then
                Throw New Galvator.DT.Core.PalException("Property only available for simple entry mode constraints.")
            End If

            ' Reports whether the stored constrained range reference has been deleted. The answer
            ' comes from the model.
            Return m_ModelInWorkbook(True).Constraints_ConstrainedRange_GotDeleted(m_CollectionIndex + 1)
        End Get
    End Property

    Public Overrides ReadOnly Property SimpleEntry_LeftValue As Double
        Get
            If Me.EntryMode <> OptimizerConstraintEntryMode.Simple Then
                Throw New Galvator.DT.Core.PalException("Property only available for simple entry mode constraints.")
            End If
            ' Returns the numeric left-hand bound held by the model for this slot.
            Return m_ModelInWorkbook(True).Constraints_LeftValue_Get(m_CollectionIndex + 1)
        End Get
    End Property

    Public Overrides ReadOnly Property SimpleEntry_LeftRange As Microsoft.Office.Interop.Excel.Range
        Get
            If Me.EntryMode <> OptimizerConstraintEntryMode.Simple Then
                Throw New Galvator.DT.Core.PalException("Property only available for simple entry mode constraints.")
            End If

            ' Returns the left-hand bound as a range, the counterpart of SimpleEntry_LeftValue.
            Return m_ModelInWorkbook(True).Constraints_LeftRange_Get(m_CollectionIndex + 1)
        End Get
    End Property

    ''' <summary>
    ''' Takes Object because the left bound may be given either as a number or as a range. The
    ''' model's Constraints_LeftValueOrRange_Set decides which one it received.
    ''' </summary>
    Public Overrides Sub SimpleEntry_LeftValueOrRange_Set(NewValue As Object)
        If Me.EntryMode <> OptimizerConstraintEntryMode.Simple Then
            Throw New Galvator.DT.Core.PalException("Property only available for simple entry mode constraints.")
        End If

        m_ModelInWorkbook(True).Constraints_LeftValueOrRange_Set(m_CollectionIndex + 1, NewValue)
    End Sub

    Public ReadOnly Property SimpleEntry_LeftRange_GotDeleted As Boolean
        Get
            If Me.EntryMode <> OptimizerConstraintEntryMode.Simple Then
                Throw New Galvator.DT.Core.PalException("Property only available for simple entry mode constraints.")
            End If
            ' Deletion check for the left-hand range, read from the model like the
            ' constrained-range check above.
            Return m_ModelInWorkbook(True).Constraints_LeftRange_GotDeleted(m_CollectionIndex + 1)
        End Get
    End Property

    Public Overrides ReadOnly Property SimpleEntry_RightValue As Double
        Get
            If Me.EntryMode <> OptimizerConstraintEntryMode.Simple Then
                Throw New Galvator.DT.Core.PalException("Property only available for simple entry mode constraints.")
            End If

            ' Numeric right-hand bound, mirroring the left-hand members.
            Return m_ModelInWorkbook(True).Constraints_RightValue_Get(m_CollectionIndex + 1)
        End Get
    End Property

    Public Overrides ReadOnly Property SimpleEntry_RightRange As Microsoft.Office.Interop.Excel.Range
        Get
            If Me.EntryMode <> OptimizerConstraintEntryMode.Simple Then
                Throw New Galvator.DT.Core.PalException("Property only available for simple entry mode constraints.")
            End If
            Return m_ModelInWorkbook(True).Constraints_RightRange_Get(m_CollectionIndex + 1)
        End Get
    End Property

    Public Overrides Sub SimpleEntry_RightValueOrRange_Set(NewValue As Object)
        If Me.EntryMode <> OptimizerConstraintEntryMode.Simple Then
            Throw New Galvator.DT.Core.PalException("Property only available for simple entry mode constraints.")
        End If

        ' As with the left side, the model decides whether NewValue is a number or a range.
        m_ModelInWorkbook(True).Constraints_RightValueOrRange_Set(m_CollectionIndex + 1, NewValue)
    End Sub

    Public ReadOnly Property SimpleEntry_RightRange_GotDeleted As Boolean
        Get
            If Me.EntryMode <> OptimizerConstraintEntryMode.Simple Then
                Throw New Galvator.DT.Core.PalException("Property only available for simple entry mode constraints.")
            End If

            Return m_ModelInWorkbook(True).Constraints_RightRange_GotDeleted(m_CollectionIndex + 1)
        End Get
    End Property

    Public Overrides Property SimpleEntry_LeftOperator As OptimizerConstraintOperator
        Get
            If Me.EntryMode <> OptimizerConstraintEntryMode.Simple Then
                Throw New Galvator.DT.Core.PalException("Property only available for simple entry mode constraints.")
            End If

            ' Left operator for the two-sided simple form. The in-memory collection sets it to
            ' None when it turns an efficient-frontier constraint back into a standard one.
            Return m_ModelInWorkbook(True).Constraints_LeftOperator(m_CollectionIndex + 1)
        End Get
        Set(value As OptimizerConstraintOperator)
            If Me.EntryMode <> OptimizerConstraintEntryMode.Simple Then
                Throw New Galvator.DT.Core.PalException("Property only available for simple entry mode constraints.")
            End If

            m_ModelInWorkbook(True).Constraints_LeftOperator(m_CollectionIndex + 1) = value
        End Set
    End Property


    Public Overrides Property SimpleEntry_RightOperator As OptimizerConstraintOperator
        Get
            If Me.EntryMode <> OptimizerConstraintEntryMode.Simple Then
                Throw New Galvator.DT.Core.PalException("Property only available for simple entry mode constraints.")
            End If
            Return m_ModelInWorkbook(True).Constraints_RightOperator(m_CollectionIndex + 1)
        End Get
        Set(value As OptimizerConstraintOperator)
            If Me.EntryMode <> OptimizerConstraintEntryMode.Simple Then
                Throw New Galvator.DT.Core.PalException("Property only available for simple entry mode constraints.")
            End If

            m_ModelInWorkbook(True).Constraints_RightOperator(m_CollectionIndex + 1) = value
        End Set
    End Property

    Public Overrides Property SimpleEntry_StatisticToConstrain As DT.Core.OptimizerStatistic
        Get
            If Me.EntryMode <> OptimizerConstraintEntryMode.Simple Then
                Throw New Galvator.DT.Core.PalException("Property only available for simple entry mode constraints.")
            End If
            ' Which statistic of the constrained range is compared against the bounds. It is
            ' stored per slot together with SimpleEntry_StatisticParameter.
            Return m_ModelInWorkbook(True).Constraints_StatisticToConstrain(m_CollectionIndex + 1)
        End Get
        Set(value As DT.Core.OptimizerStatistic)
            If Me.EntryMode <> OptimizerConstraintEntryMode.Simple Then
                Throw New Galvator.DT.Core.PalException("Property only available for simple entry mode constraints.")
            End If
            m_ModelInWorkbook(True).Constraints_StatisticToConstrain(m_CollectionIndex + 1) = value
        End Set
    End Property

    Public Overrides Property SimpleEntry_StatisticParameter As Double
        Get
            If Me.EntryMode <> OptimizerConstraintEntryMode.Simple Then
                Throw New Galvator.DT.Core.PalException("Property only available for simple entry mode constraints.")
            End If
            Return m_ModelInWorkbook(True).Constraints_StatisticParameter(m_CollectionIndex + 1)
        End Get
        Set(value As Double)
            If Me.EntryMode <> OptimizerConstraintEntryMode.Simple Then
                Throw New Galvator.DT.Core.PalException("Property only available for simple entry mode constraints.")
            End If
            m_ModelInWorkbook(True).Constraints_StatisticParameter(m_CollectionIndex + 1) = value
        End Set
    End Property

#End Region

#Region "Formula Entry Mode Properties"


    ''' <summary>
    ''' Note: Doesn't respect fixed formatting setting.
    ''' </summary>
    Default Public Overrides Property Formula_FormulaEntryMode(p_LocalFormat As Boolean) As String
        Get
            ' Only Formula-mode constraints have a stored formula. Other modes raise PalException
            ' instead of returning text.
            If Me.EntryMode <> OptimizerConstraintEntryMode.Formula Then
                Throw New Galvator.DT.Core.PalException("The Formula property in OptConstraint for workbook only supports Formula constraints.")
            Else
                ' p_LocalFormat picks the model's local-language rendering; otherwise the stored
                ' US-English text is returned.
                If p_LocalFormat Then
                    Return m_ModelInWorkbook(True).Constraints_FormulaLocal(m_CollectionIndex + 1)
                Else
                    Return m_ModelInWorkbook(True).Constraints_FormulaUS(m_CollectionIndex + 1)
                End If
            End If
        End Get
        Set(value As String)
            ' The active sheet is required because references in the input without a sheet name
            ' are resolved against it.
            If m_ModelInWorkbook.ExcelWorkbook.ActiveSheet Is Nothing Then
                Throw New Galvator.DT.Core.PalException("Formula property requires active sheet to exist.")
            End If
            ' The input is read as local or US syntax according to p_LocalFormat, then rewritten
            ' as fully qualified US-English. Only this form is stored, and the local getter
            ' returns the model's rendering of it.
            Dim NewValue As String = DT.XLUtil.FormulaUtil.GetFullyQualifiedFormulaInUSEnglishFormat(
                                    m_ModelInWorkbook.Context,
                                    value,
                                    p_LocalFormat,
                                    m_ModelInWorkbook.ExcelWorkbook.ActiveSheet,
                                    Nothing)

            m_ModelInWorkbook(True).Constraints_FormulaUS(m_CollectionIndex + 1) = NewValue
        End Set
    End Property

    Public ReadOnly Property FormulaCell As Microsoft.Office.Interop.Excel.Range
        Get
            ' The cell tied to this constraint's formula, as held by the model.
            Return m_ModelInWorkbook(True).Constraints_FormulaCell(m_CollectionIndex + 1)
        End Get
    End Property

    Public ReadOnly Property FormulaHasMissingReference As Boolean
        Get
            ' Returns False instead of throwing when there is no active sheet. Because of this,
            ' callers can test it safely while no sheet is active.
            If m_ModelInWorkbook.ExcelWorkbook.ActiveSheet Is Nothing Then
                Return False
            End If
            Return m_ModelInWorkbook(True).Constraints_FormulaHasMissingReference(m_CollectionIndex + 1)
        End Get
    End Property

    Public ReadOnly Property FormulaToDisplay(OmitActiveSheetName As Boolean, p_LocalFormat As Boolean) As String
        Get
            If m_ModelInWorkbook.ExcelWorkbook.ActiveSheet Is Nothing Then
                Throw New Galvator.DT.Core.PalException("Formula property requires active sheet to exist.")
            End If
            ' Simple constraints have no stored formula, so display text is built from their parts
            ' by the inherited SimpleOptConstraintToDisplayFormula. Not OmitActiveSheetName is
            ' passed as its sheet-name flag.
            If EntryMode = OptimizerConstraintEntryMode.Simple Then
                Return SimpleOptConstraintToDisplayFormula(
                            m_ModelInWorkbook.Context,
                                        p_LocalFormat,
                                        Not OmitActiveSheetName,
                                        0,
                                        False)
            Else
                ' Renders the stored US formula for display relative to the active sheet, honoring
                ' p_LocalFormat.
                If OmitActiveSheetName Then
                    Return DT.XLUtil.FormulaUtil.PrepareStoredFormulaForDisplay(
                                m_ModelInWorkbook.Context,
                                m_ModelInWorkbook(True).Constraints_FormulaUS(m_CollectionIndex + 1),
                                p_LocalFormat,
                                m_ModelInWorkbook.ExcelWorkbook.ActiveSheet,
                                False)
                Else
                    ' Falls back to Formula_FormulaEntryMode, which applies its own Formula-mode
                    ' check and may still throw.
                    Return Me.Formula_FormulaEntryMode(p_LocalFormat)
                End If
            End If
        End Get
    End Property

    Public Overrides Property PenaltyFunctionFormula(p_LocalFormat As Boolean) As String
        Get
            If m_ModelInWorkbook.ExcelWorkbook.ActiveSheet Is Nothing Then
                Throw New Galvator.DT.Core.PalException("Property requires active sheet to exist.")
            End If
            ' Hard constraints report an empty penalty formula whatever is stored. The setter
            ' below writes regardless of constraint type.
            If ConstraintType = OptimizerConstraintType.Hard Then
                Return ""
            Else
                If p_LocalFormat Then
                    Return m_ModelInWorkbook(True).Constraints_PenaltyFunctionFormulaLocal(m_CollectionIndex + 1)
                Else
                    Return m_ModelInWorkbook(True).Constraints_PenaltyFunctionFormulaUS(m_CollectionIndex + 1)
                End If
            End If
        End Get
        Set(value As String)
            If m_ModelInWorkbook.ExcelWorkbook.ActiveSheet Is Nothing Then
                Throw New Galvator.DT.Core.PalException("Property requires active sheet to exist.")
            End If
            ' Converted exactly as in Formula_FormulaEntryMode: the input is resolved against the
            ' active sheet and stored only as fully qualified US-English.
            Dim NewValue As String = DT.XLUtil.FormulaUtil.GetFullyQualifiedFormulaInUSEnglishFormat(
                                    m_ModelInWorkbook.Context,
                                    value,
                                    p_LocalFormat,
                                    m_ModelInWorkbook.ExcelWorkbook.ActiveSheet,
                                    Nothing)

            m_ModelInWorkbook(True).Constraints_PenaltyFunctionFormulaUS(m_CollectionIndex + 1) = NewValue
        End Set
    End Property

    Public ReadOnly Property PenaltyFunctionFormulaToDisplay(OmitActiveSheetName As Boolean, p_LocalFormat As Boolean) As String
        Get
            If m_ModelInWorkbook.ExcelWorkbook.ActiveSheet Is Nothing Then
                Throw New Galvator.DT.Core.PalException("Property requires active sheet to exist.")
            End If
            ' The omit path reads the stored US penalty formula directly. The other path goes
            ' through PenaltyFunctionFormula and so yields an empty string for hard constraints.
            If OmitActiveSheetName Then
                Return DT.XLUtil.FormulaUtil.PrepareStoredFormulaForDisplay(
                                m_ModelInWorkbook.Context,
                                m_ModelInWorkbook(True).Constraints_PenaltyFunctionFormulaUS(m_CollectionIndex + 1),
                                p_LocalFormat,
                                m_ModelInWorkbook.ExcelWorkbook.ActiveSheet,
                                False)
            Else
                Return Me.PenaltyFunctionFormula(p_LocalFormat)
            End If
        End Get
    End Property

#End Region

#Region "Efficient Frontier Support Properties"

    ''' <summary>
    ''' Version 4.5 - in the past EF_SettingsHaveBeenDefined was not used and is only
    ''' used to indicated if EF related values have been defined or not
    ''' </summary>
    Public Overrides Property EF_LocationOfConstrainingValues As OptimizerLocationOfEfficientFrontierConstrainingValues
        Get
            ' Until EF_SettingsHaveBeenDefined is True, the getters fall back to defaults:
            ' BetweenMinAndMax here, then 0, 5 and 6 below. The setters do not raise that flag, so
            ' a value written here stays hidden from the getter until the flag is set.
            If m_ModelInWorkbook(True).Constraints_EF_SettingsHaveBeenDefined(m_CollectionIndex + 1) = True Then
                Return m_ModelInWorkbook(True).Constraints_EF_LocationOfConstrainingValues(m_CollectionIndex + 1)
            Else
                Return OptimizerLocationOfEfficientFrontierConstrainingValues.BetweenMinAndMax
            End If
        End Get
        Set(value As OptimizerLocationOfEfficientFrontierConstrainingValues)
            ' Writes straight to the model slot. The getter returns it only once
            ' EF_SettingsHaveBeenDefined is True.
            m_ModelInWorkbook(True).Constraints_EF_LocationOfConstrainingValues(m_CollectionIndex + 1) = value
        End Set
    End Property

    Public Overrides Property EF_MinimumConstrainingValue As Double
        Get
            ' Falls back to 0 while EF settings are undefined.
            If m_ModelInWorkbook(True).Constraints_EF_SettingsHaveBeenDefined(m_CollectionIndex + 1) = True Then
                Return m_ModelInWorkbook(True).Constraints_EF_MinimumConstrainingValue(m_CollectionIndex + 1)
            Else
                Return 0
            End If
        End Get
        Set(value As Double)
            m_ModelInWorkbook(True).Constraints_EF_MinimumConstrainingValue(m_CollectionIndex + 1) = value
        End Set
    End Property

    Public Overrides Property EF_MaximumConstrainingValue As Double
        Get
            ' Falls back to 5 while EF settings are undefined, giving a default range of 0 to 5.
            If m_ModelInWorkbook(True).Constraints_EF_SettingsHaveBeenDefined(m_CollectionIndex + 1) = True Then
                Return m_ModelInWorkbook(True).Constraints_EF_MaximumConstrainingValue(m_CollectionIndex + 1)
            Else
                Return 5
            End If
        End Get
        Set(value As Double)
            m_ModelInWorkbook(True).Constraints_EF_MaximumConstrainingValue(m_CollectionIndex + 1) = value
        End Set
    End Property

    Public Overrides Property EF_NumberOfConstrainingValuesBetweenMinAndMax As Integer
        Get
            ' Falls back to 6 values between the minimum and maximum while EF settings are
            ' undefined.
            If m_ModelInWorkbook(True).Constraints_EF_SettingsHaveBeenDefined(m_CollectionIndex + 1) = True Then
                Return m_ModelInWorkbook(True).Constraints_EF_NumberOfConstrainingValuesBetweenMinAndMax(m_CollectionIndex + 1)
            Else
                Return 6
            End If
        End Get
        Set(value As Integer)
            m_ModelInWorkbook(True).Constraints_EF_NumberOfConstrainingValuesBetweenMinAndMax(m_CollectionIndex + 1) = value
        End Set
    End Property

    Public Overrides Property EF_ExcelRangeWithConstrainingValues As Microsoft.Office.Interop.Excel.Range
        Get
            ' Unlike the members above, this one has no undefined-settings fallback and returns
            ' whatever the model holds.
            Return m_ModelInWorkbook(True).Constraints_EF_ExcelRangeWithConstrainingValues(m_CollectionIndex + 1)
        End Get
        Set(value As Microsoft.Office.Interop.Excel.Range)
            m_ModelInWorkbook(True).Constraints_EF_ExcelRangeWithConstrainingValues(m_CollectionIndex + 1) = value
        End Set
    End Property

    Public Overrides Property EF_NumberOfConstrainingValuesListed As Integer
        Get
            ' Also has no fallback. It is paired with EF_ConstrainingValuesFromList for the
            ' listed-values option.
            Return m_ModelInWorkbook(True).Constraints_EF_NumberOfConstrainingValuesListed(m_CollectionIndex + 1)
        End Get
        Set(value As Integer)
            m_ModelInWorkbook(True).Constraints_EF_NumberOfConstrainingValuesListed(m_CollectionIndex + 1) = value
        End Set
    End Property


    Public Overrides Property EF_SettingsHaveBeenDefined As Boolean
        Get
            ' This flag gates the defaults in the EF getters above. The in-memory collection's
            ' switch to efficient-frontier mode also checks it.
            Return m_ModelInWorkbook(True).Constraints_EF_SettingsHaveBeenDefined(m_CollectionIndex + 1)
        End Get
        Set(value As Boolean)
            m_ModelInWorkbook(True).Constraints_EF_SettingsHaveBeenDefined(m_CollectionIndex + 1) = value
        End Set
    End Property

    Public Overrides Property EF_ConstrainingValuesFromList As List(Of Double)
        Get
            ' Returns the list object the model supplies for this slot.
            Return m_ModelInWorkbook(True).Constraints_EF_ListOfConstrainingValues(m_CollectionIndex + 1)
        End Get
        Set(value As List(Of Double))
            m_ModelInWorkbook(True).Constraints_EF_ListOfConstrainingValues(m_CollectionIndex + 1) = value
        End Set
    End Property

#End Region

#End Region

End Class
