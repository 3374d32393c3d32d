' Lets the user view and edit the filter on one simulated result, working on a private Filter copy
' that is replaced wholesale rather than changed in place. SetDialogState takes the result's
' stored filter or builds a default one, then UpdateDialog pushes it into the controls. Each
' change the user makes rebuilds the copy through CreateNewFilter. OnOKClick validates the bounds,
' and GetDialogState writes the copy back into the parent's filter collection. The m_PreventEvents
' flag keeps the control writes made by UpdateDialog from re-entering the change handlers.
Imports System.ComponentModel
Imports System.Linq
Imports DevExpress.Utils
Imports DevExpress.Utils.Menu
Imports DevExpress.XtraEditors
Imports Galvator.Risk.Main
Imports Galvator.DT.CoreUI
Imports Galvator.DT.Simulation

Public Class SingleFilterDialog
    Inherits ResultsUI.BaseResultsDialog
    Implements MainUI.ISingleFilterDialog

#Region "Event Declarations"
    ''' <summary>
    ''' Raised by the settings menu's show-all-filters item, so a listener outside the dialog can
    ''' open the full filter list.
    ''' </summary>
    Private Event DisplayAllFiltersDialog() Implements MainUI.ISingleFilterDialog.DisplayAllFiltersDialog
#End Region

#Region "Member Data"
    ''' <summary>
    ''' True while UpdateDialog is writing to controls, so that SelectedIndexChanged and TextChanged
    ''' handlers ignore those writes instead of rebuilding m_Filter and refreshing again.
    ''' </summary>
    Private m_PreventEvents As Boolean = False
    ''' <summary>
    ''' Working copy of the filter being edited. Nothing reaches the results until GetDialogState
    ''' stores it.
    ''' </summary>
    Private m_Filter As Filter
    Private m_SimResult As SimulatedResult
#End Region

