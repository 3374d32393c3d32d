' Provides the options-dialog page for a NumericAxis. PutValuesIntoControl copies the axis state
' into the check boxes, text fields and combos. ConfigureControl then enables or disables the
' dependent controls from the current check states. DoControlValidation checks the entries, and
' GetValuesFromControl writes them back to the axis. The PreventRecursion flag stays set while the
' code fills controls itself, so the change handlers do not react to those updates.
' m_LastValidScalingValue records which scale factor the minimum and maximum text currently
' reflects, so a change in the scale-factor combo can rescale those numbers.
Imports Galvator.DT.Core
Imports Galvator.DT.CoreUI

Namespace Dialog
    Friend NotInheritable Class NumericAxisOptionsControl
        Inherits OptionsControl

        ''' <summary>
        ''' The axis being edited; PutValuesIntoControl reads it and GetValuesFromControl writes to
        ''' it.
        ''' </summary>
        Private m_Axis As NumericAxis
        ''' <summary>
        ''' Numeric value of the scale factor that the minimum and maximum text boxes are currently
        ''' expressed in. It is set when values are loaded and after each rescale, and it is the
        ''' base that the next rescale subtracts from.
        ''' </summary>
        Private m_LastValidScalingValue As Integer
        ''' <summary>
        ''' Fixed at construction: date-scaled axes have no scale factor, so every scale-factor
        ''' control and font is skipped or disabled when this is False.
        ''' </summary>
        Private m_HasScaleFactor As Boolean

        ''' <summary>
        ''' Designer constructor: it assigns no axis and configures none of the text managers.
        ''' </summary>
        Sub New()

            ' This call is required by the Windows Form Designer.
            InitializeComponent()

            ' Add any initialization after the InitializeComponent() call.

        End Sub

        Public Sub New(ByVal p_Axis As NumericAxis)
            MyBase.New(p_Axis.Graph)
            Me.m_Axis = p_Axis
            m_HasScaleFactor = Not m_Axis.DateScalingUsed

            ' Held True through designer setup and field configuration so change events raised
            ' meanwhile do not run ConfigureControl or the rescale handler.
            PreventRecursion = True
            InitializeComponent()
            ' Must follow InitializeComponent because it sets text on the designer's controls, and
            ' must precede the Configure calls below because they use the localized label text as
            ' field names.
            LocalizeControl()

            AutoComboTitle.Manager.ConfigureTextField(
                Graph.WinFormsProductContext,
                CheckBoxDisplayTitle.Text,
                False)

            ' The tick count is limited to the integer range NumericAxis declares.
            AutoComboNumTicks.Manager.ConfigureIntegerField(
                Graph.WinFormsProductContext,
                LabelNumTicks.Text,
                NumericAxis.MIN_NUM_TICKS,
                NumericAxis.MAX_NUM_TICKS)

            ' Date-scaled axes get date fields; all other axes get unbounded double fields, whose
            ' lower bound ConfigureControl later narrows to 0 for log scale.
            If m_Axis.DateScalingUsed Then
                TextBoxMinimum.Manager.ConfigureDateField(
                    Graph.WinFormsProductContext,
                    LabelMinimum.Text,
                    Nothing,
                    False,
                    Nothing,
                    False,
                    Nothing,
                    Nothing)
                TextBoxMaximum.Manager.ConfigureDateField(
                    Graph.WinFormsProductContext,
                    LabelMaximum.Text,
                    Nothing,
                    False,
                    Nothing,
                    False,
                    Nothing,
                    Nothing)
            Else
                ' Percent entry is accepted and assumed only when the axis formats its numbers as
                ' percentages; otherwise a percent sign is refused.
                Dim percentConfiguration As TextManagerPercentSupport
                If m_Axis.NumberFormatCategory = NumberFormatCategory.Percentage Then
                    percentConfiguration = TextManagerPercentSupport.AllowPercentDefaultPercent
                Else
                    percentConfiguration = TextManagerPercentSupport.DisallowPercent
                End If
                TextBoxMinimum.Manager.ConfigureDoubleField(
                    Graph.WinFormsProductContext,
                    LabelMinimum.Text,
                    percentConfiguration,
                    Double.NegativeInfinity,
                    Double.PositiveInfinity,
                    True,
                    True,
                    Double.NaN,
                    Double.NaN)
                TextBoxMaximum.Manager.ConfigureDoubleField(
                    Graph.WinFormsProductContext,
                    LabelMaximum.Text,
                    percentConfiguration,
                    Double.NegativeInfinity,
                    Double.PositiveInfinity,
                    True,
                    True,
                    Double.NaN,
                    Double.NaN)
            End If
            PreventRecursion = False

        End Sub

        ''' <summary>
        ''' Gives each control its caption from a resource key derived from the control's name, then
        ''' sets the header-button captions and the orientation list.
        ''' </summary>
        Private Sub LocalizeControl()

            AssignControlText(PalGroupDisplay)
            AssignControlText(CheckBoxDisplayAxis)
            AssignControlText(CheckBoxDisplayScaleFactor)
            AssignControlText(CheckBoxDisplayTitle)
            AssignControlText(CheckBoxDisplayGridLines)
            AssignControlText(CheckBoxDisplayTickLabels)
            AssignControlText(PalGroupScaling)
            AssignControlText(LabelMinimum)
            AssignControlText(LabelMaximum)
            AssignControlText(LabelNumTicks)
            AssignControlText(LabelScaleFactor)
            AssignControlText(PalGroupFormatting)
            AssignControlText(LabelAxisColor)
            AssignControlText(LabelTickLabelFont)
            AssignControlText(LabelTitleFont)
            AssignControlText(LabelScaleFactorFont)
            AssignControlText(LabelTickLabelOrientation)

            ' In the scaling group, header button 0 is log scale and button 2 is automatic
            ' scaling; in the formatting group, button 0 is automatic formatting. The rest of the
            ' class uses these same indexes.
            PalGroupScaling.CustomHeaderButtons.Item(0).Properties.Caption = Graph.GetString("OptionsDialog_GenericAxisTab_ControlCaption_CheckBoxLogScale")
            PalGroupScaling.CustomHeaderButtons.Item(2).Properties.Caption = Graph.AppContext.CommonString(CommonString.ControlCaption_CheckBoxAutomatic, Nothing, Nothing, Nothing)
            PalGroupFormatting.CustomHeaderButtons.Item(0).Properties.Caption = Graph.AppContext.CommonString(CommonString.ControlCaption_CheckBoxAutomatic, Nothing, Nothing, Nothing)

            Dim comboList As DevExpress.XtraEditors.Controls.ComboBoxItemCollection

            ' Horizontal is added first and vertical second, which matches the index 0/1 mapping
            ' in ComboTickLabelOrientation_IsHorizontal.
            comboList = ComboTickLabelOrientation.Properties.Items
            comboList.Clear()
            comboList.Add(Graph.GetString("OptionsDialog_GenericAxisTab_ComboList_ComboTickLabelOrientation_Horizontal"))
            comboList.Add(Graph.GetString("OptionsDialog_GenericAxisTab_ComboList_ComboTickLabelOrientation_Vertical"))

        End Sub

        ''' <summary>
        ''' Resource key example: PalGroupScaling becomes
        ''' "OptionsDialog_GenericAxisTab_ControlCaption_LabelScaling", while LabelMinimum keeps its
        ''' own name in the key.
        ''' </summary>
        Private Sub AssignControlText(ByVal p_Control As Control)
            p_Control.Text = Graph.GetString("OptionsDialog_GenericAxisTab_ControlCaption_" & p_Control.Name.Replace("PalGroup", "Label"))
        End Sub

        ''' <summary>
        ''' Keeps the typed minimum and maximum denoting the same axis values when the scale factor
        ''' changes. The text is multiplied by 10^(old - new), so going from 0 to 3 turns "2500"
        ''' into "2.5".
        ''' </summary>
        Private Sub ComboBoxScaleFactor_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ComboBoxScaleFactor.TextChanged
            If Not PreventRecursion Then

                Dim newScaleFactor As ScaleFactor
                ' Text that does not parse, such as a half-typed entry, changes nothing and leaves
                ' m_LastValidScalingValue as it was, so the next valid entry rescales from the
                ' last valid factor.
                If Not GetScalingInfo(ComboBoxScaleFactor.Text, newScaleFactor) Then Exit Sub


                Dim newScaleFactorNum As Integer
                newScaleFactorNum = GraphAxis.ScaleFactorNumericValueFromEnum(newScaleFactor)
                ' A different text that maps to the same numeric value must not rescale again.
                If m_LastValidScalingValue = newScaleFactorNum Then Return

                Dim savedMinText As String
                Dim savedMaxText As String
                Dim newMin, newMax As Double
                Dim isPercent, isPercentMax As Boolean

                ' A trailing percent sign is removed before the numeric test and added back
                ' afterwards. Non-numeric text becomes NaN and is left untouched below.
                savedMinText = Trim(TextBoxMinimum.Text)
                If savedMinText.EndsWith("%") Then
                    isPercent = True
                    savedMinText = savedMinText.Remove(Len(savedMinText) - 1, 1)
                End If
                If IsNumeric(savedMinText) Then
                    newMin = CDbl(savedMinText)
                Else
                    newMin = Double.NaN
                End If

                savedMaxText = Trim(TextBoxMaximum.Text)
                If savedMaxText.EndsWith("%") Then
                    isPercentMax = True
                    savedMaxText = savedMaxText.Remove(Len(savedMaxText) - 1, 1)
                End If
                If IsNumeric(savedMaxText) Then
                    newMax = CDbl(savedMaxText)
                Else
                    newMax = Double.NaN
                End If

                If Not Double.IsNaN(newMin) Then
                    ' For example, a last value of 3 and a new value of 0 give a factor of 10^3,
                    ' so "2.5" becomes "2500".
                    newMin *= 10 ^ (m_LastValidScalingValue - newScaleFactorNum)
                    TextBoxMinimum.Text = CStr(newMin) & CStr(IIf(isPercent, "%", ""))
                End If

                If Not Double.IsNaN(newMax) Then
                    newMax *= 10 ^ (m_LastValidScalingValue - newScaleFactorNum)
                    TextBoxMaximum.Text = CStr(newMax) & CStr(IIf(isPercentMax, "%", ""))
                End If

                ' Recorded only after both boxes are rewritten, so it always matches the factor
                ' the text now shows.
                m_LastValidScalingValue = newScaleFactorNum

            End If
        End Sub

        ''' <summary>
        ''' Loads the axis into the controls with PreventRecursion held, so handlers such as the
        ''' scale-factor rescale do not fire on these assignments.
        ''' </summary>
        Friend Overrides Sub PutValuesIntoControl()

            Dim ScalingEnum As ScaleFactor

            PreventRecursion = True

            CheckBoxDisplayAxis.Checked = m_Axis.Visible
            CheckBoxDisplayGridLines.Checked = m_Axis.DisplayGridLines

            AutoComboTitle.SetState(Graph, _
                                    m_Axis.TitleTextIsAutomatic, _
                                    m_Axis.TitleText)
            ' The title box is ticked exactly when SetState left non-empty text in the combo.
            CheckBoxDisplayTitle.Checked = AutoComboTitle.Text <> ""

            CheckBoxDisplayTickLabels.Checked = m_Axis.DisplayTickLabels
            If m_HasScaleFactor Then
                CheckBoxDisplayScaleFactor.Checked = m_Axis.DisplayScaleFactor
            End If

            PalGroupScaling.CustomHeaderButtons.Item(2).Properties.Checked = m_Axis.ScalingIsAutomatic
            PalGroupScaling.CustomHeaderButtons.Item(0).Properties.Checked = m_Axis.LogScale

            ' Minimum, maximum, tick count and scale factor are loaded only when the axis allows
            ' manual scaling; otherwise these fields keep their current contents.
            If m_Axis.ManualScalingAllowed Then

                'Scaling
                TextBoxMinimum.Text = m_Axis.FormatValue( _
                    m_Axis.Minimum, AxisValueFormat.TickLabel, True)
                TextBoxMaximum.Text = m_Axis.FormatValue( _
                    m_Axis.Maximum, AxisValueFormat.TickLabel, True)
                AutoComboNumTicks.SetState(Graph, _
                                           m_Axis.NumTicksIsAutomatic, _
                                           CStr(m_Axis.NumTicks))
                ' Cleared while PreventRecursion is set, so the TextChanged handler does not treat
                ' the emptying as a scale change.
                ComboBoxScaleFactor.Properties.Items.Clear()
                ComboBoxScaleFactor.Text = ""
                If m_HasScaleFactor Then
                    ' The list offers every ScaleFactor member when named factors are allowed, and
                    ' only the "none" entry otherwise.
                    If m_Axis.NamedScaleFactorsAllowed Then
                        For Each ScalingEnum In System.Enum.GetValues(GetType(ScaleFactor))
                            ComboBoxScaleFactor.Properties.Items.Add( _
                                GraphAxis.ScaleFactorEnumToText( _
                                Graph, _
                                ScalingEnum))
                        Next
                    Else
                        ComboBoxScaleFactor.Properties.Items.Add( _
                            GraphAxis.ScaleFactorEnumToText( _
                            Graph, _
                            ScaleFactor.None))
                    End If
                    ' A numeric factor is shown through the enum's ToString. For a value with no
                    ' named member this gives the digits, which GetScalingInfo parses back through
                    ' its numeric branch.
                    If m_Axis.ScaleFactorIsNumeric AndAlso m_Axis.ScaleFactor <> ScaleFactor.None Then
                        ComboBoxScaleFactor.Text = m_Axis.ScaleFactor.ToString()
                    Else
                        ComboBoxScaleFactor.Text = GraphAxis.ScaleFactorEnumToText( _
                            Graph, _
                            m_Axis.ScaleFactor)
                    End If

                    ' Sets the rescale baseline to the factor just displayed, so the first user
                    ' edit converts from it.
                    m_LastValidScalingValue = _
                        GraphAxis.ScaleFactorNumericValueFromEnum(m_Axis.ScaleFactor)
                End If
            End If

            'Formatting
            PalGroupFormatting.CustomHeaderButtons.Item(0).Properties.Checked = m_Axis.FormattingIsAutomatic
            ColorComboAxisColor.Color = m_Axis.Color()
            FontSelectorTickLabel.SelectedFont = m_Axis.TickLabelFont()
            FontSelectorTitle.SelectedFont = m_Axis.TitleFont()
            If m_HasScaleFactor Then
                FontSelectorScaleFactor.SelectedFont = m_Axis.ScaleFactorFont()
            End If
            ' Orientation is loaded even when the orientation combo is hidden, as it is for non-X
            ' axes.
            ComboTickLabelOrientation_IsHorizontal = m_Axis.ForceHorizontalTickLabels

            PreventRecursion = False

        End Sub

        ''' <summary>
        ''' Writes the controls back to the axis. Order matters: ScalingIsAutomatic and LogScale are
        ''' assigned before they are read below. When the axis is hidden, its tick-label,
        ''' scale-factor and title settings are left unchanged.
        ''' </summary>
        Friend Overrides Sub GetValuesFromControl()

            Dim NewNumTicks As String = ""
            Dim NewMinimum As Double
            Dim NewMaximum As Double

            m_Axis.Visible = CheckBoxDisplayAxis.Checked
            m_Axis.DisplayGridLines = CheckBoxDisplayGridLines.Checked

            If m_Axis.Visible Then
                m_Axis.DisplayTickLabels = CheckBoxDisplayTickLabels.Checked
                If m_HasScaleFactor Then
                    m_Axis.DisplayScaleFactor = CheckBoxDisplayScaleFactor.Checked
                End If
                ' An unticked title box clears the title text instead of storing the combo's
                ' contents.
                If CheckBoxDisplayTitle.Checked Then
                    AutoComboTitle.GetState(m_Axis.TitleTextIsAutomatic, _
                                           m_Axis.TitleText)
                Else
                    m_Axis.TitleText = ""
                End If
            End If
            m_Axis.ScalingIsAutomatic = PalGroupScaling.CustomHeaderButtons.Item(2).IsChecked.Value
            ' The log flag is stored only when the axis allows log scaling, so a checked but
            ' disabled button has no effect.
            If m_Axis.LogScalingAllowed Then
                m_Axis.LogScale = PalGroupScaling.CustomHeaderButtons.Item(0).IsChecked.Value
            End If
            If Not m_Axis.ScalingIsAutomatic Then
                ' Date axes skip both scale-factor removal and log rounding.
                If m_Axis.DateScaling Then
                    NewMinimum = DateSuppoort.DateStringToDouble(TextBoxMinimum.Text)
                    NewMaximum = DateSuppoort.DateStringToDouble(TextBoxMaximum.Text)
                    m_Axis.Minimum = NewMinimum
                    m_Axis.Maximum = NewMaximum
                Else
                    NewMinimum = StringUtilities.ParseDouble(TextBoxMinimum.Text, True)
                    NewMaximum = StringUtilities.ParseDouble(TextBoxMaximum.Text, True)
                    If m_HasScaleFactor Then
                        ' The parsed factor is written to m_Axis.ScaleFactor (a property passed
                        ' ByRef is copied back after the call) before RemoveScaleFactor runs, so
                        ' removal uses the newly chosen factor. The Boolean result is not checked
                        ' here.
                        GetScalingInfo(ComboBoxScaleFactor.Text, m_Axis.ScaleFactor)
                        NewMinimum = m_Axis.RemoveScaleFactor(NewMinimum)
                        NewMaximum = m_Axis.RemoveScaleFactor(NewMaximum)
                    End If
                    ' Log-scale bounds pass through the DoubleUtil rounding only after the scale
                    ' factor is removed, so rounding applies to the unscaled axis values.
                    If m_Axis.LogScale Then
                        NewMinimum = DoubleUtil.RoundDownToNearestPowerOfTen(NewMinimum)
                        NewMaximum = DoubleUtil.RoundUpToNearestPowerOfTen(NewMaximum)
                    End If
                    m_Axis.Minimum = NewMinimum
                    m_Axis.Maximum = NewMaximum
                End If
                ' The tick text is converted with CInt only when automatic ticks are off;
                ' validation has already checked it against the integer range.
                AutoComboNumTicks.GetState(m_Axis.NumTicksIsAutomatic, _
                                          NewNumTicks)
                If Not m_Axis.NumTicksIsAutomatic Then
                    m_Axis.NumTicks = CInt(NewNumTicks)
                End If
            End If

            ' Color and fonts are written only for manual formatting, but the orientation below is
            ' always stored.
            m_Axis.FormattingIsAutomatic = PalGroupFormatting.CustomHeaderButtons.Item(0).IsChecked.Value
            If Not m_Axis.FormattingIsAutomatic Then
                m_Axis.Color = ColorComboAxisColor.Color()
                m_Axis.TickLabelFont = FontSelectorTickLabel.SelectedFont()
                m_Axis.TitleFont = FontSelectorTitle.SelectedFont()
                If m_HasScaleFactor Then
                    m_Axis.ScaleFactorFont = FontSelectorScaleFactor.SelectedFont()
                End If
            End If
            m_Axis.ForceHorizontalTickLabels = ComboTickLabelOrientation_IsHorizontal

        End Sub

        ''' <summary>
        ''' These handlers re-derive the enabled states after a user toggles a display check box or
        ''' a scaling or formatting header button. They do nothing while PreventRecursion is set.
        ''' </summary>
        Private Sub StateChangeEvent(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBoxDisplayAxis.CheckedChanged, CheckBoxDisplayTitle.CheckedChanged
            If Not PreventRecursion Then
                ConfigureControl()
            End If
        End Sub

        Private Sub LabelScaling_CustomButtonChecked(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.Docking2010.BaseButtonEventArgs) Handles PalGroupScaling.CustomButtonChecked, PalGroupScaling.CustomButtonUnchecked
            If Not PreventRecursion Then
                ConfigureControl()
            End If
        End Sub

        Private Sub LabelFormatting_CustomButtonChecked(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.Docking2010.BaseButtonEventArgs) Handles PalGroupFormatting.CustomButtonChecked, PalGroupFormatting.CustomButtonUnchecked
            If Not PreventRecursion Then
                ConfigureControl()
            End If
        End Sub

        ''' <summary>
        ''' Derives each control's Enabled state from the current check states and axis permissions
        ''' alone, so it can run any number of times. It also pushes the log-scale state into the
        ''' field bounds and the owning dialog.
        ''' </summary>
        Public Overrides Sub ConfigureControl()


            Dim isLogScale As Boolean = PalGroupScaling.CustomHeaderButtons.Item(0).IsChecked.Value
            Dim controlsEnabled As Boolean
            'Controls that depend on "Display Axis" state
            controlsEnabled = CheckBoxDisplayAxis.Checked
            CheckBoxDisplayTitle.Enabled = controlsEnabled
            AutoComboTitle.Enabled = controlsEnabled And CheckBoxDisplayTitle.Checked
            CheckBoxDisplayTickLabels.Enabled = controlsEnabled
            CheckBoxDisplayScaleFactor.Enabled = controlsEnabled And m_HasScaleFactor
            ' The log and automatic-scaling buttons stay disabled when the axis forbids log or
            ' manual scaling, whatever their checked state.
            PalGroupScaling.CustomHeaderButtons.Item(0).Properties.Enabled = m_Axis.LogScalingAllowed
            PalGroupScaling.CustomHeaderButtons.Item(2).Properties.Enabled = m_Axis.ManualScalingAllowed

            ' Manual scaling fields are enabled only while automatic scaling is unchecked.
            controlsEnabled = Not (PalGroupScaling.CustomHeaderButtons.Item(2).IsChecked.Value)
            LabelMinimum.Enabled = controlsEnabled
            TextBoxMinimum.Enabled = controlsEnabled
            LabelMaximum.Enabled = controlsEnabled
            TextBoxMaximum.Enabled = controlsEnabled
            LabelNumTicks.Enabled = controlsEnabled
            ' Log scale disables the tick count and forces it to automatic with empty text.
            AutoComboNumTicks.Enabled = controlsEnabled And Not isLogScale
            LabelScaleFactor.Enabled = controlsEnabled
            ComboBoxScaleFactor.Enabled = controlsEnabled And m_HasScaleFactor
            ComboBoxScaleFactor.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.Standard
            If isLogScale Then
                AutoComboNumTicks.SetState(Graph, True, "")
            End If

            ' For numeric axes on a log scale, both bounds refuse values below 0; otherwise they
            ' are unbounded.
            If Not (m_Axis.DateScalingUsed) Then
                TextBoxMinimum.Manager.MinimumNumericValue = If(isLogScale, 0, Double.NegativeInfinity)
                TextBoxMaximum.Manager.MinimumNumericValue = If(isLogScale, 0, Double.NegativeInfinity)
            End If
            ' Formatting controls depend on Display Axis first and then on automatic formatting
            ' being unchecked.
            controlsEnabled = CheckBoxDisplayAxis.Checked
            PalGroupFormatting.Enabled = controlsEnabled
            PalGroupFormatting.CustomHeaderButtons.Item(0).Properties.Enabled = controlsEnabled
            controlsEnabled = controlsEnabled And Not (PalGroupFormatting.CustomHeaderButtons.Item(0).IsChecked.Value)
            LabelAxisColor.Enabled = controlsEnabled
            ColorComboAxisColor.Enabled = controlsEnabled
            LabelTickLabelFont.Enabled = controlsEnabled
            FontSelectorTickLabel.Enabled = controlsEnabled
            LabelTitleFont.Enabled = controlsEnabled
            FontSelectorTitle.Enabled = controlsEnabled
            LabelScaleFactorFont.Enabled = controlsEnabled And m_HasScaleFactor
            FontSelectorScaleFactor.Enabled = controlsEnabled And m_HasScaleFactor

            'X Axis only: the Tick Label Orientation combo 
            LabelTickLabelOrientation.Visible = m_Axis.AxisPosition = Galvator.DT.Graphing.AxisPosition.XAxis
            ' Orientation controls are shown only for the X axis.
            ComboTickLabelOrientation.Visible = m_Axis.AxisPosition = Galvator.DT.Graphing.AxisPosition.XAxis

            ' Stores the log-scale check on the owning dialog under the property for this axis's
            ' position; other positions store nothing.
            Select Case m_Axis.AxisPosition
                Case AxisPosition.XAxis
                    Dialog.XAxisLogScale = isLogScale
                Case AxisPosition.YAxis
                    Dialog.YAxisLogScale = isLogScale
            End Select

            ' Gives the color combo the axis's automatic color as its default choice.
            ColorComboAxisColor.DefaultColor = m_Axis.AutomaticColor

        End Sub

        ''' <summary>
        ''' Clicking a disabled manual field unticks the matching automatic button, but only if that
        ''' button is enabled, so axes that forbid manual scaling stay automatic.
        ''' </summary>
        Friend Overrides Sub DisabledControlClicked(ByVal p_Control As System.Windows.Forms.Control)

            If (p_Control Is TextBoxMinimum) Or _
                (p_Control Is TextBoxMaximum) Or _
                (p_Control Is AutoComboNumTicks) Or _
                (p_Control Is ComboBoxScaleFactor) Then
                If PalGroupScaling.CustomHeaderButtons.Item(2).Properties.Enabled Then
                    PalGroupScaling.CustomHeaderButtons.Item(2).Properties.Checked = False
                End If
            ElseIf (p_Control Is ColorComboAxisColor) Or (p_Control Is FontSelectorTickLabel) Or _
                    (p_Control Is FontSelectorTitle) Or (p_Control Is FontSelectorScaleFactor) Then
                If PalGroupFormatting.CustomHeaderButtons.Item(0).Properties.Enabled Then
                    PalGroupFormatting.CustomHeaderButtons.Item(0).Properties.Checked = False
                End If
            End If
        End Sub

        ''' <summary>
        ''' Validation stops at the first failure. errControl is set before each check so the caller
        ''' can focus the failing control, and errMsg is filled only for a bad scale factor. The
        ''' title is checked only when it is manual, displayed and enabled.
        ''' </summary>
        Protected Overrides Function DoControlValidation(ByRef errControl As System.Windows.Forms.Control, ByRef errMsg As String) As Boolean
            errControl = AutoComboTitle
            If Not (AutoComboTitle.IsAutomatic()) And _
                CheckBoxDisplayTitle.Checked And AutoComboTitle.Enabled AndAlso _
                    Not (AutoComboTitle.Manager.ValidateInteractive("", Nothing, DT.CoreUI.TextManagerComparisonCriteria.None, Nothing, Nothing, False)) Then
                Return False
            Else

                Dim parsedScaleFactor As ScaleFactor
                ' Scaling fields are validated only when automatic scaling is off.
                If Not PalGroupScaling.CustomHeaderButtons.Item(2).IsChecked.Value Then
                    errControl = TextBoxMinimum
                    If Not TextBoxMinimum.Manager.ValidateInteractive("", Nothing, DT.CoreUI.TextManagerComparisonCriteria.None, Nothing, Nothing, False) Then
                        Return False
                    End If
                    errControl = TextBoxMaximum
                    If Not TextBoxMaximum.Manager.ValidateInteractive("", Nothing, DT.CoreUI.TextManagerComparisonCriteria.None, Nothing, Nothing, False) Then
                        Return False
                    End If
                    Dim minVal As String
                    If m_Axis.DateScaling Then
                        ' The minimum is read back as a date or a double and turned into text, so
                        ' the maximum can be validated as strictly greater than it.
                        minVal = TextBoxMinimum.Manager.ReadDateFromControl().ToString()
                    Else
                        minVal = TextBoxMinimum.Manager.ReadDoubleFromControl().ToString()
                    End If
                    If Not TextBoxMaximum.Manager.ValidateInteractive( _
                        "", _
                        minVal, _
                        DT.CoreUI.TextManagerComparisonCriteria.Greater, _
                        Nothing, _
                        Nothing, _
                        False) Then
                        Return False
                    End If

                    ' The tick count is skipped under log scale, where ConfigureControl forces it
                    ' to automatic.
                    If Not PalGroupScaling.CustomHeaderButtons.Item(0).IsChecked.Value Then
                        errControl = AutoComboNumTicks
                        If Not AutoComboNumTicks.IsAutomatic AndAlso _
                            Not AutoComboNumTicks.Manager.ValidateInteractive("", Nothing, DT.CoreUI.TextManagerComparisonCriteria.None, Nothing, Nothing, False) Then
                            Return False
                        End If
                    End If

                    If m_HasScaleFactor Then
                        errControl = ComboBoxScaleFactor
                        If Not (GetScalingInfo(ComboBoxScaleFactor.Text, parsedScaleFactor)) Then
                            errMsg = Graph.GetString("OptionsDialog_InvalidScaleFactorError")
                            Return False
                        End If
                    End If
                End If
            End If
            'Winner!
            Return True

        End Function

        ''' <summary>
        ''' Brings this page's tab forward when the requested context object is this page's axis,
        ''' and reports whether it did.
        ''' </summary>
        Public Overrides Function ActivateContext(ByVal contextObject As Object) As Boolean

            If contextObject Is m_Axis Then
                Dialog.TabControlMain.SelectedTabPage = TabPage
                Return True
            End If

            Return False

        End Function

        ''' <summary>
        ''' X-axis pages return "X-Axis"; every other position returns "Y-Axis".
        ''' </summary>
        Public Overrides ReadOnly Property HelpContextString() As String
            Get
                If m_Axis.AxisPosition = AxisPosition.XAxis Then
                    Return "X-Axis"
                Else
                    Return "Y-Axis"
                End If
            End Get
        End Property
