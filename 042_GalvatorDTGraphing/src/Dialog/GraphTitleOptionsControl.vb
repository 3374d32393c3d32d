' Lets a user edit a graph's title settings on one tab of an options dialog: visibility, main and
' description text (each of which may be automatic), and color and fonts governed by an Automatic
' header button. PutValuesIntoControl copies Graph.Title into the editors, and
' GetValuesFromControl writes them back. ConfigureControl runs whenever the checkbox or the header
' button changes and enables or disables editors to match. Captions come from string keys derived
' from control names.
Imports DevExpress.XtraEditors
Imports Galvator.DT.Core
Imports Galvator.DT.CoreUI
Namespace Dialog
Friend NotInheritable Class GraphTitleOptionsControl
    Inherits OptionsControl


    Public Sub New()
        InitializeComponent()
    End Sub

    Public Sub New(ByVal theTitle As GraphTitle)
        MyBase.New(theTitle.Graph)

        ' PreventRecursion stays True while the designer controls are created and captioned, and
        ' is reset only after localization finishes.
        Me.PreventRecursion = True
        InitializeComponent()

        LocalizeComponent()

        Me.PreventRecursion = False
    End Sub

    Private Sub LocalizeComponent()
        AssignControlText(LabelTitle)
        AssignControlText(LabelDescription)
        AssignControlText(CheckBoxDisplayTitles)

        AssignControlText(PalGroupFormatting)
        AssignControlText(LabelDescriptionFont)
        AssignControlText(LabelTitleFont)
        AssignControlText(LabelColor)

        ' The text group is captioned from a fixed key rather than through AssignControlText.
        PalGroupText.Text = Me.Graph.GetString("OptionsDialog_TitleTab_ControlCaption_Text")
        'Automatic Buttons 
        PalGroupFormatting.CustomHeaderButtons.Item(0).Properties.Caption = Me.Graph.AppContext.CommonString(CommonString.Automatic, Nothing, Nothing, Nothing)
    End Sub

    Private Sub AssignControlText(p_Control As Windows.Forms.Control)
        ' The key comes from the control name, with any "PalGroup" turned into "Label":
        ' PalGroupFormatting gives "OptionsDialog_TitleTab_ControlCaption_LabelFormatting", while
        ' LabelTitle is used unchanged.
        p_Control.Text = Me.Graph.GetString("OptionsDialog_TitleTab_ControlCaption_" & p_Control.Name.Replace("PalGroup", "Label"))
    End Sub


    Friend Overrides Sub PutValuesIntoControl()
        With Me.Graph.Title
            CheckBoxDisplayTitles.Checked = .Visible
            ' Each auto combo receives both the automatic flag and the stored text, so it can show
            ' either state.
            AutoComboTitle.SetState(Me.Graph, .MainTextIsAutomatic, .MainText)
            AutoComboDescription.SetState(Me.Graph, .DescriptionIsAutomatic, .DescriptionText)
            'Automatic Button
            PalGroupFormatting.CustomHeaderButtons.Item(0).Properties.Checked = .FormattingIsAutomatic
            ColorComboTitle.Color = .Color
            FontSelectorTitle.SelectedFont = .MainFont
            FontSelectorDescription.SelectedFont = .DescriptionFont
        End With

    End Sub

    Friend Overrides Sub GetValuesFromControl()
        With Me.Graph.Title
            .Visible = CheckBoxDisplayTitles.Checked
            ' When titles are hidden, only Visible is written back, and Graph.Title keeps its
            ' previous texts, formatting flag and fonts.
            If .Visible Then
                AutoComboTitle.GetState(.MainTextIsAutomatic, .MainText)
                AutoComboDescription.GetState(.DescriptionIsAutomatic, .DescriptionText)

                'Automatic Button
                .FormattingIsAutomatic = PalGroupFormatting.CustomHeaderButtons.Item(0).Properties.Checked
                ' Color and fonts are stored only when automatic formatting is off, so editor
                ' values are discarded while Automatic is checked.
                If Not .FormattingIsAutomatic Then
                    .Color = ColorComboTitle.Color
                    .MainFont = FontSelectorTitle.SelectedFont
                    .DescriptionFont = FontSelectorDescription.SelectedFont
                End If
            End If
        End With
    End Sub

    Private Sub ChangeStateEvent(ByVal sender As Object, ByVal e As EventArgs) Handles CheckBoxDisplayTitles.CheckedChanged
        ConfigureControl()
    End Sub

    Private Sub PalGroupControl1_CustomButtonChecked(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.Docking2010.BaseButtonEventArgs) Handles PalGroupFormatting.CustomButtonChecked, PalGroupFormatting.CustomButtonUnchecked
        ConfigureControl()
    End Sub

    Public Overrides Sub ConfigureControl()
        Dim enable As Boolean = CheckBoxDisplayTitles.Checked

        LabelTitle.Enabled = enable
        AutoComboTitle.Enabled = enable
        LabelDescription.Enabled = enable
        AutoComboDescription.Enabled = enable

        enable = CheckBoxDisplayTitles.Checked
        ' The text group auto-sizes only while titles are shown.
        PalGroupText.AutoSize = enable

        PalGroupText.Enabled = enable
        PalGroupFormatting.Enabled = enable
        PalGroupFormatting.CustomHeaderButtons.Item(0).Properties.Enabled = enable
        ' Formatting editors are enabled only when titles are shown and Automatic is unchecked:
        ' shown with Automatic checked gives True And Not True, which is False.
        enable = enable And Not PalGroupFormatting.CustomHeaderButtons.Item(0).Properties.Checked

        LabelColor.Enabled = enable
        ColorComboTitle.Enabled = enable
        LabelTitleFont.Enabled = enable
        FontSelectorTitle.Enabled = enable
        LabelDescriptionFont.Enabled = enable
        FontSelectorDescription.Enabled = enable

        ' The color combo's default is refreshed from the title's automatic color on every call.
        ColorComboTitle.DefaultColor = Me.Graph.Title.AutomaticColor
    End Sub

    Friend Overrides Sub DisabledControlClicked(ByVal p_Control As Windows.Forms.Control)
        ' Clicking a disabled color or font editor unchecks Automatic, but only while the button
        ' itself is enabled. The resulting CustomButtonUnchecked event reruns ConfigureControl,
        ' which enables those editors.
        If ((p_Control Is ColorComboTitle) Or (p_Control Is FontSelectorTitle) Or (p_Control Is FontSelectorDescription)) AndAlso PalGroupFormatting.CustomHeaderButtons.Item(0).Properties.Enabled Then
            PalGroupFormatting.CustomHeaderButtons.Item(0).Properties.Checked = False
        End If

    End Sub

    Public Overrides Function ActivateContext(ByVal contextObject As Object) As Boolean
        ' Switches the dialog to this tab only for the graph's own title object, and returns False
        ' for anything else.
        If contextObject Is Me.Graph.Title Then
            Me.Dialog.TabControlMain.SelectedTabPage = Me.TabPage
            ActivateContext = True
        Else
            ActivateContext = False
        End If
    End Function

    Public Overrides ReadOnly Property HelpContextString() As String
        Get
            Return "Title"
        End Get
    End Property


End Class
End Namespace
