' Provides the options-dialog page that edits a graph's scatter delimiter collection. The
' constructor binds the page to one collection and localizes its captions. PutValuesIntoControl
' copies the collection's visibility, curve count, automatic-formatting flag, color and font into
' the editors, and GetValuesFromControl writes them back. ConfigureControl enables or disables
' editors from the display check box and the automatic-formatting header button. The change
' handlers rerun it unless PreventRecursion is set while values are being loaded.
#Region " IMPORTS "

Imports System.Windows.Forms
Imports DevExpress.XtraBars.Docking2010
Imports Galvator.DT.Core


#End Region

Namespace Dialog

	Friend NotInheritable Class ScatterDelimitersOptionsControl
		Inherits OptionsControl

#Region " PRIVATE DATA MEMBERS "

		''' <summary>
		''' The collection this page reads and writes; only the parameterized constructor sets it,
		''' and Put, Get and ConfigureControl all dereference it.
		''' </summary>
		Private m_DelimiterCollection As ScatterDelimiters


#End Region

#Region " CONSTRUCTION "

		Public Sub New()

			'This call is required by the Windows Form Designer.
			InitializeComponent()

		End Sub

		Public Sub New( _
			ByVal p_DelimiterCollection As ScatterDelimiters)

			MyBase.New(p_DelimiterCollection.Graph)
			m_DelimiterCollection = p_DelimiterCollection

			' Raised so check events fired during designer initialization and localization don't
			' run ConfigureControl before the page is bound.
			Me.PreventRecursion = True
			InitializeComponent()
			LocalizeControl()

			Me.PreventRecursion = False
		End Sub

		Private Sub LocalizeControl()
			AssignControlText(Me.LabelFont)
			AssignControlText(Me.LabelColor)
			AssignControlText(Me.CheckBoxDisplayDelimiters)
			AssignControlText(Me.PalGroupFormatting)
			AssignControlText(Me.LabelNumDelimitedCurves)
			' The formatting group's first header button is the automatic-formatting toggle; its
			' caption comes from the shared common strings instead of this page's resource keys.
			Me.PalGroupFormatting.CustomHeaderButtons.Item(0).Properties.Caption = Graph.AppContext.CommonString(CommonString.Automatic, Nothing, Nothing, Nothing)
		End Sub

		Private Sub AssignControlText(ByVal p_Control As Control)
			' The resource key is built from the control name, with "PalGroup" mapped to "Label",
			' so PalGroupFormatting reads the key ending in LabelFormatting.
			p_Control.Text = Graph.GetString("OptionsDialog_DistributionDelimiterTab_ControlCaption_" + p_Control.Name.Replace("PalGroup", "Label"))
		End Sub

		Public Overrides Function ActivateContext(ByVal contextObject As Object) As Boolean

			' Claims both the graph's delimiter collection and any single delimiter belonging to
			' it, selecting this tab; other objects return False.
			If contextObject Is Graph.Delimiters Then

				Dialog.TabControlMain.SelectedTabPage = Me.TabPage
				Return True

			ElseIf TypeOf (contextObject) Is XPDelimiter AndAlso CType(contextObject, XPDelimiter).DelimiterCollection Is Graph.Delimiters Then

				Dialog.TabControlMain.SelectedTabPage = Me.TabPage
				Return True

			End If

			Return False

		End Function

#End Region