#Region "Private Helper Functions"

        ''' <summary>
        ''' Parses combo text into a ScaleFactor. Without a scale factor the result is always None
        ''' and succeeds. Whole numbers from -100 to 100 are cast directly, so "3" succeeds while
        ''' "2.5" and "150" fail. Other text is looked up as a name, and fails on ArgumentException
        ''' or when a named factor other than None is not allowed.
        ''' </summary>
        Private Function GetScalingInfo(ByVal theText As String, ByRef resultScaleFactor As ScaleFactor) As Boolean

            Dim temp As Double

            If Not m_HasScaleFactor Then
                resultScaleFactor = ScaleFactor.None
            ElseIf IsNumeric(theText) Then
                temp = CDbl(theText)
                If temp <> Math.Floor(temp) Then Return False
                If temp < -100 Or temp > 100 Then Return False
                resultScaleFactor = CType(CInt(temp), ScaleFactor)
            Else
                Try
                    resultScaleFactor = GraphAxis.ScaleFactorTextToEnum(Graph, theText)
                    If Not m_Axis.NamedScaleFactorsAllowed And resultScaleFactor <> ScaleFactor.None Then
                        Return False
                    End If

                Catch e As ArgumentException
                    Return False
                End Try
            End If
            'Winner!
            Return True
        End Function

        ''' <summary>
        ''' Maps the orientation combo to a Boolean: index 0 is horizontal and any other index,
        ''' including no selection, reads as not horizontal.
        ''' </summary>
        Private Property ComboTickLabelOrientation_IsHorizontal() As Boolean
            Get
                Return (ComboTickLabelOrientation.SelectedIndex = 0)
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
