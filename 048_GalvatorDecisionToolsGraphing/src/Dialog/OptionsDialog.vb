' Shows a modal, tabbed options dialog for a graph, then either keeps or discards the user's
' edits. The launcher picks an owner window and hands ShowOptionsDialog to the control host's
' StartModalDialog. ShowOptionsDialog creates the dialog, runs DisplayDialog, and in every case
' stops the modal state and disposes the form. DisplayDialog records the graph's current colors
' and lets the graph build its tabs, each holding an OptionsControl. It then has every tab load
' and configure its values before showing the form. On OK every tab is validated, then each writes
' its values back and the graph is marked fully dirty.
Imports Galvator.DecisionTools.Core

Namespace Dialog

	' Summary:
	'     Represents the main dialog for graph options.
	Public NotInheritable Class OptionsDialog

		Public Sub New()
			InitializeComponent()
		End Sub

#Region " Public Events "

		Public Event CurveDeleted(ByVal p_CurveIndex As Integer)

#End Region

#Region " Interface to Parent Window "

		''' <summary>
		''' Lets Friend code raise CurveDeleted to the dialog's subscribers, passing the index
		''' through unchanged.
		''' </summary>
		Friend Sub OnCurveDeleted(ByVal p_CurveIndex As Integer)
			RaiseEvent CurveDeleted(p_CurveIndex)
		End Sub

		''' <summary>
		''' DisplayDialog fills these settings from the graph before the tabs are built, so tab
		''' controls can read them as the starting values.
		''' </summary>
		Friend Property GraphForegroundColor() As Color
			Get
				Return m_GraphForegroundColor
			End Get
			Set(ByVal Value As Color)
				m_GraphForegroundColor = Value
			End Set
		End Property

		Friend Property GraphBackgroundColor() As Color
			Get
				Return m_GraphBackgroundColor
			End Get
			Set(ByVal Value As Color)
				m_GraphBackgroundColor = Value
			End Set
		End Property

		Friend Property GraphPlotAreaColor() As Color
			Get
				Return m_GraphPlotAreaColor
			End Get
			Set(ByVal Value As Color)
				m_GraphPlotAreaColor = Value
			End Set
		End Property

		Friend Property DistributionDisplayFormat() As DistributionDisplayFormat
			Get
				Return m_DistributionDisplayFormat
			End Get
			Set(ByVal Value As DistributionDisplayFormat)
				m_DistributionDisplayFormat = Value
			End Set
		End Property

		Friend Property XAxisLogScale() As Boolean
			Get
				Return m_XAxisLogScale
			End Get
			Set(ByVal Value As Boolean)
				m_XAxisLogScale = Value
			End Set
		End Property

		Friend Property YAxisLogScale() As Boolean
			Get
				Return m_YAxisLogScale
			End Get
			Set(ByVal Value As Boolean)
				m_YAxisLogScale = Value
			End Set
		End Property

#End Region

#Region " Private Variables "

		''' <summary>
		''' Assigned only in DisplayDialog; the Shown, FormClosing and help handlers all dereference
		''' it, so the form must be shown through DisplayDialog.
		''' </summary>
		Private m_Graph As Graph
		Private m_InitialFocusControl As Control

		Private m_GraphForegroundColor As Color
		Private m_GraphBackgroundColor As Color
		Private m_GraphPlotAreaColor As Color
		Private m_DistributionDisplayFormat As DistributionDisplayFormat
		Private m_XAxisLogScale As Boolean
		Private m_YAxisLogScale As Boolean

