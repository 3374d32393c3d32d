Imports ExcelApp = Microsoft.Office.Interop.Excel.Application
Imports Galvator.DecisionTools.Core

''' <summary>
''' Options dialog for the data viewer.
''' </summary>
Friend Class DataViewerOptionsDialog
    Inherits Form

    ' variables which mirror the state of the dialog
    Private m_DataViewOptions As DataViewerOptions
    Private m_PreventEvents As Boolean

    ''' <summary>
    ''' Shows the dialog modally over the Excel window and returns True only when it closes with OK.
    ''' The options object is written back only in that case, so Cancel leaves it untouched. The
    ''' form is disposed on every exit path, so each instance can be shown only once.
    ''' </summary>
    Public Function ShowWindow(ByVal p_DataViewOptions As DataViewerOptions) As Boolean
        m_DataViewOptions = p_DataViewOptions

        Try
            ' Values go in first so that UpdateDialog, at the end, picks captions and enabled
            ' states from the loaded layout.
            PutValuesIntoDialog(p_DataViewOptions)
            LocalizeForm()
            WinFormUtil.ScaleControlsForHighDPI(Me)
            UpdateDialog()

            Root.AppContext.PrepareToDisplayModalForm(Me, Container)
            Me.ShowDialog(ExcelUtil.ApplicationWin32Window(Root.ExcelApplication))
            Root.AppContext.ModalFormClosed(Me)

            If Me.DialogResult <> System.Windows.Forms.DialogResult.OK Then
                Return False
            End If

            GetValuesFromDialog(p_DataViewOptions)

            Return True
        Finally
            Me.Dispose()
        End Try
    End Function

    Private Sub PutValuesIntoDialog(ByVal p_DataViewOptions As DataViewerOptions)
        With p_DataViewOptions
            ' Suppresses the Click and TextChanged handlers while controls are filled, so
            ' UpdateDialog is not run on a half-loaded dialog.
            m_PreventEvents = True

            Me.RangeSelector.Text = ExcelUtil.RangeToDialogDisplayString(.ExcelRange)
            Me.OptionGroup_VariableLayout = .VariableLayout
            Me.CheckBoxNamesInFirstCells.Checked = .NamesInFirstCells
            Me.CheckBoxListwiseExclusion.Checked = (.DataExclusionMode = Core.DataExclusionMode.ListwiseExclusion)
            Me.OptionGroup_CorrelationCalculationMethod = .CorrelationCalculationMethod
            m_PreventEvents = False
        End With
    End Sub

    Private Sub GetValuesFromDialog(ByVal p_DataViewOptions As DataViewerOptions)
        With p_DataViewOptions
            .ExcelRange = ExcelUtil.RangeFromDialogDisplayString(Me.RangeSelector.Text, Root.ExcelApplication)
            .VariableLayout = OptionGroup_VariableLayout
            ' For a single variable over the whole range, names and exclusion are always stored as
            ' off. This applies even if the disabled checkboxes are still ticked from another
            ' layout.
            If .VariableLayout <> Core.ExcelVariableLayout.SingleVariableForEntireRange Then .NamesInFirstCells = Me.CheckBoxNamesInFirstCells.Checked Else .NamesInFirstCells = False
            If .VariableLayout <> Core.ExcelVariableLayout.SingleVariableForEntireRange Then
                If Me.CheckBoxListwiseExclusion.Checked Then
                    .DataExclusionMode = DataExclusionMode.ListwiseExclusion
                Else
                    .DataExclusionMode = DataExclusionMode.None
                End If
            Else
                .DataExclusionMode = DataExclusionMode.None
            End If
            ' The correlation method is written back even when its panel is disabled. The getter
            ' throws if neither radio button is checked.
            .CorrelationCalculationMethod = OptionGroup_CorrelationCalculationMethod
        End With
    End Sub

    Private Sub UpdateDialog()
        ' select the input excel range if possible
        Dim inputRange As Microsoft.Office.Interop.Excel.Range = ExcelUtil.RangeFromDialogDisplayString(Me.RangeSelector.Text, Root.ExcelApplication)
        ' Text that does not resolve to a range selects nothing in Excel. Every text edit re-runs
        ' this selection.
        If inputRange IsNot Nothing Then
            ExcelUtil.RangeSelect(inputRange)
        End If

        With Me.OptionGroup_VariableLayout
            ' update text of controls dependnent on Variable layout
            Dim variableOrientationString As String
            ' With one variable per row, names and incomplete data run along columns, so the
            ' checkbox captions switch. A caption key then looks like
            ' "ControlCaption_CheckBoxNamesInFirstCells_Column".
            If (.Equals(ExcelVariableLayout.OneVariablePerRow)) Then
                variableOrientationString = "Column"
            Else
                variableOrientationString = "Row"
            End If
            AssignControlText(Me.CheckBoxNamesInFirstCells, variableOrientationString)
            AssignControlText(Me.CheckBoxListwiseExclusion, variableOrientationString)

            ' enable/disable controls based on other options
            Dim anyModesAvailable As Boolean = Not (.Equals(ExcelVariableLayout.SingleVariableForEntireRange))
            Me.CheckBoxNamesInFirstCells.Enabled = anyModesAvailable
            Me.CheckBoxListwiseExclusion.Enabled = anyModesAvailable
            Me.PanelCorrelationCalculations.Enabled = anyModesAvailable
        End With
    End Sub

