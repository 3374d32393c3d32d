Imports System.Collections.ObjectModel
Imports DevExpress.Utils.Menu
Imports Galvator.DT.Core
Imports Galvator.DT.CoreUI
Imports Galvator.DT.TimeSeries
Imports Galvator.DT.XLUtil
Imports Galvator.Risk.Main
Imports Galvator.Risk.MainUI

Partial Public Class TSFittingSetupDialog

    ''' <summary>Single fitting of one series, or batch fitting of the columns of a range.</summary>
    Private m_DialogMode As TSFittingSetup.FittingModeEnum

    ''' <summary>The fittable models in the order the model list shows them.</summary>
    Private ReadOnly m_ModelTypes As List(Of Tuple(Of Type, String)) = Model.AllFittableModelTypes().ToList()

    ''' <summary>The deseasonalize combo lists additive correction, then seasonal differencing of order 1 and 2.</summary>
    Private Shared ReadOnly s_DeseasonalizeTypes As TSFittingSetup.DeseasonalizeTypeEnum() =
        {TSFittingSetup.DeseasonalizeTypeEnum.Additive, TSFittingSetup.DeseasonalizeTypeEnum.Difference1, TSFittingSetup.DeseasonalizeTypeEnum.Difference2}

    ''' <summary>
    ''' The mode decides which controls and tabs exist, so it must be set before InitializeControls
    ''' runs.
    ''' </summary>
    Public Sub New(p_Context As RiskContext, p_Mode As TSFittingSetup.FittingModeEnum)
        MyBase.New(p_Context)
        m_DialogMode = p_Mode
        InitializeComponent()
        ' While the controls are filled, m_PreventEvents is set so their change events do not run
        ' handlers. Finally clears it even if initialization throws.
        m_PreventEvents = True
        Try
            InitializeControls()
        Finally
            m_PreventEvents = False
        End Try
    End Sub

    ''' <summary>
    ''' Exposes the base dialog's context as a RiskContext.
    ''' </summary>
    Private Shadows ReadOnly Property Context As RiskContext
        Get
            Return DirectCast(MyBase.Context, RiskContext)
        End Get
    End Property

    Private Sub InitializeControls()
        ' Combo item i is the enum value at position i of GetValues. SetDialogState selects by
        ' CInt(value) and GetDialogState converts the index back, so item position and enum value
        ' must match.
        FillCombo(DXComboBoxCox, [Enum].GetValues(GetType(TSFittingSetup.FunctionTypeEnum)))
        FillCombo(DXComboDetrend, [Enum].GetValues(GetType(TSFittingSetup.DetrendTypeEnum)))
        ' Deseasonalize items follow s_DeseasonalizeTypes, so their indices map through that array
        ' and not through CInt.
        FillCombo(DXComboDeseasonalize, s_DeseasonalizeTypes)
        FillCombo(DXComboStartingPoint, [Enum].GetValues(GetType(TSFittingSetup.ForecastSyncEnum)))
        FillCombo(DXComboReportPlacement, [Enum].GetValues(GetType(TSFittingSetup.ReportPlacementEnum)))
        DXComboBestFitStatistic.Properties.Items.Clear()
        ' The statistic combo has the same rule: index i is StatisticType value i, which is read
        ' back in GetDialogState.
        For Each l_Statistic As Statistic.StatisticType In [Enum].GetValues(GetType(Statistic.StatisticType))
            DXComboBestFitStatistic.Properties.Items.Add(Statistic.TypeToString(l_Statistic))
        Next
        DXCheckedListModels.Items.Clear()
        ' Checked-list item i stands for m_ModelTypes(i): Item2 is the shown text and Item1 is the
        ' type stored in the setup.
        For Each l_Model In m_ModelTypes
            DXCheckedListModels.Items.Add(l_Model.Item2)
        Next

        ' The four numeric fields are checked through text managers not attached to a control.
        m_TextManagerShift = New DisplayTextManager()
        ' Shift is parsed as a double; the other three fields are parsed as integers with the
        ' given bounds.
        m_TextManagerShift.ConfigureDoubleField(Context, PalTLPLabelShift)
        m_TextManagerPeriod = New DisplayTextManager()
        m_TextManagerPeriod.ConfigureIntegerField(Context, PalTLPLabelNumberOfSeasons, 2, Nothing)
        m_TextManagerForecastLength = New DisplayTextManager()
        m_TextManagerForecastLength.ConfigureIntegerField(Context, PalTLPLabelNumberOfElements, 1, Nothing)
        m_TextManagerForecastStartIndex = New DisplayTextManager()
        m_TextManagerForecastStartIndex.ConfigureIntegerField(Context, PalTLPLabelStartIndex, 0, Nothing)

        ' The settings drop-down starts empty and is filled by the ShowDropDownControl handler
        ' each time it opens.
        DXDropDownButtonSettings.DropDownControl = New DXPopupMenu()
        AddHandler DXDropDownButtonSettings.ShowDropDownControl, AddressOf DXDropDownButtonSettings_ShowDropDownControl
        Dim l_SelectMenu As New DXPopupMenu()
        DXPopupMenuUtil.AddMenuItem(l_SelectMenu, Localizer.MenuItemText(DXDropButtonSelect, "SelectAll"), AddressOf DXDropDownButtonSelect_SelectAll)
        DXPopupMenuUtil.AddMenuItem(l_SelectMenu, Localizer.MenuItemText(DXDropButtonSelect, "ClearAll"), AddressOf DXDropDownButtonSelect_ClearAll)
        DXDropButtonSelect.DropDownControl = l_SelectMenu
        ' Wired in code, not in the designer, alongside the menu handlers above.
        AddHandler DXTextStartIndex.TextChanged, AddressOf DXTextStartIndex_TextChanged

        ' The report tab and the automatic transformation only apply to batch fitting.
        Dim l_Batch As Boolean = (m_DialogMode = TSFittingSetup.FittingModeEnum.Batch)
        ' Single fitting removes the report tab, so ActiveTab checks that the tab is still present
        ' before selecting it.
        If Not l_Batch Then DXTabCtrlMain.TabPages.Remove(DXTabPageReport)
        PalTLPCheckTransformAutoDetect.Visible = l_Batch
        DXButtonAutoDetect.Visible = Not l_Batch
    End Sub

    ''' <summary>
    ''' Clears the combo, then adds the localized text of each value in the order given, which fixes
    ''' the index of each value.
    ''' </summary>
    Private Sub FillCombo(p_Combo As DevExpress.XtraEditors.ComboBoxEdit, p_Values As Array)
        p_Combo.Properties.Items.Clear()
        For Each l_Value In p_Values
            p_Combo.Properties.Items.Add(Context.EnumString(l_Value))
        Next
    End Sub

