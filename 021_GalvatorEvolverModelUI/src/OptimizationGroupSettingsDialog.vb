' Edits the settings of one OptAdjustableCellGroup: a description, a solving method, a time-block
' count, a shared range box and an all-groups-must-be-used flag. SetDialogState copies a group
' into the controls, and GetDialogState copies back only the fields that apply to the selected
' method. UpdateDialog shows, hides and relabels controls for the selected method. m_PreventEvents
' keeps the combo's TextChanged handler quiet while code fills controls. OK sets DialogResult only
' after ValidateDialog passes, and clicking the range box raises DisplayExcelRangeSelector for the
' host to handle.
Imports Microsoft.Office.Interop.Excel
Imports Galvator.DT.XLUtil
Imports Galvator.DT.CoreUI
Imports Galvator.Evolver.Main
Imports Galvator.Evolver.MainUI

Public Class OptimizationGroupSettingsDialog

    Implements IOptimizationGroupSettingsDialog

#Region "Private Attributes"

    Private m_EvolverContext As EvolverContext
    ''' <summary>
    ''' True while code itself changes controls, so UpdateDialogIfPossible skips UpdateDialog and
    ''' the layout is not rebuilt in the middle of a load or update.
    ''' </summary>
    Private m_PreventEvents As Boolean

#End Region

#Region "Constructor and Initialization"

    Public Sub New(ByVal p_Context As EvolverContext)
        MyBase.New(p_Context)
        InitializeComponent()
        ' Raised before any control is touched and cleared in Finally, so the flag is reset even
        ' if setup throws.
        m_PreventEvents = True
        Try
            m_EvolverContext = p_Context
            'Set the UI components
            Localizer.SetWindowCaption(Nothing, Nothing, Nothing, Nothing)
            Localizer.SetControlText(DXLabelDescription, Nothing, Nothing, Nothing, Nothing, Nothing)
            Localizer.SetControlText(DXLabelSolvingMethod, Nothing, Nothing, Nothing, Nothing, Nothing)
            Localizer.SetControlText(DXLabelNumTimeBlocks, Nothing, Nothing, Nothing, Nothing, Nothing)

            Localizer.SetControlText(DXCheckAllGroupsMustBeUsed, Nothing, Nothing, Nothing, Nothing, Nothing)

            PalComboSolvingMethod_Initialize()
            TLPanelMain.SetColumn(DXCheckAllGroupsMustBeUsed, 0)
            'Text box parameters
            PalTextNumTimeBlocks.Manager().ConfigureIntegerField(p_Context, DXLabelNumTimeBlocks, 2, 32767)

            ' One range box serves three methods. It holds preceding tasks for Project, constraint
            ' cells for Schedule and group names for Grouping, and UpdateDialog relabels it.
            Me.ExcelTextConstraintRange.Manager().ConfigureTextField(m_EvolverContext, Me.DXLabelConstraintRange, True)
            Me.ExcelTextConstraintRange.Manager().ConfigureForExcelRangeSupport(
                p_Context,
                DXLabelConstraintRange,
                False,
                False, False, False, 1, Integer.MaxValue, False, False)
            ' The handler is attached only after the combo has been filled, so filling the combo
            ' does not run UpdateDialog.
            MakeControlsUpdateDialog()
        Finally
            m_PreventEvents = False
        End Try

    End Sub

    Private Sub PalComboSolvingMethod_Initialize()
        ' Items are added in method order 1 to 6, so item index equals method value minus 1, which
        ' PalComboSolvingMethod_Value depends on.
        For idx = 1 To 6
            PalComboSolvingMethod.Properties.Items.Add(OptUtilsGeneral.SolvingMethodToDisplayString(m_EvolverContext, idx))
        Next
    End Sub
    Private Sub MakeControlsUpdateDialog()
        AddHandler PalComboSolvingMethod.TextChanged, AddressOf UpdateDialogIfPossible
    End Sub

#End Region

