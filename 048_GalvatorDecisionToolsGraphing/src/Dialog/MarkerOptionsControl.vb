' A dialog panel that loads a marker collection's settings into its controls, lets the user edit
' them, and writes them back. PutValuesIntoControl fills a checked list with only the
' dialog-visible markers, in collection order, and GetValuesFromControl walks the collection in
' that same order to map the check states back. The PreventRecursion flag is set while controls
' are filled in code, so the change handlers do not react to those loads. ConfigureControl enables
' two groups of controls from two check boxes. Clicking a disabled control flips the check box
' that governs it, and validation range-checks the curve count only while its box is enabled.
Option Explicit On
Option Infer On

#Region " Imports "

Imports Galvator.DecisionTools.Graphing.Dialog

#End Region

Namespace Dialog

    Friend Class MarkerOptionsControl

#Region " Private data declarations "

        ''' <summary>
        ''' The collection this panel edits; its graph is also handed to the base panel.
        ''' </summary>
        Private m_Markers As MarkerCollection

#End Region

#Region " Constructor and initializer "

        ''' <summary>
        ''' Standard constructor for control
        ''' </summary>
        ''' <param name="p_Markers">Marker collection that created this control object</param>
        ''' <remarks>This constructor is used when the control is created at runtime</remarks>
        Friend Sub New(ByVal p_Markers As MarkerCollection)
            MyBase.New(p_Markers.Graph)

            m_Markers = p_Markers

            ' This call is required by the Windows Form Designer.
            Me.PreventRecursion = True
            InitializeComponent()
            ' Designer setup and localization run while PreventRecursion is set, so any change
            ' events they raise are ignored by ChangeStateEvent.
            LocalizeControl()
            Me.PreventRecursion = False
        End Sub

        Private Sub LocalizeControl()
            AssignControlText(Me.CheckBoxAutomaticFormatting)
            AssignControlText(Me.LabelFormatting)
            AssignControlText(Me.LabelTextColor)
            AssignControlText(Me.LabelFont)
            AssignControlText(Me.RedefineButton)
            AssignControlText(Me.CheckDisplayMarkers)
            AssignControlText(Me.LabelBackgroundColor)
            AssignControlText(Me.LabelNumMarkedCurves)
        End Sub

        Private Sub AssignControlText(ByVal p_Control As Control)
            ' The resource key is built from the control's Name, so a control named LabelFont
            ' reads "OptionsDialog_MarkersTab_ControlCaption_LabelFont". Renaming a control in the
            ' designer changes the key it looks up.
            p_Control.Text = Me.Graph.GetString("OptionsDialog_MarkersTab_ControlCaption_" & p_Control.Name)
        End Sub

#End Region

#Region " Required override methods "

        ''' <summary>
        ''' Populate control values from underlying graph class
        ''' </summary>
        Friend Overrides Sub PutValuesIntoControl()
            Dim l_Marker As MarkerDefinition

            ' Setting Checked and refilling the list raise the events ChangeStateEvent handles, so
            ' they are suppressed until the load is finished.
            Me.PreventRecursion = True

            Me.CheckDisplayMarkers.Checked = m_Markers.Visible

            With Me.MarkerList
                .Items.Clear()
                ' The items are the MarkerDefinition objects themselves, shown through
                ' DialogDisplayText, so SelectedItem can be cast straight back.
                .DisplayMember = "DialogDisplayText"

                For Each l_Marker In m_Markers
                    ' Each listed marker has its dialog buffer reset here; the buffer is applied
                    ' back to the marker only in GetValuesFromControl.
                    If l_Marker.VisibleInDialog Then
                        l_Marker.ResetDialogParameterizationBuffer()
                        .Items.Add(l_Marker, l_Marker.Enabled)
                    End If
                Next
            End With

            Me.TextNumMarkedCurves.Text = m_Markers.NumMarkedCurves.ToString
            Me.CheckBoxAutomaticFormatting.Checked = m_Markers.FormattingIsAutomatic
            Me.ColorComboBackground.SelectedColor = m_Markers.BackgroundColor
            Me.ColorComboText.SelectedColor = m_Markers.TextColor
            Me.FontSelectorMarker.SelectedFont = m_Markers.Font

            Me.PreventRecursion = False
        End Sub

        ''' <summary>
        ''' Copy values from the control to the associated graph class
        ''' </summary>
        Friend Overrides Sub GetValuesFromControl()
            ' This is the position in MarkerList and advances only for dialog-visible markers, so
            ' it stays in step with the filtered list. For example, with three markers where
            ' marker 1 is hidden, markers 0 and 2 map to list items 0 and 1.
            Dim l_IX As Integer = 0

            m_Markers.Visible = Me.CheckDisplayMarkers.Checked
            ' While markers are hidden, the per-marker buffers and enabled states and the curve
            ' count are not written back.
            If m_Markers.Visible Then
                For l_MarkerIX As Integer = 0 To m_Markers.Count - 1
                    If m_Markers(l_MarkerIX).VisibleInDialog Then
                        m_Markers(l_MarkerIX).ApplyDialogParameterizationBuffer()
                        m_Markers(l_MarkerIX).Enabled = Me.MarkerList.GetItemChecked(l_IX)
                        l_IX += 1
                    End If
                Next

                ' This conversion relies on DoControlValidation having accepted the text as 1 to
                ' 255. That check runs while the box is enabled, and ConfigureControl enables the
                ' box together with the display-markers check box.
                m_Markers.NumMarkedCurves = CType(Me.TextNumMarkedCurves.Text, Integer)
            End If

            m_Markers.FormattingIsAutomatic = Me.CheckBoxAutomaticFormatting.Checked
            ' Colors and font are stored only when automatic formatting is off; otherwise the
            ' collection keeps its previous values.
            If Not Me.CheckBoxAutomaticFormatting.Checked Then
                m_Markers.BackgroundColor = Me.ColorComboBackground.SelectedColor
                m_Markers.TextColor = Me.ColorComboText.SelectedColor
                m_Markers.Font = Me.FontSelectorMarker.SelectedFont
            End If
        End Sub

