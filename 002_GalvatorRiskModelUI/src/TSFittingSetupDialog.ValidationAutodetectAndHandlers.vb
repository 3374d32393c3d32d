' Validates the dialog's inputs, runs transformation auto-detection and handles the dialog's menu,
' progress, OK, Help and option-change events for setting up a time series fit. Fitting in single
' mode goes through control validation, a large-range confirmation, reading and transforming the
' cached input range, and a stationarity check before DialogResult is set to OK; batch mode stops
' after the control check and the row-count confirmation. Auto-detection reads the same range,
' builds an AutoTransformer while a progress window and UIRefresher handler may be active, then
' writes its suggestions into the transformation check boxes, combos and text boxes. Change
' handlers share the m_PreventEvents flag so that UpdateControls is not re-entered while controls
' are being rewritten.
Imports DevExpress.XtraTab
Imports Galvator.DT.TimeSeries
Imports Galvator.DT.TimeSeries.Transformations_autodetect
Imports Galvator.Risk.Main
Imports Galvator.Risk.MainUI
Imports Galvator.DT.CoreUI
Imports Galvator.DT.Core
Imports Galvator.DT.XLUtil
Imports Microsoft.Office.Interop
Imports DevExpress.Utils.Menu

Partial Public Class TSFittingSetupDialog
    Inherits GalvatorDialog
    Implements ITSFittingSetupDialog

#Region "Private methods by functionality"


