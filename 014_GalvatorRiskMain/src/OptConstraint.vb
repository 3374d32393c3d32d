' Defines the shared shape of an optimization constraint, which derived classes back with storage
' through abstract properties. A constraint is either simple (a statistic of a constrained range
' between optional left and right limits, each a number or a range) or formula-based, and it can
' also hold efficient frontier settings. The concrete logic here turns a simple constraint into
' display text, either whole or for a single cell, and expands the efficient frontier settings
' into the list of constraining values. EF_ConstrainingValues picks a source according to
' EF_LocationOfConstrainingValues and sorts the result; EFDisplayFormula summarizes that list.
' CopyFromDefinition copies every setting from another constraint through the abstract setters.
Imports Microsoft.Office.Interop
Imports Galvator.DT.Core
Imports Galvator.DT.XLUtil
Public MustInherit Class OptConstraint
    Private m_Model As OptModel
    ''' <summary>
    ''' The only state kept here besides the model; everything else lives in derived classes behind
    ''' the MustOverride members.
    ''' </summary>
    Private m_EF_SettingsHaveBeenDefined As Boolean

    Protected Sub New(ByVal p_Model As OptModel)
        m_Model = p_Model
    End Sub

    Protected ReadOnly Property Model() As OptModel
        Get
            Return m_Model
        End Get
    End Property

    ' These things are always needed
    Public MustOverride ReadOnly Property CollectionIndex() As Integer

    Public MustOverride Property ConstraintType() As OptimizerConstraintType

    Public MustOverride Property EntryMode() As OptimizerConstraintEntryMode

    Public MustOverride Property Description() As String

    Public MustOverride Property EvaluationTime() As OptimizerConstraintEvaluationTime

    Public MustOverride Property Precision() As Double

    Public MustOverride ReadOnly Property PrecisionIsAutomatic() As Boolean

    Public MustOverride Property Enabled() As Boolean

    Public MustOverride Property UseForEfficientFrontier() As Boolean

    ' These are are only needed in the simple constraint case
    Public MustOverride Property SimpleEntry_ConstrainedRange() As Excel.Range

    Public MustOverride ReadOnly Property SimpleEntry_LeftValue() As Double

    Public MustOverride ReadOnly Property SimpleEntry_LeftRange() As Excel.Range

    Public MustOverride Sub SimpleEntry_LeftValueOrRange_Set(ByVal NewValue As Object)

    Public MustOverride ReadOnly Property SimpleEntry_RightValue() As Double

    Public MustOverride ReadOnly Property SimpleEntry_RightRange() As Excel.Range

    Public MustOverride Sub SimpleEntry_RightValueOrRange_Set(ByVal NewValue As Object)

    Public MustOverride Property SimpleEntry_LeftOperator() As OptimizerConstraintOperator

    Public MustOverride Property SimpleEntry_RightOperator() As OptimizerConstraintOperator

    Public MustOverride Property SimpleEntry_StatisticToConstrain() As OptimizerStatistic

    Public MustOverride Property SimpleEntry_StatisticParameter() As Double

    ' Non-simple constraint entry (includes entry as a penalty formula (usually not evaluated) and complex constraint
    Default Public MustOverride Property Formula_FormulaEntryMode(ByVal p_LocalFormat As Boolean) As String

    Public MustOverride Property PenaltyFunctionFormula(ByVal p_LocalFormat As Boolean) As String


    ' Everything having to do with capturing data for EF runs
    Public MustOverride Property EF_LocationOfConstrainingValues() As OptimizerLocationOfEfficientFrontierConstrainingValues

    Public MustOverride Property EF_MinimumConstrainingValue() As Double

    Public MustOverride Property EF_MaximumConstrainingValue() As Double

    Public MustOverride Property EF_NumberOfConstrainingValuesBetweenMinAndMax() As Integer

    Public MustOverride Property EF_ExcelRangeWithConstrainingValues() As Excel.Range

    Public MustOverride Property EF_NumberOfConstrainingValuesListed() As Integer

    Public MustOverride Property EF_ConstrainingValuesFromList() As List(Of Double)

    ''' <summary>
    ''' True for a simple constraint on more than one cell whose statistic is anything other than
    ''' AllEqual. Such a constraint applies one statistic to the whole range, so its display formula
    ''' is an array formula.
    ''' </summary>
    Protected Function IsSimpleMulticellConstraintWithStatistic() As Boolean
        Return EntryMode = OptimizerConstraintEntryMode.Simple And CDbl(SimpleEntry_ConstrainedRange.Cells.CountLarge) > 1 _
                And SimpleEntry_StatisticToConstrain <> OptimizerStatistic.AllEqual
    End Function

    ' This function assumes that the constraint will be enabled for the EF calculations
    ' p_WhichAtom starts at 1 for the first one
    Friend Function SimpleOptConstraintToDisplayFormula(ByVal p_Context As RiskContext, ByVal p_LocalFormat As Boolean, _
                    Optional ByVal p_AlwaysQualifyWithWorksheetNames As Boolean = False, _
                    Optional ByVal p_WhichAtom As Integer = 0, _
                    Optional ByVal p_AlwaysShowLimitsAsNumbers As Boolean = False) As String
        ' Builds the display text of a simple constraint. With p_WhichAtom 0 it uses the whole
        ' constrained range and whole limit ranges. With a positive value it uses the Nth cell of
        ' each, so a multicell constraint can be shown one cell at a time.
        Dim leftString As String = ""
        Dim rightString As String = ""
        Dim constraintRange As String = ""
        Dim constrainedRangeRange As Excel.Range
        Dim leftRange As Excel.Range = Nothing
        Dim rightRange As Excel.Range = Nothing
        Dim formula As String = ""
        Dim leftValue As Double
        Dim rightValue As Double

        ' Formula-mode constraints have no constrained range or limits to render, so they are
        ' rejected outright.
        If EntryMode = OptimizerConstraintEntryMode.Formula Then
            Throw New InvalidOperationException("Constraint must be simple.")
        End If

        If p_WhichAtom = 0 Then
            constrainedRangeRange = SimpleEntry_ConstrainedRange
        Else
            constrainedRangeRange = XLRange.GetNthCellInRange(SimpleEntry_ConstrainedRange, p_WhichAtom)
        End If

        If SimpleEntry_LeftRange IsNot Nothing Then
            If p_WhichAtom = 0 Then
                leftRange = SimpleEntry_LeftRange
            Else
                leftRange = XLRange.GetNthCellInRange(SimpleEntry_LeftRange, p_WhichAtom)
            End If
        End If

        If SimpleEntry_RightRange IsNot Nothing Then
            If p_WhichAtom = 0 Then
                rightRange = SimpleEntry_RightRange
            Else
                rightRange = XLRange.GetNthCellInRange(SimpleEntry_RightRange, p_WhichAtom)
            End If
        End If

        ' When no constrained range is found, an empty string is returned before any address is
        ' formatted.
        If constrainedRangeRange Is Nothing Then Return ""

        ' Qualifying with sheet names gives addresses that are unambiguous anywhere in the
        ' workbook. Otherwise the addresses are made relative to the active sheet.
        If p_AlwaysQualifyWithWorksheetNames Then
            constraintRange = XLRange.GetWorkbookDequalifiedAddress(constrainedRangeRange, m_Model.ExcelWorkbook, p_LocalFormat, False, True)
            If SimpleEntry_LeftRange IsNot Nothing Then leftString = XLRange.GetWorkbookDequalifiedAddress(leftRange, m_Model.ExcelWorkbook, p_LocalFormat, False, True)
            If SimpleEntry_RightRange IsNot Nothing Then rightString = XLRange.GetWorkbookDequalifiedAddress(rightRange, m_Model.ExcelWorkbook, p_LocalFormat, False, True)
        Else
            constraintRange = XLRange.DequalifiedAddress(constrainedRangeRange, m_Model.ExcelWorkbook.ActiveSheet, _
                                                        p_LocalFormat, False, True)
            If SimpleEntry_LeftRange IsNot Nothing Then leftString = XLRange.DequalifiedAddress(leftRange, m_Model.ExcelWorkbook.ActiveSheet, p_LocalFormat, False, True)
            If SimpleEntry_RightRange IsNot Nothing Then rightString = XLRange.DequalifiedAddress(rightRange, m_Model.ExcelWorkbook.ActiveSheet, p_LocalFormat, False, True)
        End If

        ' Each limit starts as its stored value. With p_AlwaysShowLimitsAsNumbers, a limit that
        ' comes from a range has its address cleared and the cell's numeric value used instead,
        ' NaN if the cell cannot be converted. Any exception leaves the values assigned so far and
        ' the strings unchanged.
        Try
            leftValue = SimpleEntry_LeftValue
            rightValue = SimpleEntry_RightValue
            If p_AlwaysShowLimitsAsNumbers Then

                If leftString <> "" Then
                    leftString = ""
                    leftValue = XLRange.CellToDouble(leftRange, Double.NaN)
                End If

                If rightString <> "" Then
                    rightString = ""
                    rightValue = XLRange.CellToDouble(rightRange, Double.NaN)
                End If

            End If
        Catch ex As Exception
            ' The ranges must have been nonnumeric - probably both empty
        End Try

        ' The array flag is passed only for a whole-range multicell statistic, matching the brace
        ' wrapping below. Per-cell atoms are ordinary single-cell constraints.
        formula = OptUtilsGeneral.SimpleConstraintToFormula(p_Context, leftString, leftValue, SimpleEntry_LeftOperator, _
                                                                         SimpleEntry_StatisticToConstrain, SimpleEntry_StatisticParameter, _
                                                                         constraintRange, SimpleEntry_RightOperator, rightValue, rightString, _
                IsSimpleMulticellConstraintWithStatistic() And p_WhichAtom = 0, p_LocalFormat, True)

        ' Needed for complex formula
        If IsSimpleMulticellConstraintWithStatistic() And p_WhichAtom = 0 Then
            ' The braces mark the result as an Excel array formula, so that the statistic is
            ' evaluated over the whole constrained range.
            formula = "{" & formula & "}"
        End If

        Return formula

    End Function


    ' p_ShortRHSide is for displaying the message when running an EF value other than the one shown
    ReadOnly Property EFDisplayFormula(ByVal p_Local As Boolean, Optional ByVal p_OmitActiveSheetName As Boolean = True, Optional ByVal p_ShortRHSide As Boolean = False) As String
        Get
            ' Produces the constrained statistic, the right operator and a right side that is
            ' either the placeholder X, the address of the range holding the constraining values,
            ' or a short list of those values.
            Dim leftSide As String = ""
            Dim RightValue_split As String = ""
            Dim EFSpecifier_list As List(Of Double) = Nothing
            Dim separator As String = ""

            leftSide = EFDisplayFormula_LHSide(p_Local, p_OmitActiveSheetName)

            If p_ShortRHSide Then
                RightValue_split = "X"
            Else

                ' The values come from EF_ConstrainingValues, so the list is sorted ascending
                ' before it is summarized.
                EFSpecifier_list = EF_ConstrainingValues()

                If Me.EF_LocationOfConstrainingValues = OptimizerLocationOfEfficientFrontierConstrainingValues.InExcelRange Then
                    If p_OmitActiveSheetName Then
                        RightValue_split = XLRange.DequalifiedAddress(Me.EF_ExcelRangeWithConstrainingValues, m_Model.ExcelWorkbook.ActiveSheet, p_Local, False, True)
                    Else
                        RightValue_split = XLRange.GetWorkbookDequalifiedAddress(Me.EF_ExcelRangeWithConstrainingValues, m_Model.ExcelWorkbook, p_Local, False, True)
                    End If

                Else
                    ' Local display uses Excel's own list separator. Otherwise the comma is used.
                    If p_Local Then
                        separator = m_Model.Context.ExcelApplication.International(Excel.XlApplicationInternational.xlListSeparator)
                    Else
                        separator = ","
                    End If
                    ' When the location setting has the value zero, the list is rebuilt from the
                    ' minimum, maximum and count by GetListFromRange.
                    If Me.EF_LocationOfConstrainingValues = 0 Then
                        EFSpecifier_list = GetListFromRange()
                    End If

                    ' Shows the first value, the second only if there are more than two, an
                    ' ellipsis only if there are more than three, and then the last. For example,
                    ' values a, b, c, d, e give {a, b, ..., e}, and a, b, c give {a, b, c}.
                    RightValue_split = "{" & FormatUtil.FormatSimpleValue(EFSpecifier_list.Item(0), False, m_Model.Context.Language, "", True, False) & separator & " "
                    If EFSpecifier_list.Count > 2 Then
                        RightValue_split = RightValue_split & FormatUtil.FormatSimpleValue(EFSpecifier_list.Item(1), False, m_Model.Context.Language, "", True, False) & separator & " "
                    End If
                    If EFSpecifier_list.Count > 3 Then
                        RightValue_split = RightValue_split & "..." & separator & " "
                    End If
                    RightValue_split = RightValue_split & FormatUtil.FormatSimpleValue(EFSpecifier_list.Item(EFSpecifier_list.Count - 1), False, m_Model.Context.Language, "", True, False) & "}"
                End If

            End If

            ' Only the right operator is shown, because the left side already holds the statistic
            ' of the constrained range.
            Return leftSide & " " & OptUtilsGeneral.ConstraintOperatorToString(Me.SimpleEntry_RightOperator) & " " & RightValue_split
        End Get
    End Property

    ' This is for the E. F. dialog to summarize the constraint
    Private Function GetListFromRange() As List(Of Double)
        ' Despite its name, reads no cells. It computes evenly spaced values from the minimum to
        ' the maximum with the same spacing as EF_ConstrainingValues_BetweenMinAndMax, but the
        ' result is not sorted.
        Dim minimumValue As Double = Me.EF_MinimumConstrainingValue
        Dim maximumValue As Double = Me.EF_MaximumConstrainingValue
        Dim numberOfValues As Integer = Me.EF_NumberOfConstrainingValuesBetweenMinAndMax
        Dim result As List(Of Double) = Enumerable.Range(1, numberOfValues - 1).ToList().OfType(Of Integer)() _
                .Select(Function(x) minimumValue + (x - 1) * ((maximumValue - minimumValue) / (numberOfValues - 1))).ToList()
        result.Add(maximumValue)
        Return result
    End Function

    '' This function is also used for EFDisplayFormula.
    ReadOnly Property EFDisplayFormula_LHSide(ByVal p_Local As Boolean, Optional ByVal p_OmitActiveSheetName As Boolean = True) As String
        Get
            ' Wraps the constrained range's address in the function for the chosen statistic and
            ' parameter, giving the left side shared with EFDisplayFormula.
            Dim adjustableCellString As String = ""

            If p_OmitActiveSheetName Then
                adjustableCellString = XLRange.DequalifiedAddress(SimpleEntry_ConstrainedRange, m_Model.ExcelWorkbook.ActiveSheet, p_Local, False, True)
            Else
                adjustableCellString = XLRange.GetWorkbookDequalifiedAddress(SimpleEntry_ConstrainedRange, m_Model.ExcelWorkbook, p_Local, False, True)
            End If

            Return OptUtilsGeneral.RiskOptCreateFuncFormula(m_Model.Context, SimpleEntry_StatisticToConstrain, SimpleEntry_StatisticParameter, adjustableCellString, True, True)

        End Get
    End Property

    ''' <summary>
    ''' Overridable so that derived classes can replace how the flag is kept. Here it is a plain
    ''' field copied by CopyFromDefinition.
    ''' </summary>
    Public Overridable Property EF_SettingsHaveBeenDefined() As Boolean
        Get
            Return m_EF_SettingsHaveBeenDefined
        End Get
        Set(ByVal value As Boolean)
            m_EF_SettingsHaveBeenDefined = value
        End Set
    End Property
    ''' <summary>
    ''' Reads the cells of the EF range in enumeration order and skips empty cells and cells that
    ''' yield NaN. The dictionary acts as a set, so repeated values keep only their first
    ''' occurrence.
    ''' </summary>
    Public ReadOnly Property EF_ConstrainingValues_FromRange() As List(Of Double)

        Get
            Dim result As New List(Of Double)
            Dim EF_Dictionary As New Dictionary(Of Double, Double)
            Dim currValue As Double
            Dim currCell As Excel.Range

            For Each currCell In EF_ExcelRangeWithConstrainingValues.Cells
                If Not XLRange.IsEmpty(currCell) Then
                    currValue = XLRange.CellToDouble(currCell, Double.NaN)
                    If Not (Double.IsNaN(currValue) OrElse EF_Dictionary.ContainsKey(currValue)) Then
                        EF_Dictionary.Add(currValue, currValue)
                        result.Add(currValue)
                    End If
                End If
            Next

            Return result
        End Get
    End Property

    ' This function computes the list of values between Min and Max.
    Public ReadOnly Property EF_ConstrainingValues_BetweenMinAndMax() As List(Of Double)
        Get
            ' Produces N values: N minus 1 evenly spaced values starting at the minimum, then the
            ' maximum itself. For example, minimum 0, maximum 10 and N 5 give 0, 2.5, 5, 7.5 and
            ' 10.
            Dim result As New List(Of Double)

            For specifierNumber As Integer = 1 To EF_NumberOfConstrainingValuesBetweenMinAndMax - 1
                result.Add(Me.EF_MinimumConstrainingValue + (specifierNumber - 1) * ((Me.EF_MaximumConstrainingValue - Me.EF_MinimumConstrainingValue) / (Me.EF_NumberOfConstrainingValuesBetweenMinAndMax - 1)))
            Next

            result.Add(Me.EF_MaximumConstrainingValue)

            Return result

        End Get
    End Property

    Public ReadOnly Property EF_ConstrainingValues() As List(Of Double)
        Get
            Dim result As New List(Of Double)

            ' Chooses the source by location. If the location matches none of the three cases, the
            ' empty list created above is returned.
            Select Case EF_LocationOfConstrainingValues
                Case OptimizerLocationOfEfficientFrontierConstrainingValues.BetweenMinAndMax
                    result = EF_ConstrainingValues_BetweenMinAndMax
                Case OptimizerLocationOfEfficientFrontierConstrainingValues.Listed
                    result = EF_ConstrainingValuesFromList
                Case OptimizerLocationOfEfficientFrontierConstrainingValues.InExcelRange
                    result = EF_ConstrainingValues_FromRange
            End Select

            ' Sorting gives every source ascending order, which EFDisplayFormula relies on to show
            ' the first and last values as the ends of the list.
            result.Sort()

            Return result
        End Get

    End Property

    ''' <summary>
    ''' Copies all settings from another constraint through the abstract setters, so each value is
    ''' stored the way the derived class stores it.
    ''' </summary>
    Public Sub CopyFromDefinition(ByVal p_Constraint As OptConstraint)
        Dim constraint As OptConstraint = p_Constraint

        Me.ConstraintType = constraint.ConstraintType
        Me.EntryMode = constraint.EntryMode
        Me.Description = constraint.Description
        Me.EvaluationTime = constraint.EvaluationTime
        Me.Precision = constraint.Precision
        Me.Enabled = constraint.Enabled
        Me.UseForEfficientFrontier = constraint.UseForEfficientFrontier

        ' Simple-entry fields are copied only from a simple constraint. A limit is copied only
        ' when its operator is not None, and a limit range takes precedence over a limit value.
        If constraint.EntryMode = OptimizerConstraintEntryMode.Simple Then
            Me.SimpleEntry_ConstrainedRange = constraint.SimpleEntry_ConstrainedRange
            If constraint.SimpleEntry_LeftOperator <> OptimizerConstraintOperator.None Then
                If constraint.SimpleEntry_LeftRange IsNot Nothing Then
                    Me.SimpleEntry_LeftValueOrRange_Set(constraint.SimpleEntry_LeftRange)
                Else
                    Me.SimpleEntry_LeftValueOrRange_Set(constraint.SimpleEntry_LeftValue)
                End If
            End If
            If constraint.SimpleEntry_RightOperator <> OptimizerConstraintOperator.None Then
                If constraint.SimpleEntry_RightRange IsNot Nothing Then
                    Me.SimpleEntry_RightValueOrRange_Set(constraint.SimpleEntry_RightRange)
                Else
                    Me.SimpleEntry_RightValueOrRange_Set(constraint.SimpleEntry_RightValue)
                End If
            End If
            Me.SimpleEntry_LeftOperator = constraint.SimpleEntry_LeftOperator
            Me.SimpleEntry_RightOperator = constraint.SimpleEntry_RightOperator
            Me.SimpleEntry_StatisticToConstrain = constraint.SimpleEntry_StatisticToConstrain
            Me.SimpleEntry_StatisticParameter = constraint.SimpleEntry_StatisticParameter

        ElseIf constraint.EntryMode = OptimizerConstraintEntryMode.Formula Then
            ' Formula text is copied in local format; the derived setter decides how the other
            ' format is stored.
            Me.Formula_FormulaEntryMode(True) = constraint.Formula_FormulaEntryMode(True)
        End If

        Me.PenaltyFunctionFormula(True) = constraint.PenaltyFunctionFormula(True)     ' This automatically handles the other format

        Me.UseForEfficientFrontier = constraint.UseForEfficientFrontier
        Me.EF_LocationOfConstrainingValues = constraint.EF_LocationOfConstrainingValues
        Me.EF_MinimumConstrainingValue = constraint.EF_MinimumConstrainingValue
        Me.EF_MaximumConstrainingValue = constraint.EF_MaximumConstrainingValue
        Me.EF_NumberOfConstrainingValuesBetweenMinAndMax = constraint.EF_NumberOfConstrainingValuesBetweenMinAndMax
        ' A missing EF range in the source leaves this constraint's own range as it was, rather
        ' than clearing it.
        If constraint.EF_ExcelRangeWithConstrainingValues IsNot Nothing Then
            Me.EF_ExcelRangeWithConstrainingValues = constraint.EF_ExcelRangeWithConstrainingValues
        End If

        Me.EF_NumberOfConstrainingValuesListed = constraint.EF_NumberOfConstrainingValuesListed
        Me.EF_ConstrainingValuesFromList = constraint.EF_ConstrainingValuesFromList

        ' Copied last, after the EF values themselves, so the flag describes the settings just
        ' copied.
        Me.EF_SettingsHaveBeenDefined = constraint.EF_SettingsHaveBeenDefined

        constraint = Nothing
    End Sub
End Class