#End Region

		Public Function DisplayDialog( _
		 ByVal theGraph As Graph, _
		 ByVal owner As IWin32Window, _
		 ByVal contextObject As Object) _
		 As DialogResult

			m_Graph = theGraph

			ButtonOK.Text = m_Graph.GetString("CommonString_CommandButtonText_OK")
			ButtonCancel.Text = m_Graph.GetString("CommonString_CommandButtonText_Cancel")

			Me.Text = m_Graph.GetString("OptionsDialog_WindowCaption")

			' Remember original settings, in case Cancel is pressed
			m_GraphForegroundColor = m_Graph.ForegroundColor
			m_GraphBackgroundColor = m_Graph.BackgroundColor
			m_GraphPlotAreaColor = m_Graph.PlotArea.Color
			' Only distribution graphs carry a display format; for other graphs the field keeps
			' its default value.
			If TypeOf m_Graph Is DistributionGraph Then
				m_DistributionDisplayFormat = CType(m_Graph, DistributionGraph).DistributionDisplayFormat
			End If
			' Help is offered only when a control host exists and its help path is non-empty,
			' matching the checks DoHelp makes.
			ButtonHelp.Visible = (Not m_Graph.ControlHost Is Nothing AndAlso m_Graph.ControlHost.HelpFilePath <> "")


			' The tabs must exist before PutValues, ConfigureDialog and ActivateContext walk them.
			' The font pass comes after so that it reaches the new tab controls.
			m_Graph.ConstructOptionsDialog(Me)
			theGraph.AppContext.ApplyRecommendedFontToFormControls(Me)

			If theGraph.AppContext.Language <> PalLanguageID.Chinese Then
				TabControlMain.Font = New Font("Tahoma", 8.25!)
			End If

			PutValues()
			ConfigureDialog()

			' added to support high resolution
			WinFormUtil.ScaleControlsForHighDPI(Me)

			' Runs after the values are loaded, so a tab that claims the context object sees its
			' filled-in state.
			ActivateContext(contextObject)

			Dim returnCode As DialogResult

			If owner Is Nothing Then
				returnCode = Me.ShowDialog()
			Else
				returnCode = Me.ShowDialog(owner)
			End If

			' GetValues only runs on OK, which ButtonOK_Click allows only after every tab has
			' validated.
			If returnCode = DialogResult.OK Then
				GetValues()
				theGraph.AddDirt(DirtyState.All, InfoPanelDirtyState.None)
			Else
				' Discard changes, forcing a redraw to remove any modified
				' elements (e.g. translucent distributions) with their original 
				' color.
				theGraph.AddDirt(DirtyState.Drawing, InfoPanelDirtyState.None)
			End If

			Return returnCode

		End Function

		Private Sub OptionsDialog_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
			m_Graph.AppContext.PrepareToDisplayModalForm(Me, Container)
		End Sub

		Private Sub OptionsDialog_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
			m_Graph.AppContext.ModalFormClosed(Me)
		End Sub

		''' <summary>
		''' Tabs are visited in order, and within each tab its controls, skipping any that are not
		''' OptionsControl. The first control that accepts the context ends the search; a null
		''' context returns False at once.
		''' </summary>
		Private Function ActivateContext(ByVal contextObject As Object) As Boolean

			If Not contextObject Is Nothing Then

				For Each tabPage As TabPage In TabControlMain.TabPages
					For Each ctrl As Control In tabPage.Controls
						If TypeOf ctrl Is OptionsControl Then
							If CType(ctrl, OptionsControl).ActivateContext(contextObject) Then
								Return True
							End If
						End If
					Next
				Next
			End If

			Return False

		End Function

		Friend Function AddDialogTab(ByVal p_TabName As String, ByVal p_OptionsControl As OptionsControl) As TabPage
			Dim newPage As New TabPage(p_TabName)
			TabControlMain.TabPages.Add(newPage)
			p_OptionsControl.AttachToDialog(Me, newPage, New Point(0, 0))
			Return newPage
		End Function

		Private Sub PutValues()

			For Each tabPage As TabPage In TabControlMain.TabPages
				' The loop variable casts every child, so each control placed on a tab page must
				' be an OptionsControl.
				For Each oc As OptionsControl In tabPage.Controls
					oc.PutValuesIntoControl()
				Next
			Next

		End Sub

		Private Sub GetValues()

			For Each tabPage As TabPage In TabControlMain.TabPages
				For Each oc As OptionsControl In tabPage.Controls
					oc.GetValuesFromControl()
				Next
			Next

		End Sub

		Friend Sub ConfigureDialog()

			For Each tabPage As TabPage In TabControlMain.TabPages
				For Each oc As OptionsControl In tabPage.Controls
					oc.ConfigureControl()
				Next
			Next

		End Sub

		''' <summary>
		''' Stops at the first tab that fails, so later tabs are not validated on that click.
		''' </summary>
		Private Function ValidateDialog() As Boolean

			For Each tabPage As TabPage In TabControlMain.TabPages
				For Each oc As OptionsControl In tabPage.Controls
					If Not oc.ValidateControl() Then
						Return False
					End If
				Next
			Next

			Return True

		End Function

		Private Sub ButtonOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonOK.Click

			' Resetting DialogResult to None keeps the modal form open, so invalid input is never
			' copied back to the graph.
			If Not ValidateDialog() Then
				Me.DialogResult = DialogResult.None
				Exit Sub
			End If

		End Sub

		Private Sub ButtonHelp_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonHelp.Click
			Call DoHelp()
		End Sub

		Private Sub OptionsDialog_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown

			If e.KeyCode = Keys.F1 Then
				e.Handled = True
				Call DoHelp()
			End If

		End Sub

		Private Sub DoHelp()

			If m_Graph.ControlHost Is Nothing Then
				Exit Sub
			End If
			' Help is keyed by the selected tab's first control. A Nothing control gives
			' "GraphOptionsDialog_Generic"; otherwise its HelpContextString is appended to the
			' prefix.
			Dim optionsControl As OptionsControl = CType(TabControlMain.SelectedTab.Controls(0), OptionsControl)

			Dim helpContext As String
			If optionsControl Is Nothing Then
				helpContext = "Generic"
			Else
				helpContext = optionsControl.HelpContextString
			End If

			helpContext = "GraphOptionsDialog_" + helpContext
			If Not m_Graph.ControlHost Is Nothing Then
				m_Graph.ControlHost.DisplayContextHelp(helpContext)
			End If

		End Sub

	End Class