#Region "ITSFittingSetupDialog"

    Public Property ActiveTab As ITSFittingSetupDialog.Tab Implements ITSFittingSetupDialog.ActiveTab
        Get
            If DXTabCtrlMain.SelectedTabPage Is DXTabPageModelsToFit Then Return ITSFittingSetupDialog.Tab.Models
            If DXTabCtrlMain.SelectedTabPage Is DXTabPageReport Then Return ITSFittingSetupDialog.Tab.Report
            ' Any page other than Models or Report counts as Data.
            Return ITSFittingSetupDialog.Tab.Data
        End Get
        Set(value As ITSFittingSetupDialog.Tab)
            Select Case value
                Case ITSFittingSetupDialog.Tab.Models : DXTabCtrlMain.SelectedTabPage = DXTabPageModelsToFit
                ' Asking for Report when the tab was removed (single mode) leaves the current page
                ' selected.
                Case ITSFittingSetupDialog.Tab.Report : If DXTabCtrlMain.TabPages.Contains(DXTabPageReport) Then DXTabCtrlMain.SelectedTabPage = DXTabPageReport
                Case Else : DXTabCtrlMain.SelectedTabPage = DXTabPageData
            End Select
        End Set
    End Property

    ''' <summary>Shows p_Settings. A reset to defaults keeps the data set (range and name) already entered.</summary>
    Public Sub SetDialogState(p_Settings As TSFittingSetup, p_ForResetToDefaults As Boolean) Implements ITSFittingSetupDialog.SetDialogState
        ' m_PreventEvents stops each assignment from triggering its change handler; UpdateControls
        ' then runs once at the end.
        m_PreventEvents = True
        Try
            With p_Settings
                ' A reset to defaults leaves the entered range and name unchanged.
                If Not p_ForResetToDefaults Then
                    m_CacheInputDataRange = .InputDataRange
                    ' No range gives empty text.
                    m_CacheInputDataRangeText = If(.InputDataRange Is Nothing, "", XLRange.ToDialogDisplayString(.InputDataRange))
                    ExcelTextInputDataRange.Text = m_CacheInputDataRangeText
                    DXTextTimeSeriesName.Text = .Name
                End If
                PalTLPCheckTransformAutoDetect.Checked = .BatchTransformAutomatic
                PalTLPCheckTransformFunction.Checked = .FunctionEnabled
                DXComboBoxCox.SelectedIndex = CInt(.FunctionType)
                DXTextShift.Text = CStr(.Shift)
                PalTLPCheckTransformDetrend.Checked = .DetrendEnabled
                DXComboDetrend.SelectedIndex = CInt(.DetrendType)
                PalTLPCheckTransformDeseasonalize.Checked = .DeseasonalizeEnabled
                ' IndexOf returns -1 when the type is not in s_DeseasonalizeTypes, which leaves
                ' the combo without a selection.
                DXComboDeseasonalize.SelectedIndex = Array.IndexOf(s_DeseasonalizeTypes, .DeseasonalizeType)
                DXTextNumberOfSeasons.Text = CStr(.DeseasonalizePeriod)
                DXComboStartingPoint.SelectedIndex = CInt(.ForecastType)
                DXTextNumberOfElements.Text = CStr(.ForecastLength)
                DXTextStartIndex.Text = CStr(.ForecastStartIndex)
                DXComboBestFitStatistic.SelectedIndex = CInt(.FitStatisticType)
                ' A model is checked only if the setup's list contains its type; a Models of
                ' Nothing unchecks every model.
                For i As Integer = 0 To m_ModelTypes.Count - 1
                    DXCheckedListModels.SetItemChecked(i, .Models IsNot Nothing AndAlso .Models.Contains(m_ModelTypes(i).Item1))
                Next
                PalTLPCheckBatchFitReportIncludesDetailWorksheets.Checked = .ReportIncludesDetailWorksheets
                PalTLPCheckBatchFitReportIncludesCorrelations.Checked = .ReportIncludesCorrelations
                DXComboReportPlacement.SelectedIndex = CInt(.ReportPlacement)
            End With
            ' Runs inside the Try so the flag is still set while it changes controls.
            UpdateControls()
        Finally
            m_PreventEvents = False
        End Try
    End Sub

    ''' <summary>
    ''' Builds a new setup from the controls. For saving defaults the data range may be anything;
    ''' otherwise p_Settings stays Nothing when the range does not parse.
    ''' </summary>
    Public Sub GetDialogState(ByRef p_Settings As TSFittingSetup, p_ForSaveAsDefaults As Boolean) Implements ITSFittingSetupDialog.GetDialogState
        Dim l_Range As Microsoft.Office.Interop.Excel.Range = Nothing
        ' An unparsable range is allowed only when saving defaults; in that case l_Range stays
        ' Nothing and goes into the setup.
        If Not ValidateInputDataRange(ExcelTextInputDataRange.Text, Nothing, l_Range) AndAlso Not p_ForSaveAsDefaults Then
            p_Settings = Nothing
            Return
        End If
        ' The cache is updated only with a range that parsed.
        If l_Range IsNot Nothing Then m_CacheInputDataRange = l_Range
        Dim l_Shift As Double, l_Period, l_Length, l_Start As Integer
        ' Each validator writes its parsed value into the ByRef variable; Nothing is passed for
        ' the message because none is shown here.
        ValidateShift(DXTextShift.Text, Nothing, l_Shift)
        ValidatePeriod(DXTextNumberOfSeasons.Text, Nothing, l_Period)
        ValidateForecastLength(DXTextNumberOfElements.Text, Nothing, l_Length)
        ValidateForecastStartIndex(DXTextStartIndex.Text, Nothing, l_Start)

        p_Settings = New TSFittingSetup(Context, m_DialogMode, DXTextTimeSeriesName.Text.Trim, l_Range, True)
        With p_Settings
            .BatchTransformAutomatic = PalTLPCheckTransformAutoDetect.Checked
            .FunctionEnabled = PalTLPCheckTransformFunction.Checked
            ' Math.Max turns "no selection" (-1) into index 0, so an empty combo yields the first
            ' enum value.
            .FunctionType = CType(Math.Max(0, DXComboBoxCox.SelectedIndex), TSFittingSetup.FunctionTypeEnum)
            .Shift = l_Shift
            .DetrendEnabled = PalTLPCheckTransformDetrend.Checked
            .DetrendType = CType(Math.Max(0, DXComboDetrend.SelectedIndex), TSFittingSetup.DetrendTypeEnum)
            .DeseasonalizeEnabled = PalTLPCheckTransformDeseasonalize.Checked
            .DeseasonalizeType = s_DeseasonalizeTypes(Math.Max(0, DXComboDeseasonalize.SelectedIndex))
            .DeseasonalizePeriod = l_Period
            .ForecastType = CType(Math.Max(0, DXComboStartingPoint.SelectedIndex), TSFittingSetup.ForecastSyncEnum)
            .ForecastLength = l_Length
            .ForecastStartIndex = l_Start
            .FitStatisticType = CType(Math.Max(0, DXComboBestFitStatistic.SelectedIndex), Statistic.StatisticType)
            ' The checked models are collected in m_ModelTypes order; no checked models gives an
            ' empty collection.
            .Models = New Collection(Of Type)((From i In Enumerable.Range(0, m_ModelTypes.Count)
                                               Where DXCheckedListModels.GetItemChecked(i) Select m_ModelTypes(i).Item1).ToList())
            .ReportIncludesDetailWorksheets = PalTLPCheckBatchFitReportIncludesDetailWorksheets.Checked
            .ReportIncludesCorrelations = PalTLPCheckBatchFitReportIncludesCorrelations.Checked
            .ReportPlacement = CType(Math.Max(0, DXComboReportPlacement.SelectedIndex), TSFittingSetup.ReportPlacementEnum)
        End With
    End Sub

    ''' <summary>Reads the series of p_Settings' range; False (after showing why) when the data cannot be fitted.</summary>
    Public Function GetDataForSingleFitting(p_Settings As TSFittingSetup, ByRef p_Data() As Double) As Boolean Implements ITSFittingSetupDialog.GetDataForSingleFitting
        Dim l_Message As String = Nothing
        ' The settings' range is cached before reading, so the cache matches the data being
        ' fitted.
        m_CacheInputDataRange = p_Settings.InputDataRange
        ' The size limit is checked only after the read succeeds, and l_Message comes from
        ' whichever step failed.
        If TSUtil.GetInputDataFromRange(p_Settings.InputDataRange, p_Data, l_Message, Context) AndAlso
           TSUtil.ValidateDataSizeUpperLimit(p_Data, l_Message, Context) Then Return True
        Context.DisplayAppMessage(l_Message)
        Return False
    End Function