#Region " PUT/GET "

		Friend Overrides Sub PutValuesIntoControl()

			' Keeps the Checked assignments below from triggering ConfigureControl mid-load.
			Me.PreventRecursion = True

			With m_DelimiterCollection

				Me.CheckBoxDisplayDelimiters.Checked = .Visible
				Me.TextNumDelimitedCurves.Text = CStr(.NumDelimitedCurves)
				Me.PalGroupFormatting.CustomHeaderButtons.Item(0).Properties.Checked = .FormattingIsAutomatic
				Me.ColorComboDelimiter.Color = .Color
				Me.FontSelectorDelimiter.SelectedFont = .Font

			End With

			Me.PreventRecursion = False

		End Sub

		Friend Overrides Sub GetValuesFromControl()

			With m_DelimiterCollection

				.Visible = Me.CheckBoxDisplayDelimiters.Checked
				' CByte limits the count to 0–255; DoControlValidation checks the text against 0
				' to the graph's maximum curve count.
				.NumDelimitedCurves = CByte(Me.TextNumDelimitedCurves.Text)
				.FormattingIsAutomatic = Me.PalGroupFormatting.CustomHeaderButtons.Item(0).Properties.Checked

				' With automatic formatting on, the stored color and font stay unchanged, so
				' values left in the disabled editors are not saved.
				If (Not .FormattingIsAutomatic) Then

					.Color = Me.ColorComboDelimiter.Color
					.Font = Me.FontSelectorDelimiter.SelectedFont

				End If

			End With

		End Sub

#End Region

#Region " EVENT HANDLING/CONFIGURING FORM "

		Private Sub StateChangeEvent( _
		ByVal sender As Object, _
		ByVal e As System.EventArgs) _
		Handles CheckBoxDisplayDelimiters.CheckedChanged

			If (Not Me.PreventRecursion) Then

				Me.ConfigureControl()

			End If
		End Sub

		Private Sub LabelFormatting_CustomButtonChecked(ByVal sender As Object, ByVal e As BaseButtonEventArgs) _
		Handles PalGroupFormatting.CustomButtonChecked, PalGroupFormatting.CustomButtonUnchecked
			If (Not Me.PreventRecursion) Then
				Me.ConfigureControl()
			End If
		End Sub

		Public Overrides Sub ConfigureControl()

			Dim whetherEnable = Me.CheckBoxDisplayDelimiters.Checked

			Me.LabelNumDelimitedCurves.Enabled = whetherEnable
			Me.TextNumDelimitedCurves.Enabled = whetherEnable

			whetherEnable = Me.CheckBoxDisplayDelimiters.Checked

			Me.PalGroupFormatting.Enabled = whetherEnable
			Me.PalGroupFormatting.CustomHeaderButtons.Item(0).Properties.Enabled = whetherEnable

			' Example: display checked and automatic checked gives True And Not True = False,
			' disabling the color and font editors; unchecking automatic enables them.
			whetherEnable = whetherEnable And Not Me.PalGroupFormatting.CustomHeaderButtons.Item(0).Properties.Checked

			Me.LabelColor.Enabled = whetherEnable
			Me.ColorComboDelimiter.Enabled = whetherEnable
			Me.LabelFont.Enabled = whetherEnable
			Me.FontSelectorDelimiter.Enabled = whetherEnable
			Me.ColorComboDelimiter.DefaultColor = m_DelimiterCollection.AutomaticColor
		End Sub

		''' <summary>
		''' Clicking the disabled color or font editor unchecks automatic formatting if the toggle
		''' is enabled; the resulting Unchecked event reruns ConfigureControl and enables those
		''' editors.
		''' </summary>
		Friend Overrides Sub DisabledControlClicked(ByVal p_Control As Control)

			If (p_Control Is Me.ColorComboDelimiter Or p_Control Is Me.FontSelectorDelimiter) Then

				If Me.PalGroupFormatting.CustomHeaderButtons.Item(0).Properties.Enabled Then _
					Me.PalGroupFormatting.CustomHeaderButtons.Item(0).Properties.Checked = False

			End If

		End Sub

		Protected Overrides Function DoControlValidation(ByRef errControl As Control, ByRef errMsg As String) As Boolean

			' On failure the curve-count text box is returned as errControl and ValidateValue
			' supplies errMsg.
			If Not (Validation.ValidateValue(Graph, TextNumDelimitedCurves.Text, True, 0, Graph.Curves.MaximumAllowed, False, errMsg)) Then
				errControl = TextNumDelimitedCurves
				Return False
			End If

			Return True

		End Function

#End Region

		Public Overrides ReadOnly Property HelpContextString() As String
			Get
				' Help topic key for this page.
				Return "Delimiters"
			End Get
		End Property

    End Class

End Namespace