End Namespace

' Summary:
'     This is a class that facilitates launching the options dialog.
Class OptionsDialogLauncher

#Region " Public Methods "

	''' <summary>
	''' When no owner is passed and the graph has a control host, the host's OwnerWindow becomes the
	''' dialog's parent.
	''' </summary>
	Public Sub New( _
	 ByVal p_Graph As Graph, _
	 ByVal p_Owner As IWin32Window, _
	 ByVal p_ContextObject As Object)

		m_Graph = p_Graph
		m_Owner = p_Owner
		m_ContextObject = p_ContextObject

		If m_Owner Is Nothing And Not m_Graph.ControlHost Is Nothing Then
			m_Owner = m_Graph.ControlHost.OwnerWindow
		End If


	End Sub

	''' <summary>
	''' Returns whatever ShowOptionsDialog stored. If the callback has not run by the time
	''' StartModalDialog returns, this is the field's default, DialogResult.None.
	''' </summary>
	Public Function DisplayDialog() As DialogResult

		m_Graph.ControlHost.StartModalDialog(AddressOf ShowOptionsDialog)
		Return m_ReturnCode

	End Function

#End Region

	Friend Sub ShowOptionsDialog()

		Dim dialog As Dialog.OptionsDialog = Nothing

		Try
			dialog = New Dialog.OptionsDialog

			m_ReturnCode = dialog.DisplayDialog(m_Graph, m_Owner, m_ContextObject)

		Catch ex As Exception

			' Any exception from building or showing the dialog is swallowed and reported to the
			' caller only as Abort.
			m_ReturnCode = DialogResult.Abort

		Finally

			' Runs on success and failure alike, so the host always leaves its modal state and the
			' form is released even if construction failed partway.
			m_Graph.ControlHost.StopModalDialog()

			If Not dialog Is Nothing Then
				dialog.Dispose()
			End If

		End Try

	End Sub

#Region " Private Variables "

	Private m_Graph As Graph
	Private m_Owner As IWin32Window
	Private m_ContextObject As Object
	Private m_ReturnCode As DialogResult

#End Region

End Class '/OptionsDialogLauncher