#Region "Data validation"
    ''' <summary>
    ''' Gets the data from the time series input range and checks for any validation errors.
    ''' </summary>
    ''' <param name="errorMessage">The reference to the error message in case of error.</param>
    ''' <param name="data">An optional reference to retrieve the input data.</param>
    ''' <param name="transformedData">An optional reference to retrieve the transformed data.</param>
    ''' <param name="transformation">An optional reference to retrieve the transformation.</param>
    ''' <returns>True if data is valid.</returns>
    Private Function ValidateInputData(ByRef errorMessage As String, Optional ByRef data As Double() = Nothing,
                                       Optional ByRef transformedData As Double() = Nothing,
                                       Optional ByRef transformation As Transformation = Nothing,
                                       Optional originalDataPrepared As Boolean = False) As Boolean

        ' With originalDataPrepared set, the range is not read, so the caller must already have
        ' filled data. The lower size limit is checked on the transformed series, which may be
        ' shorter than the original, while the upper limit is checked on the original. AndAlso
        ' stops at the first failure, so errorMessage holds that check's message.
        If originalDataPrepared Then
            Return ValidateDataAgainstTransformation(data, errorMessage, transformedData, transformation) AndAlso
                   TSUtil.ValidateDataSizeLowerLimit(transformedData, errorMessage, Context) AndAlso
                   TSUtil.ValidateDataSizeUpperLimit(data, errorMessage, Context)
        End If
        ' The normal path first reads m_CacheInputDataRange, so the cached range must already be
        ' set. ExcelTextInputDataRange_ClickCallback sets it.
        Return TSUtil.GetInputDataFromRange(m_CacheInputDataRange, data, errorMessage, Context) AndAlso
               ValidateDataAgainstTransformation(data, errorMessage, transformedData, transformation) AndAlso
               TSUtil.ValidateDataSizeLowerLimit(transformedData, errorMessage, Context) AndAlso
               TSUtil.ValidateDataSizeUpperLimit(data, errorMessage, Context)
    End Function


    ''' <summary>
    ''' Validates stationarity of the passed data vector and returns a proper message.
    ''' Stationarity check is performed after the underlying data has been validated.
    ''' </summary>
    ''' <param name="p_Data">Input data vector</param>
    ''' <param name="p_StationarityMessage">Message with the result of stationarity check</param>
    Private Function ValidateStationarity(p_Data() As Double, ByRef p_StationarityMessage As String) As Boolean
        ' The status is a set of flags, and each test below masks one bit. The tests run in a
        ' fixed order and the first match wins.
        Dim AutoTransformerStatus As AutoTransformer.StationarityStatus = AutoTransformer.StationarityTest(p_Data)
        ' An error or too little data only sets a message and returns True, so the caller goes on
        ' fitting. OnOKClick shows the message only when the result is False.
        If ((AutoTransformerStatus And AutoTransformer.StationarityStatus.ErrorOccurred) > 0) Then
            p_StationarityMessage = Localizer.ControlText(PalTLPLabelAutoDetectStatusMessage, "ErrorOccured")
            Return True
        End If

        If ((AutoTransformerStatus And AutoTransformer.StationarityStatus.NotEnoughData) > 0) Then
            p_StationarityMessage = Localizer.ControlText(PalTLPLabelAutoDetectStatusMessage, "NotEnoughData")
            Return True
        End If

        ' The combined mean-and-variance case has to be tested before the mean-only case, or a
        ' status with both bits set would get the mean-only message. Either case returns False.
        If ((AutoTransformerStatus And AutoTransformer.StationarityStatus.MeanNotStationary) > 0 AndAlso (AutoTransformerStatus And AutoTransformer.StationarityStatus.VarianceNotStationary) > 0) Then
            p_StationarityMessage = Localizer.ControlText(PalTLPLabelAutoDetectStatusMessage, "MeanAndVarianceNonStationary")
            Return False
        End If

        If ((AutoTransformerStatus And AutoTransformer.StationarityStatus.MeanNotStationary) > 0) Then
            p_StationarityMessage = Localizer.ControlText(PalTLPLabelAutoDetectStatusMessage, "MeanNonStationary")
            Return False
        End If

        ' Variance-only non-stationarity sets a message but still returns True, so on its own it
        ' never triggers the OK/Cancel prompt in OnOKClick.
        If ((AutoTransformerStatus And AutoTransformer.StationarityStatus.VarianceNotStationary) > 0) Then
            p_StationarityMessage = Localizer.ControlText(PalTLPLabelAutoDetectStatusMessage, "VarianceNonStationary")
            Return True
        End If

        ' A series with no flags set leaves an empty message and passes.
        p_StationarityMessage = ""
        Return True
    End Function

    ''' <summary>
    ''' Pre-calculated autocorrelations and partial autocorrelations will be employed in
    ''' BoxJenkins modeling to reduce the processing time.
    ''' </summary>
    Private Sub GetAutocorrelationsAndPartialAutocorrelations()

        ' The number of lags is the transformed series length, capped at
        ' MAXIMUM_NUMBER_OF_AUTOCORRELATIONS. For example, 50 values below the cap give lags 0 to
        ' 49. m_TransformedData must be assigned before this runs, because .Length is read on it.
        Dim lMaximumLagNumber As Integer
        lMaximumLagNumber = m_TransformedData.Length
        ' An empty series gives one-element arrays, index 0, holding the default value 0, and no
        ' autocorrelations are computed.
        If lMaximumLagNumber = 0 Then
            ReDim m_Autocorrelations(0)
            ReDim m_PartialAutocorrelations(0)
            Exit Sub
        ElseIf lMaximumLagNumber > MAXIMUM_NUMBER_OF_AUTOCORRELATIONS Then
            lMaximumLagNumber = MAXIMUM_NUMBER_OF_AUTOCORRELATIONS
        End If
        ReDim m_Autocorrelations(lMaximumLagNumber - 1)
        ' The autocorrelation at lag 0 is 1 by definition, so the loop starts at lag 1.
        m_Autocorrelations(0) = 1
        For i = 1 To lMaximumLagNumber - 1
            m_Autocorrelations(i) = DT.TimeSeries.Utilities.Autocorrelation(m_TransformedData, i)
        Next
        ' Partial autocorrelations are derived from the finished autocorrelation array, so they
        ' must be computed after the loop.
        m_PartialAutocorrelations = DT.TimeSeries.Utilities.CalculatePartialAutocorrelations(m_Autocorrelations)

    End Sub
#End Region

