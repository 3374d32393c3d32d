Imports System.Globalization
Imports DevExpress.Utils.Menu
Imports DevExpress.XtraEditors.Controls
Imports Galvator.DT.Core
Imports Galvator.DT.Core.FitLib
Imports Galvator.DT.CoreUI
Imports Galvator.DT.XLUtil
Imports Galvator.Risk.Main
Imports Galvator.Risk.MainUI

Partial Public Class FitDefinitionDialog

    ''' <summary>Item i of the best-fit radio group stands for element i.</summary>
    Private Shared ReadOnly s_BestFitStatistics As FitStatistic() =
        {FitStatistic.AIC, FitStatistic.BIC, FitStatistic.AvLogL, FitStatistic.ChiSq, FitStatistic.KolmogorovSmirnov, FitStatistic.AndersonDarling}

    ''' <summary>
    ''' Only ExcelRange makes the range field count: it is validated, read back and pre-read on OK.
    ''' InitializeControls sets it as the default until SetDialogState stores the settings' own
    ''' source.
    ''' </summary>
    Private m_DataSource As FitDataSource
    ''' <summary>
    ''' Enables the batch report options, and skips reading the data on OK.
    ''' </summary>
    Private m_BatchFit As Boolean
    ''' <summary>
    ''' Passed to the scratch FitDefinition that OnOKClick builds to read the data.
    ''' </summary>
    Private m_ExcelWorkbook As Microsoft.Office.Interop.Excel.Workbook

    Public Sub New(p_Context As RiskContext)
        MyBase.New(p_Context)
        m_Context = p_Context
        m_Configuration = New FitDefinitionDialogConfiguration()
        InitializeComponent()
        ' Set while the controls are built, so handlers that check it (ItemCheck, the radio
        ' groups) don't run on half-filled controls. Finally clears it even if building throws.
        m_PreventEvents = True
        Try
            InitializeControls()
        Finally
            m_PreventEvents = False
        End Try
    End Sub

    Private Sub InitializeControls()
        PalRadioGroupDataType.Properties.Items.Clear()
        ' Items are added in Enum.GetValues order with no value. PalRadioGroupDataType_Value casts
        ' the selected index back to FitDataType, so item i must be the member whose value is i.
        For Each l_Type As FitDataType In [Enum].GetValues(GetType(FitDataType))
            PalRadioGroupDataType.Properties.Items.Add(New RadioGroupItem(Nothing, m_Context.EnumString(l_Type)))
        Next
        PalEnumComboFilterType.ConfigureLocalizedEnumItems(m_Context, FitFilterType.Off, FitFilterType.Absolute, FitFilterType.Relative)
        PalEnumComboFittingMethod.ConfigureLocalizedEnumItems(m_Context, FitMethod.EstimatedParameters, FitMethod.PredefinedDistributions)

        ExcelTextRange.Manager.ConfigureForExcelRangeSupport(m_Context, PalTLPLabelRange, True, False, True, False, 1, Integer.MaxValue)
        PalTextName.Manager.ConfigureTextField(m_Context, PalTLPLabelName)
        PalTextFilterMinimum.Manager.ConfigureDoubleField(m_Context, PalTLPLabelFilterMinimum)
        ' The maximum field is configured with the minimum field's manager, pairing the two. The
        ' upper-limit and chi-square maximum fields are paired with their minimums the same way.
        PalTextFilterMaximum.Manager.ConfigureDoubleField(m_Context, PalTLPLabelFilterMaximum, TextManagerPercentSupport.DisallowPercent, PalTextFilterMinimum.Manager, Nothing, True)
        PalTextFilterStdDeviation.Manager.ConfigureDoubleField(m_Context, PalTLPLabelFilterStdDeviation, TextManagerPercentSupport.DisallowPercent, 0, Nothing, True)
        PalTextLowerLimitValue.Manager.ConfigureDoubleField(m_Context, PalGroupLowerLimit)
        PalTextUpperLimitValue.Manager.ConfigureDoubleField(m_Context, PalGroupUpperLimit, TextManagerPercentSupport.DisallowPercent, PalTextLowerLimitValue.Manager, Nothing, True)
        PalTextBootstrapNumResamples.Manager.ConfigureIntegerField(m_Context, PalTLPLabelBootstrapNumResamples, FitDefinition.BOOTSTRAP_MIN_NUM_RESAMPLES, FitDefinition.BOOTSTRAP_MAX_NUM_RESAMPLES)
        PalTextBootstrapConfidenceLevel.Manager.ConfigureDoubleField(m_Context, PalTLPLabelBootstrapConfidenceLevel, TextManagerPercentSupport.AllowPercentDefaultPercent, 0, 1, True, True)
        PalComboChiSqNumBins.Manager.ConfigureIntegerField(m_Context, PalTLPLabelChiSqNumBins, FitDefinition.MIN_NUM_CHISQ_BINS, FitDefinition.MAX_NUM_CHISQ_BINS)
        ' "Automatic" must stay item 0. SetDialogState selects index 0 for automatic or custom
        ' bins, and GetDialogState turns index 0 into AUTO_NUM_CHISQ_BINS.
        PalComboChiSqNumBins.Properties.Items.Add(m_Context.CommonString(CommonString.Automatic))
        ' The preset counts follow the Automatic item, from index 1 on.
        PalComboChiSqNumBins.Manager.AddNumbersToList(False, 0, New Double() {5, 10, 20, 50, 100})
        PalTextChiSqMinimumLimit.Manager.ConfigureDoubleField(m_Context, PalTLPLabelChiSqMinimumLimit)
        PalTextChiSqMaximumLimit.Manager.ConfigureDoubleField(m_Context, PalTLPLabelChiSqMaximumLimit, TextManagerPercentSupport.DisallowPercent, PalTextChiSqMinimumLimit.Manager, Nothing, True)

        ' One record per distribution that can be estimated; the list shows those that fit the data type.
        m_FitSelections = New Dictionary(Of String, FitSelectionRecord)(StringComparer.OrdinalIgnoreCase)
        ' Names are compared case-insensitively, matching how EstimatedFits is looked up. Values
        ' at or below None are skipped.
        For Each l_Type As DistributionType In [Enum].GetValues(GetType(DistributionType))
            ' ContainsKey stops Add from throwing when two enum members give the same name.
            If l_Type > DistributionType.None AndAlso Not m_FitSelections.ContainsKey(l_Type.ToString) Then
                m_FitSelections.Add(l_Type.ToString, New FitSelectionRecord With {.DistType = l_Type, .DistName = l_Type.ToString, .IncludedInLicense = True})
            End If
        Next
        ' Created once here; its items are rebuilt each time the drop-down opens.
        DXDropDownButtonSettings.DropDownControl = New DXPopupMenu()
        ' The empty list and the single blank bin row let ValidateDialog, GetDialogState and
        ' CustomBoundaries work before SetDialogState has run.
        m_PredefinedDistributionDataSource = New List(Of PredefinedFit)
        SetCustomBins(Enumerable.Empty(Of Double)())
        m_DataSource = FitDataSource.ExcelRange
    End Sub

    Private Property PalRadioGroupDataType_Value As FitDataType
        Get
            ' No selection (-1) is read as index 0, the first data type.
            Return CType(Math.Max(0, PalRadioGroupDataType.SelectedIndex), FitDataType)
        End Get
        Set(value As FitDataType)
            PalRadioGroupDataType.SelectedIndex = CInt(value)
        End Set
    End Property

