' Lets the user edit a DataViewerOptions object in a Windows Forms dialog. SetDialogState copies
' the options into the controls, localizes and scales the form, then refreshes captions and
' enabled state. GetDialogState writes the controls back into whatever options object it is given.
' Range picking goes out through the DisplayExcelRangeSelector event, and the chosen range comes
' back through a callback that rewrites the range text box. The m_PreventEvents flag is raised
' while values are pushed into the controls, so the change handlers don't refresh the dialog
' mid-load; OK runs layout-specific range validation and keeps the form open when it fails.
Imports ExcelApp = Microsoft.Office.Interop.Excel.Application
Imports Galvator.DT.Core
Imports Galvator.DT.XLUtil
Imports Galvator.Risk.Main

''' <summary>
''' Options dialog for the data viewer.
''' </summary>
Public Class DataViewerOptionsDialog
    Inherits Form
    Implements MainUI.IDataViewerOptionsDialog

    ''' <summary>
    ''' Supplies the Excel application, resource strings, language, help and error display used
    ''' throughout; set once in the constructor.
    ''' </summary>
    Private m_Context As RiskContext

    ' variables which mirror the state of the dialog
    Private m_DataViewOptions As DataViewerOptions
    ''' <summary>
    ''' True only while PutValuesIntoDialog runs; the layout Click, TextChanged, help and range
    ''' Click handlers exit early while it is set.
    ''' </summary>
    Private m_PreventEvents As Boolean

    Public Sub New(ByVal p_Context As RiskContext)
        m_Context = p_Context
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Raised when the range box is clicked; the subscriber receives the current text, a localized
    ''' prompt and RangeSelector_Callback to report the chosen range.
    ''' </summary>
    Public Event DisplayExcelRangeSelector(p_Args As ExcelRangeSelectorEventArgs) Implements MainUI.IDataViewerOptionsDialog.DisplayExcelRangeSelector

    Public Sub SetDialogState(ByVal p_DataViewOptions As DataViewerOptions) Implements MainUI.IDataViewerOptionsDialog.SetDialogState
        ' Kept in a field, although GetDialogState writes into whichever object it is passed
        ' rather than this one.
        m_DataViewOptions = p_DataViewOptions

            PutValuesIntoDialog(p_DataViewOptions)
            LocalizeForm()
            DT.CoreUI.WinFormUtil.ScaleControlsForHighDPI(Me)
            ' Runs last because it reads the layout option checked by PutValuesIntoDialog (the
            ' layout getter throws if none is checked), and it sets the two checkbox captions that
            ' LocalizeForm leaves out.
            UpdateDialog()
    End Sub

    ' The controller shows the dialog between SetDialogState and GetDialogState, and calls this only on OK.
    Public Sub GetDialogState(ByVal p_DataViewOptions As DataViewerOptions) Implements MainUI.IDataViewerOptionsDialog.GetDialogState
            ' By this point ButtonOK_Click has already validated the range text, since a failed
            ' check keeps the form open.
            GetValuesFromDialog(p_DataViewOptions)
    End Sub

    Private Sub PutValuesIntoDialog(ByVal p_DataViewOptions As DataViewerOptions)
        With p_DataViewOptions
            ' Raised before any control changes so TextChanged from the range box doesn't call
            ' UpdateDialog; SetDialogState calls it once afterwards.
            m_PreventEvents = True

            Me.RangeSelector.Text = XLRange.ToDialogDisplayString(.ExcelRange)
            Me.OptionGroup_VariableLayout = .VariableLayout
            Me.CheckBoxNamesInFirstCells.Checked = .NamesInFirstCells
            ' The checkbox is ticked only for ListwiseExclusion; every other mode shows it
            ' unchecked.
            Me.CheckBoxListwiseExclusion.Checked = (.DataExclusionMode = DataExclusionMode.ListwiseExclusion)
            Me.OptionGroup_CorrelationCalculationMethod = .CorrelationCalculationMethod
            m_PreventEvents = False
        End With
    End Sub

    Private Sub GetValuesFromDialog(ByVal p_DataViewOptions As DataViewerOptions)
        With p_DataViewOptions
            ' Re-parses the range text against the live Excel application to rebuild the range
            ' object.
            .ExcelRange = XLRange.FromDialogDisplayString(Me.RangeSelector.Text, m_Context.ExcelApplication)
            .VariableLayout = OptionGroup_VariableLayout
            ' For SingleBlock the checkbox is ignored and NamesInFirstCells is forced off,
            ' matching UpdateDialog disabling that checkbox in this layout.
            If .VariableLayout <> ExcelVariableLayout.SingleBlock Then .NamesInFirstCells = Me.CheckBoxNamesInFirstCells.Checked Else .NamesInFirstCells = False
            ' Listwise exclusion is likewise read from the checkbox only for Rows or Columns;
            ' SingleBlock always gets SimpleExclusion.
            If .VariableLayout <> ExcelVariableLayout.SingleBlock Then
                If Me.CheckBoxListwiseExclusion.Checked Then
                    .DataExclusionMode = DataExclusionMode.ListwiseExclusion
                Else
                    .DataExclusionMode = DataExclusionMode.SimpleExclusion
                End If
            Else
                .DataExclusionMode = DataExclusionMode.SimpleExclusion
            End If
            ' Saved for every layout, even though UpdateDialog disables the correlation panel for
            ' SingleBlock.
            .CorrelationCalculationMethod = OptionGroup_CorrelationCalculationMethod
        End With
    End Sub

    Private Sub UpdateDialog()
        ' select the input excel range if possible
        Dim inputRange As Microsoft.Office.Interop.Excel.Range = XLRange.FromDialogDisplayString(Me.RangeSelector.Text, m_Context.ExcelApplication)
        ' Each refresh selects the typed range in Excel; when parsing yields Nothing the Excel
        ' selection is left as it is.
        If inputRange IsNot Nothing Then
            XLRange.SetAsSelection(inputRange)
        End If

        With Me.OptionGroup_VariableLayout
            ' update text of controls dependnent on Variable layout
            Dim variableOrientationString As String
            ' Chooses the resource variant suffix: the Rows layout gives "Column", while Columns
            ' and SingleBlock give "Row", so with Rows the key becomes
            ' ControlCaption_CheckBoxNamesInFirstCells_Column.
            If (.Equals(ExcelVariableLayout.Rows)) Then
                variableOrientationString = "Column"
            Else
                variableOrientationString = "Row"
            End If
            AssignControlText(Me.CheckBoxNamesInFirstCells, variableOrientationString)
            AssignControlText(Me.CheckBoxListwiseExclusion, variableOrientationString)

            ' enable/disable controls based on other options
            Dim anyModesAvailable As Boolean = Not (.Equals(ExcelVariableLayout.SingleBlock))
            ' SingleBlock disables both checkboxes and the correlation panel; GetValuesFromDialog
            ' matches this by forcing the checkbox-backed values to their defaults.
            Me.CheckBoxNamesInFirstCells.Enabled = anyModesAvailable
            Me.CheckBoxListwiseExclusion.Enabled = anyModesAvailable
            Me.PanelCorrelationCalculations.Enabled = anyModesAvailable
        End With
    End Sub

#Region "Window Caption"

    ''' <summary>
    ''' Prefixes the relative ID with Risk.ModelUI.DataViewerOptionsDialog_, so "WindowCaption"
    ''' looks up Risk.ModelUI.DataViewerOptionsDialog_WindowCaption; the three optional arguments
    ''' pass straight through to ResourceString.
    ''' </summary>
    Private Function GetWindowString(ByVal p_RelativeIDString As String, Optional ByVal p_Arg0 As Object = Nothing, Optional ByVal p_Arg1 As Object = Nothing, Optional ByVal p_Arg2 As Object = Nothing) As String
        Return m_Context.ResourceString(LocalizedStringCategory.UIText, "Risk.ModelUI.DataViewerOptionsDialog_" & p_RelativeIDString, p_Arg0, p_Arg1, p_Arg2)
    End Function

    ''' <summary>
    ''' The key comes from the control's Name, so renaming a control changes which string it loads;
    ''' LabelRange gives ControlCaption_LabelRange, and a display mode of "Row" extends that to
    ''' ControlCaption_LabelRange_Row.
    ''' </summary>
    Private Sub AssignControlText(ByVal p_Control As Control, Optional p_DisplayMode As String = Nothing)
        Dim resourceString As String = "ControlCaption_" + p_Control.Name
        If (p_DisplayMode IsNot Nothing) Then
            resourceString = resourceString + "_" + p_DisplayMode
        End If
        p_Control.Text = GetWindowString(resourceString)
    End Sub

    ''' <summary>
    ''' Covers the caption, labels, option buttons and buttons; the two checkbox captions depend on
    ''' layout and are set by UpdateDialog instead.
    ''' </summary>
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

        ToolTips.SetToolTip(ButtonHelp, m_Context.CommonString(CommonString.Help, Nothing, Nothing, Nothing))
        ButtonOK.Text = m_Context.CommonString(CommonString.OK, Nothing, Nothing, Nothing)
        ButtonCancel.Text = m_Context.CommonString(CommonString.Cancel, Nothing, Nothing, Nothing)

        ' Apply selected fonts and scale factor to controls.
        Me.Font = SystemFonts.MessageBoxFont

        ' Resize the CheckBoxListwiseExclusion that has been
        ' observed to have a translation large enough to exceed
        ' the size of the display.
        If (m_Context.Language = Language.German) Then
            ' This runs before SetDialogState calls ScaleControlsForHighDPI, so the scaling pass
            ' starts from this fixed size.
            Me.CheckBoxListwiseExclusion.Size = New Size(420, 34)
        End If

    End Sub

#End Region

#Region "User Inputs Tabs Range"

    ''' <summary>
    ''' The limits passed depend on layout: Columns passes 5 to 1048576 in the first pair and 1 to
    ''' 4096 in the second, Rows swaps those pairs, and SingleBlock zeroes both and puts 5 to
    ''' 1048576 in the third; an empty result means the range passed.
    ''' </summary>
    Private Function ValidateDialog() As Boolean
        Dim errorMessage As String = ""
        ' validate the input range
        Select Case OptionGroup_VariableLayout
            Case ExcelVariableLayout.Columns
                errorMessage = XLRange.ValidateSelection(m_Context, RangeSelector.Text, _
                                                        5, 1048576, _
                                                        1, 4096, _
                                                        0, 0, False, False, False)
            Case ExcelVariableLayout.Rows
                errorMessage = XLRange.ValidateSelection(m_Context, RangeSelector.Text, _
                                                        1, 4096, _
                                                        5, 1048576, _
                                                        0, 0, False, False, False)
            Case ExcelVariableLayout.SingleBlock
                errorMessage = XLRange.ValidateSelection(m_Context, RangeSelector.Text, _
                                                        0, 0, _
                                                        0, 0, _
                                                        5, 1048576, False, False, False)
        End Select

        If errorMessage <> "" Then
			' Focus returns to the range box before the error is shown, and returning False keeps
			' the dialog open.
			RangeSelector.Focus()
            m_Context.DisplayFormError(Me, errorMessage, RangeSelector)
            Return False
        End If

        Return True
    End Function

    Private Sub ButtonOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonOK.Click
        If Not ValidateDialog() Then
            ' Setting None after a failed check stops the OK click from closing the form.
            Me.DialogResult = DialogResult.None
            Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' Maps the three layout option buttons to the enum; the getter throws when none is checked and
    ''' the setter throws for any value other than the three handled.
    ''' </summary>
    Private Property OptionGroup_VariableLayout() As ExcelVariableLayout
        Get
            If OptionOneVariablePerColumn.Checked Then Return ExcelVariableLayout.Columns
            If OptionOneVariablePerRow.Checked Then Return ExcelVariableLayout.Rows
            If OptionSingleVariableForEntireRange.Checked Then Return ExcelVariableLayout.SingleBlock
            Throw New ArgumentOutOfRangeException("VariableLayout")
        End Get
        Set(ByVal value As ExcelVariableLayout)
            Select Case value
                Case ExcelVariableLayout.Columns
                    OptionOneVariablePerColumn.Checked = True

                Case ExcelVariableLayout.Rows
                    OptionOneVariablePerRow.Checked = True

                Case ExcelVariableLayout.SingleBlock
                    OptionSingleVariableForEntireRange.Checked = True

                Case Else
                    Throw New ArgumentOutOfRangeException("VariableLayout")
            End Select
        End Set
    End Property

    ''' <summary>
    ''' Same pattern for the two correlation buttons: the getter throws if neither is checked, and
    ''' the setter rejects any other method.
    ''' </summary>
    Private Property OptionGroup_CorrelationCalculationMethod() As CorrelationCalculationMethod
        Get
            If OptionPearsonCoefficients.Checked Then Return CorrelationCalculationMethod.Pearson
            If OptionSpearmanRanks.Checked Then Return CorrelationCalculationMethod.SpearmanRankOrder
            Throw New ArgumentOutOfRangeException("CorrelationCalculationMethod")
        End Get
        Set(ByVal value As CorrelationCalculationMethod)
            Select Case value
                Case CorrelationCalculationMethod.Pearson
                    OptionPearsonCoefficients.Checked = True

                Case CorrelationCalculationMethod.SpearmanRankOrder
                    OptionSpearmanRanks.Checked = True

                Case Else
                    Throw New ArgumentOutOfRangeException("CorrelationCalculationMethod")
            End Select
        End Set
    End Property


