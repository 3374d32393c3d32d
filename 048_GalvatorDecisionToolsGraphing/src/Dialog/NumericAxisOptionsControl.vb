' Edits the options of one numeric axis on a tab of the graph options dialog. The constructor
' stores the axis, decides whether scale-factor controls apply, and localizes captions.
' PutValuesIntoControl then loads the axis settings into the controls. While any of this runs,
' PreventRecursion is set so that the event handlers do nothing. Afterwards, check-box changes run
' ConfigureControl, which enables or disables dependent controls and passes the log-scale state to
' the dialog. DoControlValidation checks the entries, and a scale-factor edit rescales the minimum
' and maximum text relative to m_LastValidScalingValue.
Imports Galvator.DecisionTools.Graphing.GraphResourceManagers

Namespace Dialog
    Friend NotInheritable Class NumericAxisOptionsControl
        Inherits OptionsControl

        ''' <summary>
        ''' Only builds the components: m_Axis stays Nothing and no captions are localized, although
        ''' most members here read m_Axis.
        ''' </summary>
        Public Sub New()
            Call InitializeComponent()
        End Sub

        ''' <summary>
        ''' The axis supplies both the graph passed to the base class and every value this tab shows
        ''' or validates.
        ''' </summary>
        Public Sub New(ByVal p_Axis As NumericAxis)
            MyBase.New(p_Axis.Graph)
            m_Axis = p_Axis
            ' Scale factors apply only to axes without date scaling; this flag gates every
            ' scale-factor control below.
            m_HasScaleFactor = Not m_Axis.DateScalingUsed
            ' Set before InitializeComponent so that change events raised while the designer sets
            ' up controls exit early in the handlers.
            Me.PreventRecursion = True
            InitializeComponent()
            Call LocalizeControl()
            Me.PreventRecursion = False
        End Sub

        Private m_Axis As NumericAxis
        ''' <summary>
        ''' Exponent of the scale factor that the minimum and maximum text currently reflects.
        ''' PutValuesIntoControl sets it from the axis, and each accepted scale-factor edit updates
        ''' it.
        ''' </summary>
        Private m_LastValidScalingValue As Integer
        ''' <summary>
        ''' Fixed at construction; true only when the axis does not use date scaling.
        ''' </summary>
        Private m_HasScaleFactor As Boolean

        ''' <summary>
        ''' Localize the text for the form, based on the current UI culture
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub LocalizeControl()
            ' Each caption is looked up from the control's own name, so renaming a control changes
            ' its resource key.
            AssignControlText(LabelDisplay)
            AssignControlText(CheckBoxDisplayAxis)
            AssignControlText(CheckBoxDisplayScaleFactor)
            AssignControlText(CheckBoxDisplayTitle)
            AssignControlText(CheckBoxDisplayGridLines)
            AssignControlText(CheckBoxDisplayTickLabels)
            AssignControlText(LabelScaling)
            AssignControlText(CheckBoxAutomaticScaling)
            AssignControlText(CheckBoxLogScale)
            AssignControlText(LabelMinimum)
            AssignControlText(LabelMaximum)
            AssignControlText(LabelNumTicks)
            AssignControlText(LabelScaleFactor)
            AssignControlText(LabelFormatting)
            AssignControlText(CheckBoxAutomaticFormatting)
            AssignControlText(LabelAxisColor)
            AssignControlText(LabelTickLabelFont)
            AssignControlText(LabelTitleFont)
            AssignControlText(LabelScaleFactorFont)
            AssignControlText(LabelTickLabelOrientation)

            ' Item order matters: index 0 must be horizontal and index 1 vertical, because
            ' ComboTickLabelOrientation_IsHorizontal maps by index.
            With ComboTickLabelOrientation.Items
                .Clear()
                .Add(Me.Graph.GetString("OptionsDialog_GenericAxisTab_ComboList_ComboTickLabelOrientation_Horizontal"))
                .Add(Me.Graph.GetString("OptionsDialog_GenericAxisTab_ComboList_ComboTickLabelOrientation_Vertical"))
            End With

        End Sub
        Private Sub AssignControlText(ByVal p_Control As Control)
            ' For example, LabelMinimum reads the string
            ' "OptionsDialog_GenericAxisTab_ControlCaption_LabelMinimum".
            p_Control.Text = Me.Graph.GetString("OptionsDialog_GenericAxisTab_ControlCaption_" & p_Control.Name)
        End Sub


        ''' <summary>
        ''' Keeps the displayed minimum and maximum consistent with the chosen scale factor by
        ''' multiplying them by a power of ten.
        ''' </summary>
        Private Sub ComboBoxScaleFactor_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ComboBoxScaleFactor.TextChanged
            If Me.PreventRecursion Then Exit Sub

            Dim selectedScaleFactor As ScaleFactor
            ' Unparseable text leaves m_LastValidScalingValue unchanged, so the next valid entry
            ' rescales from the last good factor.
            If Not GetScalingInfo(ComboBoxScaleFactor, selectedScaleFactor) Then
                Exit Sub
            End If
            Dim numericScaleFactor As Integer = GraphAxis.ScaleFactorNumericValueFromEnum(selectedScaleFactor)
            ' Without this check, retyping text that maps to the same exponent would rescale the
            ' values again.
            If m_LastValidScalingValue = numericScaleFactor Then
                Exit Sub
            End If

            ' Now update the min/max properties
            Dim valueMin As Double, valueMax As Double
            Dim isPercentMin As Boolean, isPercentMax As Boolean
            Dim valueText As String

            ' A trailing percent sign is removed before parsing and put back on the rescaled
            ' value.
            valueText = Trim(TextBoxMinimum.Text)
            If valueText.EndsWith("%") Then
                isPercentMin = True
                valueText = valueText.Remove(Len(valueText) - 1, 1)
            End If
            ' Non-numeric text becomes NaN, and the box is then left as typed.
            If IsNumeric(valueText) Then
                valueMin = CDbl(valueText)
            Else
                valueMin = Double.NaN
            End If

            valueText = Trim(TextBoxMaximum.Text)
            If valueText.EndsWith("%") Then
                isPercentMax = True
                valueText = valueText.Remove(Len(valueText) - 1, 1)
            End If
            If IsNumeric(valueText) Then
                valueMax = CDbl(valueText)
            Else
                valueMax = Double.NaN
            End If
            ' Change them
            If Not Double.IsNaN(valueMin) Then
                ' Worked example: going from exponent 0 to 3 turns 5000 into 5000 * 10^(0-3) = 5.
                valueMin = valueMin * Math.Pow(10, m_LastValidScalingValue - numericScaleFactor)
                TextBoxMinimum.Text = valueMin & CStr(IIf(isPercentMin, "%", ""))
            End If
            If Not Double.IsNaN(valueMax) Then
                valueMax = valueMax * Math.Pow(10, m_LastValidScalingValue - numericScaleFactor)
                TextBoxMaximum.Text = valueMax & CStr(IIf(isPercentMax, "%", ""))
            End If

            ' Recorded only after both boxes have been rewritten, so it becomes the baseline for
            ' the next change.
            m_LastValidScalingValue = numericScaleFactor
        End Sub

        ''' <summary>
        ''' Fills every control from m_Axis. PreventRecursion suppresses TextChanged rescaling and
        ''' ConfigureControl calls during the load.
        ''' </summary>
        Friend Overrides Sub PutValuesIntoControl()
            Me.PreventRecursion = True

            CheckBoxDisplayAxis.Checked = m_Axis.IsOn(True)
            CheckBoxDisplayGridLines.Checked = m_Axis.DisplayGridLines
            Me.AutoComboTitle.SetState(Me.Graph, m_Axis.TitleTextIsAutomatic, m_Axis.TitleText)
            ' The title check box follows whether the title combo ends up with any text.
            CheckBoxDisplayTitle.Checked = Me.AutoComboTitle.Text <> ""
            CheckBoxDisplayTickLabels.Checked = m_Axis.DisplayTickLabels
            If m_HasScaleFactor Then CheckBoxDisplayScaleFactor.Checked = m_Axis.DisplayScaleFactor
            CheckBoxAutomaticScaling.Checked = m_Axis.ScalingIsAutomatic
            CheckBoxLogScale.Checked = m_Axis.LogScale
            ' When manual scaling is not allowed, the minimum, maximum, tick and scale-factor
            ' controls keep whatever they held before.
            If m_Axis.ManualScalingAllowed Then
                TextBoxMinimum.Text = m_Axis.FormatValue(m_Axis.Minimum, AxisValueFormat.TickLabel, True)
                TextBoxMaximum.Text = m_Axis.FormatValue(m_Axis.Maximum, AxisValueFormat.TickLabel, True)
                AutoComboNumTicks.SetState(Me.Graph, m_Axis.NumTicksIsAutomatic, CStr(m_Axis.NumTicks))
                ' Items and text are cleared before refilling so that entries from an earlier load
                ' do not pile up.
                ComboBoxScaleFactor.Items.Clear()
                ComboBoxScaleFactor.Text = ""
                If m_HasScaleFactor Then
                    ' With named factors allowed, every ScaleFactor value is listed; otherwise
                    ' only None is offered.
                    If m_Axis.NamedScaleFactorsAllowed() Then
                        For Each tscaleFactor As ScaleFactor In [Enum].GetValues(GetType(ScaleFactor))
                            ComboBoxScaleFactor.Items.Add(GraphAxis.ScaleFactorEnumToText(Me.Graph, tscaleFactor))
                        Next
                    Else
                        ComboBoxScaleFactor.Items.Add(GraphAxis.ScaleFactorEnumToText(Me.Graph, ScaleFactor.None))
                    End If
                    ' A numeric, non-None factor is shown with ScaleFactor.ToString instead of the
                    ' localized name text.
                    If m_Axis.ScaleFactorIsNumeric AndAlso m_Axis.ScaleFactor <> ScaleFactor.None Then
                        ComboBoxScaleFactor.Text = m_Axis.ScaleFactor.ToString
                    Else
                        ComboBoxScaleFactor.Text = GraphAxis.ScaleFactorEnumToText(Me.Graph, m_Axis.ScaleFactor)
                    End If
                    ' Sets the baseline so that the user's first scale-factor edit rescales
                    ' relative to the axis's current factor.
                    m_LastValidScalingValue = GraphAxis.ScaleFactorNumericValueFromEnum(m_Axis.ScaleFactor)
                End If
            End If
            CheckBoxAutomaticFormatting.Checked = m_Axis.FormattingIsAutomatic
            ColorComboAxisColor.SelectedColor = m_Axis.Color
            FontSelectorTickLabel.SelectedFont = m_Axis.TickLabelFont
            FontSelectorTitle.SelectedFont = m_Axis.TitleFont
            If m_HasScaleFactor Then FontSelectorScaleFactor.SelectedFont = m_Axis.ScaleFactorFont
            Me.ComboTickLabelOrientation_IsHorizontal = m_Axis.ForceHorizontalTickLabels
            Me.PreventRecursion = False
        End Sub

        ''' <summary>
        ''' Shared handler for the check boxes whose state changes which other controls are enabled.
        ''' </summary>
        Private Sub StateChangeEvent(ByVal sender As Object, ByVal e As EventArgs) Handles _
            CheckBoxDisplayAxis.CheckedChanged, CheckBoxAutomaticScaling.CheckedChanged, _
            CheckBoxAutomaticFormatting.CheckedChanged, CheckBoxLogScale.CheckedChanged, _
            CheckBoxDisplayTitle.CheckedChanged
            If Me.PreventRecursion Then Exit Sub
            Me.ConfigureControl()
        End Sub

        ''' <summary>
        ''' axisIsOn is reused for three conditions in turn: axis displayed, manual scaling, and
        ''' formatting editable.
        ''' </summary>
        Public Overrides Sub ConfigureControl()
            Dim axisIsOn As Boolean

            axisIsOn = CheckBoxDisplayAxis.Checked
            CheckBoxDisplayTitle.Enabled = axisIsOn
            AutoComboTitle.Enabled = axisIsOn And CheckBoxDisplayTitle.Checked
            CheckBoxDisplayTickLabels.Enabled = axisIsOn
            CheckBoxDisplayScaleFactor.Enabled = axisIsOn And m_HasScaleFactor
            CheckBoxAutomaticScaling.Enabled = m_Axis.ManualScalingAllowed
            CheckBoxLogScale.Enabled = m_Axis.LogScalingAllowed

            ' From here the variable means manual scaling, i.e. automatic scaling is unchecked.
            axisIsOn = Not CheckBoxAutomaticScaling.Checked
            LabelMinimum.Enabled = axisIsOn
            TextBoxMinimum.Enabled = axisIsOn
            LabelMaximum.Enabled = axisIsOn
            TextBoxMaximum.Enabled = axisIsOn
            LabelNumTicks.Enabled = axisIsOn
            ' A log scale also disables the tick count.
            AutoComboNumTicks.Enabled = axisIsOn And Not CheckBoxLogScale.Checked
            LabelScaleFactor.Enabled = axisIsOn
            ComboBoxScaleFactor.Enabled = axisIsOn And m_HasScaleFactor

            ' Turning on log scale forces the tick count back to automatic with empty text.
            If CheckBoxLogScale.Checked Then
                AutoComboNumTicks.SetState(Me.Graph, True, "")
            End If

            axisIsOn = CheckBoxDisplayAxis.Checked
            LabelFormatting.Enabled = axisIsOn
            CheckBoxAutomaticFormatting.Enabled = axisIsOn
            ' Color and font controls need the axis displayed and automatic formatting unchecked.
            axisIsOn = axisIsOn And Not CheckBoxAutomaticFormatting.Checked
            LabelAxisColor.Enabled = axisIsOn
            ColorComboAxisColor.Enabled = axisIsOn
            LabelTickLabelFont.Enabled = axisIsOn
            FontSelectorTickLabel.Enabled = axisIsOn
            LabelTitleFont.Enabled = axisIsOn
            FontSelectorTitle.Enabled = axisIsOn
            LabelScaleFactorFont.Enabled = axisIsOn And m_HasScaleFactor
            FontSelectorScaleFactor.Enabled = axisIsOn And m_HasScaleFactor

            ' Tick-label orientation is offered only for the X axis.
            LabelTickLabelOrientation.Visible = (m_Axis.AxisPosition = AxisPosition.XAxis)
            ComboTickLabelOrientation.Visible = (m_Axis.AxisPosition = AxisPosition.XAxis)

            ' Passes the log-scale choice to the dialog for the matching axis; any other position
            ' passes nothing.
            Select Case m_Axis.AxisPosition
                Case AxisPosition.XAxis
                    Me.Dialog.XAxisLogScale = CheckBoxLogScale.Checked
                Case AxisPosition.YAxis
                    Me.Dialog.YAxisLogScale = CheckBoxLogScale.Checked
            End Select
        End Sub

        ''' <summary>
        ''' Clicking a disabled value control unchecks the matching automatic box. That raises
        ''' StateChangeEvent, and ConfigureControl then enables the clicked group.
        ''' </summary>
        Friend Overrides Sub DisabledControlClicked(ByVal p_Control As Control)
            If p_Control Is TextBoxMinimum Or p_Control Is TextBoxMaximum Or _
            p_Control Is AutoComboNumTicks Or p_Control Is ComboBoxScaleFactor Then
                If CheckBoxAutomaticScaling.Enabled Then CheckBoxAutomaticScaling.Checked = False
            ElseIf p_Control Is ColorComboAxisColor Or p_Control Is FontSelectorTickLabel Or _
            p_Control Is FontSelectorTitle Or p_Control Is FontSelectorScaleFactor Then
                If CheckBoxAutomaticFormatting.Enabled Then CheckBoxAutomaticFormatting.Checked = False
            End If
        End Sub

        ''' <summary>
        ''' Returns False on the first failed check. errControl is set before each check so the
        ''' caller knows which control the error message belongs to.
        ''' </summary>
        Protected Overrides Function DoControlValidation(ByRef errControl As Control, ByRef errMsg As String) As Boolean
            Dim sValue As String
            Dim errorMin As Double, errorMax As Double
            Dim selectedScaleFactor As ScaleFactor, autoMode As Boolean

            sValue = "" : errControl = AutoComboTitle
            ' A title is required only when the title check box is checked and the combo is
            ' enabled.
            If Trim(AutoComboTitle.Text) = "" And CheckBoxDisplayTitle.Checked And AutoComboTitle.Enabled Then
                errMsg = Me.Graph.GetString("OptionsDialog_AxisTitleMissingError") : Return False

            End If

            ' The scaling entries are checked only when automatic scaling is off.
            If Not CheckBoxAutomaticScaling.Checked Then
                If m_Axis.DateScalingUsed Then

                    errControl = TextBoxMinimum
                    If Not Validation.ValidateDate(Me.Graph, TextBoxMinimum.Text, errMsg) Then Return False
                    errControl = TextBoxMaximum
                    If Not Validation.ValidateDate(Me.Graph, TextBoxMaximum.Text, errMsg) Then Return False
                    ' Both dates must already be valid; the minimum must come strictly before the
                    ' maximum.
                    If DateSuppoort.DateStringToDouble(TextBoxMinimum.Text) >= DateSuppoort.DateStringToDouble(TextBoxMaximum.Text) Then
                        errMsg = Me.Graph.GetString("OptionsDialog_InvalidAxisMinMaxRangeError") : Return False
                    End If
                Else
                    errControl = TextBoxMinimum
                    If Not Validation.ValidateValue(Me.Graph, TextBoxMinimum.Text, False, True, errMsg) Then Return False
                    errorMin = StringUtilities.ParseDouble(TextBoxMinimum.Text, True)
                    ' A log scale needs a minimum above zero; 0 is rejected.
                    If CheckBoxLogScale.Checked And errorMin <= 0 Then
                        errMsg = Me.Graph.GetString("ValidationMessage_InvalidValue")
                        Return False
                    End If

                    errControl = TextBoxMaximum
                    If Not Validation.ValidateValue(Me.Graph, TextBoxMaximum.Text, False, True, errMsg) Then Return False
                    errorMax = StringUtilities.ParseDouble(TextBoxMaximum.Text, True)
                    If CheckBoxLogScale.Checked And errorMax <= 0 Then
                        errMsg = Me.Graph.GetString("ValidationMessage_InvalidValue")
                        Return False
                    End If
                    ' Equal minimum and maximum are rejected as well as a reversed range.
                    If errorMin >= errorMax Then
                        errMsg = Me.Graph.GetString("OptionsDialog_InvalidAxisMinMaxRangeError") : Return False
                    End If
                End If

                ' The tick count is checked only when it is not automatic and log scale is off,
                ' with 2 and 21 passed as the limits.
                If Not CheckBoxLogScale.Checked Then
                    errControl = AutoComboNumTicks
                    AutoComboNumTicks.GetState(autoMode, sValue)
                    If Not autoMode Then
                        If Not Validation.ValidateValue(Me.Graph, sValue, True, 2, 21, False, errMsg) Then Return False
                    End If
                End If

                If m_HasScaleFactor Then
                    errControl = ComboBoxScaleFactor

                    ' Uses the same parsing as the TextChanged rescaling, so text accepted there
                    ' is accepted here.
                    If Not GetScalingInfo(ComboBoxScaleFactor, selectedScaleFactor) Then
                        errMsg = Me.Graph.GetString("OptionsDialog_InvalidScaleFactorError") : Return False
                    End If
                End If
            End If
            Return True
        End Function

        ''' <summary>
        ''' Brings this tab to the front when the requested context object is this tab's axis.
        ''' </summary>
        Public Overrides Function ActivateContext(ByVal contextObject As Object) As Boolean
            If contextObject Is m_Axis Then
                Me.Dialog.TabControlMain.SelectedTab = Me.TabPage
                Return True
            End If
            Return False
        End Function

        Public Overrides ReadOnly Property HelpContextString() As String
            Get
                ' Any position other than the X axis gets the Y-axis help key.
                If m_Axis.AxisPosition = AxisPosition.XAxis Then
                    Return "X-Axis"
                Else
                    Return "Y-Axis"
                End If
            End Get
        End Property

        ''' <summary>
        ''' Parses the combo text into a ScaleFactor and returns False when the text cannot be used.
        ''' The output parameter is meaningful only on True.
        ''' </summary>
        Private Function GetScalingInfo(ByVal cb As ComboBox, ByRef scaleFactorValue As ScaleFactor) As Boolean
            Dim sScaleFac As String, scaleFacValue As Double
            sScaleFac = cb.Text

            ' Without scale factors the text is ignored and None is returned as valid.
            If Not Me.m_HasScaleFactor Then
                scaleFactorValue = ScaleFactor.None
            ElseIf IsNumeric(sScaleFac) Then
                scaleFacValue = CDbl(sScaleFac)
                ' Only whole numbers pass: "2.5" fails, while "3" becomes 3.
                If scaleFacValue <> Math.Floor(scaleFacValue) Then Return False
                ' The number must lie between -100 and 100 inclusive; 101 fails.
                If scaleFacValue < -100 Or scaleFacValue > 100 Then Return False
                ' The whole number is stored directly as the enum value, so it need not match a
                ' named member.
                scaleFactorValue = CShort(CInt(scaleFacValue))
            Else
                Try
                    scaleFactorValue = GraphAxis.ScaleFactorTextToEnum(Me.Graph, sScaleFac)
                    ' A named factor other than None is rejected when the axis does not allow
                    ' named factors.
                    If Not m_Axis.NamedScaleFactorsAllowed And scaleFactorValue <> ScaleFactor.None Then Return False
                Catch e As ArgumentException ' ignore exception; only throws if non-specified item
                    ' An ArgumentException means the text matched no known factor name.
                    Return False
                End Try
            End If
            Return True
        End Function

#Region " ** Helper functions to make code easier to read"
        ' designed to get rid of endless compares to "Enum" and cast "Enums" to other values
        Private Property ComboTickLabelOrientation_IsHorizontal() As Boolean
            Get
                ' Any index other than 0, including -1 for no selection, reads as not horizontal.
                Return ComboTickLabelOrientation.SelectedIndex = 0
            End Get
            Set(ByVal Value As Boolean)
                If Value Then
                    ComboTickLabelOrientation.SelectedIndex = 0
                Else
                    ComboTickLabelOrientation.SelectedIndex = 1
                End If
            End Set
        End Property
#End Region

    End Class
End Namespace