#Region "Control validation"
    ''' <summary>
    ''' Checks run in a fixed order and stop at the first failure. The failing control is returned
    ''' so the caller can pass it to DisplayFormError along with the message. On success
    ''' errorMessage is left as the last validator set it.
    ''' </summary>
    Private Function ValidateDialogControls(Optional ByRef errorMessage As String = "", Optional ByRef control As System.Windows.Forms.Control = Nothing,
                                            Optional p_ForSaveAsDefaults As Boolean = False) As Boolean

        ' Only validate excel text input data range in-situ, not after save as defaults
        If Not p_ForSaveAsDefaults AndAlso Not ValidateInputDataRange(ExcelTextInputDataRange.Text, errorMessage) Then
            control = ExcelTextInputDataRange
            Return False
        End If

        ''If modeling is performed in non-automatic mode the transformations are validated only in this case.
        If Not PalTLPCheckTransformAutoDetect.Checked Then
            If PalTLPCheckTransformFunction.Checked AndAlso Not ValidateShift(DXTextShift.Text, errorMessage) Then
                control = DXTextShift
                Return False
            End If
            If PalTLPCheckTransformDeseasonalize.Checked AndAlso Not ValidatePeriod(DXTextNumberOfSeasons.Text, errorMessage) Then
                control = DXTextNumberOfSeasons
                Return False
            End If
        End If

        ' The forecast length is required in batch mode or when starting point index 1 is
        ' selected. The start index is required in batch mode or when index 2 is selected, so
        ' batch mode checks both.
        If m_DialogMode = TSFittingSetup.FittingModeEnum.Batch OrElse DXComboStartingPoint.SelectedIndex = 1 Then
            If Not ValidateForecastLength(DXTextNumberOfElements.Text, errorMessage) Then
                control = DXTextNumberOfElements
                Return False
            End If
        End If
        If m_DialogMode = TSFittingSetup.FittingModeEnum.Batch OrElse DXComboStartingPoint.SelectedIndex = 2 Then
            If Not ValidateForecastStartIndex(DXTextStartIndex.Text, errorMessage) Then
                control = DXTextStartIndex
                Return False
            End If
        End If
        ' At least one model must be checked, whatever the mode.
        If DXCheckedListModels.CheckedItems.Count < 1 Then
            errorMessage = Localizer.Message("NoModelsSelected")
            control = DXCheckedListModels
            Return False
        End If
        Return True

    End Function

    ''' <summary>
    ''' A VB string compared with = Nothing is also true for "", so an empty argument falls back to
    ''' the current text of the range box. On success the parsed range is returned through the range
    ''' parameter.
    ''' </summary>
    Private Function ValidateInputDataRange(Optional ByVal textToValidate As String = Nothing, Optional ByRef errorMessage As String = Nothing, Optional ByRef range As Excel.Range = Nothing) As Boolean

        If textToValidate = Nothing Then
            textToValidate = ExcelTextInputDataRange.Text
        End If

        ' ValidateSelection returns Nothing when the text is acceptable and a message otherwise.
        errorMessage = XLRange.ValidateSelection(Context, textToValidate)
        If errorMessage IsNot Nothing Then
            Return False
        Else
            Try
                ' Parsing can still fail after the selection check passes. Any exception becomes
                ' the error message instead of escaping to the caller.
                range = XLRange.FromDialogDisplayString(textToValidate, DirectCast(Context, AddinContext).ExcelApplication)
            Catch ex As Exception
                errorMessage = ex.Message
                Return False
            End Try
            errorMessage = ""
            Return True
        End If
    End Function

    ''' <summary>
    ''' The same pattern is used by ValidatePeriod, ValidateForecastLength and
    ''' ValidateForecastStartIndex. An empty or Nothing text falls back to the control's text, the
    ''' control's text manager validates it and converts it, and on failure value is reset to a
    ''' fixed fallback, here 0.
    ''' </summary>
    Private Function ValidateShift(Optional ByVal textToValidate As String = Nothing, Optional ByRef errorMessage As String = Nothing, Optional ByRef value As Double = 0) As Boolean
        If textToValidate = Nothing Then
            textToValidate = DXTextShift.Text
        End If

        If m_TextManagerShift.Validate("", errorMessage, textToValidate) Then
            value = m_TextManagerShift.DisplayTextToDouble(textToValidate)
            errorMessage = ""
            Return True
        Else
            value = 0
            Return False
        End If
    End Function

    ''' <summary>
    ''' The converted value is rounded by Convert.ToInt32, which rounds halves to even: 2.5 gives 2
    ''' and 3.5 gives 4. On failure the value falls back to 2.
    ''' </summary>
    Private Function ValidatePeriod(Optional ByVal textToValidate As String = Nothing, Optional ByRef errorMessage As String = Nothing, Optional ByRef value As Integer = 2) As Boolean
        If textToValidate = Nothing Then
            textToValidate = DXTextNumberOfSeasons.Text
        End If

        If m_TextManagerPeriod.Validate("", errorMessage, textToValidate) Then
            value = Convert.ToInt32(m_TextManagerPeriod.DisplayTextToDouble(textToValidate))
            errorMessage = ""
            Return True
        Else
            value = 2
            Return False
        End If
    End Function

    ''' <summary>
    ''' On failure the value falls back to DEFAULT_FORECAST_LENGTH, the same as the parameter's
    ''' default.
    ''' </summary>
    Private Function ValidateForecastLength(Optional ByVal textToValidate As String = Nothing, Optional ByRef errorMessage As String = Nothing, Optional ByRef value As Integer = DEFAULT_FORECAST_LENGTH) As Boolean
        If textToValidate = Nothing Then
            textToValidate = DXTextNumberOfElements.Text
        End If

        If m_TextManagerForecastLength.Validate("", errorMessage, textToValidate) Then
            value = Convert.ToInt32(m_TextManagerForecastLength.DisplayTextToDouble(textToValidate))
            errorMessage = ""
            Return True
        Else
            value = DEFAULT_FORECAST_LENGTH
            Return False
        End If
    End Function

    ''' <summary>
    ''' The start index uses the same rounding, with 0 as its fallback.
    ''' </summary>
    Private Function ValidateForecastStartIndex(Optional ByVal textToValidate As String = Nothing, Optional ByRef errorMessage As String = Nothing, Optional ByRef value As Integer = 0) As Boolean
        If textToValidate = Nothing Then
            textToValidate = DXTextStartIndex.Text
        End If

        If m_TextManagerForecastStartIndex.Validate("", errorMessage, textToValidate) Then
            value = Convert.ToInt32(m_TextManagerForecastStartIndex.DisplayTextToDouble(textToValidate))
            errorMessage = ""
            Return True
        Else
            value = 0
            Return False
        End If
    End Function

    ''' <summary>
    ''' Counts either rows or all cells of the cached range. A 1000-row, 3-column range counts 1000
    ''' with p_CountRows and 3000 without. The range passes without a prompt when the count is at or
    ''' under the limit.
    ''' </summary>
    Private Function UserConfirmationBigDataRange(p_DataLimit As Integer, p_PromptTextKey As String, Optional p_CountRows As Boolean = False) As Boolean
        Dim lRangeDimension As Integer = If(p_CountRows, m_CacheInputDataRange.Rows.Count, m_CacheInputDataRange.Cells.Count)
        If lRangeDimension > p_DataLimit Then
            'If user chooses to continue, no more data points will be imported than the limit
            Return DirectCast(Context, WinFormsProductContext).DisplayFormYesNoQuery(Me, Localizer.Message(p_PromptTextKey, p_DataLimit))
        End If
        ' At or under the limit no prompt appears. Above it, the user's Yes/No answer is returned.
        Return True
    End Function