#Region "Window Caption"

    Private Function GetWindowString(ByVal p_RelativeIDString As String, Optional ByVal p_Arg0 As Object = Nothing, Optional ByVal p_Arg1 As Object = Nothing, Optional ByVal p_Arg2 As Object = Nothing) As String
        Return GetResourceString("DataViewerOptionsDialog_" & p_RelativeIDString, p_Arg0, p_Arg1, p_Arg2)
    End Function

    Private Sub AssignControlText(ByVal p_Control As Control, Optional p_DisplayMode As String = Nothing)
        ' Resource keys are built from the control name. Renaming a control changes its key, e.g.
        ' LabelRange -> "DataViewerOptionsDialog_ControlCaption_LabelRange".
        Dim resourceString As String = "ControlCaption_" + p_Control.Name
        If (p_DisplayMode IsNot Nothing) Then
            resourceString = resourceString + "_" + p_DisplayMode
        End If
        p_Control.Text = GetWindowString(resourceString)
    End Sub

    Private Sub LocalizeForm()
        Me.Text = GetWindowString("WindowCaption")
        AssignControlText(LabelRange)
        AssignControlText(LabelVariables)
        AssignControlText(OptionOneVariablePerColumn)
        AssignControlText(OptionOneVariablePerRow)
        AssignControlText(OptionSingleVariableForEntireRange)
        AssignControlText(LabelCorrelationCalculations)
        AssignControlText(OptionSpearmanRanks)
        AssignControlText(OptionPearsonCoefficients)

        ToolTips.SetToolTip(ButtonHelp, GetCommonString(CommonString.ControlCaption_ButtonHelp, Nothing, Nothing, Nothing))
        ButtonOK.Text = GetCommonString(CommonString.ControlCaption_ButtonOK, Nothing, Nothing, Nothing)
        ButtonCancel.Text = GetCommonString(CommonString.ControlCaption_ButtonCancel, Nothing, Nothing, Nothing)

        ' Apply selected fonts and scale factor to controls.
        Root.AppContext.ApplyRecommendedFontToFormControls(Me)

        ' Resize the CheckBoxListwiseExclusion that has been
        ' observed to have a translation large enough to exceed
        ' the size of the display.
        If (Root.Language = Core.PalLanguageID.GER) Then
            ' Widened and made taller so the longer caption wraps onto a second line instead of
            ' running past the dialog edge.
            Me.CheckBoxListwiseExclusion.Size = New Size(420, 34)
        End If

    End Sub

#End Region

