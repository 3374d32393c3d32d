' Provides the "Other" options page of a graph dialog, which edits the graph's basic color scheme
' and its statistic number formats. The constructor lays out the number-format rows once, so the
' visible rows stack in order without gaps. PutValuesIntoControl copies graph settings into the
' editors, and GetValuesFromControl writes them back. ConfigureControl enables or disables editors
' from the two "automatic" header buttons and pushes the combo colors to the owning Dialog. Event
' handlers skip their work while PreventRecursion is True, so loading values from code does not
' trigger reconfiguration.
Namespace Dialog

    Partial Friend Class OtherOptionsControl
        Inherits OptionsControl

        Public Sub New()
            ' This call is required by the Windows Form Designer.
            InitializeComponent()
        End Sub

        ''' <summary>
        ''' PreventRecursion stays True through InitializeComponent and LocalizeComponent, so events
        ''' raised while controls are created and captioned are ignored by the handlers that check
        ''' it.
        ''' </summary>
        Public Sub New(ByVal theGraph As Graph)
            MyBase.New(theGraph)
            PreventRecursion = True
            InitializeComponent()
            LocalizeComponent()
            PreventRecursion = False

            ' Set the numeric format combination boxes based on appropriate graph settings
            Dim labels(3) As Integer

            ' i counts the rows placed so far, and each visible row takes the next slot. For
            ' example, if only the X, Y and date formats are visible, X moves to the dimensionless
            ' label's position, Y to X's, and dates to Y's.
            Dim i As Integer = 0
            ' The four designer Top positions are captured before any row is moved, so later moves
            ' cannot change the slot values.
            labels(0) = LabelDimensionlessNumFormat.Top
            labels(1) = LabelDimXNumFormat.Top
            labels(2) = LabelDimYNumFormat.Top
            labels(3) = LabelNumFormatDates.Top

            ' The whole number-format group and its automatic button are shown only when the
            ' formatter reports at least one visible format.
            Dim isVisible As Boolean = Me.Graph.NumberFormatter.HasVisibleFormats
            Me.PalGroupNumberFormats.Visible = isVisible
            Me.PalGroupNumberFormats.CustomHeaderButtons(0).Properties.Visible = isVisible

            With Me.Graph.NumberFormatter.Item(NumberFormatUsage.StatisticDimensionless)
                Me.LabelDimensionlessNumFormat.Text = .InterfaceName
                Me.LabelDimensionlessNumFormat.Visible = .Visible
                Me.NumFormatDimensionless.Visible = .Visible
                Me.NumFormatDimensionless.CurrencyFormatAllowed = False
                Me.NumFormatDimensionless.AllowCurrencyWhenApplicable = False
                Me.NumFormatDimensionless.CurrentExcelCellHasExcelNumberFormat = False
                If .Visible Then
                    Me.LabelDimensionlessNumFormat.Top = labels(i)
                    ' Each editor keeps a 3-unit upward offset from its label, wherever the row
                    ' lands.
                    Me.NumFormatDimensionless.Top = labels(i) - 3
                    i += 1
                End If
            End With
            With Me.Graph.NumberFormatter.Item(NumberFormatUsage.StatisticXDimensioned)
                Me.LabelDimXNumFormat.Text = .InterfaceName
                Me.LabelDimXNumFormat.Visible = .Visible
                Me.NumFormatDimX.Visible = .Visible
                Me.NumFormatDimX.CurrencyFormatAllowed = .Category = Core.NumberFormatCategory.Currency         ' Only allow selection of a currency format if one of the input axes is a currency (dollar) axis
                ' The currency option applies only when this usage carries a nonempty Excel cell
                ' format.
                Me.NumFormatDimX.AllowCurrencyWhenApplicable = .ExcelCellNumberFormat <> ""
                Me.NumFormatDimX.CurrentExcelCellHasExcelNumberFormat = .Category = Core.NumberFormatCategory.Currency ' Only allow the Excel cell format code to be used if at least one of the input axes is a currency (dollar) axis
                If .Visible Then
                    Me.LabelDimXNumFormat.Top = labels(i)
                    Me.NumFormatDimX.Top = labels(i) - 3
                    i += 1
                End If
            End With
            With Me.Graph.NumberFormatter.Item(NumberFormatUsage.StatisticYDimensioned)
                Me.LabelDimYNumFormat.Text = .InterfaceName
                Me.LabelDimYNumFormat.Visible = .Visible
                Me.NumFormatDimY.Visible = .Visible
                Me.NumFormatDimY.CurrencyFormatAllowed = .Category = Core.NumberFormatCategory.Currency
                Me.NumFormatDimY.AllowCurrencyWhenApplicable = .ExcelCellNumberFormat <> ""
                Me.NumFormatDimY.CurrentExcelCellHasExcelNumberFormat = .Category = Core.NumberFormatCategory.Currency
                If .Visible Then
                    Me.LabelDimYNumFormat.Top = labels(i)
                    Me.NumFormatDimY.Top = labels(i) - 3
                    i += 1
                End If
            End With

            With Me.Graph.NumberFormatter.Item(NumberFormatUsage.StatisticDate)
                Me.LabelNumFormatDates.Text = .InterfaceName
                Me.LabelNumFormatDates.Visible = .Visible
                Me.ComboDateFormat.Visible = .Visible
                If .Visible Then
                    Me.LabelNumFormatDates.Top = labels(i)
                    Me.ComboDateFormat.Top = labels(i) - 3
                    i += 1
                End If
            End With

            ' Initialize date format items
            With Me.ComboDateFormat.Properties.Items
                ' The list is cleared and refilled in a fixed order, because ComboDateFormat_Value
                ' relies on exactly these four indexes, 0 to 3.
                .Clear()
                .Add(Me.Graph.GetString("OptionsDialog_OtherTab_ComboList_ComboDateFormat_General"))
                .Add(Me.Graph.GetString("OptionsDialog_OtherTab_ComboList_ComboDateFormat_Date"))
                .Add(Me.Graph.GetString("OptionsDialog_OtherTab_ComboList_ComboDateFormat_DateTimeMinutes"))
                .Add(Me.Graph.GetString("OptionsDialog_OtherTab_ComboList_ComboDateFormat_DateTimeSeconds"))

            End With

            ' The three numeric format editors receive the graph only after their visibility and
            ' currency flags are set.
            Me.NumFormatDimensionless.SetGraphContext(Me.Graph)
            Me.NumFormatDimX.SetGraphContext(Me.Graph)
            Me.NumFormatDimY.SetGraphContext(Me.Graph)

        End Sub

        ' This method is used to initialize the text of the various controls which are to be localized.
        Private Sub LocalizeComponent()
            ' This method must be in the class which InitializeComponent is called.

            AssignControlText(Me.LabelPlotAreaColor)
            AssignControlText(Me.LabelBackgroundColor)
            AssignControlText(Me.LabelForegroundColor)
            AssignControlText(Me.PalGroupBasicColorScheme)

            ' These captions are all looked up through AssignControlText, so every control name
            ' must have a matching localized string key.
            AssignControlText(Me.LabelDimensionlessNumFormat)
            AssignControlText(Me.LabelDimYNumFormat)
            AssignControlText(Me.LabelDimXNumFormat)
            AssignControlText(Me.PalGroupNumberFormats)

            ' Both automatic buttons share the same common caption instead of a tab-specific
            ' string.
            Me.PalGroupNumberFormats.CustomHeaderButtons(0).Properties.Caption = Me.Graph.AppContext.CommonString(Core.CommonString.ButtonAutomatic)
            Me.PalGroupBasicColorScheme.CustomHeaderButtons(0).Properties.Caption = Me.Graph.AppContext.CommonString(Core.CommonString.ButtonAutomatic)

        End Sub

        ' This method gets called from LocalizeComponent. It sets the text of the control from the graph's localized strings.
        Private Sub AssignControlText(ByVal p_Control As System.Windows.Forms.Control)
            ' The key is the prefix plus the control name, with "PalGroup" turned into "Label".
            ' For example, PalGroupNumberFormats looks up
            ' "OptionsDialog_OtherTab_ControlCaption_LabelNumberFormats", matching the naming used
            ' by the labels.
            p_Control.Text = Me.Graph.GetString("OptionsDialog_OtherTab_ControlCaption_" & p_Control.Name.Replace("PalGroup", "Label"))
        End Sub


        '**
        '* Description: PutValuesIntoControl Method: This method moves values of the graph object into the controls
        '**
        Friend Overrides Sub PutValuesIntoControl()
            ' Guarding this block stops the assignments below from firing ColorStateChangeEvent or
            ' the button handlers partway through loading. The automatic color button is checked
            ' only when background, foreground and plot area are all automatic.
            Me.PreventRecursion = True

            ' Colors tab
            Me.PalGroupBasicColorScheme.CustomHeaderButtons(0).Properties.Checked = Me.Graph.BackgroundColorIsAutomatic And _
                                                                                     Me.Graph.ForegroundColorIsAutomatic And _
                                                                                     Me.Graph.PlotArea.ColorIsAutomatic

            ' The combos receive the graph's colors even when the scheme is automatic, so they
            ' show current values if the user unchecks automatic.
            Me.ColorComboForeground.Color = Me.Graph.ForegroundColor
            Me.ColorComboBackground.Color = Me.Graph.BackgroundColor
            Me.ColorComboPlotArea.Color = Me.Graph.PlotArea.Color
            Me.PalGroupNumberFormats.CustomHeaderButtons(0).Properties.Checked = Me.Graph.NumberFormatter.Automatic
            Me.NumFormatDimX.FormattingString = Me.Graph.NumberFormatter.Item(NumberFormatUsage.StatisticXDimensioned).FormattingString
            Me.NumFormatDimY.FormattingString = Me.Graph.NumberFormatter.Item(NumberFormatUsage.StatisticYDimensioned).FormattingString
            Me.NumFormatDimensionless.FormattingString = Me.Graph.NumberFormatter.Item(NumberFormatUsage.StatisticDimensionless).FormattingString
            ' The setter maps the format string to a list index. A string it does not recognize
            ' selects General.
            Me.ComboDateFormat_Value = Me.Graph.NumberFormatter.Item(NumberFormatUsage.StatisticDate).FormattingString
            Me.PreventRecursion = False
        End Sub

        '**
        '* Description: GetValuesFromControl Method: This method moves values from the controls into the graph object
        '**
        Friend Overrides Sub GetValuesFromControl()

            ' When automatic is checked, the combo colors are discarded, and all three graph
            ' colors become Color.Empty.
            If PalGroupBasicColorScheme.CustomHeaderButtons(0).Properties.Checked Then
                ' Set colors to automatic
                Me.Graph.ForegroundColor = System.Drawing.Color.Empty
                Me.Graph.BackgroundColor = System.Drawing.Color.Empty
                Me.Graph.PlotArea.Color = System.Drawing.Color.Empty
            Else
                Me.Graph.ForegroundColor = Me.ColorComboForeground.Color
                Me.Graph.BackgroundColor = Me.ColorComboBackground.Color
                Me.Graph.PlotArea.Color = Me.ColorComboPlotArea.Color
            End If

            ' When automatic is checked, only the flag changes; the graph's stored format strings
            ' are left as they were.
            If PalGroupNumberFormats.CustomHeaderButtons(0).Properties.Checked Then
                Me.Graph.NumberFormatter.Automatic = True
            Else
                Me.Graph.NumberFormatter.Automatic = False
                Me.Graph.NumberFormatter.Item(NumberFormatUsage.StatisticXDimensioned).FormattingString = Me.NumFormatDimX.FormattingString()
                Me.Graph.NumberFormatter.Item(NumberFormatUsage.StatisticYDimensioned).FormattingString = Me.NumFormatDimY.FormattingString()
                Me.Graph.NumberFormatter.Item(NumberFormatUsage.StatisticDimensionless).FormattingString = Me.NumFormatDimensionless.FormattingString()
                ' The getter throws ArgumentOutOfRangeException if the date combo has no
                ' selection.
                Me.Graph.NumberFormatter.Item(NumberFormatUsage.StatisticDate).FormattingString = Me.ComboDateFormat_Value
            End If
        End Sub

        Private Sub ColorStateChangeEvent(ByVal sender As Object, ByVal e As System.EventArgs) Handles ColorComboForeground.ColorChanged, ColorComboBackground.ColorChanged, _
                                                                                                            ColorComboPlotArea.ColorChanged
            ' Color changes made from code during loading are not forwarded to the dialog.
            If PreventRecursion Then Exit Sub
            ' Without an owning Dialog there is no preview. Otherwise all three combo colors are
            ' copied, not just the one that changed, and then ConfigureDialog reapplies the
            ' dialog.
            If Dialog IsNot Nothing Then
                With Dialog
                    .GraphForegroundColor = ColorComboForeground.Color
                    .GraphBackgroundColor = ColorComboBackground.Color
                    .GraphPlotAreaColor = ColorComboPlotArea.Color
                End With
                Dialog.ConfigureDialog()
            End If
        End Sub

        ' This is the event which gets executed when the "automatic" button on any group is pressed.
        Private Sub LabelNumberFormats_CustomButtonChecked(sender As Object, e As DevExpress.XtraBars.Docking2010.BaseButtonEventArgs) Handles PalGroupNumberFormats.CustomButtonChecked, PalGroupNumberFormats.CustomButtonUnchecked
            ' Both checking and unchecking run ConfigureControl, so the editors' enabled state
            ' always follows the button.
            If Me.PreventRecursion Then Exit Sub
            ConfigureControl()
        End Sub
        Private Sub LabelBasicColorScheme_CustomButtonChecked(sender As Object, e As DevExpress.XtraBars.Docking2010.BaseButtonEventArgs) Handles PalGroupBasicColorScheme.CustomButtonChecked, PalGroupBasicColorScheme.CustomButtonUnchecked
            If Me.PreventRecursion Then Exit Sub
            ConfigureControl()
        End Sub


        ' This is the primary function call which causes the controls to become enabled / disabled.
        Public Overrides Sub ConfigureControl()

            ' Colors Tab
            Dim Enable As Boolean = Not CBool(Me.PalGroupBasicColorScheme.CustomHeaderButtons(0).Properties.Checked)
            ' The six color labels and combos are usable only while the automatic color button is
            ' unchecked.
            Me.LabelBackgroundColor.Enabled = Enable
            Me.ColorComboBackground.Enabled = Enable
            Me.LabelForegroundColor.Enabled = Enable
            Me.ColorComboForeground.Enabled = Enable
            Me.LabelPlotAreaColor.Enabled = Enable
            Me.ColorComboPlotArea.Enabled = Enable

            ' This pushes the same combo colors as ColorStateChangeEvent, but does not call
            ' ConfigureDialog.
            If Dialog IsNot Nothing Then
                With Dialog
                    .GraphForegroundColor = ColorComboForeground.Color
                    .GraphBackgroundColor = ColorComboBackground.Color
                    .GraphPlotAreaColor = ColorComboPlotArea.Color
                End With
            End If

            Enable = Not CBool(Me.PalGroupNumberFormats.CustomHeaderButtons(0).Properties.Checked)
            Me.LabelDimensionlessNumFormat.Enabled = Enable
            Me.NumFormatDimensionless.Enabled = Enable
            ' The X editor also stays disabled when the X axis uses date scaling. For example,
            ' automatic unchecked with DateScaling True gives True And False, which is False.
            Enable = Not CBool(Me.PalGroupNumberFormats.CustomHeaderButtons(0).Properties.Checked) And Not Me.Graph.XAxis.DateScaling
            Me.LabelDimXNumFormat.Enabled = Enable
            Me.NumFormatDimX.Enabled = Enable
            Enable = Not CBool(Me.PalGroupNumberFormats.CustomHeaderButtons(0).Properties.Checked) And Not Me.Graph.YAxis.DateScaling
            Me.LabelDimYNumFormat.Enabled = Enable
            Me.NumFormatDimY.Enabled = Enable
            ' The date combo depends only on the automatic button, not on any axis setting.
            Enable = Not CBool(Me.PalGroupNumberFormats.CustomHeaderButtons(0).Properties.Checked())
            Me.LabelNumFormatDates.Enabled = Enable
            Me.ComboDateFormat.Enabled = Enable

            ' Set default colors
            ColorComboForeground.DefaultColor = Me.Graph.AutomaticForegroundColor
            ' Default colors are refreshed from the graph's automatic colors on every call, so
            ' they track the current graph state.
            ColorComboBackground.DefaultColor = Me.Graph.AutomaticBackgroundColor
            ColorComboPlotArea.DefaultColor = Me.Graph.PlotArea.AutomaticColor

        End Sub

        ' This gets called when the user clicks disabled controls to bring them back to life.
        ' When a color or number format control is clicked, the matching "automatic" button is unchecked.
        Friend Overrides Sub DisabledControlClicked(ByVal p_Control As System.Windows.Forms.Control)
            ' Only identity is tested, against the three color combos and then the three numeric
            ' format editors; any other control, including the date combo, changes nothing.
            ' Unchecking an enabled automatic button raises its unchecked event, whose handler
            ' runs ConfigureControl and re-enables the matching editors.
            If p_Control Is ColorComboForeground Or
                     p_Control Is ColorComboBackground Or
                     p_Control Is ColorComboPlotArea Then
                If Me.PalGroupBasicColorScheme.CustomHeaderButtons(0).Properties.Enabled Then Me.PalGroupBasicColorScheme.CustomHeaderButtons(0).Properties.Checked = False
            ElseIf p_Control Is NumFormatDimensionless Or p_Control Is NumFormatDimX Or p_Control Is NumFormatDimY Then
                If Me.PalGroupNumberFormats.CustomHeaderButtons(0).Properties.Enabled Then Me.PalGroupNumberFormats.CustomHeaderButtons(0).Properties.Checked = False
            End If
        End Sub

        ''' <summary>
        ''' This page accepts no context object and returns False for any input.
        ''' </summary>
        Public Overrides Function ActivateContext(contextObject As Object) As Boolean
            Return False
        End Function

        Public Overrides ReadOnly Property HelpContextString As String
            Get
                ' This is the fixed help context key for this page.
                Return "Other"
            End Get
        End Property

        Private Property ComboDateFormat_Value() As String
            Get
                ' Indexes 1 to 3 map to the standard .NET date and time format specifiers "d", "g"
                ' and "G", and General maps to an empty string.
                Select Case Me.ComboDateFormat.SelectedIndex()
                    Case 0 : Return "" ' "General"
                    Case 1 : Return "d" ' "Date Mo/Da/Year"
                    Case 2 : Return "g" ' "Minutes"
                    Case 3 : Return "G" ' "Seconds"
                    ' No selection (index -1) or any index above 3 throws instead of returning a
                    ' default.
                    Case Else : Throw New System.ArgumentOutOfRangeException("ComboDateFormat")
                End Select
            End Get
            Set(ByVal value As String)
                Dim Index As Integer
                ' This is the inverse of the getter. An unlisted value such as "yyyy" selects
                ' index 0, so reading the property back afterwards gives an empty string.
                Select Case value
                    Case ""
                        Index = 0
                    Case "d"
                        Index = 1
                    Case "g"
                        Index = 2
                    Case "G"
                        Index = 3
                    Case Else
                        Index = 0
                End Select
                Me.ComboDateFormat.SelectedIndex = Index
            End Set
        End Property

    End Class
End Namespace