#End Region

#Region "Transformation autodetect"
    ''' <summary>
    ''' Control validation, the large-range prompt and the data read all have to pass before any
    ''' detection runs. Declining the prompt leaves lErrorMessage empty, so the method exits without
    ''' an error dialog.
    ''' </summary>
    Private Sub TransformationAutodetect()
        Dim lAutoTransformer As AutoTransformer
        Dim lErrorMessage As String = Nothing
        Dim lControl As System.Windows.Forms.Control = Nothing
        Dim lData() As Double = Nothing

        If Not ValidateDialogControls(lErrorMessage, lControl) OrElse Not UserConfirmationBigDataRange(WARNING_DATA_THRESHOLD_AUTODETECT, "ConfirmLargeDataRangeAutoDetect") OrElse
           Not TSUtil.GetInputDataFromRange(m_CacheInputDataRange, lData, lErrorMessage, Context) Then
            If Not String.IsNullOrWhiteSpace(lErrorMessage) Then
                DirectCast(Context, WinFormsProductContext).DisplayFormError(Me, lErrorMessage, lControl)
            End If
            Exit Sub
        End If

        Try
            ' A progress window appears only for more than 5000 values. DoEvents lets the window
            ' paint before the long constructor call blocks the thread.
            If lData.Count > 5000 Then
                m_ProgressWindow = DirectCast(Context, AddinContext).ShowSimpleProgressWindow(Localizer.MiscText("AutoDetect_Initialize"),
                                                                    Localizer.MiscText("AutoDetect_ProgressWindowTitle"),
                                                                    Me)
                Application.DoEvents()
            End If

            ' The handler is attached before the AutoTransformer is built, so progress reports
            ' during construction reach RefreshUI. Finally detaches it and closes the window on
            ' success, on cancel and on any other exception.
            AddHandler UIRefresher.RefreshUIRequest, AddressOf RefreshUI
            lAutoTransformer = New AutoTransformer(lData)
        Catch eOperationCanceled As OperationCanceledException
            ' A cancel raised from RefreshUI ends auto-detection without changing any controls.
            Exit Sub
        Finally
            ' No longer need to respond to this event
            RemoveHandler UIRefresher.RefreshUIRequest, AddressOf RefreshUI
            ' Our progress window is no longer needed
            If m_ProgressWindow IsNot Nothing Then
                m_ProgressWindow.Close()
                m_ProgressWindow = Nothing
            End If
        End Try

        With lAutoTransformer
            ' An error or too little data stops auto-detection before any suggestion is applied.
            ' The non-stationarity messages below only inform the user, and the suggestions are
            ' still written.
            If (.Status And AutoTransformer.StationarityStatus.ErrorOccurred) > 0 Then
                DirectCast(Context, WinFormsProductContext).DisplayFormError(Me, Localizer.Message("AutoDetectResult_ErrorOccured"), Nothing)
                Exit Sub
            End If
            If ((.Status And AutoTransformer.StationarityStatus.NotEnoughData) > 0) Then
                DirectCast(Context, WinFormsProductContext).DisplayFormMessage(Me, Localizer.Message("AutoDetectResult_NotEnoughData"))
                Exit Sub
            End If
            If ((.Status And AutoTransformer.StationarityStatus.MeanNotStationary) > 0 AndAlso (.Status And AutoTransformer.StationarityStatus.VarianceNotStationary) > 0) Then
                DirectCast(Context, WinFormsProductContext).DisplayFormMessage(Me, Localizer.Message("AutoDetectResult_MeanAndVarianceNonStationary"))
            ElseIf ((.Status And AutoTransformer.StationarityStatus.MeanNotStationary) > 0) Then
                DirectCast(Context, WinFormsProductContext).DisplayFormMessage(Me, Localizer.Message("AutoDetectResult_MeanNonStationary"))
            ElseIf ((.Status And AutoTransformer.StationarityStatus.VarianceNotStationary) > 0) Then
                DirectCast(Context, WinFormsProductContext).DisplayFormMessage(Me, Localizer.Message("AutoDetectResult_VarianceNonStationary"))
            End If
        End With

        With lAutoTransformer
            ' Each Checked or SelectedIndex assignment here can raise the change handlers further
            ' down, which call UpdateControls unless m_PreventEvents is already set. Box-Cox combo
            ' index 0 means logarithmic and 1 means square root.
            Select Case .TransformFunction
                Case AutoTransformer.TransformFunctionEnum.Logarithmic
                    PalTLPCheckTransformFunction.Checked = True
                    DXComboBoxCox.SelectedIndex = 0
                Case AutoTransformer.TransformFunctionEnum.SquareRoot
                    PalTLPCheckTransformFunction.Checked = True
                    DXComboBoxCox.SelectedIndex = 1
                Case AutoTransformer.TransformFunctionEnum.NoTransform
                    PalTLPCheckTransformFunction.Checked = False
            End Select
            ' The shift is written only when a transform function was suggested. The cached value,
            ' its text and the text box are kept identical.
            If PalTLPCheckTransformFunction.Checked Then
                m_CacheShift = .TransformFunctionShift
                m_CacheShiftText = .TransformFunctionShift.ToString()
                DXTextShift.Text = m_CacheShiftText
            End If

            ' Detrend combo index 0 means first-order differencing and 1 means second-order
            ' differencing.
            Select Case .DetrendingMethod
                Case AutoTransformer.DetrendingMethodEnum.FirstOrderDifferencing
                    PalTLPCheckTransformDetrend.Checked = True
                    DXComboDetrend.SelectedIndex = 0
                Case AutoTransformer.DetrendingMethodEnum.SecondOrderDifferencing
                    PalTLPCheckTransformDetrend.Checked = True
                    DXComboDetrend.SelectedIndex = 1
                Case AutoTransformer.DetrendingMethodEnum.NoDetrending
                    PalTLPCheckTransformDetrend.Checked = False
            End Select

            ' The deseasonalize combo order is additive correction 0, first-order seasonal
            ' differencing 1 and second-order seasonal differencing 2, which is not the order of
            ' the Case branches.
            Select Case .DeseasonalizationMethod
                Case AutoTransformer.DeseasonalizationMethodEnum.SecondOrderSeasonalDifferencing
                    PalTLPCheckTransformDeseasonalize.Checked = True
                    DXComboDeseasonalize.SelectedIndex = 2
                Case AutoTransformer.DeseasonalizationMethodEnum.AdditiveCorrection
                    PalTLPCheckTransformDeseasonalize.Checked = True
                    DXComboDeseasonalize.SelectedIndex = 0
                Case AutoTransformer.DeseasonalizationMethodEnum.FirstOrderSeasonalDifferencing
                    PalTLPCheckTransformDeseasonalize.Checked = True
                    DXComboDeseasonalize.SelectedIndex = 1
                Case AutoTransformer.DeseasonalizationMethodEnum.NoDeseasonalization
                    PalTLPCheckTransformDeseasonalize.Checked = False
            End Select
            ' The period is written only when deseasonalization was suggested, and the cache, its
            ' text and the box are kept in sync.
            If PalTLPCheckTransformDeseasonalize.Checked Then
                m_CachePeriod = .SeasonalPeriod
                m_CachePeriodText = .SeasonalPeriod.ToString()
                DXTextNumberOfSeasons.Text = m_CachePeriodText
            End If

            ' The flag is set only when all three suggestions are "none". This method never clears
            ' it.
            If .TransformFunction = AutoTransformer.TransformFunctionEnum.NoTransform _
                AndAlso .DetrendingMethod = AutoTransformer.DetrendingMethodEnum.NoDetrending _
                AndAlso .DeseasonalizationMethod = AutoTransformer.DeseasonalizationMethodEnum.NoDeseasonalization Then
                m_AutodetectWithNoSuggestions = True
            End If
        End With
        ' UpdateControls runs once more after every suggestion is in place, so dependent controls
        ' reflect the final state.
        UpdateControls()

    End Sub
#End Region

#Region "Ribbon buttons"

    ''' <summary>
    ''' The menu is rebuilt each time the drop-down opens. Clearing it first keeps items from being
    ''' added twice.
    ''' </summary>
    Private Sub DXDropDownButtonSettings_ShowDropDownControl(sender As Object, e As DevExpress.XtraEditors.ShowDropDownControlEventArgs)
        Dim lParentMenu As DXSubMenuItem = DirectCast(DXDropDownButtonSettings.DropDownControl, DXPopupMenu)
        lParentMenu.Items.Clear()

        DXPopupMenuUtil.AddMenuItem(lParentMenu, Localizer.MenuItemText(DXDropDownButtonSettings, "SetAsDefaults"), AddressOf GearMenu_SetAsDefaults)

        DXPopupMenuUtil.AddMenuItem(lParentMenu, Localizer.MenuItemText(DXDropDownButtonSettings, "ResetToDefaults"), AddressOf GearMenu_ResetToDefaults)
    End Sub

    Private Sub GearMenu_SetAsDefaults(sender As Object, e As EventArgs)
        Dim lErrorMessage As String = Nothing
        Dim lControl As System.Windows.Forms.Control = Nothing
        ' Passing True skips the input range check, so defaults can be saved without a valid
        ' range. The other controls must still validate before the confirmation prompt.
        If ValidateDialogControls(lErrorMessage, lControl, True) Then
            Dim lMessage As String = Localizer.Message("ConfirmSetAsDefaults")
            Dim lService As WinFormsProductContext = DirectCast(Context, WinFormsProductContext)
            If lService.DisplayFormYesNoQuery(Me, lMessage) Then
                RaiseEvent SetAsDefaults()
            End If
        Else
            Dim lService As WinFormsProductContext = DirectCast(Context, WinFormsProductContext)
            lService.DisplayFormError(Me, lErrorMessage, lControl)
        End If
    End Sub

    ''' <summary>
    ''' Resetting raises the event at once, with no validation or confirmation.
    ''' </summary>
    Private Sub GearMenu_ResetToDefaults(sender As Object, e As EventArgs)
        RaiseEvent ResetToDefaults()

    End Sub