#Region "Construction"
    ''' <summary>
    ''' The value-type combo's text editor is disabled so only its listed items can be chosen. The
    ''' settings drop-down's menu is built later, each time it opens.
    ''' </summary>
    Public Sub New(ByVal p_Context As RiskContext)
        MyBase.New(p_Context)
        InitializeComponent()

        DXLabelResultInfo.AllowHtmlString = True
        DXLabelResultInfo.AllowHtmlTextInToolTip = DefaultBoolean.True
        DXLabelResultInfo.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        DXComboFilterValueType.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor

        Localizer.SetWindowCaption(Nothing, Nothing, Nothing, Nothing)

        Localizer.SetControlText(PalGroupResult, Nothing, Nothing, Nothing, Nothing, Nothing)
        Localizer.SetControlText(PalGroupFilterType, Nothing, Nothing, Nothing, Nothing, Nothing)
        Localizer.SetControlText(PalGroupFilterBounds, Nothing, Nothing, Nothing, Nothing, Nothing)

        Localizer.SetControlText(DXLabelFilterValueType, Nothing, Nothing, Nothing, Nothing, Nothing)
        Localizer.SetControlText(DXLabelFilterMin, Nothing, Nothing, Nothing, Nothing, Nothing)
        Localizer.SetControlText(DXLabelFilterMax, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' Radio index equals the FilterType value minus one, and combo index equals the
        ' FilterValueType value, as UpdateDialog and the two selection handlers assume.
        Localizer.SetRadioButtonItems(DXRadioGroupFilterType, {"Disabled", "Standard", "Iteration"})
        Localizer.AddComboBoxItems(DXComboFilterValueType, {"Values", "Percentiles"}, Nothing, Nothing, Nothing)

        InitializeStandardDropDownButton(DXDropDownButtonSettings, StandardDropDownButton.Settings, Nothing)
    End Sub

#End Region

#Region "Public Methods"
    ''' <summary>
    ''' When the result has no stored filter, CreateNewFilter's defaults give type None, Percentile,
    ''' and bounds 0 to 1.
    ''' </summary>
    Public Sub SetDialogState(ByRef p_SimResult As SimulatedResult) Implements Galvator.Risk.MainUI.ISingleFilterDialog.SetDialogState
        m_SimResult = p_SimResult

        If (p_SimResult.Filter(True) Is Nothing) Then
            m_Filter = CreateNewFilter(p_SimResult)
        Else
            m_Filter = p_SimResult.Filter(True)
        End If
        UpdateDialog()
    End Sub

    ''' <summary>
    ''' Rebuilds the collection without any filter for the same simulation, data type and item
    ''' index, then appends the edited one. For example, with filters for (sim 0, Output, 2) and
    ''' (sim 0, Input, 5), saving an edit of (sim 0, Output, 2) drops the old one, keeps the other
    ''' and adds the new one.
    ''' </summary>
    Public Sub GetDialogState(ByRef p_SimResult As SimulatedResult) Implements Galvator.Risk.MainUI.ISingleFilterDialog.GetDialogState

        If (Not (m_Filter Is Nothing)) Then
            Dim newFiltersList = p_SimResult.Parent.NativeResults.Filters.
                ToList(). ' Get everything
                Where(Function(x) x.DataIndex <> m_Filter.DataIndex Or x.SimNum <> m_Filter.SimNum Or x.DataType <> m_Filter.DataType).
                ToList()

            'don't add identity filters, but do allow disabling of them via context menu items
            If (Not (m_Filter.FilterType = FilterType.None And m_Filter.ValueType = FilterValueType.Percentile And m_Filter.MinX = 0 And m_Filter.MaxX = 1)) Then
                ' Only the exact identity filter is left out, so saving it removes this result's
                ' filter. A None filter with other bounds or the Values type is still stored.
                newFiltersList.Add(m_Filter)
            End If

            p_SimResult.Parent.NativeResults.Filters.Store(newFiltersList)
            ' Filtering is switched on only if at least one stored filter has a type other than
            ' None.
            p_SimResult.Parent.NativeResults.Filters.Enabled = newFiltersList.Exists(Function(x) x.FilterType <> FilterType.None)

        End If

    End Sub

#End Region

#Region "Private Methods"

    ''' <summary>
    ''' Returns False to keep the dialog open. The identity filter skips checks because its bounds
    ''' are fixed at 0 and 1.
    ''' </summary>
    Private Function Validate() As Boolean
        Dim currentFilterType As FilterType = m_Filter.FilterType
        Dim currentValueType As FilterValueType = m_Filter.ValueType
        Dim filterMin As Double = m_Filter.MinX
        Dim filterMax As Double = m_Filter.MaxX

        With m_Filter
            If (.FilterType = FilterType.None And .ValueType = FilterValueType.Percentile And .MinX = 0 And .MaxX = 1) Then
                'no messy validation if it's the identity filter.....
                Return True
            Else

                ' Min is checked before max. If min fails, the method returns at once and max is
                ' never validated.
                If (Not (PalComboFilterMin.Manager.ValidateInteractive("", Nothing, TextManagerComparisonCriteria.None, Nothing, Nothing, False))) Then
                    Return False
                End If

                If (Not (PalComboFilterMax.Manager.ValidateInteractive("", Nothing, TextManagerComparisonCriteria.None, Nothing, Nothing, False))) Then
                    Return False
                End If

            End If
            Return True
        End With
    End Function

    ''' <summary>
    ''' Sets the guard for the whole refresh and clears it in Finally, so an exception part way
    ''' through does not leave every handler disabled.
    ''' </summary>
    Private Sub UpdateDialog()
        If (Not (m_PreventEvents)) Then

            Try
                m_PreventEvents = True

                DXLabelResultInfo.Text = $"<b>{m_SimResult.Name(True)}</b><br>{m_SimResult.Description(SimResultDescriptionStyle.InputOutputTableHeader, True)}<br>{m_SimResult.ExcelCellAddressDisplayText(ExcelCellAddressQualification.Workbook)}"
                ' The label is set not to wrap, so the full text is repeated in the tooltip in
                ' case it is clipped.
                DXLabelResultInfo.ToolTip = DXLabelResultInfo.Text

                DXRadioGroupFilterType.SelectedIndex = Convert.ToInt32(m_Filter.FilterType) - 1
                DXComboFilterValueType.SelectedIndex = Convert.ToInt32(m_Filter.ValueType)

                With PalComboFilterMin
                    ' The suggestion list is cleared first so entries from the previous value type
                    ' or date mode do not stay next to the new ones.
                    .Properties.Items.Clear()

                    If (m_Filter.ValueType = FilterValueType.Percentile) Then

                        ' In percentile mode the bounds are 0 to 1, entered as percents, with the
                        ' default percentile list as suggestions.
                        .Manager.ConfigureDoubleField(Context, DXLabelFilterMin, TextManagerPercentSupport.RequirePercent, 0, 1, False, True, Double.NaN, Double.NaN)
                        .Manager.AllowNegativeInfinity = False
                        .Manager.AllowPositiveInfinity = False
                        .Manager.AddNumbersToList(True, 0, MainUI.Utilities.GetDefaultPercentiles())
                        .Manager.WriteDoubleToControl(m_Filter.MinX)
                    Else

                        If (Not (m_SimResult.FormatAsDate)) Then
                            ' In value mode the min accepts negative infinity but not positive
                            ' infinity, and negative infinity is offered as the only suggestion.
                            .Manager.ConfigureDoubleField(Context, DXLabelFilterMin, TextManagerPercentSupport.DisallowPercent, Double.NegativeInfinity, Double.PositiveInfinity, False, True, Double.NaN, Double.NaN)
                            .Manager.AllowNegativeInfinity = True
                            .Manager.AllowPositiveInfinity = False
                            .Manager.AddNumbersToList(False, 0, {Double.NegativeInfinity})
                            .Manager.WriteDoubleToControl(m_Filter.MinX)

                        Else

                            .Manager.ConfigureDateField(Context, DXLabelFilterMin, Date.MinValue, False, Date.MaxValue, True, Nothing, Nothing)
                            .Manager.AllowNegativeInfinity = True
                            .Manager.AllowPositiveInfinity = False
                            .Manager.AddDatesToList(DateTime.MinValue)
                            ' NaN or infinite bounds are shown as Date.MinValue because
                            ' DateTime.FromOADate cannot convert them.
                            .Manager.WriteDateToControl(If(Double.IsNaN(m_Filter.MinX) Or Double.IsInfinity(m_Filter.MinX), Date.MinValue, DateTime.FromOADate(m_Filter.MinX)))

                        End If

                    End If
                End With

                With PalComboFilterMax
                    .Properties.Items.Clear()

                    If (m_Filter.ValueType = FilterValueType.Percentile) Then
                        ' The min combo's manager is passed as the lower limit, so the max entry
                        ' is checked against whatever min is currently entered.
                        .Manager.ConfigureDoubleField(Context, DXLabelFilterMax, TextManagerPercentSupport.RequirePercent, PalComboFilterMin.Manager, 1, True, False, 0.0, 1.0)
                        .Manager.AllowNegativeInfinity = False
                        .Manager.AllowPositiveInfinity = False
                        .Manager.AddNumbersToList(True, 0, MainUI.Utilities.GetDefaultPercentiles())
                        .Manager.WriteDoubleToControl(m_Filter.MaxX)

                    Else

                        If (Not (m_SimResult.FormatAsDate)) Then
                            ' Mirrors the min setup: the max allows positive infinity and suggests
                            ' it.
                            .Manager.ConfigureDoubleField(Context, DXLabelFilterMax, TextManagerPercentSupport.DisallowPercent, PalComboFilterMin.Manager, Double.PositiveInfinity, True, False, Double.NegativeInfinity, Double.PositiveInfinity)
                            .Manager.AllowNegativeInfinity = False
                            .Manager.AllowPositiveInfinity = True
                            .Manager.AddNumbersToList(False, 0, {Double.PositiveInfinity})
                            .Manager.WriteDoubleToControl(m_Filter.MaxX)

                        Else
                            .Manager.ConfigureDateField(Context, DXLabelFilterMax, PalComboFilterMin.Manager, True, Date.MaxValue, False, DateTime.MinValue, DateTime.MaxValue)
                            .Manager.AllowNegativeInfinity = False
                            .Manager.AllowPositiveInfinity = True
                            .Manager.AddDatesToList(DateTime.MaxValue)
                            ' A NaN or infinite max is shown as Date.MaxValue, for the same
                            ' FromOADate reason as the min.
                            .Manager.WriteDateToControl(If(Double.IsNaN(m_Filter.MaxX) Or Double.IsInfinity(m_Filter.MaxX), Date.MaxValue, DateTime.FromOADate(m_Filter.MaxX)))

                        End If
                    End If

                End With

                With PalGroupFilterType
                    ' Derived the same way as in CreateNewFilter, so DataType comparisons with
                    ' stored filters line up.
                    Dim resultDataType As SampleDataType = If(m_SimResult.IsOutput, SampleDataType.Output, SampleDataType.Input)

                    ' True if any iteration filter exists anywhere in this result's simulation,
                    ' whichever result it belongs to.
                    Dim alreadyAppliedToSimulations = m_SimResult.Parent.NativeResults.Filters.
                        ToList().
                        Any(Function(x) x.SimNum = m_SimResult.SimulationIndex AndAlso x.FilterType = FilterType.Iteration)

                    ' True only if a filter other than None is already stored for exactly this
                    ' result.
                    Dim alreadyAppliedToResult = m_SimResult.Parent.NativeResults.Filters.
                        ToList().
                        Any(Function(x) x.DataType = resultDataType AndAlso x.DataIndex = m_SimResult.ItemIndex AndAlso x.SimNum = m_SimResult.SimulationIndex AndAlso x.FilterType <> FilterType.None)

                    ' Example: an iteration filter is stored on output 3 of simulation 1. Opening
                    ' output 7 of simulation 1 shows the warning, but opening output 3 does not,
                    ' because that filter is its own.
                    Dim showWarnAboutApplyingToResult As Boolean = (alreadyAppliedToSimulations AndAlso Not alreadyAppliedToResult)
                    Dim warningToolTipText As String = If(m_SimResult.IsOutput, Localizer.GroupWarningToolTip(PalGroupFilterType, "OutputAlreadyFiltered", Nothing, Nothing, Nothing), Localizer.GroupWarningToolTip(PalGroupFilterType, "InputAlreadyFiltered", Nothing, Nothing, Nothing))
                    .ShowWarning = showWarnAboutApplyingToResult
                    .ShowWarningTooltip.Text = warningToolTipText
                End With


                ' With type Disabled the bounds are greyed out, but m_Filter keeps its MinX and
                ' MaxX, so re-enabling restores them.
                PalGroupFilterBounds.Enabled = (m_Filter.FilterType = FilterType.Standard) Or (m_Filter.FilterType = FilterType.Iteration)
            Finally
                m_PreventEvents = False
            End Try

        End If
    End Sub

    ''' <summary>
    ''' Create a new filter for the given result from the information provided. If the filter cannot be
    ''' constructed from that information, Nothing is returned.
    ''' </summary>
    ''' <param name="p_SimResult"></param>
    ''' <param name="p_FilterType"></param>
    ''' <param name="p_FilterValueType"></param>
    ''' <param name="p_FilterMin"></param>
    ''' <param name="p_FilterMax"></param>
    ''' <returns>The new filter, or Nothing if filter creation failed</returns>
    ''' <remarks></remarks>
    Private Function CreateNewFilter(
                                    ByRef p_SimResult As SimulatedResult,
                            Optional ByVal p_FilterType As FilterType = FilterType.None,
                            Optional ByVal p_FilterValueType As FilterValueType = FilterValueType.Percentile,
                            Optional ByVal p_FilterMin As Double = Double.NaN,
                            Optional ByVal p_FilterMax As Double = Double.NaN
                        ) As Filter
        ' A NaN bound means "use the default": 0 and 1 for percentiles, or negative and positive
        ' infinity for values. For example, switching to Values with no bounds passed gives the
        ' range negative infinity to positive infinity. Any exception from building the Filter
        ' makes the function return Nothing.
        Try
            Dim filterDataIndex As Integer = p_SimResult.ItemIndex
            Dim filterSimNum As Integer = p_SimResult.SimulationIndex
            Dim filterDataType As SampleDataType = If(p_SimResult.IsOutput, SampleDataType.Output, SampleDataType.Input)

            Dim filterMinActual As Double = If(Double.IsNaN(p_FilterMin),
                                   If(p_FilterValueType = FilterValueType.Percentile, 0.0, Double.NegativeInfinity),
                                   p_FilterMin
                             )
            Dim filterMaxActual As Double = If(Double.IsNaN(p_FilterMax),
                                   If(p_FilterValueType = FilterValueType.Percentile, 1.0, Double.PositiveInfinity),
                                   p_FilterMax
                             )

            Dim newFilter As New Filter(filterSimNum, filterDataType, filterDataIndex, p_FilterType, p_FilterValueType, filterMinActual, filterMaxActual)

            Return newFilter
        Catch ex As Exception
            Return Nothing

        End Try
    End Function
#End Region

#Region "Protected Methods"
    ''' <summary>
    ''' Runs the base handling first, then opens the help topic for the single-item filter dialog.
    ''' </summary>
    Protected Overrides Sub OnHelpClick(sender As Object, e As EventArgs)
        MyBase.OnHelpClick(sender, e)
        Context.DisplayHelp(Main.HelpContext.FilterSingleItemDialog)
    End Sub

    Protected Overrides Sub OnOKClick(sender As Object, e As EventArgs)
        MyBase.OnOKClick(sender, e)

        ' Setting DialogResult to None keeps the form open after a failed validation, so the user
        ' can correct the entry.
        DialogResult = If(Validate(), Windows.Forms.DialogResult.OK, Windows.Forms.DialogResult.None)

    End Sub

#End Region

#Region "Event Handlers"

    ''' <summary>
    ''' The bounds are not passed, so they reset to the new type's defaults. For example,
    ''' percentiles 0.1 to 0.9 become negative infinity to positive infinity on switching to Values.
    ''' A refresh then reconfigures both combos for the new mode.
    ''' </summary>
    Private Sub DXComboFilterValueType_SelectedIndexChanged(sender As Object, e As EventArgs) Handles DXComboFilterValueType.SelectedIndexChanged
        If (Not (m_PreventEvents)) Then
            Dim selectedValueType As FilterValueType = CType(DirectCast(sender, ComboBoxEdit).SelectedIndex, FilterValueType)

            m_Filter = CreateNewFilter(m_SimResult, p_FilterType:=m_Filter.FilterType, p_FilterValueType:=selectedValueType)
            UpdateDialog()

        End If
    End Sub
    ''' <summary>
    ''' The value type and both bounds carry over, so only the type changes.
    ''' </summary>
    Private Sub DXRadioGroupFilterType_SelectedIndexChanged(sender As Object, e As EventArgs) Handles DXRadioGroupFilterType.SelectedIndexChanged
        If (Not (m_PreventEvents)) Then
            Dim selectedFilterType As FilterType = CType(DirectCast(sender, RadioGroup).SelectedIndex + 1, FilterType)

            m_Filter = CreateNewFilter(m_SimResult, p_FilterType:=selectedFilterType, p_FilterValueType:=m_Filter.ValueType, p_FilterMin:=m_Filter.MinX, p_FilterMax:=m_Filter.MaxX)
            UpdateDialog()

        End If
    End Sub
    ''' <summary>
    ''' No UpdateDialog call here, so the combo being typed into is never rewritten mid-edit.
    ''' </summary>
    Private Sub PalComboFilterMin_TextChanged(sender As Object, e As EventArgs) Handles PalComboFilterMin.TextChanged
        If (Not (m_PreventEvents)) Then
            Dim comboMin As PalComboEdit = CType(sender, PalComboEdit)
            Dim filterMin As Double = comboMin.Manager.ReadDoubleOrOADateFromControl()
            ' In date mode a read value of 61 or less is stored as negative infinity. For example,
            ' 10 becomes negative infinity, while 62 is kept.
            If (comboMin.Manager.BasicValueType = DT.Core.BasicValueType.Date AndAlso filterMin <= 61) Then
                filterMin = Double.NegativeInfinity
            End If
            m_Filter = CreateNewFilter(m_SimResult, p_FilterType:=m_Filter.FilterType, p_FilterValueType:=m_Filter.ValueType, p_FilterMin:=filterMin, p_FilterMax:=m_Filter.MaxX)
        End If
    End Sub
    Private Sub PalComboFilterMax_TextChanged(sender As Object, e As EventArgs) Handles PalComboFilterMax.TextChanged
        If (Not (m_PreventEvents)) Then
            Dim comboMax As PalComboEdit = CType(sender, PalComboEdit)
            Dim filterMax As Double = comboMax.Manager.ReadDoubleOrOADateFromControl()
            ' In date mode a read value of 2958465 or more is stored as positive infinity.
            ' Anything lower is kept as read.
            If (comboMax.Manager.BasicValueType = DT.Core.BasicValueType.Date AndAlso filterMax >= 2958465) Then
                filterMax = Double.PositiveInfinity
            End If
            ' Keeps the current type, value type and min, and replaces only the max.
            m_Filter = CreateNewFilter(m_SimResult, p_FilterType:=m_Filter.FilterType, p_FilterValueType:=m_Filter.ValueType, p_FilterMin:=m_Filter.MinX, p_FilterMax:=filterMax)
        End If
    End Sub


    ''' <summary>
    ''' The menu is rebuilt on every opening so the enabled state of its items reflects the current
    ''' result.
    ''' </summary>
    Private Sub DXDropDownButtonSettings_ShowDropDownControl(sender As Object, e As ShowDropDownControlEventArgs) Handles DXDropDownButtonSettings.ShowDropDownControl
        With DirectCast(sender, DevExpress.XtraEditors.DropDownButton)
            Dim popupMenu As DXPopupMenu = DirectCast(.DropDownControl, DXPopupMenu)
            popupMenu.Items.Clear()

            ' Enabled only when the result has a stored filter. A filter that exists only as the
            ' unsaved working copy does not count.
            popupMenu.Items.Add(New DXMenuItem(Localizer.MenuItemText(DirectCast(sender, DevExpress.XtraEditors.DropDownButton), "ClearFilter", Nothing, Nothing, Nothing), AddressOf ClearFilter) With
               {.Enabled = (m_SimResult.Filter(True) IsNot Nothing)}
            )

            popupMenu.Items.Add(New DXMenuItem(Localizer.MenuItemText(DirectCast(sender, DevExpress.XtraEditors.DropDownButton), "ShowAllFilters", Nothing, Nothing, Nothing), AddressOf ShowAllFilters))

        End With
    End Sub

    ''' <summary>
    ''' Resets the working copy to the identity filter. If the dialog is confirmed, GetDialogState
    ''' then removes this result's stored filter.
    ''' </summary>
    Private Sub ClearFilter()
        m_Filter = CreateNewFilter(m_SimResult)
        UpdateDialog()
    End Sub

    Private Sub ShowAllFilters()
        ' The dialog itself does nothing more here. Whatever handles this event decides what
        ' happens next.
        RaiseEvent DisplayAllFiltersDialog()
    End Sub
#End Region

End Class
