' Implements a dialog that collects the settings for one stress-analysis input group: a worksheet
' location, a variation method, and either percentile bounds or substitution functions. The
' location's cells are parsed for risk distribution functions, and each function found becomes an
' AnalysisInput identified by its cell's external address plus its 1-based position within the
' formula. Per-input choices such as Enabled and the individual substitution function are kept in
' m_InputDetails under that key, so re-parsing the range after an edit restores them.
' SetDialogState loads settings into the controls and GetDialogState rebuilds a fresh InputGroup
' from them. Control events go through PerformEvent, which uses m_PreventEvents to stop
' UpdateDialog from re-entering while code is changing controls.
Imports Galvator.Risk.Main.StressAnalysisSetup
Imports Galvator.DT.XLUtil
Imports Galvator.DT.Core

Imports DevExpress.XtraGrid

Partial Public Class StressInputDialog
    Inherits DT.CoreUI.GalvatorDialog
    Implements MainUI.IStressInputDialog

    ''' <summary>
    ''' Narrows the base dialog's context to the RiskContext this dialog is built with; the
    ''' DirectCast throws if the base holds another context type.
    ''' </summary>
    Private ReadOnly Property Context() As Main.RiskContext
        Get
            Return DirectCast(MyBase.Context, Main.RiskContext)
        End Get
    End Property

    ''' <summary>
    ''' Starts as True so control events raised during construction do nothing; the constructor
    ''' clears it only as its last step, after the explicit UpdateDialog call.
    ''' </summary>
    Private m_PreventEvents As Boolean = True

    ''' <summary>
    ''' Remembers per-input choices across re-parsing, keyed by (external cell address, 1-based
    ''' distribution position); entries are overwritten, never removed, so choices for cells later
    ''' dropped from the location stay in the map harmlessly.
    ''' </summary>
    Private m_InputDetails As New Dictionary(Of Tuple(Of String, Integer), AnalysisInput)
    ''' <summary>
    ''' True when the grid of per-input functions is active instead of the single function text box;
    ''' it drives visibility in UpdateDialog and branches in validation and GetDialogState.
    ''' </summary>
    Private m_UseIndividualSubstitutionFunctions As Boolean

    ''' <summary>
    ''' Unbound column field names; the same strings select the value in CustomUnboundColumnData and
    ''' the localized header text.
    ''' </summary>
    Private Const COLUMN_LOCATION As String = "Location"
    Private Const COLUMN_SUBSTITUTIONFUNCTION As String = "SubstitutionFunction"

    Public Sub New(ByVal p_Context As Main.RiskContext)
        MyBase.New(p_Context)

        'This call is required by the designer.
        Me.InitializeComponent()

        Me.Localizer.SetWindowCaption()

        Me.Localizer.SetControlText(Me.DXGroupInputAnalysis)
        Me.Localizer.SetControlText(Me.PalTLPLabelLocation)
        Me.ExcelTextLocation.InitializeControl(Me.Context, Nothing, Nothing)

        Me.Localizer.SetControlText(Me.DXGroupVariation)
        Me.Localizer.SetControlText(Me.PalTLPLabelVariationMethod)
        ' Only the two methods listed in the array are offered, even if VariationMethodEnum has
        ' more values.
        Me.PalEnumComboVariationMethod.ConfigureEnumItems(Function(p_Value As Integer) Me.Localizer.ComboBoxItem(Me.PalEnumComboVariationMethod, CType(p_Value, VariationMethodEnum).ToString()),
                                                          New Integer() {VariationMethodEnum.PercentileRange, VariationMethodEnum.SubstituteFunction})
        Me.PalEnumComboVariationMethod.SelectedEnum = VariationMethodEnum.PercentileRange

        Me.Localizer.SetControlText(Me.PalTLPLabelLowerPercentile)
        Me.Localizer.SetControlText(Me.PalTLPLabelUpperPercentile)

        ' Percent fields are limited to the 0 to 1 range and shown as percentages, so 0.05 is
        ' displayed as 5%.
        Me.PalComboLowerPercentile.Manager.ConfigureDoubleField(Me.Context, Me.PalTLPLabelLowerPercentile, DT.CoreUI.TextManagerPercentSupport.AllowPercentDefaultPercent, 0, 1, False, False, Double.NaN, Double.NaN)
        Me.PalComboLowerPercentile.Manager.WriteDoubleToControl(0)
        ' The upper field takes the lower field's manager where the lower field has the fixed
        ' minimum 0.
        Me.PalComboUpperPercentile.Manager.ConfigureDoubleField(Me.Context, Me.PalTLPLabelUpperPercentile, DT.CoreUI.TextManagerPercentSupport.AllowPercentDefaultPercent, Me.PalComboLowerPercentile.Manager, 1, False, False, Double.NaN, Double.NaN)
        ' Default range is 0% to 5% until SetDialogState writes the saved bounds.
        Me.PalComboUpperPercentile.Manager.WriteDoubleToControl(0.05)

        ' Preset values are formatted by the field's own manager, so picking a preset gives text
        ' in the same format the field parses back.
        Me.PalComboLowerPercentile.Properties.Items.AddRange(
            (From percentile In New Double() {0.000, 0.1, 0.2, 0.3, 0.4, 0.5, 0.6, 0.7, 0.8, 0.9, 0.95, 0.975, 0.99}
             Select Me.PalComboLowerPercentile.Manager.DoubleToDisplayText(percentile)).ToArray())


        Me.PalComboUpperPercentile.Properties.Items.AddRange(
            (From percentile In New Double() {0.01, 0.025, 0.05, 0.1, 0.2, 0.3, 0.4, 0.5, 0.6, 0.7, 0.8, 0.9, 1}
             Select Me.PalComboUpperPercentile.Manager.DoubleToDisplayText(percentile)).ToArray())

        Me.Localizer.SetControlText(Me.PalTLPLabelSubstitutionFunction)

        ' Grid columns must exist before UpdateDialog runs, because UpdateDialog reads
        ' m_GridRecords and the grid's visibility.
        Me.ApplyDefaultsGridValues()

        Me.Localizer.SetControlText(Me.DXButtonFunctionWizard)
        Me.Localizer.SetControlText(Me.DXButtonSingleFunction)
        Me.Localizer.SetControlText(Me.DXButtonSetIndividualFunctions)

        ' Applied directly because m_PreventEvents is still True here, so PerformEvent would skip
        ' it.
        Me.UpdateDialog()

        Me.m_PreventEvents = False
    End Sub

    Private Sub ApplyDefaultsGridValues()

        DT.CoreUI.DXGridUtil.ApplyGridViewDefaults(Me.DXGridViewIndividualSubstitutionFunctions, True, True, True, True)

        ' Binds an unbound source with zero rows; the row count is set later from
        ' m_GridRecords.Length each time the records are replaced.
        DT.CoreUI.DXGridUtil.AttachUnboundSource(Me.DXGridViewIndividualSubstitutionFunctions, 0)

        ' Location column; its value is produced in CustomUnboundColumnData as the cell address
        ' with a position suffix.
        DT.CoreUI.DXGridUtil.AddUnboundGridColumn(Me.DXGridViewIndividualSubstitutionFunctions,
                                    COLUMN_LOCATION,
                                    Me.Localizer.GridColumnHeader(Me.DXGridIndividualSubstitutionFunctions, COLUMN_LOCATION),
                                    DevExpress.Data.UnboundColumnType.String,
                                    0,
                                    False,
                                    False,
                                    False,
                                    False,
                                    False,
                                    False,
                                    True,
                                    False,
                                    DevExpress.Utils.HorzAlignment.Default,
                                    DevExpress.Utils.HorzAlignment.Default,
                                    True,
                                    False,
                                    False)

        ' Substitution function column; its value is read from the record's
        ' SubstitutionFunctionIndividualLocal.
        DT.CoreUI.DXGridUtil.AddUnboundGridColumn(Me.DXGridViewIndividualSubstitutionFunctions,
                                    COLUMN_SUBSTITUTIONFUNCTION,
                                    Me.Localizer.GridColumnHeader(Me.DXGridIndividualSubstitutionFunctions, COLUMN_SUBSTITUTIONFUNCTION),
                                    DevExpress.Data.UnboundColumnType.String,
                                    0,
                                    False,
                                    False,
                                    False,
                                    False,
                                    False,
                                    False,
                                    True,
                                    False,
                                    DevExpress.Utils.HorzAlignment.Default,
                                    DevExpress.Utils.HorzAlignment.Default,
                                    True,
                                    False,
                                    False)

        ' An empty array rather than Nothing, so row-count checks and the bounds test in
        ' CustomUnboundColumnData work before any individual functions are set.
        Me.m_GridRecords = New AnalysisInput() {}
    End Sub

    Private Sub AutoFitColumns()

        ' A Static local in an instance method, so the flag is kept per dialog instance across
        ' calls.
        Static s_BestFitDone As Boolean = False

        If Not s_BestFitDone Then
            ' Best fit runs on every call until the flag is set, because fitting an empty or
            ' hidden grid gives unusable widths.
            DT.CoreUI.DXGridUtil.ApplyBestFit(Me.DXGridViewIndividualSubstitutionFunctions, Views.Grid.GridBestFitMode.Fast, -1, COLUMN_SUBSTITUTIONFUNCTION, 0, 300)

            ' The flag is set only after a fit done with at least one record and a visible grid;
            ' after that the user's column widths are left alone.
            If Me.m_GridRecords.Length > 0 AndAlso
                Me.DXGridIndividualSubstitutionFunctions.Visible Then

                s_BestFitDone = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Loads saved settings into the controls with events suppressed, then restores the caller's
    ''' suppression state and refreshes the layout only if events were enabled before.
    ''' </summary>
    Public Sub SetDialogState(ByVal p_Settings As Main.StressAnalysisSetup.InputGroup) Implements MainUI.IStressInputDialog.SetDialogState

        Dim oldPreventEvents = m_PreventEvents
        m_PreventEvents = True

        Try
            With p_Settings
                ' Saved per-input choices go into the dictionary first, so the PrepareListOfInputs
                ' call below merges them into the freshly parsed inputs.
                StoreInputsInDictionary(.SingleInputs)
                ' The location text must be set before ValidateLocationFields, which reads
                ' ExcelTextLocation.
                Me.ExcelTextLocation.Value = FormulaUtil.ParseRangeOfArrayToString(Me.Context, .Ranges, True, False)

                ' Setting the combo can raise SelectedIndexChanged; its UpdateDialog call is
                ' skipped here because m_PreventEvents is True.
                Me.PalEnumComboVariationMethod.SelectedEnum = .VariationMethod

                Select Case .VariationMethod
                    Case VariationMethodEnum.PercentileRange
                        Me.PalComboLowerPercentile.Manager.WriteDoubleToControl(.LowerPercentile)
                        Me.PalComboUpperPercentile.Manager.WriteDoubleToControl(.UpperPercentile)

                    Case VariationMethodEnum.SubstituteFunction
                        If .UseIndividualSubstitutionFunctions Then
                            Dim hasArray As Boolean
                            Dim inputsFound As Boolean
                            ' inputsFound is the found-distributions flag. Individual mode is restored
                            ' only when the range still holds distributions.
                            If Me.ValidateLocationFields(True, hasArray, inputsFound) AndAlso inputsFound Then
                                Dim inputs() As AnalysisInput = Me.PrepareListOfInputs().ToArray()

                                ' The grid mode needs two or more inputs; with exactly one, the
                                ' dialog falls back to the text box with that input's function,
                                ' and with none it falls back with the text box left as is.
                                If inputs.Count >= 2 Then
                                    StoreInputsInDictionary(inputs)

                                    Me.m_GridRecords = inputs

                                    ' The unbound source reads rows lazily, so its row count must
                                    ' match the new array before the refresh.
                                    DirectCast(Me.DXGridIndividualSubstitutionFunctions.DataSource, DevExpress.Data.UnboundSource).SetRowCount(Me.m_GridRecords.Count)
                                    Me.DXGridIndividualSubstitutionFunctions.RefreshDataSource()

                                    Me.m_UseIndividualSubstitutionFunctions = True
                                ElseIf inputs.Count = 1 Then
                                    Me.m_UseIndividualSubstitutionFunctions = False
                                    Me.PalTextSubstitutionFunction.Text = inputs(0).SubstitutionFunctionIndividualLocal
                                Else
                                    Me.m_UseIndividualSubstitutionFunctions = False
                                End If
                            Else
                                Me.m_UseIndividualSubstitutionFunctions = False
                            End If
                        Else
                            Me.m_UseIndividualSubstitutionFunctions = False
                            Me.PalTextSubstitutionFunction.Text = .SubstitutionFunctionLocal
                            ' A blank saved function is replaced by the first distribution found
                            ' in the location, when there is one.
                            If String.IsNullOrWhiteSpace(Me.PalTextSubstitutionFunction.Text) Then
                                Me.InitiallyFillInFunction()
                            End If
                        End If
                End Select
            End With
        Finally
            ' Restores the previous value rather than False, so a call made while events are
            ' already suppressed leaves them suppressed.
            Me.m_PreventEvents = oldPreventEvents
            If Not Me.m_PreventEvents Then
                Me.UpdateDialog()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Later inputs with the same key replace earlier ones; a Nothing Cell gives a key with a
    ''' Nothing address, which still works as a dictionary key.
    ''' </summary>
    Private Sub StoreInputsInDictionary(ByVal p_Inputs As IEnumerable(Of AnalysisInput))
        If p_Inputs IsNot Nothing Then
            For Each input As AnalysisInput In p_Inputs
                Dim key = New Tuple(Of String, Integer)(
                                    input.Cell?.Address(External:=True),
                                    input.DistributionPosition)

                m_InputDetails(key) = New AnalysisInput(input)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Builds a new InputGroup rather than editing the one passed in; the caller's reference is
    ''' replaced only at the end.
    ''' </summary>
    Public Sub GetDialogState(ByRef p_Settings As Main.StressAnalysisSetup.InputGroup) Implements MainUI.IStressInputDialog.GetDialogState
        Dim result As New Main.StressAnalysisSetup.InputGroup(Me.Context)

        With result
            ' Re-parses the location, so SingleInputs reflects the cells as they are now, with
            ' stored choices merged in; the ByRef argument also fills .Ranges with the selected
            ' ranges.
            .SingleInputs = Me.PrepareListOfInputs(.Ranges)
            .VariationMethod = CType(Me.PalEnumComboVariationMethod.SelectedEnum, VariationMethodEnum)

            Select Case .VariationMethod
                Case VariationMethodEnum.PercentileRange
                    .LowerPercentile = Me.PalComboLowerPercentile.Manager.ReadDoubleFromControl()
                    .UpperPercentile = Me.PalComboUpperPercentile.Manager.ReadDoubleFromControl()

                Case VariationMethodEnum.SubstituteFunction
                    .UseIndividualSubstitutionFunctions = Me.m_UseIndividualSubstitutionFunctions
                    If Me.m_UseIndividualSubstitutionFunctions Then
                        For Each input As AnalysisInput In .SingleInputs
                            ' Inputs whose individual function equals their original function,
                            ' ignoring a leading "=" and surrounding spaces, are disabled; for
                            ' example "=Normal(0,1)" against "Normal(0,1)" matches, so that input
                            ' is not varied.
                            If StringUtil.RemoveLeadingString(input.SubstitutionFunctionIndividualLocal.Trim(), "=").Trim() = StringUtil.RemoveLeadingString(input.FormulaLocal.Trim(), "=").Trim() Then
                                input.Enabled = False
                            End If
                        Next
                    Else
                        ' Only the text box value is stored in single mode; the percentile bounds
                        ' and individual functions are left at the new group's defaults for the
                        ' method not chosen.
                        .SubstitutionFunctionLocal = Me.PalTextSubstitutionFunction.Text
                    End If
            End Select
        End With
        p_Settings = result
    End Sub

    ''' <summary>
    ''' Parses every non-array cell in the location and returns one AnalysisInput per distribution
    ''' function found, in cell order and then in formula order, with stored choices merged in.
    ''' </summary>
    Private Function PrepareListOfInputs(Optional ByRef p_Ranges() As Microsoft.Office.Interop.Excel.Range = Nothing) As List(Of AnalysisInput)
        Dim result As New List(Of AnalysisInput)

        ' The ByRef ranges are always overwritten, so callers that omit the argument simply
        ' discard them.
        p_Ranges = Me.ExcelTextLocation.SelectedRanges

        ' Duplicated cells are removed so overlapping ranges do not yield the same input twice;
        ' this call passes -1 where validation passes 20.
        For Each singleRange In XLRange.RemoveDuplicatedCells(Me.Context, p_Ranges, -1, False)
            For Each cell As Microsoft.Office.Interop.Excel.Range In singleRange
                ' Array formula cells are skipped; validation reports them separately and asks the
                ' user for confirmation.
                If Not CBool(cell.HasArray) Then
                    Dim reference = 0
                    Dim formula = XLRange.GetFormulaXLocal(Me.Context, cell, False)

                    Using parsedExcelFormula = New DT.ParseExcelFormula.ParsedExcelFormula(Me.Context.NativeContext, True, formula)
                        For Each func In parsedExcelFormula.RiskDistributionFunctions
                            ' The token's start and length mark the function inside the formula
                            ' text, so functionText is just that call, not the whole formula.
                            Dim functionPosition = New TextSegment(func.Token.Position.Start, func.Token.Length)
                            Dim functionText = functionPosition.TextSubstring(formula)
                            ' Receives the 0-based reference before the increment, while the
                            ' AnalysisInput below gets the 1-based value.
                            Dim input = New Main.UnscannedModelInput(Me.Context, cell, functionPosition, functionText, reference, False)

                            ' Incremented first, so DistributionPosition starts at 1: a formula
                            ' with two distribution functions yields positions 1 and 2, and the
                            ' grid shows the second as the address followed by "(2)".
                            reference += 1

                            result.Add(
                                New AnalysisInput(Me.Context) With {
                                    .Cell = cell,
                                    .DistributionPosition = reference,
                                    .Enabled = True,
                                    .SubstitutionFunctionIndividualLocal = functionText,
                                    .ResolvedDefaultName = input.Name(True),
                                    .FormulaLocal = functionText
                                })
                        Next
                    End Using
                End If
            Next
        Next

        ' Applied last so the user's earlier choices override the parsed defaults.
        Me.UpdateInputsWithDictionary(result)

        Return result
    End Function

    Private Sub UpdateInputsWithDictionary(ByVal p_Inputs As IEnumerable(Of AnalysisInput))
        If p_Inputs IsNot Nothing Then
            For Each input As AnalysisInput In p_Inputs
                Dim key = New Tuple(Of String, Integer)(
                                    input.Cell?.Address(External:=True),
                                    input.DistributionPosition)

                Dim storedInput As AnalysisInput = Nothing

                If m_InputDetails.TryGetValue(key, storedInput) Then
                    ' Enabled is always taken from the stored entry, but the function is kept only
                    ' if the stored one is not blank, so a blank entry leaves the parsed function
                    ' in place.
                    input.Enabled = storedInput.Enabled

                    If Not String.IsNullOrWhiteSpace(storedInput.SubstitutionFunctionIndividualLocal) Then
                        input.SubstitutionFunctionIndividualLocal = storedInput.SubstitutionFunctionIndividualLocal
                    End If
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Shows the controls for the selected method and, for substitute functions, either the text
    ''' box with the wizard button or the grid with the single-function button.
    ''' </summary>
    Private Sub UpdateDialog()
        Dim method = CType(Me.PalEnumComboVariationMethod.SelectedEnum, VariationMethodEnum)

        ' Layout is suspended so the visibility and row style changes below cause one layout pass.
        Me.TLPanelVariation.SuspendLayout()

        Dim showDistributions As Boolean = False
        Dim showSubstitutionsFunctions As Boolean = False

        Select Case method
            Case VariationMethodEnum.PercentileRange
                showDistributions = True
            Case VariationMethodEnum.SubstituteFunction
                showSubstitutionsFunctions = True
        End Select

        Me.PalTLPLabelLowerPercentile.Visible = showDistributions
        Me.PalComboLowerPercentile.Visible = showDistributions
        Me.PalTLPLabelUpperPercentile.Visible = showDistributions
        Me.PalComboUpperPercentile.Visible = showDistributions

        Me.PalTLPLabelSubstitutionFunction.Visible = showSubstitutionsFunctions
        Me.PalTextSubstitutionFunction.Visible = showSubstitutionsFunctions And Not Me.m_UseIndividualSubstitutionFunctions
        Me.DXGridIndividualSubstitutionFunctions.Visible = showSubstitutionsFunctions And Me.m_UseIndividualSubstitutionFunctions
        Me.DXButtonFunctionWizard.Visible = showSubstitutionsFunctions And Not Me.m_UseIndividualSubstitutionFunctions
        Me.DXButtonSetIndividualFunctions.Visible = showSubstitutionsFunctions
        Me.DXButtonSingleFunction.Visible = showSubstitutionsFunctions And Me.m_UseIndividualSubstitutionFunctions

        If showSubstitutionsFunctions Then
            ' In grid mode the grid's row takes all remaining height; otherwise it shrinks to fit
            ' its hidden contents.
            Me.TLPanelVariation.RowStyles(Me.TLPanelVariation.GetRow(Me.DXGridIndividualSubstitutionFunctions)) =
                        If(Me.m_UseIndividualSubstitutionFunctions,
                           New RowStyle(SizeType.Percent, 100.0!),
                           New RowStyle(SizeType.AutoSize))
        End If

        Me.TLPanelVariation.ResumeLayout()

        If Me.DXGridIndividualSubstitutionFunctions.Visible AndAlso
                Me.m_GridRecords?.Count > 0 Then
            Me.AutoFitColumns()
        End If
    End Sub

    ''' <summary>
    ''' Checks run in order and stop at the first failure: location, then method-specific fields,
    ''' then yes/no confirmations for array formulas or a range without distributions.
    ''' </summary>
    Private Function ValidateDialogInteractive() As Boolean
        Dim hasArray = False
        Dim inputsFound = False

        ' Also fills hasArray and inputsFound, which are used only by the confirmations at the
        ' end.
        If Not Me.ValidateLocationFields(True, hasArray, inputsFound) Then
            Return False
        End If


        Select Case CType(Me.PalEnumComboVariationMethod.SelectedEnum, VariationMethodEnum)
            Case VariationMethodEnum.PercentileRange
                ' Each percent field validates its own text against the range it was configured
                ' with.
                If Not Me.PalComboLowerPercentile.Manager.ValidateInteractive("", Nothing, DT.CoreUI.TextManagerComparisonCriteria.None, Nothing, Nothing, False) Then
                    Return False
                End If

                If Not Me.PalComboUpperPercentile.Manager.ValidateInteractive("", Nothing, DT.CoreUI.TextManagerComparisonCriteria.None, Nothing, Nothing, False) Then
                    Return False
                End If
            Case VariationMethodEnum.SubstituteFunction
                If Me.m_UseIndividualSubstitutionFunctions Then
                    'get the correct inputs and the respective individual functions
                    Dim inputs As List(Of AnalysisInput) = Me.PrepareListOfInputs()
                    'At least two inputs must be selected in order to compute crossSite correlation:
                    If inputs.Count < 2 Then
                        Me.Context.DisplayFormError(Me,
                              Me.Localizer.Message("CannotSetIndividualFunctionsNotEnoughInputs",
                                                           Me.DXButtonSingleFunction.Text.Replace("&", "")),
                              Me.DXButtonSingleFunction, Nothing, Nothing, -1)
                        Return False
                    End If

                    'All inputs must have a substitution function
                    Dim missing = From input In inputs
                                  Group Join gridInput In Me.m_GridRecords On input?.Cell?.Address(External:=True) Equals gridInput?.Cell?.Address(External:=True) And input?.DistributionPosition Equals gridInput?.DistributionPosition
                                  Into inputsList = Group
                                  From gridInput In inputsList.DefaultIfEmpty()
                                  Select input, gridInput

                    For Each missingInput In missing
                        If missingInput.gridInput Is Nothing Then
                            Context.DisplayFormError(Me,
                                                     Me.Localizer.Message("MissingSubstitutionFunctions",
                                                                           Me.DXButtonSetIndividualFunctions.Text.Replace("&", "")),
                                                     Me.DXButtonSetIndividualFunctions, Nothing, Nothing, -1)

                            Return False
                        End If
                    Next

                    ' All inputs must contain a VALID substitution
                    For Each Input As AnalysisInput In inputs
                        'EmptyFunction
                        If String.IsNullOrWhiteSpace(Input.SubstitutionFunctionIndividualLocal) Then
                            Context.DisplayFormError(Me,
                                                     Me.Localizer.Message("EmptySubstitutionFunction"),
                                                     Me.DXButtonSetIndividualFunctions, Nothing, Nothing, -1)
                            Return False
                        End If

                        'Valid function
                        If Not Me.ValidateFormulaBasicCorrectness(Input.SubstitutionFunctionIndividualLocal) Then
                            Context.DisplayFormError(Me,
                                                     Me.Localizer.Message("InvalidSubstitutionFunction"),
                                                     Me.DXButtonSetIndividualFunctions, Nothing, Nothing, -1)
                            Return False
                        End If
                    Next
                Else
                    Dim substitutionFunction = Me.PalTextSubstitutionFunction.Text
                    If String.IsNullOrWhiteSpace(substitutionFunction) Then
                        Context.DisplayFormError(Me,
                                                  Me.Localizer.Message("EmptySubstitutionFunction"),
                                                  Me.PalTextSubstitutionFunction, Nothing, Nothing, -1)
                        Return False
                    End If

                    If Not ValidateFormulaBasicCorrectness(substitutionFunction) Then
                        Context.DisplayFormError(Me,
                                                  Me.Localizer.Message("InvalidSubstitutionFunction"),
                                                  Me.PalTextSubstitutionFunction, Nothing, Nothing, -1)
                        Return False
                    End If
                End If
        End Select

        ' An array formula in the location asks first; only when there is none is an empty range
        ' queried, so at most one question is shown.
        If hasArray Then
            If Not Me.Context.DisplayFormYesNoQuery(Me,
                                                  Me.Localizer.Message("ArrayFormulaInInputRange",
                                                                                PalTLPLabelLocation.Text.Replace("&", ""))) Then
                Return False
            End If
        ElseIf Not inputsFound AndAlso
                    Not Me.Context.DisplayFormYesNoQuery(Me,
                                                       Me.Localizer.Message("RangeWithNoDistributions",
                                                                                    PalTLPLabelLocation.Text.Replace("&", ""))) Then
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Returns False for an empty, unparsable or oversized location, showing an error only when
    ''' p_Interactive is set; the ByRef flags are reset only once those checks pass.
    ''' </summary>
    Private Function ValidateLocationFields(ByVal p_Interactive As Boolean, ByRef p_HasArray As Boolean, ByRef p_InputsFound As Boolean) As Boolean
        If String.IsNullOrEmpty(Me.ExcelTextLocation.Value) Then
            If p_Interactive Then
                Context.DisplayFormError(Me,
                                                 Me.Localizer.Message("MissingValue",
                                                                              Me.PalTLPLabelLocation.Text.Replace("&", "")),
                                                 Me.ExcelTextLocation, Nothing, Nothing, -1)
            End If
            Return False
        End If

        Dim selectedRanges = Me.ExcelTextLocation.SelectedRanges

        If selectedRanges Is Nothing OrElse selectedRanges.Length < 1 Then
            If p_Interactive Then
                Context.DisplayFormError(Me,
                                             Me.Localizer.Message("InvalidExcelRange",
                                                                          Me.PalTLPLabelLocation.Text.Replace("&", "")),
                                             Me.ExcelTextLocation, Nothing, Nothing, -1)
            End If
            Return False
        End If

        Dim tooManyCells As Boolean = False
        ' At most 20 distinct cells are accepted; tooManyCells reports when the range has more.
        selectedRanges = XLRange.RemoveDuplicatedCells(Me.Context, selectedRanges, 20, tooManyCells)

        If tooManyCells Then
            If p_Interactive Then
                Context.DisplayFormError(Me,
                                             Me.Localizer.Message("TooManyCellsInRange",
                                                                          Me.PalTLPLabelLocation.Text.Replace("&", ""),
                                                                          CStr(20)),
                                             Me.ExcelTextLocation, Nothing, Nothing, -1)
            End If
            Return False
        End If

        p_InputsFound = False
        p_HasArray = False

        For Each singleRange In selectedRanges
            For Each cell As Microsoft.Office.Interop.Excel.Range In singleRange
                ' Array cells set p_HasArray and are never parsed.
                If CBool(cell.HasArray) Then
                    p_HasArray = True
                ElseIf Not p_InputsFound Then
                    Dim formula = XLRange.GetFormulaXLocal(Me.Context, cell, False)

                    Using parsed As New DT.ParseExcelFormula.ParsedExcelFormula(Me.Context.NativeContext, True, formula)
                        If parsed.HasDistributionFunction Then
                            p_InputsFound = True
                        End If
                    End Using
                End If
            Next
        Next
        Return True
    End Function

    ''' <summary>
    ''' Builds and immediately disposes a parser; any exception, whatever its type, counts as an
    ''' invalid formula.
    ''' </summary>
    Private Function ValidateFormulaBasicCorrectness(ByVal p_Formula As String) As Boolean
        Try
            Call New DT.ParseExcelFormula.ParsedExcelFormula(Me.Context.NativeContext, True, p_Formula).Dispose()
        Catch ex As Exception
            Return False
        End Try

        Return True
    End Function

    ''' <summary>
    ''' Runs the action only when events are not suppressed and suppresses them while it runs, so
    ''' control changes inside the action do not re-enter; afterwards the flag is set to False, not
    ''' to its previous value.
    ''' </summary>
    Private Sub PerformEvent(ByVal p_Action As Action)
        If Not Me.m_PreventEvents Then
            Me.m_PreventEvents = True
            Try
                p_Action.Invoke()
            Finally
                Me.m_PreventEvents = False
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Puts the first distribution function from the location into the text box; it validates
    ''' non-interactively, so it never shows error messages.
    ''' </summary>
    Private Sub InitiallyFillInFunction()
        Dim hasArray As Boolean = False
        Dim inputsFound As Boolean = False

        If Me.ValidateLocationFields(False, hasArray, inputsFound) AndAlso inputsFound Then
            Dim inputs = Me.PrepareListOfInputs()
            If inputs IsNot Nothing AndAlso
                inputs.Count > 0 Then

                ' FormulaLocal holds just the function call, not the cell's whole formula.
                Me.PalTextSubstitutionFunction.Text = inputs(0).FormulaLocal
            End If
        End If
    End Sub

    Private Sub PalEnumComboVariationMethod_SelectedIndexChanged(sender As Object, e As EventArgs) Handles PalEnumComboVariationMethod.SelectedIndexChanged
        ' The prefill check is not guarded by m_PreventEvents; only the UpdateDialog call goes
        ' through PerformEvent.
        If Me.PalEnumComboVariationMethod.SelectedEnum = VariationMethodEnum.SubstituteFunction AndAlso
                    Not Me.m_UseIndividualSubstitutionFunctions AndAlso
                    String.IsNullOrWhiteSpace(Me.PalTextSubstitutionFunction.Text) Then

            Me.InitiallyFillInFunction()
        End If

        Me.PerformEvent(AddressOf Me.UpdateDialog)
    End Sub

    ''' <summary>
    ''' Records shown in the grid; rows map to them by list index, and the array is replaced
    ''' whenever individual functions are set.
    ''' </summary>
    Private m_GridRecords As AnalysisInput()

    Private Sub DXGridViewMain_CustomUnboundColumnData(sender As Object, e As Views.Base.CustomColumnDataEventArgs) Handles DXGridViewIndividualSubstitutionFunctions.CustomUnboundColumnData
        Dim sourceIndex = e.ListSourceRowIndex

        ' Only reads are served; edits pushed from the grid are ignored, and indexes outside the
        ' array leave the cell empty.
        If sourceIndex >= 0 AndAlso sourceIndex < m_GridRecords.Count AndAlso
                    e.IsGetData Then

            Select Case e.Column.FieldName
                Case COLUMN_LOCATION
                    Dim address = XLRange.ToDialogDisplayString(Me.m_GridRecords(sourceIndex).Cell)
                    ' Position 1 is shown as the bare address, so only the second and later
                    ' functions in one cell get a suffix.
                    If Me.m_GridRecords(sourceIndex)?.DistributionPosition > 1 Then
                        address = address & " (" & Me.m_GridRecords(sourceIndex)?.DistributionPosition & ")"
                    End If

                    e.Value = address
                Case COLUMN_SUBSTITUTIONFUNCTION
                    e.Value = Me.m_GridRecords(sourceIndex).SubstitutionFunctionIndividualLocal
                Case Else
                    Return
            End Select
        End If
    End Sub

    Private Sub DXButtonFunctionWizard_Click(sender As Object, e As EventArgs) Handles DXButtonFunctionWizard.Click
        Dim hasArray = False
        Dim inputsFound As Boolean = False

        If Not Me.ValidateLocationFields(True, hasArray, inputsFound) Then
            Return
        End If

        ' With no distribution in the location the button does nothing and shows no message.
        If inputsFound Then
            Dim inputs() As AnalysisInput = Me.PrepareListOfInputs().ToArray()

            Dim distributionRange = inputs(0).Cell
            Dim formulaXLUS = Me.PalTextSubstitutionFunction.Text
            ' Falls back to the first input's original function when the current text does not
            ' parse.
            If Not ValidateFormulaBasicCorrectness(formulaXLUS) Then
                formulaXLUS = inputs(0).FormulaLocal
            End If

            ' The wizard receives the formula with a leading "=", so "Normal(0,1)" is passed as
            ' "=Normal(0,1)".
            If Not formulaXLUS.Trim().StartsWith("=") Then
                formulaXLUS = "=" & formulaXLUS
            End If

            ' The callback strips the leading "=" again, so the text box keeps the form without
            ' it.
            Dim setFunction = Sub(p_NewFunction As String)
                                  Me.PalTextSubstitutionFunction.Text = StringUtil.RemoveLeadingString(p_NewFunction, "=")
                              End Sub

            RaiseEvent ShowFunctionWizard(distributionRange, formulaXLUS, setFunction)
        End If
    End Sub

    Private Sub DXButtonSetIndividualFunctions_Click(sender As Object, e As EventArgs) Handles DXButtonSetIndividualFunctions.Click
        Dim hasArray = False
        Dim inputsFound = False

        If Me.ValidateLocationFields(True, hasArray, inputsFound) Then
            If inputsFound Then
                Dim inputs() As AnalysisInput = Me.PrepareListOfInputs().ToArray()

                ' A single input cannot use the grid mode; the same rule is checked again on OK.
                If inputs.Count < 2 Then
                    Context.DisplayFormError(Me,
                                             Me.Localizer.Message("NeedTwoDistributionsForIndividualFunctions"),
                                             Me.ExcelTextLocation, Nothing, Nothing, -1)
                    Return
                End If

                ' The same array is read back after the handlers return, so its contents at that
                ' point go into the dictionary and the grid.
                RaiseEvent EditSubstitutionFunctions(inputs)

                If inputs IsNot Nothing Then
                    Me.StoreInputsInDictionary(inputs)

                    Me.m_GridRecords = inputs

                    DirectCast(Me.DXGridIndividualSubstitutionFunctions.DataSource, DevExpress.Data.UnboundSource).SetRowCount(Me.m_GridRecords.Count)
                    Me.DXGridIndividualSubstitutionFunctions.RefreshDataSource()
                    Me.m_UseIndividualSubstitutionFunctions = True
                End If
            End If
        End If
        ' Runs even when validation failed, so the layout always matches the current mode.
        Me.PerformEvent(AddressOf Me.UpdateDialog)
    End Sub

    Private Sub DXButtonSingleFunction_Click(sender As Object, e As EventArgs) Handles DXButtonSingleFunction.Click
        ' Only the mode changes; the grid records and stored choices are kept, so switching back
        ' restores them.
        Me.m_UseIndividualSubstitutionFunctions = False

        If String.IsNullOrWhiteSpace(Me.PalTextSubstitutionFunction.Text) Then
            Me.InitiallyFillInFunction()
        End If
        Me.PerformEvent(AddressOf Me.UpdateDialog)
    End Sub

    Protected Overrides Sub OnHelpClick(sender As Object, e As EventArgs)
        Me.Context.DisplayHelp(Main.HelpContext.StressBuilder_CreateVariation)
    End Sub

    Protected Overrides Sub OnOKClick(sender As Object, e As EventArgs)
        ' The base handler runs first; DialogResult is then set to OK only when every check and
        ' confirmation passes.
        MyBase.OnOKClick(sender, e)

        If Me.ValidateDialogInteractive() Then
            Me.DialogResult = DialogResult.OK
        End If
    End Sub

    Private Event DisplayExcelRangeSelector As MainUI.IStressInputDialog.DisplayExcelRangeSelectorEventHandler Implements MainUI.IStressInputDialog.DisplayExcelRangeSelector
    ''' <summary>
    ''' Raised with the parsed input array when individual functions are to be edited.
    ''' </summary>
    Private Event EditSubstitutionFunctions As MainUI.IStressInputDialog.EditSubstitutionFunctionsEventHandler Implements MainUI.IStressInputDialog.EditSubstitutionFunctions
    ''' <summary>
    ''' Raised with the first input's cell, the "="-prefixed formula and a callback that writes the
    ''' chosen function back to the text box.
    ''' </summary>
    Private Event ShowFunctionWizard As MainUI.IStressInputDialog.ShowFunctionWizardEventHandler Implements MainUI.IStressInputDialog.ShowFunctionWizard
End Class