#End Region

#Region "Progress Window Handlers"
    ''' <summary>
    ''' Handles UIRefresher.RefreshUIRequest while TransformationAutodetect has it attached.
    ''' DoEvents keeps the progress window responsive so that its Cancel button can register.
    ''' </summary>
    Private Sub RefreshUI(p_Status As String, p_Progress As Double)
        Application.DoEvents()
        If m_ProgressWindow IsNot Nothing Then
            ' The status string is used as a localization key, not shown as is.
            If Not String.IsNullOrEmpty(p_Status) Then
                m_ProgressWindow.ProgressText = Localizer.MiscText(p_Status)
            End If
            If Not Double.IsNaN(p_Progress) Then
                ' Progress is a fraction scaled to percent. CInt rounds halves to even, so 0.257
                ' gives 25.2 and becomes 25, while 1.0 gives 99.5 and becomes 100. NaN leaves the
                ' percentage unchanged.
                m_ProgressWindow.PercentDone = CInt(100 * p_Progress - 0.5)
            End If
            ' TransformationAutodetect catches this exception around the AutoTransformer
            ' construction and exits there.
            If m_ProgressWindow.Canceled() Then
                Throw New OperationCanceledException
            End If
        End If
    End Sub
#End Region

#Region "UI Events"
    ''' <summary>
    ''' DialogResult is set to OK only at the end. Every failed check exits first, which leaves the
    ''' dialog open.
    ''' </summary>
    Protected Overrides Sub OnOKClick(sender As Object, e As EventArgs)
        MyBase.OnOKClick(sender, e)

        Dim lErrorMessage As String = Nothing
        Dim lStationarityMessage As String = Nothing
        Dim lControl As System.Windows.Forms.Control = Nothing
        ' Batch mode counts rows rather than cells for the prompt. It neither reads the data nor
        ' checks stationarity here.
        If m_DialogMode = TSFittingSetup.FittingModeEnum.Batch Then
            If ValidateDialogControls(lErrorMessage, lControl) AndAlso UserConfirmationBigDataRange(WARNING_DATA_THRESHOLD_FITTING, "ConfirmLargeDataRangeBatchFitting", True) Then
                Context.Telemetry.RecordEvent_TimeSeriesFit_RunBatch()
            Else
                ' An empty message means the user declined the large-range prompt, so the method
                ' exits without an error dialog.
                If Not String.IsNullOrWhiteSpace(lErrorMessage) Then
                    DirectCast(Context, WinFormsProductContext).DisplayFormError(Me, lErrorMessage, lControl)
                End If
                Exit Sub
            End If
        Else
            'Single fitto
            Dim lData() As Double = Nothing
            Dim lTransformedData() As Double = Nothing
            ' Single mode reads and transforms the range through ValidateInputData, which also
            ' enforces the size limits on both series.
            If Not ValidateDialogControls(lErrorMessage, lControl) OrElse Not UserConfirmationBigDataRange(WARNING_DATA_THRESHOLD_FITTING, "ConfirmLargeDataRangeFitting") OrElse
                     Not ValidateInputData(lErrorMessage, lData, lTransformedData) Then
                If Not String.IsNullOrWhiteSpace(lErrorMessage) Then
                    DirectCast(Context, WinFormsProductContext).DisplayFormError(Me, lErrorMessage, lControl)
                End If
                Exit Sub
            End If

            ' The OK/Cancel prompt appears only when ValidateStationarity returns False, that is,
            ' when the mean is non-stationary. Choosing Cancel keeps the dialog open.
            If Not ValidateStationarity(lTransformedData, lStationarityMessage) AndAlso
                Not DirectCast(Context, WinFormsProductContext).DisplayFormOKCancelQuery(Me, Localizer.Message("StationarityWarning", lStationarityMessage)) Then
                Exit Sub
            End If

            Context.Telemetry.RecordEvent_TimeSeriesFit_RunSingle()
        End If

        DialogResult = DialogResult.OK

    End Sub


    ''' <summary>
    ''' Normal mode has help for the Output and Diagnostics tabs, and the other mode also covers
    ''' Results. Any other active tab shows no help.
    ''' </summary>
    Protected Overrides Sub OnHelpClick(sender As Object, e As EventArgs)
        If m_DialogMode = TSFittingSetup.FittingModeEnum.Normal Then
            Select Case ActiveTab
                Case ITSFittingSetupDialog.Tab.Output
                    Context.DisplayHelp(HelpContext.TSFitSingleFitOut)
                Case ITSFittingSetupDialog.Tab.Diagnostics
                    Context.DisplayHelp(HelpContext.TSFitSingleFitAdvStatus)
            End Select
        Else
            Select Case ActiveTab
                Case ITSFittingSetupDialog.Tab.Output
                    Context.DisplayHelp(HelpContext.TSFitBatchFitOut)
                Case ITSFittingSetupDialog.Tab.Results
                    Context.DisplayHelp(HelpContext.TSFitBatchFitResults)
                Case ITSFittingSetupDialog.Tab.Diagnostics
                    Context.DisplayHelp(HelpContext.TSFitBatchFitAdvStatus)
            End Select

        End If
    End Sub