#End Region

    ''' <summary>
    ''' Applies the transformation the controls describe to p_Data. False with a message when the
    ''' transformation is not defined for the data (for example a logarithm of a negative value).
    ''' </summary>
    Private Function ValidateDataAgainstTransformation(p_Data() As Double, ByRef errorMessage As String,
                                                       Optional ByRef transformedData As Double() = Nothing,
                                                       Optional ByRef transformation As Transformation = Nothing) As Boolean
        Dim l_Settings As TSFittingSetup = Nothing
        ' The setup is built in defaults mode so an invalid range does not stop it; only the
        ' transformation fields are used here.
        GetDialogState(l_Settings, True)
        transformation = l_Settings.GetTransformation()
        Try
            ' An exception during the transform becomes a localized message that includes the
            ' exception text.
            transformedData = transformation.Transform(p_Data).ToArray()
        Catch ex As Exception
            errorMessage = Localizer.Message("InvalidTransformationForData", ex.Message)
            Return False
        End Try
        ' Values that come out NaN or infinite without an exception also make the transformation
        ' invalid for this data.
        If transformedData.Any(Function(v) Double.IsNaN(v) OrElse Double.IsInfinity(v)) Then
            errorMessage = Localizer.Message("InvalidTransformationForData", "")
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Enables the fields of the chosen transformations and forecast start, and recomputes the
    ''' transformed series and its (partial) autocorrelations when the data and fields are valid.
    ''' </summary>
    Private Sub UpdateControls()
        ' Automatic detection disables all three manual transformation checks and their fields.
        Dim l_Manual As Boolean = Not PalTLPCheckTransformAutoDetect.Checked
        PalTLPCheckTransformFunction.Enabled = l_Manual
        PalTLPCheckTransformDetrend.Enabled = l_Manual
        PalTLPCheckTransformDeseasonalize.Enabled = l_Manual
        DXComboBoxCox.Enabled = l_Manual AndAlso PalTLPCheckTransformFunction.Checked
        DXTextShift.Enabled = DXComboBoxCox.Enabled
        DXComboDetrend.Enabled = l_Manual AndAlso PalTLPCheckTransformDetrend.Checked
        DXComboDeseasonalize.Enabled = l_Manual AndAlso PalTLPCheckTransformDeseasonalize.Checked
        DXTextNumberOfSeasons.Enabled = DXComboDeseasonalize.Enabled
        Dim l_Batch As Boolean = (m_DialogMode = TSFittingSetup.FittingModeEnum.Batch)
        ' In single mode the forecast length is enabled only for starting point 1 and the start
        ' index only for starting point 2. Batch mode enables both.
        DXTextNumberOfElements.Enabled = l_Batch OrElse DXComboStartingPoint.SelectedIndex = 1
        DXTextStartIndex.Enabled = l_Batch OrElse DXComboStartingPoint.SelectedIndex = 2

        ' The flag is cleared first, so a failure at any later step leaves the preview marked
        ' invalid.
        m_TransformedDataValid = False
        Dim l_Message As String = Nothing
        Dim l_Range As Microsoft.Office.Interop.Excel.Range = Nothing
        ' Only single fitting (Normal) computes the preview; in batch mode l_Message stays Nothing
        ' and the status label is emptied.
        If m_DialogMode = TSFittingSetup.FittingModeEnum.Normal AndAlso ValidateInputDataRange(ExcelTextInputDataRange.Text, l_Message, l_Range) Then
            m_CacheInputDataRange = l_Range
            m_CacheInputDataRangeText = ExcelTextInputDataRange.Text
            ' The fields are validated before the data is read and transformed, and the results
            ' fill m_OriginalData, m_TransformedData and m_Transformation for the correlation
            ' step.
            If ValidateDialogControls(l_Message) AndAlso ValidateInputData(l_Message, m_OriginalData, m_TransformedData, m_Transformation) Then
                m_TransformedDataValid = True
                GetAutocorrelationsAndPartialAutocorrelations()
            End If
        End If
        ' The status label shows a message only when the preview could not be computed.
        PalTLPLabelAutoDetectStatusMessage.Text = If(m_TransformedDataValid, "", l_Message)
    End Sub

End Class