#Region "IFitDefinitionDialog"

    Public ReadOnly Property Configuration As FitDefinitionDialogConfiguration Implements IFitDefinitionDialog.Configuration
        Get
            Return m_Configuration
        End Get
    End Property

    ''' <summary>The fit input read from the data when OK was pressed (Nothing when it could not be read then).</summary>
    Public ReadOnly Property PrevalidatedFitInput As FitInput Implements IFitDefinitionDialog.PrevalidatedFitInput
        Get
            ' Reset to Nothing on every OK, and set only for a single fit read from an Excel
            ' range, so batch and other sources leave it Nothing.
            Return m_ValidatedFitInput
        End Get
    End Property

    ''' <summary>Shows p_Settings. A reset to defaults keeps the data set (range and name) already entered.</summary>
    Public Sub SetDialogState(p_Settings As FitDefinition, p_ForResetToDefaults As Boolean) Implements IFitDefinitionDialog.SetDialogState
        ' Every control write below happens with events suppressed. UpdateDialog then runs once,
        ' after the flag is cleared.
        m_PreventEvents = True
        Try
            With p_Settings
                m_DataSource = .DataSource
                m_BatchFit = .BatchFit
                m_ExcelWorkbook = .ExcelWorkbook
                ' A reset leaves the name and range fields as typed.
                If Not p_ForResetToDefaults Then
                    PalTextName.Text = .Name
                    ' A missing range shows as an empty field.
                    ExcelTextRange.Text = If(.DataRange Is Nothing, "", XLRange.ToDialogDisplayString(.DataRange))
                End If
                PalRadioGroupDataType_Value = .DataType
                PalTLPCheckValuesAreDates.Checked = .ValuesAreDates
                PalEnumComboFilterType.SelectedEnum = CInt(.FilterType)
                PalTextFilterMinimum.Manager.WriteDoubleToControl(.FilterMinimum)
                PalTextFilterMaximum.Manager.WriteDoubleToControl(.FilterMaximum)
                PalTextFilterStdDeviation.Manager.WriteDoubleToControl(.FilterNumStdDeviations)
                PalEnumComboFittingMethod.SelectedEnum = CInt(.FitMethod)
                WriteLimit(.LowerLimitType, .LowerLimitValue, DXCheckLowerLimitFixed, DXCheckLowerLimitOpen, DXCheckLowerLimitUnknownBound, DXCheckLowerLimitUnsure, PalTextLowerLimitValue)
                WriteLimit(.UpperLimitType, .UpperLimitValue, DXCheckUpperLimitFixed, DXCheckUpperLimitOpen, DXCheckUpperLimitUnknownBound, DXCheckUpperLimitUnsure, PalTextUpperLimitValue)
                m_PredefinedDistributionDataSource = .PredefinedFits.ToList()
                DXGridPredefinedDistributions.DataSource = m_PredefinedDistributionDataSource
                For Each l_Record In m_FitSelections.Values
                    ' Each record's tick is recomputed from a case-insensitive match against
                    ' EstimatedFits, so a record not listed is cleared.
                    l_Record.Selected = .EstimatedFits.Contains(l_Record.DistName, StringComparer.OrdinalIgnoreCase)
                Next
                PalTLPCheckFixedParameters.Checked = .FixedParametersEnabled
                ' ToArray gives the dialog its own array of the fixed parameters.
                m_FixedParameters = .FixedParameters.ToArray()
                PalTLPCheckSuppressQuestionableFits.Checked = .SuppressQuestionableFits
                PalTLPCheckRunParametricBootstrap.Checked = .BootstrapEnabled
                PalTextBootstrapNumResamples.Manager.WriteIntegerToControl(.BootstrapNumResamples)
                PalTextBootstrapConfidenceLevel.Manager.WriteDoubleToControl(.BootstrapConfidenceLevel)
                PalRadioGroupChiSqBinArrangement.SelectedIndex = CInt(.ChiSqBinArrangement)
                ' Custom bins show "Automatic" in the count box whatever count is stored.
                If .ChiSqBinCount = FitDefinition.AUTO_NUM_CHISQ_BINS OrElse .ChiSqBinArrangement = ChiSqBinArrangement.CustomBins Then
                    PalComboChiSqNumBins.SelectedIndex = 0
                Else
                    PalComboChiSqNumBins.Manager.WriteIntegerToControl(.ChiSqBinCount)
                End If
                PalTLPCheckChiSqAutoBoundaryLimits.Checked = .ChiSqBinAutomaticLimits
                PalTextChiSqMinimumLimit.Manager.WriteDoubleToControl(.ChiSqBinMinimum)
                PalTextChiSqMaximumLimit.Manager.WriteDoubleToControl(.ChiSqBinMaximum)
                PalTLPCheckChiSqExtendFirstBin.Checked = .ChiSqBinExtendToMinusInfinity
                PalTLPCheckChiSqExtendLastBin.Checked = .ChiSqBinExtendToPlusInfinity
                ' A missing boundary list is treated as empty, leaving one blank row.
                SetCustomBins(If(.ChiSqCustomBoundaries, Enumerable.Empty(Of Double)()))
                ' A statistic that isn't in s_BestFitStatistics (IndexOf gives -1) selects item 0,
                ' AIC.
                PalRadioGroupBestFitStatistic.SelectedIndex = Math.Max(0, Array.IndexOf(s_BestFitStatistics, .BestFitSelectorStatistic))
                PalRadioGroupBatchFitReportStyle.SelectedIndex = CInt(.BatchFitReportStyle)
                PalTLPCheckBatchFitIncludeDetailWorksheets.Checked = .BatchFitReportIncludeDetailWorksheets
                PalTLPCheckBatchFitIncludeCorrelations.Checked = .BatchFitReportIncludeCorrelations
                PalTLPCheckBatchFitReportInNewWorkbook.Checked = .BatchFitReportInNewWorkbook
            End With
        Finally
            m_PreventEvents = False
        End Try
        ' Sets the enabling and rebuilds the estimated-fit list for the restored data type.
        UpdateDialog()
    End Sub

    ''' <summary>Writes the controls into p_Settings; call ValidateDialog first. Saving defaults skips the data set.</summary>
    Public Sub GetDialogState(p_Settings As FitDefinition, p_ForSaveAsDefaults As Boolean) Implements IFitDefinitionDialog.GetDialogState
        ' Only the options in use are written. For example, with the filter Off, FilterMinimum,
        ' FilterMaximum and FilterNumStdDeviations keep whatever p_Settings already held.
        With p_Settings
            If Not p_ForSaveAsDefaults Then
                .Name = PalTextName.Text.Trim
                ' Tests the settings' own DataSource, not m_DataSource.
                If .DataSource = FitDataSource.ExcelRange Then .DataRange = ExcelTextRange.Manager.ReadRangeFromControl()
            End If
            .DataType = PalRadioGroupDataType_Value
            .ValuesAreDates = PalTLPCheckValuesAreDates.Checked
            .FilterType = CType(PalEnumComboFilterType.SelectedEnum, FitFilterType)
            If .FilterType = FitFilterType.Absolute Then
                .FilterMinimum = PalTextFilterMinimum.Manager.ReadDoubleFromControl()
                .FilterMaximum = PalTextFilterMaximum.Manager.ReadDoubleFromControl()
            ElseIf .FilterType = FitFilterType.Relative Then
                .FilterNumStdDeviations = PalTextFilterStdDeviation.Manager.ReadDoubleFromControl()
            End If
            .FitMethod = CType(PalEnumComboFittingMethod.SelectedEnum, FitMethod)
            .LowerLimitType = ReadLimitType(DXCheckLowerLimitFixed, DXCheckLowerLimitOpen, DXCheckLowerLimitUnknownBound)
            If .LowerLimitType = FitLimitType.Fixed Then .LowerLimitValue = PalTextLowerLimitValue.Manager.ReadDoubleFromControl()
            .UpperLimitType = ReadLimitType(DXCheckUpperLimitFixed, DXCheckUpperLimitOpen, DXCheckUpperLimitUnknownBound)
            If .UpperLimitType = FitLimitType.Fixed Then .UpperLimitValue = PalTextUpperLimitValue.Manager.ReadDoubleFromControl()
            ' Rows with a blank name are dropped, the same rows ValidateDialog ignores.
            .PredefinedFits = m_PredefinedDistributionDataSource.Where(Function(f) Not String.IsNullOrWhiteSpace(f.Name)).ToList()
            ' The estimated list is written only when the choice changed.
            Dim l_Estimated = SelectedEstimatedFits()
            ' SequenceEqual is order-sensitive, so the same names in another order also count as a
            ' change.
            If Not l_Estimated.SequenceEqual(.EstimatedFits, StringComparer.OrdinalIgnoreCase) Then .EstimatedFits = l_Estimated
            .FixedParametersEnabled = PalTLPCheckFixedParameters.Checked
            ' Nothing leaves the settings' fixed parameters as they were.
            If m_FixedParameters IsNot Nothing Then .FixedParameters = m_FixedParameters
            .SuppressQuestionableFits = PalTLPCheckSuppressQuestionableFits.Checked
            .BootstrapEnabled = PalTLPCheckRunParametricBootstrap.Checked
            If .BootstrapEnabled Then
                .BootstrapNumResamples = PalTextBootstrapNumResamples.Manager.ReadIntegerFromControl()
                .BootstrapConfidenceLevel = PalTextBootstrapConfidenceLevel.Manager.ReadDoubleFromControl()
            End If
            .ChiSqBinArrangement = CType(PalRadioGroupChiSqBinArrangement.SelectedIndex, ChiSqBinArrangement)
            If .ChiSqBinArrangement = ChiSqBinArrangement.CustomBins Then
                ' CustomBoundaries gives Nothing for an unparsable row; ValidateDialog refuses
                ' that case before this is reached.
                .ChiSqCustomBoundaries = CustomBoundaries()
            Else
                .ChiSqBinCount = If(PalComboChiSqNumBins.SelectedIndex = 0, FitDefinition.AUTO_NUM_CHISQ_BINS, PalComboChiSqNumBins.Manager.ReadIntegerFromControl())
            End If
            .ChiSqBinAutomaticLimits = PalTLPCheckChiSqAutoBoundaryLimits.Checked
            If Not .ChiSqBinAutomaticLimits Then
                .ChiSqBinMinimum = PalTextChiSqMinimumLimit.Manager.ReadDoubleFromControl()
                .ChiSqBinMaximum = PalTextChiSqMaximumLimit.Manager.ReadDoubleFromControl()
            End If
            .ChiSqBinExtendToMinusInfinity = PalTLPCheckChiSqExtendFirstBin.Checked
            .ChiSqBinExtendToPlusInfinity = PalTLPCheckChiSqExtendLastBin.Checked
            ' No selection (-1) falls back to the first statistic, AIC.
            .BestFitSelectorStatistic = s_BestFitStatistics(Math.Max(0, PalRadioGroupBestFitStatistic.SelectedIndex))
            .BatchFitReportStyle = CType(Math.Max(0, PalRadioGroupBatchFitReportStyle.SelectedIndex), BatchFitReportStyle)
            .BatchFitReportIncludeDetailWorksheets = PalTLPCheckBatchFitIncludeDetailWorksheets.Checked
            .BatchFitReportIncludeCorrelations = PalTLPCheckBatchFitIncludeCorrelations.Checked
            .BatchFitReportInNewWorkbook = PalTLPCheckBatchFitReportInNewWorkbook.Checked
        End With
    End Sub

#End Region

#Region "Helpers"

    Private Shared Sub WriteLimit(p_Type As FitLimitType, p_Value As Double, p_Fixed As DevExpress.XtraEditors.CheckEdit, p_Open As DevExpress.XtraEditors.CheckEdit,
                                  p_Unknown As DevExpress.XtraEditors.CheckEdit, p_Unsure As DevExpress.XtraEditors.CheckEdit, p_Text As PalTextEdit)
        ' Exactly one of the four boxes ends up checked. The value text is filled only for Fixed
        ' and cleared otherwise.
        p_Fixed.Checked = (p_Type = FitLimitType.Fixed)
        p_Open.Checked = (p_Type = FitLimitType.Open)
        p_Unknown.Checked = (p_Type = FitLimitType.BoundedButUnknown)
        p_Unsure.Checked = (p_Type = FitLimitType.Unsure)
        If p_Type = FitLimitType.Fixed Then p_Text.Manager.WriteDoubleToControl(p_Value) Else p_Text.Text = ""
    End Sub

    Private Shared Function ReadLimitType(p_Fixed As DevExpress.XtraEditors.CheckEdit, p_Open As DevExpress.XtraEditors.CheckEdit, p_Unknown As DevExpress.XtraEditors.CheckEdit) As FitLimitType
        ' When several boxes are checked, the first wins in the order Fixed, Open,
        ' BoundedButUnknown. The Unsure box is never read; Unsure is simply what remains.
        If p_Fixed.Checked Then Return FitLimitType.Fixed
        If p_Open.Checked Then Return FitLimitType.Open
        If p_Unknown.Checked Then Return FitLimitType.BoundedButUnknown
        Return FitLimitType.Unsure
    End Function

    Private Function SelectedEstimatedFits() As List(Of String)
        ' Only visible records count. Distributions ticked earlier but hidden by the current data
        ' type, such as continuous ones when the data is discrete, are left out.
        Return (From l_Record In m_FitSelections.Values Where l_Record.Visible AndAlso l_Record.Selected Select l_Record.DistName).ToList()
    End Function

    ''' <summary>Fills the custom bin grid with the boundaries and one blank row to add another.</summary>
    Private Sub SetCustomBins(p_Boundaries As IEnumerable(Of Double))
        ' Boundaries are written in the current culture, the same culture CustomBoundaries parses
        ' with. An empty input gives the single blank row alone.
        Dim l_Texts = p_Boundaries.Select(Function(b) b.ToString(CultureInfo.CurrentCulture)).Concat({""}).ToList()
        ReDim m_ChiSqCustomBinDataSource(l_Texts.Count - 1)
        For i As Integer = 0 To l_Texts.Count - 1
            ' Each record gets its index and the record before it (Nothing for the first).
            m_ChiSqCustomBinDataSource(i) = New ChiSqCustomBinRecord(m_Context, i, If(i = 0, Nothing, m_ChiSqCustomBinDataSource(i - 1))) With {.BoundaryValueText = l_Texts(i)}
        Next
        DXGridChiSqCustomBins.DataSource = m_ChiSqCustomBinDataSource
    End Sub

    ''' <summary>The custom boundaries typed in the grid (blank rows skipped); Nothing when one is not a number.</summary>
    Private Function CustomBoundaries() As List(Of Double)
        Dim l_Result As New List(Of Double)
        For Each l_Record In m_ChiSqCustomBinDataSource
            ' Blank rows, including the trailing one, are skipped. Rows "0", "5" and "" give [0,
            ' 5].
            If String.IsNullOrWhiteSpace(l_Record.BoundaryValueText) Then Continue For
            Dim l_Value As Double
            ' Infinity words in the context language are checked before numeric parsing, so those
            ' rows become infinite bounds rather than failures.
            If DoubleUtil.StringRepresentsNegativeInfinity(l_Record.BoundaryValueText.Trim, m_Context.Language) Then
                l_Value = Double.NegativeInfinity
            ElseIf DoubleUtil.StringRepresentsPositiveInfinity(l_Record.BoundaryValueText.Trim, m_Context.Language) Then
                l_Value = Double.PositiveInfinity
            ElseIf Not Double.TryParse(l_Record.BoundaryValueText, NumberStyles.Float, CultureInfo.CurrentCulture, l_Value) Then
                Return Nothing
            End If
            l_Result.Add(l_Value)
        Next
        Return l_Result
    End Function

#End Region

#Region "Validation"

    Protected Overrides Sub OnOKClick(sender As Object, e As EventArgs)
        MyBase.OnOKClick(sender, e)
        ' A failed check leaves DialogResult at None, so the dialog stays open.
        If Not ValidateDialog() Then
            DialogResult = DialogResult.None
            Return
        End If
        ' The data is read once here, so that an unreadable range is reported while the dialog is open.
        m_ValidatedFitInput = Nothing
        ' Batch fits and non-Excel sources skip the read, leaving PrevalidatedFitInput Nothing.
        If m_DataSource = FitDataSource.ExcelRange AndAlso Not m_BatchFit Then
            Try
                Dim l_Scratch As New FitDefinition(m_Context, False, m_ExcelWorkbook, ExcelTextRange.Manager.ReadRangeFromControl(), True)
                ' Passing False writes the name and range too, so the scratch definition matches
                ' what OK will commit.
                GetDialogState(l_Scratch, False)
                m_ValidatedFitInput = l_Scratch.CreateFitInput()
            Catch ex As Exception
                ' Any failure while reading is reported against the range field with the
                ' exception's message, and the dialog stays open.
                m_Context.DisplayFormError(Me, ex.Message, ExcelTextRange)
                DialogResult = DialogResult.None
                Return
            End Try
        End If
        DialogResult = DialogResult.OK
    End Sub

    ''' <summary>Checks the entries GetDialogState reads, tab by tab; the first bad one is shown and False returned.</summary>
    Friend Function ValidateDialog() As Boolean
        ' Checks stop at the first failure. ValidateInteractive failures return False without
        ' calling Refuse.
        If m_DataSource = FitDataSource.ExcelRange AndAlso Not ExcelTextRange.Manager.ValidateInteractive() Then Return False
        If PalTextName.Text.Trim.Length = 0 Then Return Refuse(PalTextName, "MissingFitName")
        Select Case CType(PalEnumComboFilterType.SelectedEnum, FitFilterType)
            Case FitFilterType.Absolute
                If Not PalTextFilterMinimum.Manager.ValidateInteractive() OrElse Not PalTextFilterMaximum.Manager.ValidateInteractive() Then Return False
            Case FitFilterType.Relative
                If Not PalTextFilterStdDeviation.Manager.ValidateInteractive() Then Return False
        End Select
        If DXCheckLowerLimitFixed.Checked AndAlso Not PalTextLowerLimitValue.Manager.ValidateInteractive() Then Return False
        If DXCheckUpperLimitFixed.Checked AndAlso Not PalTextUpperLimitValue.Manager.ValidateInteractive() Then Return False
        If CType(PalEnumComboFittingMethod.SelectedEnum, FitMethod) = FitMethod.PredefinedDistributions Then
            Dim l_Fits = m_PredefinedDistributionDataSource.Where(Function(f) Not String.IsNullOrWhiteSpace(f.Name)).ToList()
            ' Blank-named rows are ignored. At least one remaining row must be enabled.
            If Not l_Fits.Any(Function(f) f.Enabled) Then Return Refuse(DXGridPredefinedDistributions, "ChooseAtLeastOneDistribution")
            If l_Fits.Count > FitDefinition.MAXIMUM_NUM_PREDEFINED_DISTRIBUTIONS Then Return Refuse(DXGridPredefinedDistributions, "TooManyPredefinedDistributions")
            ' Names are trimmed and compared case-insensitively, so "Normal " and "normal" count
            ' as duplicates.
            If l_Fits.GroupBy(Function(f) f.Name.Trim, StringComparer.OrdinalIgnoreCase).Any(Function(g) g.Count > 1) Then Return Refuse(DXGridPredefinedDistributions, "DuplicateFitName")
        ElseIf SelectedEstimatedFits().Count = 0 Then
            ' Only fits visible for the current data type count, through SelectedEstimatedFits.
            Return Refuse(DXCheckedListSelectedFits, "ChooseAtLeastOneDistribution")
        End If
        If PalTLPCheckRunParametricBootstrap.Checked AndAlso
           (Not PalTextBootstrapNumResamples.Manager.ValidateInteractive() OrElse Not PalTextBootstrapConfidenceLevel.Manager.ValidateInteractive()) Then Return False
        Select Case CType(PalRadioGroupChiSqBinArrangement.SelectedIndex, ChiSqBinArrangement)
            Case ChiSqBinArrangement.CustomBins
                Dim l_Bounds = CustomBoundaries()
                ' Custom bins need at least two boundaries to make one bin; Nothing means a row
                ' wasn't a number.
                If l_Bounds Is Nothing OrElse l_Bounds.Count < 2 Then Return Refuse(DXGridChiSqCustomBins, "InvalidCustomBins")
                For i As Integer = 1 To l_Bounds.Count - 1
                    ' Boundaries must rise strictly: 0, 5, 5 is refused at the second 5. Writing
                    ' the test as Not > also refuses a NaN neighbour.
                    If Not l_Bounds(i) > l_Bounds(i - 1) Then Return Refuse(DXGridChiSqCustomBins, "CustomBinsNotIncreasing")
                Next
            Case Else
                ' Index 0 is "Automatic" and needs no check.
                If PalComboChiSqNumBins.SelectedIndex <> 0 AndAlso Not PalComboChiSqNumBins.Manager.ValidateInteractive() Then Return False
        End Select
        If Not PalTLPCheckChiSqAutoBoundaryLimits.Checked AndAlso
           (Not PalTextChiSqMinimumLimit.Manager.ValidateInteractive() OrElse Not PalTextChiSqMaximumLimit.Manager.ValidateInteractive()) Then Return False
        Return True
    End Function

    Private Function Refuse(p_Control As Control, p_MessageID As String) As Boolean
        ' Returns False so callers can write Return Refuse(...).
        m_Context.DisplayFormError(Me, Localizer.Message(p_MessageID), p_Control)
        Return False
    End Function