#Region "Input/Transformation controls' event handlers."
    ''' <summary>
    ''' This guard pattern is repeated by each handler below. UpdateControls may change check boxes
    ''' and combos whose own handlers would otherwise call UpdateControls again, so the flag is set
    ''' for the duration and those nested calls return at once.
    ''' </summary>
    Private Sub PalTLPCheckTransformAutoDetect_CheckStateChanged(sender As Object, e As EventArgs) Handles PalTLPCheckTransformAutoDetect.CheckStateChanged
        If m_PreventEvents Then
            Exit Sub
        End If
        m_PreventEvents = True

        UpdateControls()

        m_PreventEvents = False
    End Sub

    Private Sub PalTLPCheckTransformDeseasonalize_CheckStateChanged(sender As Object, e As EventArgs) Handles PalTLPCheckTransformDeseasonalize.CheckStateChanged
        If m_PreventEvents Then
            Exit Sub
        End If
        m_PreventEvents = True

        UpdateControls()

        m_PreventEvents = False
    End Sub

    Private Sub PalTLPCheckTransformDetrend_CheckStateChanged(sender As Object, e As EventArgs) Handles PalTLPCheckTransformDetrend.CheckStateChanged
        If m_PreventEvents Then
            Exit Sub
        End If
        m_PreventEvents = True

        UpdateControls()

        m_PreventEvents = False
    End Sub

    Private Sub PalTLPCheckTransformFunction_CheckStateChanged(sender As Object, e As EventArgs) Handles PalTLPCheckTransformFunction.CheckStateChanged
        If m_PreventEvents Then
            Exit Sub
        End If
        m_PreventEvents = True

        UpdateControls()

        m_PreventEvents = False
    End Sub

    Private Sub DXComboBoxCox_SelectedIndexChanged(sender As Object, e As EventArgs) Handles DXComboBoxCox.SelectedIndexChanged
        If m_PreventEvents Then
            Exit Sub
        End If
        m_PreventEvents = True

        UpdateControls()

        m_PreventEvents = False
    End Sub

    Private Sub DXComboDeseasonalize_SelectedIndexChanged(sender As Object, e As EventArgs) Handles DXComboDeseasonalize.SelectedIndexChanged
        If m_PreventEvents Then
            Exit Sub
        End If
        m_PreventEvents = True

        UpdateControls()

        m_PreventEvents = False
    End Sub

    Private Sub DXComboDetrend_SelectedIndexChanged(sender As Object, e As EventArgs) Handles DXComboDetrend.SelectedIndexChanged
        If m_PreventEvents Then
            Exit Sub
        End If
        m_PreventEvents = True

        UpdateControls()

        m_PreventEvents = False
    End Sub

    ''' <summary>
    ''' The starting point selection decides whether ValidateDialogControls requires the forecast
    ''' length (index 1) or the start index (index 2).
    ''' </summary>
    Private Sub DXComboStartingPoint_SelectedIndexChanged(sender As Object, e As EventArgs) Handles DXComboStartingPoint.SelectedIndexChanged
        If m_PreventEvents Then
            Exit Sub
        End If
        m_PreventEvents = True

        UpdateControls()

        m_PreventEvents = False
    End Sub

#End Region


    ''' <summary>
    ''' The previous flag value is restored rather than cleared, so a guard held by an outer caller
    ''' stays in force after this callback.
    ''' </summary>
    Private Sub ExcelTextInputDataRange_ClickCallback(p_Range As Excel.Range)
        ' Fix for ExcelTextInputDataRange_TextChanged calling UpdateControls before the TimeSeries name is set.
        Dim lPrevEvent As Boolean = m_PreventEvents
        m_PreventEvents = True

        Dim lAdjuestedTSName As String = Nothing
        ' Only a single selected cell in Normal mode is passed to TSUtil.AdjustInputDataRange. A
        ' suggested name comes back through lAdjuestedTSName.
        If m_DialogMode = TSFittingSetup.FittingModeEnum.Normal AndAlso p_Range.Cells.Count = 1 Then
            TSUtil.AdjustInputDataRange(p_Range, lAdjuestedTSName, Context)
        End If

        ' The cached range, its display text and the text box are updated together, and this
        ' cached range is the one that ValidateInputData and TransformationAutodetect read.
        m_CacheInputDataRange = p_Range
        m_CacheInputDataRangeText = XLRange.ToDialogDisplayString(p_Range)

        ExcelTextInputDataRange.Text = m_CacheInputDataRangeText
        If lAdjuestedTSName IsNot Nothing Then
            DXTextTimeSeriesName.Text = lAdjuestedTSName
        End If

        ' UpdateControls runs while the flag is still set, so change handlers raised by its
        ' updates return at once.
        UpdateControls()
        m_PreventEvents = lPrevEvent
    End Sub

#End Region

#End Region

End Class