#Region "Methods to Load and Save Dialog State"

    Public Sub SetDialogState(p_GroupSettings As OptAdjustableCellGroup) Implements IOptimizationGroupSettingsDialog.SetDialogState
        m_PreventEvents = True
        Try
            With p_GroupSettings
                DXMemoDescription.Text = .Description
                Me.PalComboSolvingMethod_Value = .SolvingMethod
                ' The time-block box is written only for Schedule. For other methods it keeps
                ' whatever it held before.
                If .SolvingMethod = OptimizerSolvingMethod.Schedule Then
                    PalTextNumTimeBlocks.Manager().WriteIntegerToControl(.NumTimeBlocks)
                End If
                If (.SolvingMethod = OptimizerSolvingMethod.Project _
                    Or
                    .SolvingMethod = OptimizerSolvingMethod.Schedule) _
                    AndAlso .ConstraintRange IsNot Nothing Then

                    Me.ExcelTextConstraintRange.Manager().WriteRangeToControl(.ConstraintRange)
                End If
                ' Grouping reuses the same range box for GroupNameRange. A group's ConstraintRange
                ' therefore never appears here when Grouping is selected.
                If .SolvingMethod = OptimizerSolvingMethod.Grouping AndAlso .GroupNameRange IsNot Nothing Then
                    Me.ExcelTextConstraintRange.Manager().WriteRangeToControl(.GroupNameRange)
                End If
                Me.DXCheckAllGroupsMustBeUsed.Checked = .AllGroupsMustBeUsed
            End With
        Finally
            m_PreventEvents = False
        End Try
        ' Called after the flag is cleared because the combo handler was suppressed during
        ' loading. This applies the layout once for the loaded method.
        UpdateDialog()
    End Sub
    ''' <summary>
    ''' Writes only the fields that belong to the selected method and leaves the group's other
    ''' fields as they were. For example, AllGroupsMustBeUsed is saved only for Grouping, even
    ''' though SetDialogState loads it for every method.
    ''' </summary>
    Public Sub GetDialogState(p_GroupSettings As OptAdjustableCellGroup) Implements IOptimizationGroupSettingsDialog.GetDialogState
        With p_GroupSettings
            .Description = DXMemoDescription.Text
            .SolvingMethod = Me.PalComboSolvingMethod_Value
            If Me.PalComboSolvingMethod_Value = OptimizerSolvingMethod.Schedule Then
                .NumTimeBlocks = PalTextNumTimeBlocks.Manager.ReadIntegerFromControl(Integer.MinValue)
            End If
            If Me.PalComboSolvingMethod_Value = OptimizerSolvingMethod.Project _
               Or
               Me.PalComboSolvingMethod_Value = OptimizerSolvingMethod.Schedule Then

                .ConstraintRange = Me.ExcelTextConstraintRange.Manager().ReadRangeFromControl()
            End If
            If Me.PalComboSolvingMethod_Value = OptimizerSolvingMethod.Grouping Then
                .GroupNameRange = Me.ExcelTextConstraintRange.Manager().ReadRangeFromControl()
                .AllGroupsMustBeUsed = Me.DXCheckAllGroupsMustBeUsed.Checked
            End If
        End With
    End Sub
#End Region

#Region "Support for Updating the Dialog Based on User Input"

    Private Sub UpdateDialogIfPossible(sender As Object, e As EventArgs)
        If Not m_PreventEvents Then
            Me.UpdateDialog()
        End If
    End Sub
    ''' <summary>
    ''' Sets visibility and labels from the selected method. For example, Schedule shows the range
    ''' box labelled "ConstraintCells" and the time-block controls, and hides the checkbox. Grouping
    ''' shows the range box labelled "GroupNames" and a checkbox spanning two columns.
    ''' </summary>
    Private Sub UpdateDialog()
        Try
            m_PreventEvents = True

            Dim _ConstraintRangeVisible = Me.PalComboSolvingMethod_Value = OptimizerSolvingMethod.Project _
               Or
               Me.PalComboSolvingMethod_Value = OptimizerSolvingMethod.Schedule Or Me.PalComboSolvingMethod_Value = OptimizerSolvingMethod.Grouping
            DXLabelConstraintRange.Visible = _ConstraintRangeVisible
            If PalComboSolvingMethod_Value = OptimizerSolvingMethod.Project Then
                Me.Localizer.SetControlText(DXLabelConstraintRange, "PrecedingTasks", Nothing, Nothing, Nothing, Nothing)
            ElseIf PalComboSolvingMethod_Value = OptimizerSolvingMethod.Schedule Then
                Me.Localizer.SetControlText(DXLabelConstraintRange, "ConstraintCells", Nothing, Nothing, Nothing, Nothing)
            ElseIf PalComboSolvingMethod_Value = OptimizerSolvingMethod.Grouping Then
                Me.Localizer.SetControlText(DXLabelConstraintRange, "GroupNames", Nothing, Nothing, Nothing, Nothing)
            Else
                ' Methods other than Project, Schedule and Grouping hide the range controls and
                ' clear the label text.
                DXLabelConstraintRange.Text = ""
            End If

            ExcelTextConstraintRange.Visible = _ConstraintRangeVisible

            Dim _NumTimeBlocksVisible = Me.PalComboSolvingMethod_Value = OptimizerSolvingMethod.Schedule
            DXLabelNumTimeBlocks.Visible = _NumTimeBlocksVisible
            DXLabelNumTimeBlocks.Visible = _NumTimeBlocksVisible
            PalTextNumTimeBlocks.Visible = _NumTimeBlocksVisible

            Dim _AllGroupsMustBeUsedVisible =
                Me.PalComboSolvingMethod_Value = OptimizerSolvingMethod.Grouping
            Me.DXCheckAllGroupsMustBeUsed.Visible = _AllGroupsMustBeUsedVisible
            ' The checkbox spans both columns only when it is visible. Otherwise it goes back to
            ' the single column set in the constructor.
            If Me.PalComboSolvingMethod_Value = OptimizerSolvingMethod.Grouping Then
                TLPanelMain.SetColumnSpan(Me.DXCheckAllGroupsMustBeUsed, 2)
            Else
                TLPanelMain.SetColumnSpan(Me.DXCheckAllGroupsMustBeUsed, 1)
            End If
        Finally
            m_PreventEvents = False
        End Try
    End Sub
    ''' <summary>
    ''' First the range box is validated interactively for the three range methods, then the range's
    ''' shape is checked. For example, a 1-column range fails for Project, which needs at least 2
    ''' columns. A 4-column range fails for Schedule, which needs exactly 3. A Nothing range skips
    ''' the shape checks.
    ''' </summary>
    Public Function ValidateDialog() As Boolean
        If Me.PalComboSolvingMethod_Value = OptimizerSolvingMethod.Project _
               OrElse
               Me.PalComboSolvingMethod_Value = OptimizerSolvingMethod.Schedule _
               OrElse
               Me.PalComboSolvingMethod_Value = OptimizerSolvingMethod.Grouping Then
            If Not ExcelTextConstraintRange.Manager().ValidateInteractive("", Nothing, TextManagerComparisonCriteria.None, Nothing, Nothing, False) Then Return False
        End If

        If Me.PalComboSolvingMethod_Value = OptimizerSolvingMethod.Project Then
            Dim _constraintRange = ExcelTextConstraintRange.Manager().ReadRangeFromControl()
            If _constraintRange IsNot Nothing AndAlso _constraintRange.Columns.Count < 2 Then
                ExcelTextConstraintRange.Manager().DisplayError(Localizer.Message("AtLeast2ColumnsRequired", Nothing, Nothing, Nothing))
                Return False
            End If
        ElseIf Me.PalComboSolvingMethod_Value = OptimizerSolvingMethod.Schedule Then
            Dim _constraintRange = ExcelTextConstraintRange.Manager().ReadRangeFromControl()
            If _constraintRange IsNot Nothing AndAlso _constraintRange.Columns.Count <> 3 Then
                ExcelTextConstraintRange.Manager().DisplayError(Localizer.Message("3ColumnsRequired", Nothing, Nothing, Nothing))
                Return False
            End If
            ' For Schedule, the time-block box is validated last, after the range has passed.
            If Not PalTextNumTimeBlocks.Manager().ValidateInteractive("", Nothing, TextManagerComparisonCriteria.None, Nothing, Nothing, False) Then Return False
        End If
        Return True
    End Function

