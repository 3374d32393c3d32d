' Lets the user set up a copula fit on an Excel data range, checks that setup, and hands the
' result back through MainUI.IFitCopulaDialog. The controller calls SetDialogState to load a
' CopulaFitDefinition into the controls, then shows the form. On OK it calls GetDialogState, which
' returns either a loaded saved fit or the CopulaFitInput built while the dialog was validated.
' Two checked lists sit in the same place, one for two variables and one for more. Only one is
' visible at a time, picked by the column count of the chosen range, and check changes are copied
' from one to the other. Picking a range is left to whoever handles DisplayExcelRangeSelector,
' which returns the range through a callback.
Imports Microsoft.Office.Interop.Excel
Imports Galvator.DT.Core
Imports Galvator.DT.XLUtil
Imports Galvator.Risk.Main

Public Class FitCopulaDialog
    Implements MainUI.IFitCopulaDialog

    'members
    Private m_Context As RiskContext
    ''' <summary>
    ''' Filled only by a successful run of ValidateDialog on OK. GetDialogState returns this object,
    ''' so it depends on that validation having already run.
    ''' </summary>
    Private m_CopulaFitInput As CopulaFitInput
    ''' <summary>
    ''' Stays Nothing unless a .cft file loads. Once it is set, GetDialogState returns it and its
    ''' FitInput and ignores the control values.
    ''' </summary>
    Private m_SavedFitInformation As SavedCopulaFitInformation
    ''' <summary>
    ''' True while code itself changes control values. ExcelSelector_TextChanged and both ItemCheck
    ''' handlers then return at once, so programmatic changes don't trigger updates or check
    ''' syncing.
    ''' </summary>
    Private m_PreventEvents As Boolean
    'end members

    Public Sub New(ByVal p_Context As RiskContext)
        m_Context = p_Context
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' The form never picks a range itself. The handler gets a callback, ExcelSelector_Callback,
    ''' which writes the chosen range back into ExcelSelector.
    ''' </summary>
    Public Event DisplayExcelRangeSelector(ByVal p_Args As ExcelRangeSelectorEventArgs) Implements MainUI.IFitCopulaDialog.DisplayExcelRangeSelector
    ''' <summary>
    ''' Holds the definition from SetDialogState so that GetDialogState can write the control values
    ''' back into it.
    ''' </summary>
    Private m_FitDefinition As CopulaFitDefinition

    '============================================================================
    '== Initialization and Termination
    '============================================================================

    Public Sub SetDialogState(ByVal p_FitDefinition As CopulaFitDefinition) Implements MainUI.IFitCopulaDialog.SetDialogState
            m_FitDefinition = p_FitDefinition

            ' LocalizeForm sets captions and the font before the high-DPI scaling runs, so scaling
            ' works on the final text and font.
            LocalizeForm()
            DT.CoreUI.WinFormUtil.ScaleControlsForHighDPI(Me)
            ' The combo must be filled first, because PutValuesIntoDialog sets SelectedIndex from
            ' 0 to 2 and would fail on an empty combo.
            ComboFittingMethod_InitializeControl()
            PutValuesIntoDialog(p_FitDefinition)
            ' Called explicitly because loading the range text ran with events suppressed. This is
            ' what shows the list that matches the loaded range's column count.
            UpdateDialog()
    End Sub

    ' The controller shows the dialog between SetDialogState and GetDialogState, and calls this only on OK.
    Public Function GetDialogState() As MainUI.FitCopulaDialogResults Implements MainUI.IFitCopulaDialog.GetDialogState
            ' Only the reference is copied here, so GetValuesFromDialog writes into the field's
            ' object.
            Dim l_FitDefinition As CopulaFitDefinition = m_FitDefinition
            Dim l_Results As New MainUI.FitCopulaDialogResults
                ' With no saved fit, the controls go into the definition and the input comes from
                ' the last ValidateDialog. With a saved fit, both the result's information and its
                ' input come from the file.
                If m_SavedFitInformation Is Nothing Then
                    GetValuesFromDialog(l_FitDefinition)
                    l_Results.FitInput = m_CopulaFitInput
                Else
                    l_Results.FitInformation = m_SavedFitInformation
                    l_Results.FitInput = m_SavedFitInformation.FitInput
                End If
            Return l_Results
    End Function

    '============================================================================
    '== Copy values to and from this dialog
    '============================================================================
    Private Sub PutValuesIntoDialog(ByVal p_FitDefinition As CopulaFitDefinition)

        'Copy values into dialog
        With p_FitDefinition
            ' Suppression covers the range text and the list filling. Setting ExcelSelector.Text
            ' would otherwise call UpdateDialog, and checked items added to the lists could start
            ' syncing.
            m_PreventEvents = True

            ExcelSelector.Text = XLRange.ToDialogDisplayString(.ExcelRange)
            CheckBoxNamesInFirstRow.Checked = .VariableNamesInFirstRow
            CheckBoxDataAlreadyDemarginalized.Checked = .DataAlreadyDemarginalized
            ComboFittingMethod_SelectedItem = .FittingMethod
            ' The check state of each list item comes from the definition's own per-type
            ' selection.
            CheckedListCopulas_InitializeControls(p_FitDefinition)

            m_PreventEvents = False
        End With

    End Sub
    ''' <summary>
    ''' Runs only from GetDialogState with no saved fit loaded. The range's column count decides
    ''' which list, 2D or 3D, supplies the copula selections.
    ''' </summary>
    Private Sub GetValuesFromDialog(ByVal p_FitDefinition As CopulaFitDefinition)

        'Copy values from dialog
        With p_FitDefinition
            .ExcelRange = XLRange.FromDialogDisplayString(ExcelSelector.Text, _
                                                                  m_Context.ExcelApplication)
            .VariableNamesInFirstRow = CheckBoxNamesInFirstRow.Checked
            .DataAlreadyDemarginalized = CheckBoxDataAlreadyDemarginalized.Checked
            .FittingMethod = ComboFittingMethod_SelectedItem
            ' Passing the column count means exactly two columns reads the 2D list, and any other
            ' count reads the 3D list.
            CheckedListCopulas_GetSelectedItems(p_FitDefinition, .ExcelRange.Columns.Count)
        End With

    End Sub

    '============================================================================
    '== UpdateDialog
    '============================================================================
    Private Sub UpdateDialog()

        Dim l_Range As Microsoft.Office.Interop.Excel.Range
        Dim l_NumCols As Integer

        ' The range is selected in Excel whenever its text parses, so the user sees the range the
        ' text refers to.
        l_Range = XLRange.FromDialogDisplayString(ExcelSelector.Text, m_Context.ExcelApplication)
        If l_Range IsNot Nothing Then XLRange.SetAsSelection(l_Range)
        ' Text that doesn't parse counts as zero columns. CheckedListCopulas_Update ignores counts
        ' below 2, so the visible list stays as it was.
        If l_Range Is Nothing Then
            l_NumCols = 0
        Else
            l_NumCols = l_Range.Columns.Count
        End If

        CheckedListCopulas_Update(l_NumCols)

    End Sub

    '============================================================================
    '== ValidateDialog
    '============================================================================
    Private Function ValidateDialog() As Boolean

        'Check the Excel range
        Dim l_ExcelRangeErrTxt As String
        Dim l_ExcelRange As Microsoft.Office.Interop.Excel.Range
        Dim l_DataExcelRange As Microsoft.Office.Interop.Excel.Range
        Dim l_VarNameExcelRange As Microsoft.Office.Interop.Excel.Range
        Dim l_NumRows As Integer
        ' The header row, when present, adds one to the required row count. For example, five data
        ' rows plus names makes six.
        l_NumRows = 5      'fewer than five non-blank rows -> error
        If CheckBoxNamesInFirstRow.Checked Then l_NumRows = l_NumRows + 1
        ' A non-empty return string is the error message. It is shown against ExcelSelector, and
        ' OK is refused.
        l_ExcelRangeErrTxt = XLRange.ValidateSelection(m_Context, ExcelSelector.Text, _
                                                          l_NumRows, 1048576, 2, 1000, 0, 0, _
                                                          False, False, False)
        If l_ExcelRangeErrTxt <> "" Then
            m_Context.DisplayFormError(Me, l_ExcelRangeErrTxt, ExcelSelector)
            Return False
        End If
        ' The text already passed ValidateSelection, so the code below uses this range without a
        ' Nothing check.
        l_ExcelRange = XLRange.FromDialogDisplayString(ExcelSelector.Text, m_Context.ExcelApplication)
        l_DataExcelRange = Nothing
        l_VarNameExcelRange = Nothing
        If CheckBoxNamesInFirstRow.Checked Then
            ' Drops the header row: first shrink by one row, then shift down one. For example,
            ' A1:C11 becomes A1:C10 and then A2:C11, while the names come from A1:C1.
            l_DataExcelRange = XLRange.Resize(l_ExcelRange, l_ExcelRange.Rows.Count - 1)
            l_DataExcelRange = XLRange.Offset(l_DataExcelRange, 1, 0)
            l_VarNameExcelRange = l_ExcelRange.Rows(1)
        Else
            l_DataExcelRange = l_ExcelRange
        End If

        'Verify # of variables
        Dim l_VariableCount As Integer = l_ExcelRange.Columns.Count
        ' Above 50 columns, both MLE options are refused outright. Kendall tau inversion asks for
        ' OK/Cancel only when Frank, Gumbel or GumbelR is checked. With more than 50 columns, that
        ' check reads the 3D list.
        If l_VariableCount > 50 Then
            Select Case ComboFittingMethod_SelectedItem
                Case EstimationMethod.MLE, EstimationMethod.ApproximateMLE
                    m_Context.DisplayFormError(Me, GetWindowString("ValidationMessage_MLELimitedToXVariable", 50), ComboFittingMethod)
                    Return False
                Case EstimationMethod.KendallTauInversion
                    If CheckedListCopulas_ItemIsSelected(CopulaType.Frank, l_VariableCount) Or _
                           CheckedListCopulas_ItemIsSelected(CopulaType.Gumbel, l_VariableCount) Or _
                           CheckedListCopulas_ItemIsSelected(CopulaType.GumbelR, l_VariableCount) Then
                        If Not m_Context.DisplayFormOKCancelQuery(Me, GetWindowString("ValidationMessage_GumbelAndFrankLargeNumberVariablesWarning", 50)) Then
                            Return False
                        End If
                    End If
            End Select

        End If

        ' Checks that at least one copula type is checked in the list that matches the variable
        ' count.
        If Not CheckListCopulas_Validate(l_VariableCount) Then Return False

        'Verify a minimum # of valid samples
        Dim l_Data(,) As Double
        Dim l_HadBlanks As Boolean, l_HadNonNumericValues As Boolean
        ' The count of valid samples is the length of the first dimension of this array. No array
        ' at all counts as zero samples, and fewer than five is refused.
        l_Data = XLRange.Get2DDoubleArray(l_DataExcelRange, True, False, _
                                                 l_HadBlanks, l_HadNonNumericValues)
        Dim l_NumValidSamples As Integer
        If l_Data Is Nothing Then l_NumValidSamples = 0 Else l_NumValidSamples = l_Data.GetUpperBound(0) + 1
        If l_NumValidSamples < 5 Then
            m_Context.DisplayFormError(Me, GetWindowString("ValidationMessage_NotEnoughValidSamples"), ExcelSelector)
            Return False
        End If

        'Is it ok that there were invalid values in the data?
        If l_HadBlanks Or l_HadNonNumericValues Then
            If Not m_Context.DisplayFormOKCancelQuery(Me, GetWindowString("ValidationMessage_BlankOrNonNumericValuesInData")) Then Return False
        End If

        'Create a CopulaFitInput object
        Dim l_VariableNames(l_VariableCount - 1) As String
        ' Names are read from the header row when there is one. Any name still Nothing is then
        ' replaced below.
        If l_VarNameExcelRange IsNot Nothing Then
            l_VariableNames = XLRange.Get1DStringArrayFromRow(l_VarNameExcelRange)
        End If
        For i As Integer = 0 To l_VariableCount - 1
            If l_VariableNames(i) Is Nothing Then
                ' The fallback name is the column's relative A1-style address in the data range.
                ' For example, the first column of A2:C11 is named "A2:A11".
                l_VariableNames(i) = l_DataExcelRange.Columns(i + 1).Address(False, False, XlReferenceStyle.xlA1)
            End If
        Next

        ' Any exception from building the fit input is shown as its message, and OK is refused.
        Try

            m_CopulaFitInput = New CopulaFitInput(l_Data, l_VariableNames, _
                                                  CheckBoxDataAlreadyDemarginalized.Checked)

        Catch ex As Exception

            m_Context.DisplayFormError(Me, ex.Message, ExcelSelector)
            Return False

        End Try

        'Does the data contain ties?
        If m_CopulaFitInput.ContainsTies Then
            ' m_CopulaFitInput is already replaced at this point. If the user cancels here, the
            ' new object stays, and the next OK builds it again.
            If Not m_Context.DisplayFormOKCancelQuery(Me, Localization.UTStr("Your data contains one or more ties.  These will be broken using their average ranks.")) Then Return False
        End If

        Return True

    End Function

    '============================================================================
    '== Dialog Utilities
    '============================================================================
    Private Function GetWindowString(ByVal p_RelativeIDString As String, _
                                       Optional ByVal p_Arg0 As Object = Nothing, _
                                       Optional ByVal p_Arg1 As Object = Nothing, _
                                       Optional ByVal p_Arg2 As Object = Nothing) As String

        ' Resource keys are the fixed prefix plus the relative ID. For example, "WindowCaption"
        ' looks up "Risk.ModelUI.FitCopulaDialog_WindowCaption". Up to three arguments are passed
        ' along for formatting.
        Return m_Context.ResourceString(LocalizedStringCategory.UIText, "Risk.ModelUI.FitCopulaDialog_" & p_RelativeIDString, p_Arg0, p_Arg1, p_Arg2)

    End Function
    Private Sub AssignControlText(ByVal p_Control As Control)
        ' The key comes from the control's Name, so renaming a control means renaming its
        ' "ControlCaption_" resource too.
        p_Control.Text = GetWindowString("ControlCaption_" & p_Control.Name)
    End Sub
    Private Sub LocalizeForm()

        'Set the form caption
        Text = GetWindowString("WindowCaption")

        'Assign captions to controls which can take them
        AssignControlText(LabelDataSet)
        AssignControlText(LabelRange)
        AssignControlText(CheckBoxNamesInFirstRow)
        AssignControlText(CheckBoxDataAlreadyDemarginalized)
        AssignControlText(LabelFitting)
        AssignControlText(LabelFittingMethod)
        AssignControlText(ButtonLoadFit)
        ToolTips.SetToolTip(ButtonHelp, m_Context.CommonString(CommonString.Help))
        ButtonOK.Text = m_Context.CommonString(CommonString.OK)
        ButtonCancel.Text = m_Context.CommonString(CommonString.Cancel)

        'Set control fonts to the recommended app window default
        Me.Font = SystemFonts.MessageBoxFont

    End Sub

    '============================================================================
    '== ExcelSelector
    '============================================================================
    Private Sub ExcelSelector_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ExcelSelector.Click
        ' The current text is passed as the starting range. The localized prompt asks the user to
        ' select the copula data range.
        RaiseEvent DisplayExcelRangeSelector(New ExcelRangeSelectorEventArgs(m_Context, AddressOf ExcelSelector_Callback, ExcelSelector.Text, _
                                           GetWindowString("QueryPrompt_SelectExcelRangeForCopulaData")))
    End Sub

    ''' <summary>
    ''' Writing the text raises TextChanged, which runs UpdateDialog unless events are suppressed.
    ''' </summary>
    Private Sub ExcelSelector_Callback(ByVal p_Range As Microsoft.Office.Interop.Excel.Range)
        ExcelSelector.Text = XLRange.ToDialogDisplayString(p_Range)
    End Sub

    Private Sub ExcelSelector_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ExcelSelector.TextChanged
        If m_PreventEvents Then Exit Sub
        UpdateDialog()
    End Sub

    '============================================================================
    '== CheckedListCopulas -- two CheckedListBox controls used for this
    '== a 2D control always exists; a 3D control is added (and shown/hidden)
    '== as necessary.  The job of all these methods is to fake out other code
    '== so it thinks it's just dealing with a single control
    '============================================================================
    Private Sub CheckedListCopulas_InitializeControls(ByVal p_FitDefinition As CopulaFitDefinition)

        ' The 3D list sits exactly on top of the 2D list, so switching Visible on one or the other
        ' looks like a single control.
        CheckedListCopulas3D.Location = CheckedListCopulas2D.Location
        CheckedListCopulas3D.Size = CheckedListCopulas2D.Size

        Dim l_List As List(Of CopulaType)
        Dim l_CopulaType As CopulaType

        With CheckedListCopulas2D.Items
            .Clear()
            ' Each list is cleared and rebuilt from CopulaCoreUtil.GetCopulaList, with different
            ' flags for the 2D and 3D lists. Both lists show items through the same Correlation
            ' string server.
            l_List = CopulaCoreUtil.GetCopulaList(False, False)
            For Each l_CopulaType In l_List
                .Add(New CopulaTypeDisplayItem(l_CopulaType, True, m_Context.CreateStringServer(LocalizedStringCategory.Correlation, "Correlation")), p_FitDefinition(l_CopulaType))
            Next
        End With

        With CheckedListCopulas3D.Items
            .Clear()
            l_List = CopulaCoreUtil.GetCopulaList(True, False)
            For Each l_CopulaType In l_List
                .Add(New CopulaTypeDisplayItem(l_CopulaType, True, m_Context.CreateStringServer(LocalizedStringCategory.Correlation, "Correlation")), p_FitDefinition(l_CopulaType))
            Next
        End With

    End Sub
    ''' <summary>
    ''' Exactly two dimensions reads the 2D list, and any other value reads the 3D list. Only
    ''' checked items are searched, and the first one with a matching type returns True.
    ''' </summary>
    Private Function CheckedListCopulas_ItemIsSelected(ByVal p_CopulaType As CopulaType, _
                                                       ByVal p_NumDimensions As Integer) As Boolean

        Dim objCopulaTypeDispItem As Object

        Dim l_ControlToActOn As CheckedListBox
        If p_NumDimensions = 2 Then
            l_ControlToActOn = CheckedListCopulas2D
        Else
            l_ControlToActOn = CheckedListCopulas3D
        End If

        For Each objCopulaTypeDispItem In l_ControlToActOn.CheckedItems
            If CType(objCopulaTypeDispItem, CopulaTypeDisplayItem).CopulaType = p_CopulaType Then Return True
        Next
        Return False

    End Function
    ''' <summary>
    ''' The same rule applies: two dimensions reads the 2D list, and any other count reads the 3D
    ''' list.
    ''' </summary>
    Private Sub CheckedListCopulas_GetSelectedItems(ByVal p_FitDefinition As CopulaFitDefinition, _
                                                    ByVal p_NumDimensions As Integer)

        ' Only the list that matches the dimension counts; types it does not show are left out of the fit.
        Dim l_ControlToActOn As CheckedListBox
        If p_NumDimensions = 2 Then
            l_ControlToActOn = CheckedListCopulas2D
        Else
            l_ControlToActOn = CheckedListCopulas3D
        End If

        ' Every selection is set True first, and then each type in the chosen list takes that
        ' item's check state. A type absent from the chosen list therefore stays True in the
        ' definition.
        p_FitDefinition.SetAllCopulaSelections(True)
        For i As Integer = 0 To l_ControlToActOn.Items.Count - 1
            p_FitDefinition(CType(l_ControlToActOn.Items(i), CopulaTypeDisplayItem).CopulaType) = l_ControlToActOn.GetItemChecked(i)
        Next

    End Sub
    Private Sub CheckedListCopulas_Update(ByVal p_NumDimensions As Integer)
        ' Counts below 2 leave visibility unchanged. For example, 2 shows the 2D list and 3 or
        ' more shows the 3D list.
        If p_NumDimensions >= 2 Then
            CheckedListCopulas2D.Visible = (p_NumDimensions = 2)
            CheckedListCopulas3D.Visible = (p_NumDimensions > 2)
        End If
    End Sub
    ''' <summary>
    ''' e.NewValue is the state being applied, since ItemCheck fires before the item's check
    ''' actually changes.
    ''' </summary>
    Private Sub CheckedListCopulas2D_ItemCheck(ByVal sender As Object, ByVal e As ItemCheckEventArgs) Handles CheckedListCopulas2D.ItemCheck
        If m_PreventEvents Then Exit Sub
        SynchronizeCheckListChange(CheckedListCopulas2D, CheckedListCopulas3D, _
                                   e.Index, e.NewValue = CheckState.Checked)
    End Sub
    Private Sub CheckedListCopulas3D_ItemCheck(ByVal sender As Object, ByVal e As ItemCheckEventArgs) Handles CheckedListCopulas3D.ItemCheck
        If m_PreventEvents Then Exit Sub
        SynchronizeCheckListChange(CheckedListCopulas3D, CheckedListCopulas2D, _
                                   e.Index, e.NewValue = CheckState.Checked)
    End Sub
    ''' <summary>
    ''' Mirrors one check change by copula type, not by index, because the two lists may hold
    ''' different types in a different order.
    ''' </summary>
    Private Sub SynchronizeCheckListChange(ByVal p_ActiveControl As CheckedListBox, _
                                           ByVal p_HiddenControl As CheckedListBox, _
                                           ByVal p_SelectedIndexInActiveControl As Integer, _
                                           ByVal p_Checked As Boolean)

        ' Without this flag, SetItemChecked on the hidden list would raise that list's ItemCheck
        ' and sync back into the active list. Finally clears the flag even if a cast fails.
        m_PreventEvents = True
        Try
            Dim l_CopulaType As CopulaType
            l_CopulaType = CType(p_ActiveControl.Items(p_SelectedIndexInActiveControl), CopulaTypeDisplayItem).CopulaType

            'update the same copula type in the hidden control
            Dim i As Integer
            For i = 0 To p_HiddenControl.Items.Count - 1
                ' Only the first item with a matching type is updated. A type missing from the
                ' hidden list is simply not mirrored.
                If CType(p_HiddenControl.Items(i), CopulaTypeDisplayItem).CopulaType = l_CopulaType Then
                    p_HiddenControl.SetItemChecked(i, p_Checked)
                    Exit For
                End If
            Next
        Finally
            m_PreventEvents = False
        End Try

    End Sub
    ''' <summary>
    ''' Two dimensions checks the 2D list, and any other count checks the 3D list. An empty
    ''' selection is reported against whichever list is checked.
    ''' </summary>
    Private Function CheckListCopulas_Validate(ByVal p_NumDimensions As Integer) As Boolean
        Dim l_ControlToActOn As CheckedListBox
        If p_NumDimensions = 2 Then
            l_ControlToActOn = CheckedListCopulas2D
        Else
            l_ControlToActOn = CheckedListCopulas3D
        End If
        If l_ControlToActOn.CheckedItems.Count = 0 Then
            m_Context.DisplayFormError(Me, GetWindowString("ValidationMessage_SelectAtLeastOneCopulaType"), l_ControlToActOn)
            Return False
        End If
        Return True
    End Function
    '============================================================================
    '== ComboFittingMethod
    '============================================================================
    Private Sub ComboFittingMethod_InitializeControl()
        ' Item order must match the index mapping in ComboFittingMethod_SelectedItem: 0 is MLE, 1
        ' is approximate MLE, 2 is Kendall tau inversion.
        With ComboFittingMethod.Items
            .Clear()
            .Add(GetWindowString("ComboItem_MLEHighAccuracy"))
            .Add(GetWindowString("ComboItem_MLEApproximate"))
            .Add(GetWindowString("ComboItem_KendallTauInversion"))
        End With
    End Sub
    ''' <summary>
    ''' Translates between combo index and EstimationMethod, so changing the item order in
    ''' ComboFittingMethod_InitializeControl means changing both Select blocks.
    ''' </summary>
    Private Property ComboFittingMethod_SelectedItem() As EstimationMethod
        Get
            Select Case ComboFittingMethod.SelectedIndex
                Case 0
                    Return EstimationMethod.MLE
                Case 1
                    Return EstimationMethod.ApproximateMLE
                Case 2
                    Return EstimationMethod.KendallTauInversion
            End Select
            ' Reached when no item is selected (index -1), or when the index is outside 0 to 2.
            Return EstimationMethod.Unknown
        End Get
        Set(ByVal p_Value As EstimationMethod)
            Dim l_Index As Integer
            Select Case p_Value
                Case EstimationMethod.MLE
                    l_Index = 0
                Case EstimationMethod.ApproximateMLE
                    l_Index = 1
                Case EstimationMethod.KendallTauInversion
                    l_Index = 2
                Case Else
                    ' Any other method, including Unknown, selects index 0, so loading a
                    ' definition always leaves the combo on a real item.
                    l_Index = 0
            End Select
            ComboFittingMethod.SelectedIndex = l_Index
        End Set
    End Property

    '============================================================================
    '== Dialog Help Button / Key / OK / Cancel
    '============================================================================
    Private Sub ButtonHelp_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonHelp.Click
        m_Context.DisplayHelp(HelpContext.FitCopulaSetupDialog)
    End Sub

    Private Sub ButtonLoadFit_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonLoadFit.Click
        Dim l_FileName As String

        Dim l_Dialog As New OpenFileDialog
        With l_Dialog
            .Title = m_Context.ProductName
            .AddExtension = True
            .Filter = GetWindowString("LoadOrSaveDialog_FileTypeDescription_CopulaFitFile") & "(*.cft)|*.cft"
            .FileName = "CopulaFit.cft"
            Dim l_DialogResult As DialogResult = .ShowDialog(Me)
            If l_DialogResult = DialogResult.OK Then
                l_FileName = .FileName
            Else
                l_FileName = ""
            End If
        End With
        l_Dialog.Dispose()
        l_Dialog = Nothing

        ' A cancelled file dialog sets DialogResult to None so the form stays open. After a
        ' successful load, DialogResult is left as it was.
        If l_FileName = "" Then
            DialogResult = DialogResult.None
            Return
        End If

        Try
            ' The constructor reads the chosen file. If it fails, the message is shown, the form
            ' stays open, and m_SavedFitInformation keeps its previous value.
            m_SavedFitInformation = New SavedCopulaFitInformation(l_FileName, m_Context)
        Catch ex As Exception
            m_Context.DisplayFormError(Me, ex.Message, Nothing, Nothing)
            DialogResult = DialogResult.None
        End Try

    End Sub

    ''' <summary>
    ''' OK always runs ValidateDialog, even when a saved fit is loaded. That is the only place
    ''' m_CopulaFitInput gets built.
    ''' </summary>
    Private Sub ButtonOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonOK.Click
        If Not ValidateDialog() Then
            ' Resetting DialogResult to None stops the form from closing, so the user can correct
            ' the input shown in the error.
            DialogResult = System.Windows.Forms.DialogResult.None
            Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' F1 opens the same help context as ButtonHelp, and e.Handled stops the key from being handled
    ''' anywhere else.
    ''' </summary>
    Private Sub Form_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles Me.KeyDown
        If (e.KeyCode = Keys.F1) Then
            e.Handled = True
            m_Context.DisplayHelp(HelpContext.FitCopulaSetupDialog)
        End If
    End Sub

End Class
