Option Explicit On 


Namespace Dialog
''' <summary>
''' User interface for scatter curve delimiter options.
''' </summary>
''' <nodocument/>
Friend NotInheritable Class ScatterDelimitersOptionsControl
    Inherits OptionsControl

    ''' <summary> delimiter associated with this control </summary>
    Private m_DelimiterCollection As ScatterDelimiters

    ''' <summary>
    ''' This constructor leaves m_DelimiterCollection unset, so moving values in or out needs the
    ''' other constructor.
    ''' </summary>
    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    ''' <summary> construct a new options control for scatter delimiters </summary>
    ''' <param name="p_DelimiterCollection"> delimiter  associated with this control </param>
    Public Sub New(ByVal p_DelimiterCollection As ScatterDelimiters)
        ' The collection must not be Nothing, because its Graph is read before anything else.
        MyBase.New(p_DelimiterCollection.Graph)

        Me.m_DelimiterCollection = p_DelimiterCollection

        ' Suppresses StateChangeEvent while the designer controls are created and captions are
        ' assigned.
        PreventRecursion = True
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        LocalizeControl()
        PreventRecursion = False
    End Sub
    ''' <summary> Assign the text for each control from the caption table </summary>
    Private Sub LocalizeControl()
        AssignControlText(CheckBoxAutomaticFormatting)
        AssignControlText(LabelFont)
        AssignControlText(LabelColor)
        AssignControlText(CheckBoxDisplayDelimiters)
        AssignControlText(LabelFormatting)
        AssignControlText(LabelOptions)
        AssignControlText(LabelNumDelimitedCurves)
    End Sub
    ''' <summary> assign an individual control's text from the caption table </summary>
    Private Sub AssignControlText(ByVal p_Control As System.Windows.Forms.Control)
        ' The caption key is built from the control name, so renaming a control changes its lookup
        ' key, for example "OptionsDialog_DistributionDelimiterTab_ControlCaption_LabelFont".
        p_Control.Text = Graph.GetString("OptionsDialog_DistributionDelimiterTab_ControlCaption_" & p_Control.Name)
    End Sub
    ''' <summary> Activate the tab and control that is the context of the selected item </summary>
    ''' <param name="contextObject"> object in the selected item </param>
    Public Overrides Function ActivateContext(ByVal contextObject As Object) As Boolean
        'if the object is the collection of delimiters
        If contextObject Is Graph.Delimiters Then
            'select the tab
            Dialog.TabControlMain.SelectedTab = TabPage
            'tell the caller that we have handled the request
            Return True
        ElseIf TypeOf contextObject Is XPDelimiter Then
            Dim delim As XPDelimiter = CType(contextObject, XPDelimiter)
            ' Only a delimiter that belongs to this graph's own collection activates the tab.
            If delim.DelimiterCollection Is Graph.Delimiters Then
                'select the tab
                Dialog.TabControlMain.SelectedTab = TabPage
                'tell the caller that we have handled the request
                Return True
            End If
        End If
        'tell the caller that we did not handle the request
        Return False
    End Function

    ''' <summary> put current data into display controls </summary>
    Friend Overrides Sub PutValuesIntoControl()
        ' The Checked assignments below raise CheckedChanged. The flag stops StateChangeEvent from
        ' calling ConfigureControl partway through, so enabled states are not updated by this
        ' method.
        PreventRecursion = True

        With m_DelimiterCollection
            CheckBoxDisplayDelimiters.Checked = .Visible
            TextNumDelimitedCurves.Text = .NumDelimitedCurves
            CheckBoxAutomaticFormatting.Checked = .FormattingIsAutomatic
            ColorComboDelimiter.SelectedColor = .Color
            FontSelectorDelimiter.SelectedFont = .Font
        End With
        PreventRecursion = False
    End Sub

    ''' <summary> read data from display controls back to source </summary>
    Friend Overrides Sub GetValuesFromControl()
        With m_DelimiterCollection
            .Visible = CheckBoxDisplayDelimiters.Checked
            ' This conversion relies on DoControlValidation having accepted the text first. Text
            ' that is not a number, or a value outside the Byte range of 0 to 255, raises an
            ' exception here.
            .NumDelimitedCurves = CType(TextNumDelimitedCurves.Text, Byte)
            .FormattingIsAutomatic = CheckBoxAutomaticFormatting.Checked
            ' Color and font are written back only for manual formatting. While Automatic is
            ' checked, choices in the combo and selector are dropped and the stored values stay as
            ' they were.
            If Not .FormattingIsAutomatic Then
                .Color = ColorComboDelimiter.SelectedColor
                .Font = FontSelectorDelimiter.SelectedFont
            End If
        End With
    End Sub

    ''' <summary> called when simple state changes </summary>
    Private Sub StateChangeEvent(ByVal sender As Object, ByVal e As System.EventArgs) Handles CheckBoxAutomaticFormatting.CheckedChanged, CheckBoxDisplayDelimiters.CheckedChanged
        If Not PreventRecursion Then
            ConfigureControl()
        End If
    End Sub

    ''' <summary> configure control based on how it is currently set </summary>
    Public Overrides Sub ConfigureControl()
        LabelOptions.Enabled = CheckBoxDisplayDelimiters.Checked
        Dim isEnabled As Boolean = CheckBoxDisplayDelimiters.Checked
        LabelNumDelimitedCurves.Enabled = isEnabled
        TextNumDelimitedCurves.Enabled = isEnabled
        isEnabled = CheckBoxDisplayDelimiters.Checked
        LabelFormatting.Enabled = isEnabled
        CheckBoxAutomaticFormatting.Enabled = isEnabled
        ' Color and font are editable only when delimiters are displayed and Automatic is
        ' unchecked.
        isEnabled = isEnabled And Not CheckBoxAutomaticFormatting.Checked
        LabelColor.Enabled = isEnabled
        ColorComboDelimiter.Enabled = isEnabled
        LabelFont.Enabled = isEnabled
        FontSelectorDelimiter.Enabled = isEnabled
    End Sub
    ''' <summary> handle clicking on a disabled control </summary>
    ''' <param name="p_Control"> control that was clicked on </param>
    Friend Overrides Sub DisabledControlClicked(ByVal p_Control As System.Windows.Forms.Control)
        ' Clicking a disabled color or font control clears Automatic. That raises CheckedChanged,
        ' which enables both controls through ConfigureControl. This happens only while the
        ' Automatic box is itself enabled, which means delimiters are displayed.
        If p_Control Is ColorComboDelimiter Or p_Control Is FontSelectorDelimiter Then
            If CheckBoxAutomaticFormatting.Enabled Then
                CheckBoxAutomaticFormatting.Checked = False
            End If
        End If
    End Sub
    ''' <summary> validate values on the control </summary>
    ''' <param name="errControl"> set to control into which invalid data was entered </param>
    ''' <param name="errMsg"> set to the error message if control is invalid </param>
    Protected Overrides Function DoControlValidation(ByRef errControl As System.Windows.Forms.Control, ByRef errMsg As String) As Boolean
        'max number of curves and delimiters each depends on plot type.
        If Not Validation.ValidateValue(Graph, TextNumDelimitedCurves.Text, True, 0, Graph.Curves.MaximumAllowed, False, errMsg) Then
            errControl = TextNumDelimitedCurves
            Return False
        End If
        Return True
    End Function

    ''' <summary> return the help context string for this control </summary>
    Public Overrides ReadOnly Property HelpContextString() As String
        Get
            Return "Delimiters"
        End Get
    End Property
End Class

End Namespace
