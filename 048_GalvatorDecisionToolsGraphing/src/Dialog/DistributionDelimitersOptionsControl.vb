' Edits the display settings of a distribution delimiter collection on one options-dialog tab:
' visibility, shading style, number of delimited curves, and automatic or manual color and font.
' The collection-taking constructor localizes captions and combo items while PreventRecursion is
' set. PutValuesIntoControl copies the collection into the controls under the same flag, and
' GetValuesFromControl writes them back. Checkbox changes call ConfigureControl, which enables or
' disables the dependent controls, and DoControlValidation checks the typed curve count.
Namespace Dialog
Partial Friend NotInheritable Class DistributionDelimitersOptionsControl
    Inherits OptionsControl

    ''' <summary>
    ''' Set only by the collection-taking constructor; the parameterless constructor leaves it
    ''' Nothing.
    ''' </summary>
    Private m_DelimiterCollection As DistributionDelimiterCollection

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Public Sub New(ByVal p_DelimiterCollection As DistributionDelimiterCollection)
        MyBase.New(p_DelimiterCollection.Graph)

        m_DelimiterCollection = p_DelimiterCollection

        ' Raised so that CheckedChanged events fired during component setup skip ConfigureControl;
        ' it is cleared once captions and combo items are in place.
        PreventRecursion = True
        Me.InitializeComponent()
        LocalizeControl()
        PreventRecursion = False
    End Sub

    Private Sub LocalizeControl()
        AssignControlText(CheckBoxAutomaticFormatting)
        AssignControlText(LabelFont)
        AssignControlText(LabelColor)
        AssignControlText(CheckBoxDisplayDelimiters)
        AssignControlText(LabelFormatting)
        AssignControlText(LabelShading)
        AssignControlText(LabelNumDelimitedCurves)

        ' Item order has to match the numeric values of DelimiterShadingStyle, because
        ' ComboShading_TypedValue casts the selected index straight to and from the enum.
        With ComboShading.Items
            .Clear()

            .Add(Graph.GetString _
                   ("OptionsDialog_DistributionDelimiterTab_ComboList_ComboBoxInterpolation_None"))
            .Add(Graph.GetString _
                   ("OptionsDialog_DistributionDelimiterTab_ComboList_ComboBoxInterpolation_" _
                      & "AreaOutsideDelimiters"))
            .Add(Graph.GetString _
                   ("OptionsDialog_DistributionDelimiterTab_ComboList_ComboBoxInterpolation_" _
                      & "AreaBetweenDelimiters"))
        End With
    End Sub

    ''' <summary>
    ''' The resource key comes from the control's Name, so LabelFont reads the string ending in
    ''' "ControlCaption_LabelFont", and renaming a control changes which string it gets.
    ''' </summary>
    Private Sub AssignControlText(ByVal p_Control As Control)
        ' All of the controls on this tab start with the string
        '   "OptionsDialog_DistributionDelimiterTab_ControlCaption_", so we can
        '   reduce the localization work by adding this text here
        p_Control.Text = Graph.GetString("OptionsDialog_DistributionDelimiterTab_" _
           & "ControlCaption_" & p_Control.Name)
    End Sub

    ''' <summary>
    ''' Takes focus for the graph's own delimiter collection, or for any delimiter whose
    ''' DelimiterCollection is that same collection; every other context object returns False.
    ''' </summary>
    Public Overrides Function ActivateContext(ByVal contextObject As Object) As Boolean
        If contextObject Is Graph.Delimiters Then
            Dialog.TabControlMain.SelectedTab = TabPage
            Return True
        ElseIf TypeOf contextObject Is XPDelimiter Then
            With DirectCast(contextObject, XPDelimiter)
                If .DelimiterCollection Is Graph.Delimiters Then
                    Dialog.TabControlMain.SelectedTab = TabPage
                    Return True
                End If
            End With
        End If

        Return False
    End Function

    ''' <summary>
    ''' With no item selected, SelectedIndex is -1, and the getter casts that value to the enum
    ''' unchanged.
    ''' </summary>
    Private Property ComboShading_TypedValue() As DelimiterShadingStyle
        Get
            Return CType(ComboShading.SelectedIndex, DelimiterShadingStyle)
        End Get
        Set(ByVal Value As DelimiterShadingStyle)
            ComboShading.SelectedIndex = CByte(Value)
        End Set
    End Property

    Friend Overrides Sub PutValuesIntoControl()
        ' Keeps StateChangeEvent from running ConfigureControl while the checkboxes are being
        ' filled in.
        PreventRecursion = True

        With m_DelimiterCollection

            CheckBoxDisplayDelimiters.Checked = .Visible
            ComboShading_TypedValue = .ShadingStyle
            TextNumDelimitedCurves.Text = CStr(.NumDelimitedCurves)
            CheckBoxAutomaticFormatting.Checked = .FormattingIsAutomatic
            ColorComboDelimiter.SelectedColor = .Color
            FontSelectorDelimiter.SelectedFont = .Font
        End With

        PreventRecursion = False
    End Sub

    Friend Overrides Sub GetValuesFromControl()
        With m_DelimiterCollection
            .Visible = CheckBoxDisplayDelimiters.Checked
            ' When delimiters are hidden, only Visible is written, and the other settings keep
            ' their earlier values.
            If .Visible Then
                .ShadingStyle = ComboShading_TypedValue
                ' Relies on DoControlValidation having accepted the text as a value from 0 to
                ' Curves.MaximumAllowed; CByte raises on text that doesn't fit a byte.
                .NumDelimitedCurves = CByte(TextNumDelimitedCurves.Text)

                .FormattingIsAutomatic = CheckBoxAutomaticFormatting.Checked
                ' Color and font are stored only in manual mode, so turning on automatic
                ' formatting leaves the earlier manual choices in the collection.
                If Not .FormattingIsAutomatic Then
                    .Color = ColorComboDelimiter.SelectedColor
                    .Font = FontSelectorDelimiter.SelectedFont
                End If
            End If
        End With
    End Sub

    Private Sub StateChangeEvent(ByVal sender As Object, ByVal e As EventArgs) _
       Handles _
       CheckBoxDisplayDelimiters.CheckedChanged, _
       CheckBoxAutomaticFormatting.CheckedChanged
        If Not PreventRecursion Then ConfigureControl()
    End Sub

    Public Overrides Sub ConfigureControl()
        Dim tDDF As DistributionDisplayFormat
        ' Automatic mode is resolved through the graph, which has to be a DistributionGraph or the
        ' cast raises.
        If Dialog.DistributionDisplayFormat = DistributionDisplayFormat.Automatic Then
            tDDF = CType(Graph, DistributionGraph).DistributionDisplayFormat_Resolved
        Else
            tDDF = Dialog.DistributionDisplayFormat
        End If

        ' Shading is offered only for visible, non-cumulative displays; with delimiters checked
        ' and CumulativeDescending resolved, tConfig is False and the shading combo is disabled.
        Dim tConfig As Boolean = (CheckBoxDisplayDelimiters.Checked _
                        And _
                 Not (tDDF = DistributionDisplayFormat.CumulativeAscending _
                      Or tDDF = DistributionDisplayFormat.CumulativeDescending))
        LabelShading.Enabled = tConfig
        ComboShading.Enabled = tConfig

        tConfig = CheckBoxDisplayDelimiters.Checked
        LabelNumDelimitedCurves.Enabled = tConfig
        TextNumDelimitedCurves.Enabled = tConfig

        tConfig = CheckBoxDisplayDelimiters.Checked
        LabelFormatting.Enabled = tConfig
        CheckBoxAutomaticFormatting.Enabled = tConfig

        ' Color and font need both visible delimiters and manual formatting; with automatic
        ' formatting checked, both stay disabled.
        tConfig = tConfig And Not CheckBoxAutomaticFormatting.Checked
        LabelColor.Enabled = tConfig
        ColorComboDelimiter.Enabled = tConfig
        LabelFont.Enabled = tConfig
        FontSelectorDelimiter.Enabled = tConfig
    End Sub

    ''' <summary>
    ''' A click on a disabled color or font selector switches to manual formatting, but only while
    ''' the automatic checkbox is itself enabled, that is, while delimiters are shown; the resulting
    ''' CheckedChanged then re-enables the selectors through ConfigureControl.
    ''' </summary>
    Friend Overrides Sub DisabledControlClicked(ByVal p_Control As Control)
        If (p_Control Is ColorComboDelimiter _
           Or p_Control Is FontSelectorDelimiter) _
           AndAlso CheckBoxAutomaticFormatting.Enabled _
        Then CheckBoxAutomaticFormatting.Checked = False
    End Sub

    ''' <summary>
    ''' The curve count is checked only when delimiters are shown; on failure errControl points at
    ''' the text box and errMsg holds the message from ValidateValue.
    ''' </summary>
    Protected Overrides Function DoControlValidation(ByRef errControl As System.Windows.Forms.Control, ByRef errMsg As String) As Boolean
        If CheckBoxDisplayDelimiters.Checked Then
            If Not Validation.ValidateValue(Graph, TextNumDelimitedCurves.Text, True, 0, _
               Graph.Curves.MaximumAllowed, False, errMsg) _
            Then
                errControl = TextNumDelimitedCurves
                Return False
            End If
        End If
        Return True
    End Function

    Public Overrides ReadOnly Property HelpContextString() As String
        Get
            Return "Delimiters"
        End Get
    End Property
End Class
End Namespace