#End Region

#Region "Overridden methods to handle Dialog behaviour"
    ''' <summary>
    ''' The base handler runs first. DialogResult is set to OK here only when ValidateDialog returns
    ''' True.
    ''' </summary>
    Protected Overrides Sub OnOKClick(sender As Object, e As EventArgs)
        MyBase.OnOKClick(sender, e)
        If ValidateDialog() Then Me.DialogResult = DialogResult.OK
    End Sub


    Private Sub ExcelTextConstraintRange_Click(sender As Object, e As EventArgs) Handles ExcelTextConstraintRange.Click
        ' Passes the context and the range box's manager so that the event's handler can write the
        ' selected range back into this box.
        Dim p_Args As New ExcelRangeSelectorEventArgs(Me.m_EvolverContext, Me.ExcelTextConstraintRange.Manager(), "", True, "", Nothing, Nothing)
        RaiseEvent DisplayExcelRangeSelector(p_Args)
    End Sub

    Protected Overrides Sub OnHelpClick(sender As Object, e As EventArgs)
        m_EvolverContext.DisplayHelp(HelpContext.OptimizationGroupSettings)
    End Sub

#End Region

#Region "PalComboSolvingMethod Wrapper"
    ''' <summary>
    ''' Converts between the method value and the combo index with an offset of one. For example, a
    ''' method value of 3 selects index 2, and with nothing selected (index -1) the getter returns
    ''' 0.
    ''' </summary>
    Friend Property PalComboSolvingMethod_Value As OptimizerSolvingMethod
        Set(value As OptimizerSolvingMethod)
            Me.PalComboSolvingMethod.SelectedIndex = value - 1
        End Set
        Get
            Return PalComboSolvingMethod.SelectedIndex + 1
        End Get
    End Property

    Public Event DisplayExcelRangeSelector(p_Args As ExcelRangeSelectorEventArgs) Implements IOptimizationGroupSettingsDialog.DisplayExcelRangeSelector
#End Region

End Class
