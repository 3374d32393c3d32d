' Provides the options tab for editing a graph's title: whether it is shown, its main and
' description text (each automatic or custom), and, when formatting is not automatic, its color
' and fonts. PutValuesIntoControl copies the current title settings into the controls, and
' GetValuesFromControl writes them back. ConfigureControl enables or disables controls from the
' two check boxes and runs again whenever either one changes. Clicking a disabled formatting
' control turns automatic formatting off so the user can edit it.
Namespace Dialog
Partial Friend NotInheritable Class GraphTitleOptionsControl
    Inherits OptionsControl

#Region "Constructor"
    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Public Sub New(ByVal theTitle As GraphTitle)

        MyBase.New(theTitle.Graph)

        Me.PreventRecursion = True

        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        LocalizeComponent()

        Me.PreventRecursion = False

    End Sub

    Private Sub LocalizeComponent()
        AssignControlText(Me.LabelTitle)
        AssignControlText(Me.LabelDescription)
        AssignControlText(Me.CheckBoxAutomaticFormatting)
        AssignControlText(Me.CheckBoxDisplayTitles)
        AssignControlText(Me.LabelFormatting)
        AssignControlText(Me.LabelDescriptionFont)
        AssignControlText(Me.LabelTitleFont)
        AssignControlText(Me.LabelColor)
    End Sub

    ''' <summary>
    ''' The resource key is built from the control's name. For example, LabelColor reads
    ''' "OptionsDialog_TitleTab_ControlCaption_LabelColor", so renaming a control in the designer
    ''' also changes which caption it gets.
    ''' </summary>
    Private Sub AssignControlText(ByVal p_Control As Control)
        p_Control.Text = Me.Graph.GetString("OptionsDialog_TitleTab_ControlCaption_" & p_Control.Name)
    End Sub
#End Region

#Region " Overridden Properties & Function "

    Friend Overrides Sub PutValuesIntoControl()

        Dim theTitle As GraphTitle = Graph.Title

        CheckBoxDisplayTitles.Checked = theTitle.Visible

        AutoComboTitle.SetState(Me.Graph, theTitle.MainTextIsAutomatic, theTitle.MainText)
        AutoComboDescription.SetState(Me.Graph, theTitle.DescriptionIsAutomatic, theTitle.DescriptionText)

        CheckBoxAutomaticFormatting.Checked = theTitle.FormattingIsAutomatic

        ColorComboTitle.SelectedColor = theTitle.Color
        FontSelectorTitle.SelectedFont = theTitle.MainFont
        FontSelectorDescription.SelectedFont = theTitle.DescriptionFont

        theTitle = Nothing

    End Sub

    Friend Overrides Sub GetValuesFromControl()

        Dim theTitle As GraphTitle = Graph.Title

        theTitle.Visible = CheckBoxDisplayTitles.Checked

        ' When titles are hidden, the text and formatting settings on the title are left as they
        ' were, so earlier values survive until titles are shown again.
        If (theTitle.Visible) Then

            AutoComboTitle.GetState(theTitle.MainTextIsAutomatic, theTitle.MainText)
            AutoComboDescription.GetState(theTitle.DescriptionIsAutomatic, theTitle.DescriptionText)

            theTitle.FormattingIsAutomatic = CheckBoxAutomaticFormatting.Checked

            ' Color and fonts are only written when formatting is manual; under automatic
            ' formatting the stored values are kept.
            If Not theTitle.FormattingIsAutomatic Then

                theTitle.Color = ColorComboTitle.SelectedColor
                theTitle.MainFont = Me.FontSelectorTitle.SelectedFont
                theTitle.DescriptionFont = FontSelectorDescription.SelectedFont

            End If

        End If

        theTitle = Nothing
    End Sub

    Private Sub ChangeStateEvent(ByVal sender As Object, ByVal e As EventArgs) _
    Handles CheckBoxDisplayTitles.CheckedChanged, _
    CheckBoxAutomaticFormatting.CheckedChanged
        ConfigureControl()
    End Sub

    Public Overrides Sub ConfigureControl()

        Dim isEnabled As Boolean = CheckBoxDisplayTitles.Checked
        LabelTitle.Enabled = isEnabled
        AutoComboTitle.Enabled = isEnabled
        LabelDescription.Enabled = isEnabled
        AutoComboDescription.Enabled = isEnabled

        isEnabled = CheckBoxDisplayTitles.Checked
        LabelFormatting.Enabled = isEnabled
        CheckBoxAutomaticFormatting.Enabled = isEnabled

        ' Formatting controls need titles shown and automatic formatting off. For example, shown
        ' plus automatic gives True And Not True, which is False, so they stay disabled.
        isEnabled = isEnabled And Not CheckBoxAutomaticFormatting.Checked
        LabelColor.Enabled = isEnabled
        ColorComboTitle.Enabled = isEnabled
        LabelTitleFont.Enabled = isEnabled
        FontSelectorTitle.Enabled = isEnabled
        LabelDescriptionFont.Enabled = isEnabled
        FontSelectorDescription.Enabled = isEnabled

    End Sub

    Friend Overrides Sub DisabledControlClicked(ByVal p_Control As Control)

        ' The check box must be enabled, which is true only while titles are shown. Unchecking it
        ' raises CheckedChanged, which reruns ConfigureControl and enables the clicked control.
        If ((p_Control Is ColorComboTitle) Or _
            (p_Control Is FontSelectorTitle) Or _
            (p_Control Is FontSelectorDescription)) _
        AndAlso CheckBoxAutomaticFormatting.Enabled Then
            CheckBoxAutomaticFormatting.Checked = False
        End If
    End Sub

    Public Overrides Function ActivateContext(ByVal contextObject As Object) As Boolean

        ' This is an identity test against the graph's current title object. Returning False lets
        ' the caller try other tabs.
        If (contextObject Is Me.Graph.Title) Then
            Me.Dialog.TabControlMain.SelectedTab = Me.TabPage
            Return True
        End If

        Return False

    End Function

    Public Overrides ReadOnly Property HelpContextString() As String
        Get
            Return "Title"
        End Get
    End Property

#End Region

End Class
End Namespace