#End Region

#Region "Control handlers"

    ''' <summary>Enables the fields of the chosen options and lists the distributions that suit the data type.</summary>
    Private Sub UpdateDialog()
        ' Any ItemCheck raised while the list below is cleared and refilled returns early, so it
        ' doesn't write back into m_FitSelections.
        m_PreventEvents = True
        Try
            Dim l_Filter = CType(PalEnumComboFilterType.SelectedEnum, FitFilterType)
            PalTextFilterMinimum.Enabled = (l_Filter = FitFilterType.Absolute)
            PalTextFilterMaximum.Enabled = (l_Filter = FitFilterType.Absolute)
            PalTextFilterStdDeviation.Enabled = (l_Filter = FitFilterType.Relative)
            PalTextLowerLimitValue.Enabled = DXCheckLowerLimitFixed.Checked
            PalTextUpperLimitValue.Enabled = DXCheckUpperLimitFixed.Checked
            Dim l_Samples As Boolean = (PalRadioGroupDataType_Value = FitDataType.ContinuousSamples Or PalRadioGroupDataType_Value = FitDataType.DiscreteSamples Or
                                        PalRadioGroupDataType_Value = FitDataType.CountedDiscreteSamples)
            ' The dates option is off for both kinds of discrete samples.
            PalTLPCheckValuesAreDates.Enabled = (PalRadioGroupDataType_Value <> FitDataType.DiscreteSamples And PalRadioGroupDataType_Value <> FitDataType.CountedDiscreteSamples)
            Dim l_Predefined As Boolean = (CType(PalEnumComboFittingMethod.SelectedEnum, FitMethod) = FitMethod.PredefinedDistributions)
            DXGridPredefinedDistributions.Visible = l_Predefined
            DXPanelEstimatedParameters.Visible = Not l_Predefined
            DXButtonSpecifyFixedParameters.Enabled = PalTLPCheckFixedParameters.Checked AndAlso Not l_Predefined
            ' Bootstrap applies only to sample data fitted with estimated parameters.
            DXTabPageBootstrap.PageEnabled = l_Samples AndAlso Not l_Predefined
            PalTextBootstrapNumResamples.Enabled = PalTLPCheckRunParametricBootstrap.Checked
            PalTextBootstrapConfidenceLevel.Enabled = PalTLPCheckRunParametricBootstrap.Checked
            Dim l_Arrangement = CType(PalRadioGroupChiSqBinArrangement.SelectedIndex, ChiSqBinArrangement)
            PalComboChiSqNumBins.Enabled = (l_Arrangement <> ChiSqBinArrangement.CustomBins)
            DXGridChiSqCustomBins.Visible = (l_Arrangement = ChiSqBinArrangement.CustomBins)
            DXGroupChiSqEqualIntervalOptions.Enabled = (l_Arrangement = ChiSqBinArrangement.EqualIntervals)
            PalTextChiSqMinimumLimit.Enabled = Not PalTLPCheckChiSqAutoBoundaryLimits.Checked
            PalTextChiSqMaximumLimit.Enabled = Not PalTLPCheckChiSqAutoBoundaryLimits.Checked
            DXGroupBatchFitReportOptions.Enabled = m_BatchFit
            DXGroupBatchFitReportStyle.Enabled = m_BatchFit
            ' Detail worksheets apply only to a batch fit in the Standard report style.
            PalTLPCheckBatchFitIncludeDetailWorksheets.Enabled = m_BatchFit AndAlso PalRadioGroupBatchFitReportStyle.SelectedIndex = CInt(BatchFitReportStyle.Standard)

            ' The estimated-fit list shows the distributions whose kind (discrete or continuous) fits the data.
            Dim l_Discrete As Boolean = (PalRadioGroupDataType_Value = FitDataType.DiscreteSamples Or PalRadioGroupDataType_Value = FitDataType.CountedDiscreteSamples)
            DXCheckedListSelectedFits.Items.Clear()
            For Each l_Record In m_FitSelections.Values
                ' A record shows when it is licensed and its discreteness matches the data. A
                ' hidden record keeps its Selected flag, which SelectedEstimatedFits ignores.
                l_Record.Visible = l_Record.IncludedInLicense AndAlso (FitLib.PDFDistIsDiscrete(l_Record.DistType) = l_Discrete)
                If l_Record.Visible Then DXCheckedListSelectedFits.Items.Add(l_Record.DistName, l_Record.Selected)
            Next
        Finally
            m_PreventEvents = False
        End Try
    End Sub

    Private Sub DXCheckedListSelectedFits_ItemCheck(sender As Object, e As DevExpress.XtraEditors.Controls.ItemCheckEventArgs) Handles DXCheckedListSelectedFits.ItemCheck
        If m_PreventEvents Then Return
        ' The item's value is the DistName it was added with, so it finds its record in the
        ' case-insensitive dictionary.
        m_FitSelections(CStr(DXCheckedListSelectedFits.Items(e.Index).Value)).Selected = (e.State = CheckState.Checked)
    End Sub

    Private Sub RadioGroup_SelectedIndexChanged(sender As Object, e As EventArgs) Handles PalRadioGroupDataType.SelectedIndexChanged,
            PalRadioGroupChiSqBinArrangement.SelectedIndexChanged, PalRadioGroupBatchFitReportStyle.SelectedIndexChanged
        If Not m_PreventEvents Then UpdateDialog()
    End Sub

    Private Sub ExcelTextRange_Click(sender As Object, e As EventArgs) Handles ExcelTextRange.Click
        RaiseEvent DisplayExcelRangeSelector(New ExcelRangeSelectorEventArgs(m_Context, ExcelTextRange.Manager, m_Context.CommonString(CommonString.RangeSelectorDialogTitle)))
    End Sub

    ''' <summary>The settings menu: save or restore defaults, and delete the fit where it may be deleted.</summary>
    Private Sub DXDropDownButtonSettings_ShowDropDownControl(sender As Object, e As DevExpress.XtraEditors.ShowDropDownControlEventArgs) Handles DXDropDownButtonSettings.ShowDropDownControl
        Dim l_Menu = DirectCast(DXDropDownButtonSettings.DropDownControl, DXPopupMenu)
        l_Menu.Items.Clear()
        ' Defaults are saved only after the entries validate; resetting needs no validation.
        DXPopupMenuUtil.AddMenuItem(l_Menu, Localizer.MenuItemText(DXDropDownButtonSettings, "SetAsDefaults"), Sub() If ValidateDialog() Then RaiseEvent SetAsDefaults())
        DXPopupMenuUtil.AddMenuItem(l_Menu, Localizer.MenuItemText(DXDropDownButtonSettings, "ResetToDefaults"), Sub() RaiseEvent ResetToDefaults())
        ' Delete is offered only when the Configuration allows it, and the menu is rebuilt each
        ' time it opens.
        If m_Configuration.FitIsDeletable Then
            DXPopupMenuUtil.AddMenuItem(l_Menu, Localizer.MenuItemText(DXDropDownButtonSettings, "DeleteFit"), Sub() RaiseEvent DeleteFit())
        End If
    End Sub

#End Region

End Class