#End Region

#Region " ConfigureControl override "

        ''' <summary>
        ''' Handles the "change state" events from the user controls in this panel
        ''' </summary>
        Private Sub ChangeStateEvent(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckDisplayMarkers.CheckedChanged, MarkerList.SelectedIndexChanged, CheckBoxAutomaticFormatting.CheckedChanged
            ' Events raised while values are loaded in code are ignored.
            If Me.PreventRecursion Then Exit Sub

            ConfigureControl()
        End Sub

        ''' <summary>
        ''' Sets the enabled states of other controls based on the state of this one
        ''' </summary>
        Public Overrides Sub ConfigureControl()
            Dim l_ControlsAreEnabled As Boolean

            l_ControlsAreEnabled = Me.CheckDisplayMarkers.Checked

            Me.MarkerList.Enabled = l_ControlsAreEnabled
            ' Redefine needs markers displayed and a selected marker that is parameterized;
            ' RedefineButton_Click repeats the same checks before acting.
            Me.RedefineButton.Enabled = (l_ControlsAreEnabled AndAlso Not Me.SelectedMarker Is Nothing AndAlso Me.SelectedMarker.Parameterized)
            Me.TextNumMarkedCurves.Enabled = l_ControlsAreEnabled
            Me.LabelNumMarkedCurves.Enabled = l_ControlsAreEnabled

            ' The formatting group depends only on the automatic-formatting box, whether or not
            ' markers are displayed.
            l_ControlsAreEnabled = Not Me.CheckBoxAutomaticFormatting.Checked
            Me.LabelBackgroundColor.Enabled = l_ControlsAreEnabled
            Me.ColorComboBackground.Enabled = l_ControlsAreEnabled
            Me.LabelTextColor.Enabled = l_ControlsAreEnabled
            Me.ColorComboText.Enabled = l_ControlsAreEnabled
            Me.LabelFont.Enabled = l_ControlsAreEnabled
            Me.FontSelectorMarker.Enabled = l_ControlsAreEnabled
        End Sub
        ''' <summary>
        ''' Changing Checked raises CheckedChanged, which runs ConfigureControl through
        ''' ChangeStateEvent, so the clicked control becomes enabled.
        ''' </summary>
        Friend Overrides Sub DisabledControlClicked(ByVal p_Control As System.Windows.Forms.Control)
            If p_Control Is Me.MarkerList Or p_Control Is Me.TextNumMarkedCurves Then
                Me.CheckDisplayMarkers.Checked = True
            ElseIf p_Control Is Me.ColorComboBackground Or _
                   p_Control Is Me.ColorComboText Or _
                   p_Control Is Me.FontSelectorMarker Then
                Me.CheckBoxAutomaticFormatting.Checked = False
            End If
        End Sub

#End Region

#Region " Protected Overrides Sub DoControlValidation() "

        ''' <summary>
        ''' Provides bounds checking on marker values
        ''' </summary>
        ''' <param name="errControl">Control that failed validation test</param>
        ''' <param name="errMsg">Text to be displayed in the error message dialog box</param>
        ''' <returns>True if all controls pass validation, false otherwise</returns>
        Protected Overrides Function DoControlValidation(ByRef errControl As System.Windows.Forms.Control, ByRef errMsg As String) As Boolean
            ' The range check is skipped while the box is disabled, so a count the user cannot
            ' edit never blocks the dialog.
            If Me.TextNumMarkedCurves.Enabled AndAlso _
              Not Validation.ValidateValue(Me.Graph, Me.TextNumMarkedCurves.Text, True, 1, 255, False, errMsg) Then
                errControl = Me.TextNumMarkedCurves
                Return False
            Else
                Return True
            End If
        End Function

#End Region

#Region " ActivateContext override "

        ''' <summary>
        ''' No context activation is performed by this panel
        ''' </summary>
        ''' <param name="contextObject">Not used in this overload</param>
        ''' <returns>False</returns>
        Public Overrides Function ActivateContext(ByVal contextObject As Object) As Boolean
            Return False
        End Function

#End Region

#Region " Help context "

        ''' <summary>
        ''' The context string appropriate for this dialog panel
        ''' </summary>
        ''' <value>Returns "Markers"</value>
        Public Overrides ReadOnly Property HelpContextString() As String
            Get
                Return "Markers"
            End Get
        End Property

#End Region

#Region " Handling the redefinitions of parameters "

        Private ReadOnly Property SelectedMarker() As MarkerDefinition
            Get
                ' Returns Nothing when no row is selected, which ConfigureControl and the Redefine
                ' handler both test for.
                If Me.MarkerList.SelectedIndex < 0 Then Return Nothing
                Return CType(Me.MarkerList.SelectedItem, MarkerDefinition)
            End Get
        End Property

        Private Sub RedefineButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RedefineButton.Click
            Dim l_Marker As MarkerDefinition

            l_Marker = Me.SelectedMarker

            If l_Marker Is Nothing Then Exit Sub

            If Not l_Marker.Parameterized Then Exit Sub

            ' The list is repainted only when redefinition reports success, so an updated
            ' DialogDisplayText shows in the list.
            If Not l_Marker.RedefineParametersInteractively(True) Then Exit Sub

            Me.MarkerList.Refresh()
        End Sub

#End Region

    End Class

End Namespace