#Region "User Inputs Tabs Range"

    ''' <summary>
    ''' The two size limit pairs swap places between per-column and per-row layouts. A single
    ''' variable is checked only against the third pair, from 5 to 1048576.
    ''' </summary>
    Private Function ValidateDialog() As Boolean
        Dim errorMessage As String = ""
        ' validate the input range
        Select Case OptionGroup_VariableLayout
            Case ExcelVariableLayout.OneVariablePerColumn
                errorMessage = RangeSelector.ValidateRange(Root.ExcelApplication, Root.Language, _
                                                        5, 1048576, _
                                                        1, 4096, _
                                                        0, 0, False, False, False)
            Case ExcelVariableLayout.OneVariablePerRow
                errorMessage = RangeSelector.ValidateRange(Root.ExcelApplication, Root.Language, _
                                                        1, 4096, _
                                                        5, 1048576, _
                                                        0, 0, False, False, False)
            Case ExcelVariableLayout.SingleVariableForEntireRange
                errorMessage = RangeSelector.ValidateRange(Root.ExcelApplication, Root.Language, _
                                                        0, 0, _
                                                        0, 0, _
                                                        5, 1048576, False, False, False)
        End Select

        ' Any non-empty message counts as a failure.
        If errorMessage <> "" Then
			' Focus moves to the range box before the error is shown, so the user lands on the
			' field to correct.
			RangeSelector.Focus()
            DisplayDialogError(Me, errorMessage, RangeSelector)
            Return False
        End If

        Return True
    End Function

    Private Sub ButtonOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonOK.Click
        If Not ValidateDialog() Then
            ' ButtonOK has DialogResult OK, which would close the form. Resetting it to None keeps
            ' the dialog open after a failed validation.
            Me.DialogResult = DialogResult.None
            Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' The getter throws when no layout button is checked. The setter throws on any enum value it
    ''' does not map.
    ''' </summary>
    Private Property OptionGroup_VariableLayout() As ExcelVariableLayout
        Get
            If OptionOneVariablePerColumn.Checked Then Return ExcelVariableLayout.OneVariablePerColumn
            If OptionOneVariablePerRow.Checked Then Return ExcelVariableLayout.OneVariablePerRow
            If OptionSingleVariableForEntireRange.Checked Then Return ExcelVariableLayout.SingleVariableForEntireRange
            Throw New ArgumentOutOfRangeException("VariableLayout")
        End Get
        Set(ByVal value As ExcelVariableLayout)
            Select Case value
                Case ExcelVariableLayout.OneVariablePerColumn
                    OptionOneVariablePerColumn.Checked = True

                Case ExcelVariableLayout.OneVariablePerRow
                    OptionOneVariablePerRow.Checked = True

                Case ExcelVariableLayout.SingleVariableForEntireRange
                    OptionSingleVariableForEntireRange.Checked = True

                Case Else
                    Throw New ArgumentOutOfRangeException("VariableLayout")
            End Select
        End Set
    End Property

    Private Property OptionGroup_CorrelationCalculationMethod() As CorrelationCalculationMethod
        Get
            If OptionPearsonCoefficients.Checked Then Return CorrelationCalculationMethod.PearsonCoefficients
            If OptionSpearmanRanks.Checked Then Return CorrelationCalculationMethod.SpearmanRankCorrelationCoefficients
            Throw New ArgumentOutOfRangeException("CorrelationCalculationMethod")
        End Get
        Set(ByVal value As CorrelationCalculationMethod)
            Select Case value
                Case CorrelationCalculationMethod.PearsonCoefficients
                    OptionPearsonCoefficients.Checked = True

                Case CorrelationCalculationMethod.SpearmanRankCorrelationCoefficients
                    OptionSpearmanRanks.Checked = True

                Case Else
                    Throw New ArgumentOutOfRangeException("CorrelationCalculationMethod")
            End Select
        End Set
    End Property


#End Region

#Region "Event handlers"

    ''' <summary>
    ''' This handler is bound to Click, not CheckedChanged, so setting Checked in code does not
    ''' trigger it.
    ''' </summary>
    Private Sub OptionOneVariablePerColumn_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles OptionSingleVariableForEntireRange.Click, OptionOneVariablePerRow.Click, OptionOneVariablePerColumn.Click
        If m_PreventEvents Then Exit Sub
        UpdateDialog()
    End Sub

    Private Sub ButtonHelp_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonHelp.Click
        If m_PreventEvents Then Exit Sub
        Root.DisplayHelp(HelpContext.DataViewerOptionsDialog, Me)
    End Sub

#End Region

    Private Sub RangeSelector_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles RangeSelector.Click
        If m_PreventEvents Then Exit Sub

        Dim selectedRange As Microsoft.Office.Interop.Excel.Range = Nothing
        selectedRange = ExcelUtil.RangeQueryUser(Root.ExcelApplication, Me, GetWindowString("QueryPrompt_SelectExcelRange"), "@RISK", Me.RangeSelector.Text, True)
        ' A cancelled range query returns Nothing, and the existing text is kept.
        If selectedRange IsNot Nothing Then
            Me.RangeSelector.Text = ExcelUtil.RangeToDialogDisplayString(selectedRange)
        End If
    End Sub

    Private Sub RangeSelector_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles RangeSelector.TextChanged
        If m_PreventEvents Then Exit Sub
        UpdateDialog()
    End Sub

    Private Sub Form_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.F1 Then
            ' KeyPreview is on, so F1 reaches the form even when a child control has focus.
            ' Handled stops the key from going further.
            e.Handled = True
            Root.DisplayHelp(HelpContext.DataViewerOptionsDialog, Me)
        End If
    End Sub

    Private Sub CheckBoxListwiseExclusion_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CheckBoxListwiseExclusion.CheckedChanged

    End Sub
End Class
