' Provides the options-dialog tab that edits a distribution graph's delimiter collection. The
' constructor stores the collection and localizes captions with PreventRecursion set.
' PutValuesIntoControl copies the collection's settings into the controls, and
' GetValuesFromControl writes them back. ConfigureControl enables or disables controls from the
' current check states and the dialog's display format. The change handlers call ConfigureControl
' only while PreventRecursion is false, so loading values or initializing the designer does not
' trigger reconfiguration.
Imports Galvator.DT.Core
Imports Galvator.DT.CoreUI

Namespace Dialog
Friend NotInheritable Class DistributionDelimitersOptionsControl
    Inherits OptionsControl

    ''' <summary>
    ''' The collection this tab reads and writes. It is assigned only by the parameterized
    ''' constructor.
    ''' </summary>
    Private m_DelimiterCollection As DistributionDelimiterCollection

    Public Sub New()
        Me.InitializeComponent()
    End Sub

    Sub New(ByVal p_DelimiterCollection As DistributionDelimiterCollection)
        ' p_DelimiterCollection must be non-null, because its Graph is read before anything else
        ' to initialize the base.
        MyBase.New(p_DelimiterCollection.Graph)

        m_DelimiterCollection = p_DelimiterCollection

        ' Change events raised while the designer sets initial states and captions are ignored by
        ' the handlers, so ConfigureControl does not run on a half-built control.
        PreventRecursion = True
        Me.InitializeComponent()
        LocalizeControl()
        PreventRecursion = False

        'Set localizeable labels-attached-to-integer-inputs via this one-time synchronization call
        TextNumDelimitedCurves.Manager.ConfigureIntegerField(Graph.WinFormsProductContext,
                                                             LabelNumDelimitedCurves,
                                                             Nothing,
                                                             Nothing)

    End Sub

    Private Sub LocalizeControl()
        ' The first custom header button of the formatting group acts as the "Automatic" toggle,
        ' and the rest of the code reads it as FormattingIsAutomatic.
        PalGroupFormatting.CustomHeaderButtons(0).Properties.Caption = Graph.AppContext.CommonString(CommonString.Automatic, Nothing, Nothing, Nothing)

        AssignControlText(LabelFont)
        AssignControlText(LabelColor)
        AssignControlText(CheckBoxDisplayDelimiters)
        AssignControlText(PalGroupFormatting)
        AssignControlText(LabelShading)
        AssignControlText(LabelNumDelimitedCurves)

        PalGroupDelimiterOptions.Text = Graph.GetString("OptionsDialog_DistributionDelimiterTab_Label_DelimiterOptions")

        ' The order of these three items matters because ComboShading_TypedValue casts
        ' SelectedIndex straight to DelimiterShadingStyle, so the item at index 0 maps to the enum
        ' value 0.
        With ComboShading.Properties.Items
            .Clear()
            .Add(Graph.GetString("OptionsDialog_DistributionDelimiterTab_ComboList_ComboBoxInterpolation_None"))
            .Add(Graph.GetString("OptionsDialog_DistributionDelimiterTab_ComboList_ComboBoxInterpolation_AreaOutsideDelimiters"))
            .Add(Graph.GetString("OptionsDialog_DistributionDelimiterTab_ComboList_ComboBoxInterpolation_AreaBetweenDelimiters"))
        End With

    End Sub

    Private Sub AssignControlText(ByVal p_Control As System.Windows.Forms.Control)
        ' Builds the resource key from the control's name, with "PalGroup" replaced by "Label".
        ' For example, PalGroupFormatting looks up
        ' "OptionsDialog_DistributionDelimiterTab_ControlCaption_LabelFormatting".
        p_Control.Text = Graph.GetString("OptionsDialog_DistributionDelimiterTab_" _
                             & "ControlCaption_" & p_Control.Name.Replace("PalGroup", "Label"))

    End Sub

    ''' <summary>
    ''' Selects this tab and returns True when the context is the graph's delimiter collection or a
    ''' delimiter belonging to it. Any other object returns False.
    ''' </summary>
    Public Overrides Function ActivateContext(ByVal contextObject As Object) As Boolean
        If contextObject Is Graph.Delimiters Then
            'Set focus to this tab.
            Dialog.TabControlMain.SelectedTabPage = TabPage
            Return True
        ElseIf TypeOf contextObject Is XPDelimiter Then
            If CType(contextObject, XPDelimiter).DelimiterCollection Is Graph.Delimiters Then
                'Set focus to this tab.
                Dialog.TabControlMain.SelectedTabPage = TabPage
                Return True
            Else
                Return False
            End If
        Else
            Return False
        End If
    End Function

    Private Property ComboShading_TypedValue() As DelimiterShadingStyle
        Get
            Return CType(ComboShading.SelectedIndex, DelimiterShadingStyle)
        End Get
        Set(ByVal value As DelimiterShadingStyle)
            ComboShading.SelectedIndex = CInt(value)
        End Set
    End Property

    Friend Overrides Sub PutValuesIntoControl()

        ' Suppresses the checkbox and header-button handlers while values load. ConfigureControl
        ' is not called here.
        PreventRecursion = True

        With m_DelimiterCollection
            CheckBoxDisplayDelimiters.Checked = .Visible

            ComboShading_TypedValue = .ShadingStyle

            TextNumDelimitedCurves.Manager.WriteIntegerToControl(.NumDelimitedCurves)

            'Formatting options
            PalGroupFormatting.CustomHeaderButtons(0).Properties.Checked = .FormattingIsAutomatic

            ColorComboDelimiter.Color = .Color

            FontSelectorDelimiter.SelectedFont = .Font
        End With

        PreventRecursion = False

    End Sub

    Friend Overrides Sub GetValuesFromControl()

        With m_DelimiterCollection
            ' Only visibility is written when delimiters are hidden, so the collection keeps its
            ' earlier shading, count and formatting.
            .Visible = CheckBoxDisplayDelimiters.Checked
            If .Visible Then
                .ShadingStyle = ComboShading_TypedValue
                ' CByte narrows the integer read from the field. DoControlValidation checks this
                ' field only when display is checked, which is the same condition under which it
                ' is read here.
                .NumDelimitedCurves = CByte(TextNumDelimitedCurves.Manager.ReadIntegerFromControl(Integer.MinValue))

                'Formatting options
                .FormattingIsAutomatic = PalGroupFormatting.CustomHeaderButtons(0).IsChecked.Value
                ' Color and font are stored only when formatting is manual, so switching to
                ' Automatic leaves the last manual values in the collection.
                If Not .FormattingIsAutomatic Then
                    .Color = ColorComboDelimiter.Color
                    .Font = FontSelectorDelimiter.SelectedFont
                End If
            End If
        End With

    End Sub

    Private Sub CheckBoxDisplayDelimiters_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBoxDisplayDelimiters.CheckedChanged
        If Not PreventRecursion Then ConfigureControl()
    End Sub

    Private Sub LabelFormatting_CustomButtonChecked(ByVal sender As Object, ByVal e As DevExpress.XtraBars.Docking2010.BaseButtonEventArgs) Handles PalGroupFormatting.CustomButtonChecked, PalGroupFormatting.CustomButtonUnchecked
        If Not PreventRecursion Then ConfigureControl()
    End Sub

    Public Overrides Sub ConfigureControl()
        'ComboShading and LabelSHading are enabled if "Display Delimiters" is checked AND density or histogram columns have been added.
        Dim displayFormat As DistributionDisplayFormat
        ' When the dialog's format is Automatic, the graph's resolved format is used instead. That
        ' cast requires Graph to be a DistributionGraph.
        If Dialog.DistributionDisplayFormat = DistributionDisplayFormat.Automatic Then
            displayFormat = CType(Graph, DistributionGraph).DistributionDisplayFormat_Resolved
        Else
            displayFormat = Dialog.DistributionDisplayFormat
        End If
        ' Shading makes sense only for non-cumulative displays. For example, a checked box with
        ' CumulativeDescending gives False and disables the shading controls.
        Dim enable As Boolean = CheckBoxDisplayDelimiters.Checked _
                                    And displayFormat <> DistributionDisplayFormat.CumulativeAscending _
                                    And displayFormat <> DistributionDisplayFormat.CumulativeDescending
        LabelShading.Enabled = enable
        ComboShading.Enabled = enable

        'The GroupBoxDelimiterOptions is visible when Dispaly Deilmiters is selected.
        enable = CheckBoxDisplayDelimiters.Checked
        ' AutoSize follows the same flag as Enabled, so the group's sizing changes together with
        ' its enabled state.
        PalGroupDelimiterOptions.AutoSize = enable
        PalGroupDelimiterOptions.Enabled = enable

        'The GroupBoxFormatting is enabled when Display Deilmiters is selected AND Automatic is unchecked
        enable = CheckBoxDisplayDelimiters.Checked
        PalGroupFormatting.Enabled = enable
        enable = enable _
                    And Not PalGroupFormatting.CustomHeaderButtons(0).IsChecked.Value
        LabelColor.Enabled = enable
        ColorComboDelimiter.Enabled = enable
        LabelFont.Enabled = enable
        FontSelectorDelimiter.Enabled = enable

        'Set ColorCombo.DefaultColor = AutomaticColor().   This has to be done here, since the collection's AutomaticColor may change at any time.
        '(Note that Color=DefaultColor if the value is the automatic value).
        ColorComboDelimiter.DefaultColor = m_DelimiterCollection.AutomaticColor
    End Sub

    Friend Overrides Sub DisabledControlClicked(ByVal p_Control As System.Windows.Forms.Control)
        ' Clicking a disabled color or font control clears the Automatic toggle when that toggle
        ' is usable. Automatic unchecked is the state in which ConfigureControl enables those
        ' controls.
        If p_Control Is ColorComboDelimiter Or p_Control Is FontSelectorDelimiter Then
            'Disabled control's parent is disabled, but the control checkbox is still enabled.
            'If the control checkbox is checked, uncheck it.
            If PalGroupFormatting.CustomHeaderButtons(0).Properties.Enabled Then
                PalGroupFormatting.CustomHeaderButtons(0).Properties.Checked = False
            End If
        End If
    End Sub

#Region " VALIDATION "

    Protected Overrides Function DoControlValidation(ByRef errControl As System.Windows.Forms.Control, ByRef errMsg As System.String) As System.Boolean
        ' The curve count is validated only when delimiters are displayed, against the range 0 to
        ' Graph.Curves.MaximumAllowed. On failure errControl points to the field and errMsg
        ' carries the message.
        If CheckBoxDisplayDelimiters.Checked AndAlso _
        Not Validation.ValidateValue(Graph,
                          TextNumDelimitedCurves.Text,
                          True, 0, Graph.Curves.MaximumAllowed, False, errMsg) Then
            errControl = TextNumDelimitedCurves
            Return False
        End If

        Return True
    End Function

#End Region

    Public Overrides ReadOnly Property HelpContextString() As String
        Get
            ' Fixed help topic key for this tab.
            Return "Delimiters"
        End Get
    End Property

End Class
End Namespace