#End Region

#Region "Event handlers"

    ''' <summary>
    ''' Wired to Click of all three layout buttons rather than CheckedChanged, so Checked being set
    ''' in code, as in PutValuesIntoDialog, does not trigger a refresh.
    ''' </summary>
    Private Sub OptionOneVariablePerColumn_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles OptionSingleVariableForEntireRange.Click, OptionOneVariablePerRow.Click, OptionOneVariablePerColumn.Click
        If m_PreventEvents Then Exit Sub
        UpdateDialog()
    End Sub

    Private Sub ButtonHelp_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonHelp.Click
        If m_PreventEvents Then Exit Sub
        m_Context.DisplayHelp(HelpContext.DataViewerOptionsDialog)
    End Sub

#End Region

    Private Sub RangeSelector_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles RangeSelector.Click
        If m_PreventEvents Then Exit Sub

        ' Passes the current text as the starting range plus a localized prompt; this form changes
        ' only when the subscriber calls RangeSelector_Callback.
        RaiseEvent DisplayExcelRangeSelector(New ExcelRangeSelectorEventArgs(m_Context, AddressOf RangeSelector_Callback, Me.RangeSelector.Text, GetWindowString("QueryPrompt_SelectExcelRange")))
    End Sub

    Private Sub RangeSelector_Callback(ByVal selectedRange As Microsoft.Office.Interop.Excel.Range)
        ' A Nothing range leaves the text as it was; a new text raises TextChanged and so
        ' refreshes the dialog through UpdateDialog.
        If selectedRange IsNot Nothing Then
            Me.RangeSelector.Text = XLRange.ToDialogDisplayString(selectedRange)
        End If
    End Sub

    Private Sub RangeSelector_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles RangeSelector.TextChanged
        If m_PreventEvents Then Exit Sub
        ' Refreshes on every edit, so typing re-selects the range in Excel and re-reads the layout
        ' for captions and enabled state.
        UpdateDialog()
    End Sub

    Private Sub Form_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' F1 opens the same help topic as the Help button, but without checking m_PreventEvents.
        If e.KeyCode = Keys.F1 Then
            e.Handled = True
            m_Context.DisplayHelp(HelpContext.DataViewerOptionsDialog)
        End If
    End Sub

    Private Sub CheckBoxListwiseExclusion_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CheckBoxListwiseExclusion.CheckedChanged

    End Sub
End Class
