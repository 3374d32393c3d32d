' Edits one copula-based correlation definition in a modal dialog inside Excel, and writes the
' result back to the workbook model only when OK passes validation. ShowWindow copies the
' definition into private state: matrix, dimension count, copula type and cloned attachment
' instances. Every later edit funnels through UpdateWindow, which re-reads the top-panel controls
' in UpdateWindow_ReadCopula and redraws only what m_DirtyState flags. The grid view draws
' marginal histograms and sampled copula scatter plots per matrix cell; the attachment editor
' shows one column per instance and one row per copula position. m_PreventEvents keeps control
' handlers quiet while code itself changes controls.
Option Explicit On
Option Strict On

Imports Microsoft.Office.Interop
Imports Galvator.DecisionTools.Core
Imports Galvator.DecisionTools.Graphing

Friend Class DefineCopulaWindow
    Inherits System.Windows.Forms.Form

	'--------------------------------------------------------------------
	'--------------------------------------------------------------------
	'This window manages both creating and modifying a copula.
	'
	'There are two basic views. The grid view contains a grid of 2D plots of marginal vs. joint distributions
	'(when appropriate) or scatter plots of the copula samples. The attachment editor view allows the user 
	'to add/remove inputs from instances, resize the copula (if applicable), etc. The user can switch between views
	'at any time. Both views share the same top panel.
	'
	'Within the attachment editor view, the user can also create and delete instances. Two different instances
	'may be attached to different distributions or overlay the same distribution at different location in the
	'copula. (For example, they may overlay the top half of one distribution and the bottom half of another) In
	'the grid view, the displayed input references the currently selected instance.
	'--------------------------------------------------------------------
	'--------------------------------------------------------------------
	<Flags()> _
	Private Enum DirtyState
		''' <summary>
		''' Bit flags OR-ed together by UpdateWindow until the next repaint, so several changes can
		''' be served by one pass; for example CopulaChanged Or AttachmentConfigurationChanged is
		''' &amp;H0C. All sets every bit, so every branch in UpdateWindow and its view updaters
		''' fires.
		''' </summary>
		None = &H00
		ActiveViewChanged = &H01 'Swapped from Grid to Attachment Editor view or vice versa.
		ActiveInstanceChanged = &H02 'Active instance changed (for gridview N vs N views)
		CopulaChanged = &H04 ' Selected type changed; std parameter changed; correl assumptions changed; empirical source range changed
		AttachmentConfigurationChanged = &H08 'Attached inputs; detached inputs; view instances; add instance; delete instance; rename instance
		AttachmentCellsChanged = &H10 'simply a cell in the grid changed (only used to repaint for names)

		All = &HFFFFFFFF
	End Enum
	''' <summary>
	''' Result of UpdateWindow_ReadCopula, kept in m_ValidationState. Any value other than Valid
	''' hides both views, shows PanelErrorView with the matching text and blocks OK in
	''' ValidateDialog.
	''' </summary>
	Private Enum CopulaValidationState
		Valid = 0
		StandardParameterOutOfRange
		StandardParameterMustBeInteger
		InvalidEmpiricalSourceRange
		EmpiricalSourceRangeTooFewColumns
		EmpiricalSourceRangeTooManyColumns
		EmpiricalSourceRangeHasBlanks
		EmpiricalSourceRangeHasNonNumericValues
	End Enum
	''' <summary>
	''' Which bottom panel is active. None is also passed to DisplayDialogError to mean "do not
	''' switch views".
	''' </summary>
	Private Enum DialogView
		None = 0
		CorrelationGrid
		AttachementEditor
	End Enum

	'------------------------------
	'Constants
	'------------------------------
    Private Const NUM_DISPLAY_SAMPLES As Integer = 1000

	'------------------------------
	'State Variables
	'------------------------------
	Private m_CorrelationScan As CorrelationScan
	''' <summary>
	''' The definition being edited. It is only changed at the end: WriteToModel when the result is
	''' OK, or DeleteFromModel when the result is Abort.
	''' </summary>
	Private m_SourceDefinition As CorrelationDefinition
	''' <summary>
	''' Warnings collected while loading, such as an asymmetric matrix or duplicate attachments,
	''' joined by blank lines and shown once the form is on screen.
	''' </summary>
	Private m_DeferredTextMessage As String = ""

	''' <summary>
	''' Drives which panel is shown, which help topic opens and whether the instance selector and
	''' matrix-check button are visible.
	''' </summary>
	Private m_ActiveView As DialogView
	''' <summary>
	''' Instance whose attachments feed the grid-view captions and marginal distributions; it must
	''' stay a member of m_AttachmentInstances (DeleteInstance resets it when it is removed).
	''' </summary>
	Private m_DisplayInstance As CorrelationAttachmentInstance
	''' <summary>
	''' Set only when CopulaChanged is processed, so it keeps the last result until the copula
	''' controls change again.
	''' </summary>
	Private m_ValidationState As CopulaValidationState

	''' <summary>
	''' Working copy of the copula settings, read from the controls by UpdateWindow_ReadCopula and
	''' used by ApplyChangesToDefinition; m_MatrixValues is an m_NumDimensions-square array, or
	''' Nothing until an elliptical type needs one.
	''' </summary>
	Private m_CopulaType As CopulaType
	Private m_CopulaStdParameter As Double
	Private m_NumDimensions As Integer
	Private m_MatrixValues(,) As Double

	''' <summary>
	''' Sample matrix from the empirical copula, indexed (sample, dimension) with
	''' NUM_DISPLAY_SAMPLES rows; filled only when the empirical type is read.
	''' </summary>
	Private m_EmpiricalRawCopulaSamples(,) As Double

	''' <summary>
	''' Instances being edited; position numbers inside an instance are 1-based while grid rows are
	''' 0-based.
	''' </summary>
	Private m_AttachmentInstances As CorrelationAttachmentInstanceCollection

	''' <summary>
	''' Small state machine shared by the coefficient editor handlers and TimerCoefficientEditor.
	''' The timer acts on state 1 (show) and 2 (commit), then always resets to 0. ValueChanged
	''' writes into the matrix only in state 0, so values set by code while showing or hiding the
	''' editor are ignored.
	''' </summary>
	Private m_CoefficientEditorFocusState As Integer = 0 '0 - not visible; 1 - will become visible; 2 - will lose focus; 3 - clicked in control; 4 - will gain focus 
	Private m_CoefficientEditorRow As Integer
	Private m_CoefficientEditorColumn As Integer
	Private m_CoefficientEditorValueWasChanged As Boolean
	Private m_CoefficientEditorStartValue As Double

	''' <summary>
	''' Pending repaint flags, cleared at the end of each non-delayed UpdateWindow.
	''' </summary>
	Private m_DirtyState As DirtyState

	Private m_ContextMenu As ContextMenu

	''' <summary>
	''' Design-time positions of the display-instance label and combo, saved before layout changes
	''' so they can be put back when the empirical controls are visible.
	''' </summary>
	Private m_ComboDisplayInstanceDefaultLocation As Point
	Private m_LabelDisplayInstanceDefaultLocation As Point

	''' <summary>
	''' True while code sets control values, so the SelectedIndexChanged, ValueChanged and similar
	''' handlers return at once instead of calling UpdateWindow again.
	''' </summary>
	Private m_PreventEvents As Boolean

#Region " Windows Form Designer generated code "

	'--------------------------------------------------------------------
	'--------------------------------------------------------------------
	Public Sub New()
		MyBase.New()

		'This call is required by the Windows Form Designer.
		InitializeComponent()
	End Sub

#End Region


	'--------------------------------------------------------------------
	'--------------------------------------------------------------------
    Public Function ShowWindow(ByVal p_CorrelationScan As CorrelationScan, _
                               ByVal p_SourceDefinition As CorrelationDefinition) As Boolean
        ' Returns True only when the user pressed OK and the changes were written; an invalid
        ' source definition is reported and returns False before the form is shown.
        Try
            If p_CorrelationScan Is Nothing Then Throw New ArgumentNullException("CorrelationScan")
            If p_SourceDefinition Is Nothing Then Throw New ArgumentOutOfRangeException("SourceDefinition")
            If p_SourceDefinition.CorrelationMethod <> CorrelationMethod.Copula Then Throw New ArgumentException("SourceDefinition must be a copula.")
            If p_SourceDefinition.ValidationStatus <> CorrelationDefinitionStatus.ValidDefinition Then
                DisplayProgramMessage(GetWindowString("MessageText_InvalidCopulaDefinition", p_SourceDefinition.ValidationText))
                Return False
            End If

            ' From here on the window owns these references; the Finally block disposes the form
            ' whatever the outcome.
            m_CorrelationScan = p_CorrelationScan
            m_SourceDefinition = p_SourceDefinition

            m_DirtyState = DirtyState.None
            m_ActiveView = DialogView.CorrelationGrid

            'Prep a few controls so they are properly sized/located on the first repaint
            ImageGrid.Location = New Point(0, 0)
            ' ImageGrid fills the grid panel, and the interpolation checkbox takes the
            ' standard-parameter label's slot, because the two are never visible together (one is
            ' for the empirical type, the other for parametric types).
            ImageGrid.Size = PanelCorrelationGridView.Size
            CheckAllowInterpolation.Location = LabelStdParameter.Location
            m_LabelDisplayInstanceDefaultLocation = LabelDisplayInstance.Location
            m_ComboDisplayInstanceDefaultLocation = ComboDisplayInstance.Location

            ' Events stay off while the copula combo, up-down and checkbox are loaded, so no
            ' UpdateWindow runs on half-loaded state.
            m_PreventEvents = True

            'Load the definition into our window state variables

            m_MatrixValues = m_SourceDefinition.MatrixValues
            m_NumDimensions = m_SourceDefinition.NumDimensions

            TextName.Text = m_SourceDefinition.Name
            ExcelSelectorLocation.Text = ExcelUtil.RangeToDialogDisplayString(m_SourceDefinition.ExpandedRange)


            ' The combos must be filled before SelectedItem is set, and m_NumDimensions must
            ' already be set because it decides which combo is active.
            Me.ComboCopulaType_InitializeControls()
            Me.ComboCopulaType_SelectedItem = m_SourceDefinition.CopulaType
            UDStdParameter.Value = CDec(m_SourceDefinition.CopulaStdParameter)

            If m_SourceDefinition.CopulaType = CopulaType.Empirical Then
                CheckAllowInterpolation.Checked = m_SourceDefinition.CopulaEmpiricalInterpolationAllowed
                ExcelSelectorEmpiricalSource.Text = ExcelUtil.RangeToDialogDisplayString(m_SourceDefinition.EmpiricalCopulaSourceRange)
            Else
                CheckAllowInterpolation.Checked = True
            End If

            m_PreventEvents = False

            'Make the matrix symmetric with a unit diagonal

            Dim symmetricError As Boolean = False
            If m_MatrixValues IsNot Nothing Then
                For iRow As Integer = 0 To m_NumDimensions - 1
                    m_MatrixValues(iRow, iRow) = 1.0
                    For iCol As Integer = 0 To iRow - 1
                        Dim upperCoeff As Double = m_MatrixValues(iRow, iCol)
                        Dim lowerCoeff As Double = m_MatrixValues(iCol, iRow)
                        Dim value As Double

                        If Double.IsNaN(upperCoeff) Then
                            If Double.IsNaN(lowerCoeff) Then
                                value = Double.NaN
                            Else
                                value = lowerCoeff
                            End If
                        ElseIf Double.IsNaN(lowerCoeff) Then
                            value = upperCoeff
                        ElseIf lowerCoeff <> upperCoeff Then
                            value = upperCoeff
                            symmetricError = True
                        Else
                            value = upperCoeff
                        End If

                        m_MatrixValues(iRow, iCol) = value
                        m_MatrixValues(iCol, iRow) = value
                    Next
                Next
            End If
            If symmetricError Then
                If m_DeferredTextMessage <> "" Then m_DeferredTextMessage &= vbCrLf & vbCrLf
                m_DeferredTextMessage &= GetWindowString("MessageText_MatrixNotSymmetric")
            End If


            'copy the instance collection from the definition and ensure 1:1 attachment, if appropriate
            m_AttachmentInstances = m_SourceDefinition.Attachments.Clone
            If m_AttachmentInstances.RemoveDuplicateAttachments Then
                If m_DeferredTextMessage <> "" Then m_DeferredTextMessage &= vbCrLf & vbCrLf
                m_DeferredTextMessage &= GetWindowString("MessageText_MultipleInputsAssignToSameCopulaPosition")
            End If

            ' At least one instance is guaranteed, so Item(0), m_DisplayInstance and grid column 0
            ' are always valid.
            If m_AttachmentInstances.Count = 0 Then m_AttachmentInstances.Add(New CorrelationAttachmentInstance(""))
            m_DisplayInstance = m_AttachmentInstances.Item(0)

            'Setup control state for "Adding" vs. "Modifying"
            ButtonDeleteCopula.Enabled = Not m_SourceDefinition.IsNewDefinition

            'Update window state & populate controls
            Me.LocalizeForm()
            WinFormUtil.ScaleControlsForHighDPI(CType(Me, System.Windows.Forms.Form))
            Me.UpdateWindow(DirtyState.All, False)

            Root.AppContext.PrepareToDisplayModalForm(Me, Me.Container)

            Me.ShowDialog(ExcelUtil.ApplicationWin32Window(Root.ExcelApplication))

            Root.AppContext.ModalFormClosed(Me)

            ' Cancel and any other result discard the edits. Abort deletes the existing definition
            ' from the model. OK rebuilds the definition from window state; ButtonOK_Click has
            ' already kept the form open if validation failed.
            Select Case Me.DialogResult
            Case Windows.Forms.DialogResult.Cancel
                Return False

            Case Windows.Forms.DialogResult.Abort
                m_SourceDefinition.DeleteFromModel()
                Return False

            Case Windows.Forms.DialogResult.OK
                Me.ApplyChangesToDefinition(m_SourceDefinition)
                Return True

            Case Else
                Return False

            End Select

        Finally
            Me.Dispose()
            ' The context menu is created on demand by ButtonInstances_Click and is not a designer
            ' component, so it is disposed here.
            If m_ContextMenu IsNot Nothing Then m_ContextMenu.Dispose() : m_ContextMenu = Nothing
        End Try
    End Function
    Private Sub ViewCopulaWindow_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Shown
        ' Shown fires once the dialog is visible, so load-time warnings appear over the window
        ' rather than before it.
        If m_DeferredTextMessage <> "" Then DisplayDialogMessage(Me, m_DeferredTextMessage)
    End Sub

	'--------------------------------------------------------------------
	'--------------------------------------------------------------------
	Private Sub ApplyChangesToDefinition(ByVal p_Definition As CorrelationDefinition)

		' Builds a fresh definition of the classification that matches m_CopulaType from the
		' working state, then lets WriteToModel replace the source definition with it. Archimedean
		' types take only a dimension count and parameter, elliptical types take the matrix, and
		' the empirical type takes its source range and interpolation flag.
		Dim copulaName As String = Trim(TextName.Text)
		Dim destRange As Excel.Range = ExcelUtil.RangeFromDialogDisplayString(ExcelSelectorLocation.Text, Root.ExcelApplication)
		Dim empiricalSourceRange As Excel.Range = ExcelUtil.RangeFromDialogDisplayString(ExcelSelectorEmpiricalSource.Text, Root.ExcelApplication)

		Dim newDefinition As CorrelationDefinition = Nothing

		Select Case CopulaUtil.CopulaTypeClassification(m_CopulaType)
		Case CopulaClassification.Archimedean
			newDefinition = CorrelationDefinition.CreateNewArchimedeanCopula(copulaName, destRange, m_CopulaType, m_NumDimensions, m_CopulaStdParameter, m_AttachmentInstances)
		Case CopulaClassification.Elliptical
			newDefinition = CorrelationDefinition.CreateNewEllipticalCopula(copulaName, destRange, m_CopulaType, m_MatrixValues, m_CopulaStdParameter, m_AttachmentInstances)
		Case CopulaClassification.Empirical
			newDefinition = CorrelationDefinition.CreateNewEmpiricalCopula(copulaName, destRange, empiricalSourceRange, CheckAllowInterpolation.Checked, m_AttachmentInstances)
		End Select

		newDefinition.WriteToModel(m_SourceDefinition)

	End Sub

#Region "Generic Window State, like translated window text"

	'--------------------------------------------------------------------
	'--------------------------------------------------------------------
	Private Function GetWindowString(ByVal p_RelativeIDString As String, Optional ByVal p_Arg0 As Object = Nothing, Optional ByVal p_Arg1 As Object = Nothing, Optional ByVal p_Arg2 As Object = Nothing) As String
		' All keys are prefixed with the window name; for example "WindowCaption" is looked up as
		' "DefineCopulaWindow_WindowCaption". Up to three arguments are passed on for
		' placeholders.
		Return General.GetResourceString("DefineCopulaWindow_" & p_RelativeIDString, p_Arg0, p_Arg1, p_Arg2)
	End Function
	Private Sub AssignControlText(ByVal p_Control As System.Windows.Forms.Control)
        ' The resource key is built from the control's Name; for example LabelName reads
        ' "DefineCopulaWindow_ControlCaption_LabelName", so renaming a control also requires
        ' renaming its resource.
        p_Control.Text = GetWindowString("ControlCaption_" & p_Control.Name)
	End Sub

	'--------------------------------------------------------------------
	'--------------------------------------------------------------------
	Private Sub LocalizeForm()

		Me.Text = GetWindowString("WindowCaption")

        AssignControlText(Me.CheckAllowInterpolation)
        AssignControlText(Me.LabelDisplayInstance)
        AssignControlText(Me.LabelEmpiricalSource)
        AssignControlText(Me.LabelStdParameter)
        AssignControlText(Me.LabelCopulaType)
        AssignControlText(Me.LabelLocation)
        AssignControlText(Me.LabelName)
        AssignControlText(Me.ButtonInstances)
        AssignControlText(Me.ButtonResize)
        AssignControlText(Me.ButtonDetachInputs)
        AssignControlText(Me.ButtonAttach)
        AssignControlText(Me.ButtonDeleteCopula)

		' OK, Cancel and Help use shared strings instead of window-specific keys.
		Me.ButtonOK.Text = GetCommonString(CommonString.COMMON_OK)
		Me.ButtonCancel.Text = GetCommonString(CommonString.COMMON_CANCEL)
		Me.ToolTips.SetToolTip(Me.ButtonHelp, GetCommonString(CommonString.COMMON_HELP))

        Me.ToolTips.SetToolTip(Me.OptionCorrelationGridView, GetWindowString("TooltipText_OptionCorrelationGridView"))
        Me.ToolTips.SetToolTip(Me.OptionAttachmentEditorView, GetWindowString("TooltipText_OptionAttachmentEditorView"))
        Me.ToolTips.SetToolTip(Me.ButtonCheckMatrixConsistency, GetWindowString("TooltipText_ButtonCheckMatrixConsistency"))

        ' The font is applied after all texts are set so the recommended font covers every
        ' captioned control.
        Root.AppContext.ApplyRecommendedFontToFormControls(Me)

    End Sub

#End Region

#Region "Window State and Updating"

	'--------------------------------------------------------------------
	'--------------------------------------------------------------------
	Private Sub TimerDelayedUpdate_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles TimerDelayedUpdate.Tick
		' One-shot timer: it is turned off first, then accumulated dirty flags are processed with
		' nothing new added.
		TimerDelayedUpdate.Enabled = False
		Me.UpdateWindow(DirtyState.None, False)
	End Sub

	'--------------------------------------------------------------------
	'--------------------------------------------------------------------
	Private Sub UpdateWindow(ByVal p_DirtToAdd As DirtyState, ByVal p_DelayedUpdate As Boolean)

		'Add dirty states until we get a chance to do the delayed update
		m_DirtyState = m_DirtyState Or p_DirtToAdd

		If p_DelayedUpdate = True Then
			' Turning the timer off and on restarts its interval, so the repaint waits until
			' changes stop arriving.
			TimerDelayedUpdate.Enabled = False
			TimerDelayedUpdate.Enabled = True
			Exit Sub
		End If

		m_PreventEvents = True

		'We do the dirty states in order.

		If (m_DirtyState And DirtyState.CopulaChanged) <> 0 Then m_ValidationState = Me.UpdateWindow_ReadCopula

		' The top panel height changes with the copula type and the instance selector, so the
		' three bottom panels are relocated to fill the space between PanelTop and PanelBottom
		' with a 2-pixel gap each side.
		If (m_DirtyState And (DirtyState.ActiveInstanceChanged Or DirtyState.ActiveViewChanged Or DirtyState.CopulaChanged Or DirtyState.AttachmentConfigurationChanged)) <> 0 Then
			Me.UpdateWindow_TopPanel()
			Dim pnlLoc As New Point(PanelTop.Left, PanelTop.Bottom + 2)
			Dim pnlSize As New Size(PanelTop.Width, PanelBottom.Top - pnlLoc.Y - 2)
			PanelCorrelationGridView.Location = pnlLoc : PanelCorrelationGridView.Size = pnlSize
			PanelAttachmentEditorView.Location = pnlLoc : PanelAttachmentEditorView.Size = pnlSize
			PanelErrorView.Location = pnlLoc : PanelErrorView.Size = pnlSize
		End If

		' Exactly one bottom panel is visible: the error panel whenever validation fails,
		' otherwise the panel for m_ActiveView.
		PanelCorrelationGridView.Visible = If(m_ActiveView = DialogView.CorrelationGrid, True, False) And If(m_ValidationState = CopulaValidationState.Valid, True, False)
		PanelAttachmentEditorView.Visible = If(m_ActiveView = DialogView.AttachementEditor, True, False) And If(m_ValidationState = CopulaValidationState.Valid, True, False)
		PanelErrorView.Visible = If(m_ValidationState = CopulaValidationState.Valid, False, True)

		' The view updaters read m_DirtyState, so it must not be cleared until after they run.
		If m_ValidationState = CopulaValidationState.Valid Then
			Select Case m_ActiveView
			Case DialogView.CorrelationGrid : UpdateWindow_CorrelationGridView()
			Case DialogView.AttachementEditor : Me.UpdateWindow_AttachmentEditorView()
			End Select
		Else
			Me.UpdateWindow_ErrorView()
		End If

		' While the copula is invalid, both view options are disabled and unchecked, so the user
		' must fix the error shown before switching views.
		OptionCorrelationGridView.Enabled = If(m_ValidationState = CopulaValidationState.Valid, True, False)
		OptionAttachmentEditorView.Enabled = If(m_ValidationState = CopulaValidationState.Valid, True, False)

		OptionCorrelationGridView.Checked = If(m_ValidationState = CopulaValidationState.Valid And m_ActiveView = DialogView.CorrelationGrid, True, False)
		OptionAttachmentEditorView.Checked = If(m_ValidationState = CopulaValidationState.Valid And m_ActiveView = DialogView.AttachementEditor, True, False)

		ButtonCheckMatrixConsistency.Visible = If(m_ActiveView = DialogView.CorrelationGrid And CopulaUtil.CopulaTypeClassification(m_CopulaType) = CopulaClassification.Elliptical, True, False)

		m_DirtyState = DirtyState.None

		m_PreventEvents = False

	End Sub

	'--------------------------------------------------------------------
	'--------------------------------------------------------------------
	Private Function UpdateWindow_ReadCopula() As CopulaValidationState
		' Returns at the first failed check and leaves the remaining state variables as they were.
		' For the empirical type, the source range must parse, have 2 to NUM_DISPLAY_SAMPLES
		' columns (2 to 1000) and contain only numbers.
		m_CopulaType = ComboCopulaType_SelectedItem

		If m_CopulaType = CopulaType.Empirical Then
			Dim sourceRange As Excel.Range = ExcelUtil.RangeFromDialogDisplayString(ExcelSelectorEmpiricalSource.Text, Root.ExcelApplication)
			If sourceRange Is Nothing Then Return CopulaValidationState.InvalidEmpiricalSourceRange
			If sourceRange.Columns.Count < 2 Then Return CopulaValidationState.EmpiricalSourceRangeTooFewColumns
			If sourceRange.Columns.Count > NUM_DISPLAY_SAMPLES Then Return CopulaValidationState.EmpiricalSourceRangeTooManyColumns

			Dim hasBlanks As Boolean
			Dim hasNonNumericValues As Boolean
			Dim sourceValues(,) As Double = ExcelUtil.RangeGet2DDoubleArray(sourceRange, False, hasBlanks, hasNonNumericValues)
			If hasBlanks Then Return CopulaValidationState.EmpiricalSourceRangeHasBlanks
			If hasNonNumericValues Then Return CopulaValidationState.EmpiricalSourceRangeHasNonNumericValues

			' Builds the empirical copula from the sheet values and draws NUM_DISPLAY_SAMPLES
			' samples with a fixed seed of 1, so redraws show the same points. The dimension count
			' then follows the source column count; for example a 3-column range gives 3
			' dimensions.
			Dim empiricalCopula As New Copula(sourceValues, CheckAllowInterpolation.Checked)
			m_EmpiricalRawCopulaSamples = empiricalCopula.GenerateSamples(NUM_DISPLAY_SAMPLES, RandomNumberGenerator.Standard, 1, False)
			ChangeDimensionality(sourceRange.Columns.Count)
		Else
			' An elliptical type needs a matrix; if there is none, for example after switching
			' from an Archimedean type, the identity matrix of the current size is used.
			If CopulaUtil.CopulaTypeClassification(m_CopulaType) = CopulaClassification.Elliptical And m_MatrixValues Is Nothing Then
				m_MatrixValues = DefaultMatrix(m_NumDimensions)
			End If
			If CopulaUtil.CopulaHasStdArgument(m_CopulaType) Then
				Dim minValue As Double = CopulaUtil.CopulaMinimumStdArgument(m_CopulaType)
				Dim maxValue As Double = CopulaUtil.CopulaMaximumStdArgument(m_CopulaType)
				' The up-down value is checked against the type's allowed range; out of range or
				' NaN fails validation. StudentT rounds it, for example 4.6 becomes 5.0, and
				' UpdateWindow_TopPanel writes the rounded value back into the control.
				m_CopulaStdParameter = CDbl(UDStdParameter.Value)
				If Double.IsNaN(m_CopulaStdParameter) OrElse (m_CopulaStdParameter < minValue Or m_CopulaStdParameter > maxValue) Then
					Return CopulaValidationState.StandardParameterOutOfRange
				End If
				If m_CopulaType = CopulaType.StudentT Then m_CopulaStdParameter = Math.Round(m_CopulaStdParameter)
			End If
		End If

		Return CopulaValidationState.Valid
	End Function

	'--------------------------------------------------------------------
	'--------------------------------------------------------------------
	Private Sub UpdateWindow_TopPanel()
		' Shows the combo that matches the current dimension count before the rest of the panel is
		' laid out.
		ComboCopulaType_Update()

		Dim hasStdArgument As Boolean = CopulaUtil.CopulaHasStdArgument(m_CopulaType)
		LabelStdParameter.Visible = hasStdArgument
		UDStdParameter.Visible = hasStdArgument
		If hasStdArgument Then
			' Archimedean and StudentT labels take a type-specific leading character through a
			' format argument; other parametric types use the plain caption.
			If CopulaUtil.CopulaTypeClassification(m_CopulaType) = CopulaClassification.Archimedean Then
				LabelStdParameter.Text = GetWindowString("ControlCaption_LabelStdParameterWithLeadingCharacter", ChrW(&H3B8))
			ElseIf m_CopulaType = CopulaType.StudentT Then
				LabelStdParameter.Text = GetWindowString("ControlCaption_LabelStdParameterWithLeadingCharacter", ChrW(&H3BD))
			Else
				LabelStdParameter.Text = GetWindowString("ControlCaption_LabelStdParameter")
			End If

			If m_ValidationState = CopulaValidationState.StandardParameterOutOfRange Or m_ValidationState = CopulaValidationState.StandardParameterMustBeInteger Then
				UDStdParameter.ForeColor = Color.Red
			Else
				UDStdParameter.ForeColor = SystemColors.WindowText
			End If

			' StudentT uses whole steps with no decimals, and the rounded parameter is written
			' back so the control matches what is used. Other types step by 0.1 and show 5
			' decimals.
			If m_CopulaType = CopulaType.StudentT Then
				UDStdParameter.Increment = 1D
				UDStdParameter.DecimalPlaces = 0
				UDStdParameter.Value = CDec(m_CopulaStdParameter)
			Else
				UDStdParameter.Increment = 0.1D
				UDStdParameter.DecimalPlaces = 5
			End If
		End If

		Dim isEmpirical As Boolean = m_CopulaType = CopulaType.Empirical
		CheckAllowInterpolation.Visible = isEmpirical
		LabelEmpiricalSource.Visible = isEmpirical
		ExcelSelectorEmpiricalSource.Visible = isEmpirical
		CheckAllowInterpolation.Visible = isEmpirical

		' Any empirical-source failure colours the range selector red; the error panel carries the
		' message text.
		If m_ValidationState = CopulaValidationState.InvalidEmpiricalSourceRange Or _
		   m_ValidationState = CopulaValidationState.EmpiricalSourceRangeTooFewColumns Or _
		   m_ValidationState = CopulaValidationState.EmpiricalSourceRangeTooManyColumns Or _
		   m_ValidationState = CopulaValidationState.EmpiricalSourceRangeHasBlanks Or _
		   m_ValidationState = CopulaValidationState.EmpiricalSourceRangeHasNonNumericValues Then
			ExcelSelectorEmpiricalSource.ForeColor = Color.Red
		Else
			ExcelSelectorEmpiricalSource.ForeColor = SystemColors.WindowText
		End If

		' The instance selector appears only in the grid view and only when there are at least two
		' instances to choose from. The combo is refilled on every pass so it reflects added,
		' deleted or renamed instances.
		Dim showDisplayInstance As Boolean = m_ActiveView = DialogView.CorrelationGrid And m_AttachmentInstances.Count > 1
		LabelDisplayInstance.Visible = showDisplayInstance
		ComboDisplayInstance.Visible = showDisplayInstance
		ComboDisplayInstance_PopulateControl(m_AttachmentInstances)
		ComboDisplayInstance_SelectedItem = m_DisplayInstance

		' For parametric types the empirical-source row is hidden, so the instance selector moves
		' up into its slot; for the empirical type it keeps its designer position below that row.
		If showDisplayInstance Then
			If isEmpirical Then
				LabelDisplayInstance.Location = m_LabelDisplayInstanceDefaultLocation
				ComboDisplayInstance.Location = m_ComboDisplayInstanceDefaultLocation
			Else
				LabelDisplayInstance.Location = LabelEmpiricalSource.Location
				ComboDisplayInstance.Location = ExcelSelectorEmpiricalSource.Location
			End If
		End If

		' The panel height is the bottom of its lowest visible row plus 6 pixels: the instance
		' selector, else the empirical source selector, else the copula combo.
		If showDisplayInstance Then
			PanelTop.Height = ComboDisplayInstance.Bottom + 6
		ElseIf isEmpirical Then
			PanelTop.Height = ExcelSelectorEmpiricalSource.Bottom + 6
		Else
			PanelTop.Height = ComboCopulaType_ActiveControl.Bottom + 6
		End If
	End Sub

	'--------------------------------------------------------------------
	'--------------------------------------------------------------------
	Private Sub UpdateWindow_CorrelationGridView()
		' A view or instance switch rebuilds the grid captions, since they name the display
		' instance's inputs. A copula change keeps the layout and only refreshes the images.
		' Events are let through during the refresh, then the caller's flag is restored.
		If (m_DirtyState And DirtyState.ActiveViewChanged) <> 0 Or (m_DirtyState And DirtyState.ActiveInstanceChanged) <> 0 Then
			ImageGrid_Configure()
		ElseIf (m_DirtyState And DirtyState.CopulaChanged) <> 0 Then
			Dim preventEvents As Boolean = m_PreventEvents
			m_PreventEvents = False
			ImageGrid.Refresh(True)
			m_PreventEvents = preventEvents
		End If
	End Sub

	'--------------------------------------------------------------------
	'--------------------------------------------------------------------
	Private Sub UpdateWindow_AttachmentEditorView()
		' Instance or dimension changes rebuild the grid columns and rows; a cell-only change just
		' repaints so CellValueNeeded supplies new text.
		If (m_DirtyState And DirtyState.ActiveViewChanged) <> 0 Or (m_DirtyState And DirtyState.AttachmentConfigurationChanged) <> 0 Then
			GridAttachments_ConfigureControl(m_AttachmentInstances)
		ElseIf (m_DirtyState And DirtyState.ActiveViewChanged) <> 0 Or (m_DirtyState And DirtyState.AttachmentCellsChanged) <> 0 Then
			Dim preventEvents As Boolean = m_PreventEvents
			m_PreventEvents = False
			GridAttachments.Refresh()
			m_PreventEvents = preventEvents
		End If

		' Resizing is offered only for types that allow more than two dimensions and not for the
		' empirical type, whose size comes from the source range's column count.
		ButtonResize.Enabled = Not (CopulaUtil.CopulaTypeOnlySupports2D(m_CopulaType) Or m_CopulaType = CopulaType.Empirical)
	End Sub

	'--------------------------------------------------------------------
	'--------------------------------------------------------------------
	Private Sub UpdateWindow_ErrorView()
		LabelError.Text = ValidationMessageFromValidationState(m_ValidationState)
	End Sub

#End Region

#Region "Validation"

#Region "Validate managing function"

	'--------------------------------------------------------------------
	'ProgramSafety:Safe
	'Excel 2003: NoExcelInterface
	'--------------------------------------------------------------------
	Private Function ValidateDialog() As Boolean

		' Checks run from cheapest to most interactive, and the first failure shows its message,
		' moves focus or the view to the problem, and returns False. Some checks can change state
		' on the way: the corrected matrix, the location text and the copula name.
		Dim selectedCopulaType As CopulaType = ComboCopulaType_SelectedItem

		'Read main copula

		If m_ValidationState <> CopulaValidationState.Valid Then
			Me.DisplayDialogError(Me.ValidationMessageFromValidationState(m_ValidationState))
			Return False
		End If

		'Validate matrix

		If CopulaUtil.CopulaTypeClassification(selectedCopulaType) = CopulaClassification.Elliptical Then
			' Only the strict upper triangle is scanned because the editor keeps the matrix
			' symmetric. Each coefficient must be finite and within [-1, 1]; a failure switches to
			' the grid view and selects that cell.
			For iRow As Integer = 0 To m_NumDimensions - 1
				For iCol As Integer = iRow + 1 To m_NumDimensions - 1
					If DoubleUtil.IsFinite(m_MatrixValues(iRow, iCol)) = False OrElse Math.Abs(m_MatrixValues(iRow, iCol)) > 1.0 Then
						DisplayDialogError(GetWindowString("ValidationMessage_InvalidMatrixCoefficient"), ImageGrid, DialogView.CorrelationGrid, iRow, iCol)
						Return False
					End If
				Next
			Next
			' With no explicit request, a Cancel in the consistency query stops validation, while
			' Yes replaces the matrix with the corrected one and No keeps it.
			If Me.CheckMatrixConsistency(False) = False Then Return False
		End If


		Dim empiricalSourceRange As Excel.Range = Nothing
		' The empirical source must be a valid range and must not hold any attached input cell.
		If selectedCopulaType = CopulaType.Empirical Then
			empiricalSourceRange = ExcelUtil.RangeFromDialogDisplayString(ExcelSelectorEmpiricalSource.Text, Root.ExcelApplication)
			If empiricalSourceRange Is Nothing Then
				DisplayDialogError(GetWindowString("QueryPrompt_SpecifyEmpiricalSourceRange"), ExcelSelectorEmpiricalSource, DialogView.None, -1, -1)
				Return False
			End If
			If m_AttachmentInstances.HasAttachmentInRange(empiricalSourceRange) Then
				DisplayDialogError(GetWindowString("ValidationMessage_EmpiricalSourceRangeContainsInputs"), ExcelSelectorEmpiricalSource, DialogView.None, -1, -1)
				Return False
			End If
		End If

		' An empty location is not an error: the user is asked for a range, and dismissing that
		' prompt leaves the dialog open.
		If Trim(ExcelSelectorLocation.Text) = "" Then
			Dim destRange As Excel.Range = ExcelUtil.RangeQueryUser(Root.ExcelApplication, Me, GetWindowString("QueryPrompt_SpecifyCopulaLocation"), _
			 "@RISK", ExcelSelectorLocation.Text, True)
			If destRange Is Nothing Then Return False
			ExcelSelectorLocation.Text = ExcelUtil.RangeToDialogDisplayString(destRange)
		End If

		Dim msg As String = ExcelSelectorLocation.ValidateRange(Root.ExcelApplication, Root.Language, 0, 0, 0, 0, 0, 0, False, False, False)
		If msg <> "" Then DisplayDialogError(msg, ExcelSelectorLocation, DialogView.None, -1, -1) : Return False
		Dim initialRange As Excel.Range = ExcelUtil.RangeFromDialogDisplayString(ExcelSelectorLocation.Text, Root.ExcelApplication)

		' The location is expanded to the size the copula type needs for this many dimensions. It
		' must fit on the sheet, must not contain attached inputs and must not overlap the
		' empirical source.
		Dim requiredXLSize As ExcelUtil.RangeSize = CopulaUtil.RequiredSpreadsheetSize(selectedCopulaType, m_NumDimensions)
		If ExcelUtil.RangeResizeFitsOnSpreadsheet(initialRange, requiredXLSize) = False Then
			DisplayDialogError(GetWindowString("ValidationMessage_CopulaWillNotFitOnSpreadsheet"), ExcelSelectorLocation, DialogView.None, -1, -1)
			Return False
		End If

		Dim xrng As Excel.Range
		xrng = ExcelUtil.RangeResize(initialRange, requiredXLSize.NumRows, requiredXLSize.NumColumns)

		If m_AttachmentInstances.HasAttachmentInRange(xrng) Then
			DisplayDialogError(GetWindowString("ValidationMessage_CopulaRangeContainsInputs"), ExcelSelectorLocation, DialogView.None, -1, -1)
			Return False
		End If

		If selectedCopulaType = CopulaType.Empirical AndAlso ExcelUtil.RangesOverlap(empiricalSourceRange, xrng) Then
			DisplayDialogError(GetWindowString("ValidationMessage_CopulaRangeOverlapsEmpiricalSourceRange"), ExcelSelectorLocation, DialogView.None, -1, -1)
			Return False
		End If

		If ValidateDialog_NeedToAskIfOkToOverwriteCells(xrng) Then
			If DisplayDialogOKCancelQuery(Me, GetWindowString("ConfirmationMessage_OKToOverwriteCells")) = False Then Return False
		End If


		' The name check is skipped only when both the name and the workbook are unchanged.
		' Otherwise an illegal name may be made legal after a Yes, and a name already defined in
		' the workbook is rejected.
		Dim cpName As String = Trim(TextName.Text)
		Dim xwkbk As Excel.Workbook = CType(xrng.Worksheet.Parent, Excel.Workbook)
		If cpName = m_SourceDefinition.Name AndAlso m_SourceDefinition.ExcelRange Is Nothing = False AndAlso ExcelUtil.WorkbooksAreTheSame(xwkbk, CType(m_SourceDefinition.ExcelRange.Worksheet.Parent, Excel.Workbook)) Then
			'Name hasn't changed AND workbook hasn't changed
		Else
			If ExcelUtil.DefinedNameIsLegal(xwkbk, cpName) = False Then
				'Name has changed AND illegal in particular workbook
				If DisplayDialogYesNoQuery(Me, GetWindowString("ConfirmationMessage_OKToModifyName", cpName)) = False Then
                    Return False
                Else
                    cpName = ExcelUtil.DefinedNameMakeLegal(cpName)
					TextName.Text = cpName
				End If
			End If
			If ExcelUtil.DefinedNameExists(xwkbk, cpName, True) Then DisplayDialogError(GetWindowString("ValidationMessage_NameAlreadyInUse"), TextName, DialogView.None, -1, -1) : Return False
		End If

		' Attachment positions are 1-based, so the position minus 1 gives the grid row, and the
		' instance index gives the column.
		Dim duplicateAttachmentLocation As CorrelationAttachmentInput = m_AttachmentInstances.HasSameInputAttachedTwice
		If duplicateAttachmentLocation IsNot Nothing Then DisplayDialogError(GetWindowString("ValidationMessage_InputCorrelatedMultipleTimes"), GridAttachments, DialogView.AttachementEditor, duplicateAttachmentLocation.CorrelationPosition - 1, m_AttachmentInstances.IndexOf(duplicateAttachmentLocation.Instance)) : Return False

		Dim var As CorrelationAttachmentInstance = Nothing
		Dim row As Integer = 0
		' Empty positions are allowed after a Yes. A No opens the attachment editor with the first
		' empty cell selected, so the user can fill it.
		If m_AttachmentInstances.HasMissingAttachment(m_NumDimensions, var, row) Then
			If DisplayDialogYesNoQuery(Me, GetWindowString("ConfirmationMessage_EmptyAttachmentPositions")) = False Then
				m_ActiveView = DialogView.AttachementEditor
				Me.UpdateWindow(DirtyState.ActiveViewChanged, False)
				With GridAttachments
					.ClearSelection()
					.Rows(row - 1).Cells(m_AttachmentInstances.IndexOf(var)).Selected = True
				End With
				Return False
			End If
		End If

		Return True

	End Function
	'--------------------------------------------------------------------
	'ProgramSafety:Safe
	'Excel 2003: NoExcelInterface
	'Calls: Counta
	'--------------------------------------------------------------------
	Private Function ValidateDialog_NeedToAskIfOkToOverwriteCells(ByVal p_DestRange As Excel.Range) As Boolean

		' Returns True when the confirmation prompt is needed. Without an existing copula range,
		' or when the new range does not overlap it, the prompt appears only if the destination is
		' not empty.
		If m_SourceDefinition Is Nothing Then
			If ExcelUtil.RangeIsEmpty(p_DestRange) = True Then
				Return False
			Else
				Return True
			End If
		End If

		Dim oldCopulaRange As Excel.Range = m_SourceDefinition.ExpandedRange
		If ExcelUtil.RangesOverlap(oldCopulaRange, p_DestRange) = False Then
			If ExcelUtil.RangeIsEmpty(p_DestRange) = True Then
				Return False
			Else
				Return True
			End If
		End If

		'If we were previously overlapping, we only need to ask if the dest range currently contains non-copula cells
		Dim overlapRange As Excel.Range = Root.ExcelApplication.Intersect(oldCopulaRange, p_DestRange)
		Dim overlapNonEmptyCellCount As Double = Root.ExcelApplication.WorksheetFunction.CountA(overlapRange)
		Dim destRangeNonEmptyCellCount As Double = Root.ExcelApplication.WorksheetFunction.CountA(p_DestRange)

		Return If(destRangeNonEmptyCellCount > overlapNonEmptyCellCount, True, False)

	End Function

#End Region
	'--------------------------------------------------------------------
	'--------------------------------------------------------------------
	Private Function ValidationMessageFromValidationState(ByVal p_ValidationState As CopulaValidationState) As String

		' Maps a failure state to its localized message; the out-of-range message receives the
		' type's minimum and maximum parameter values as arguments.
		Select Case m_ValidationState

		Case CopulaValidationState.Valid
			Return ""

		Case CopulaValidationState.StandardParameterOutOfRange
			Return GetWindowString("ValidationMessage_StandardParameterOutOfRange", CopulaUtil.CopulaMinimumStdArgument(m_CopulaType), CopulaUtil.CopulaMaximumStdArgument(m_CopulaType))

		Case CopulaValidationState.StandardParameterMustBeInteger
			Return GetWindowString("ValidationMessage_StandardParameterMustBeInteger")

		Case CopulaValidationState.InvalidEmpiricalSourceRange
			Return GetWindowString("ValidationMessage_InvalidEmpiricalSourceRange")

		Case CopulaValidationState.EmpiricalSourceRangeTooFewColumns
			Return GetWindowString("ValidationMessage_EmpiricalSourceRangeTooFewColumns")

		Case CopulaValidationState.EmpiricalSourceRangeTooManyColumns
			Return GetWindowString("ValidationMessage_EmpiricalSourceRangeTooManyColumns")

		Case CopulaValidationState.EmpiricalSourceRangeHasBlanks
			Return GetWindowString("ValidationMessage_EmpiricalSourceRangeHasBlanks")

		Case CopulaValidationState.EmpiricalSourceRangeHasNonNumericValues
			Return GetWindowString("ValidationMessage_EmpiricalSourceRangeHasNonNumericValues")

		Case Else
			'Should never hit this line
			Return ""

		End Select

	End Function

	'--------------------------------------------------------------------
	'--------------------------------------------------------------------
    Private Sub DisplayDialogError(ByVal p_Message As String, _
                                   Optional ByVal p_ContextControl As System.Windows.Forms.Control = Nothing, _
                                   Optional ByVal p_DialogView As DialogView = DialogView.None, _
                                   Optional ByVal p_ContextRow As Integer = -1, Optional ByVal p_ContextColumn As Integer = -1)


        ' A view is switched only if one is given and differs from the current view; the full
        ' UpdateWindow runs first so the target panel exists before a cell is selected in it.
        If p_DialogView <> DialogView.None AndAlso p_DialogView <> m_ActiveView Then
            m_ActiveView = p_DialogView
            Me.UpdateWindow(DirtyState.ActiveViewChanged, False)
        End If

        ' A cell is selected only when both coordinates are given, and only for views with a grid;
        ' -1 means no cell.
        If p_ContextRow <> -1 And p_ContextColumn <> -1 Then
            Select Case p_DialogView
                Case DialogView.CorrelationGrid
                    ImageGrid.SelectCell(p_ContextRow, p_ContextColumn)

                Case DialogView.AttachementEditor
                    With GridAttachments
                        .ClearSelection()
                        .Rows(p_ContextRow).Cells(p_ContextColumn).Selected = True
                    End With
            End Select
        End If

        General.DisplayDialogError(Me, p_Message, p_ContextControl)

    End Sub

#End Region


#Region "Copula Combo Box"

	'--------------------------------------------------------------------
	'--------------------------------------------------------------------
	Private Sub ComboCopulaType_InitializeControls()
		' The two combos are laid over the same spot and only one is visible at a time. The
		' bivariate and multivariate lists come from GetCopulaList with different first arguments.
		ComboCopulaType_Multivariate.Location = ComboCopulaType_Bivariate.Location
		ComboCopulaType_Multivariate.Size = ComboCopulaType_Bivariate.Size

		Dim items As ComboBox.ObjectCollection = Nothing
		Dim copulaTypes As List(Of CopulaType)
		Dim listedCopulaType As CopulaType

		'Load copula combo
		items = ComboCopulaType_Bivariate.Items : items.Clear()
		copulaTypes = CopulaUtil.GetCopulaList(False, True)
		For Each listedCopulaType In copulaTypes
			items.Add(New CopulaTypeDisplayItem(listedCopulaType, False))
		Next

		items = ComboCopulaType_Multivariate.Items : items.Clear()
		copulaTypes = CopulaUtil.GetCopulaList(True, True)
		For Each listedCopulaType In copulaTypes
			items.Add(New CopulaTypeDisplayItem(listedCopulaType, False))
		Next
	End Sub
	'--------------------------------------------------------------------
	'--------------------------------------------------------------------
	Private Sub ComboCopulaType_Update()
		' Zero or more than two dimensions uses the multivariate list; one or two uses the
		' bivariate list. ComboCopulaType_ActiveControl uses the same rule.
		ComboCopulaType_Multivariate.Visible = m_NumDimensions > 2 Or m_NumDimensions = 0
		ComboCopulaType_Bivariate.Visible = m_NumDimensions = 2
	End Sub
	'--------------------------------------------------------------------
	'--------------------------------------------------------------------
	Private Property ComboCopulaType_SelectedItem() As CopulaType
		Get
			' With nothing selected, the getter returns the enum's zero value rather than raising
			' an error.
			Dim dropDown As ComboBox = ComboCopulaType_ActiveControl
			If dropDown.SelectedItem Is Nothing = True Then Return CType(0, CopulaType)
			Return CType(dropDown.SelectedItem, CopulaTypeDisplayItem).CopulaType
		End Get
		Set(ByVal Value As CopulaType)
			' The type is searched in the active combo first. If it is not there, the active combo
			' is cleared and the inactive one is tried, so a type kept across a dimension change
			' still has a home.
			Dim dropDown As ComboBox = ComboCopulaType_ActiveControl
			Dim iItem As Integer
			For iItem = 0 To dropDown.Items.Count - 1
				If CType(dropDown.Items.Item(iItem), CopulaTypeDisplayItem).CopulaType = Value Then
					dropDown.SelectedIndex = iItem
					Exit Property
				End If
			Next
			dropDown.SelectedIndex = -1

			With ComboCopulaType_InActiveControl
				For iItem = 0 To .Items.Count - 1
					If CType(.Items.Item(iItem), CopulaTypeDisplayItem).CopulaType = Value Then
						.SelectedIndex = iItem
						Exit Property
					End If
				Next
				.SelectedIndex = -1
			End With
		End Set
	End Property
	'--------------------------------------------------------------------
	'--------------------------------------------------------------------
	Private ReadOnly Property ComboCopulaType_ActiveControl() As ComboBox
		Get
			If m_NumDimensions > 2 Or m_NumDimensions = 0 Then
				Return ComboCopulaType_Multivariate
			Else
				Return ComboCopulaType_Bivariate
			End If
		End Get
	End Property
	Private ReadOnly Property ComboCopulaType_InActiveControl() As ComboBox
		Get
			If m_NumDimensions > 2 Or m_NumDimensions = 0 Then
				Return ComboCopulaType_Bivariate
			Else
				Return ComboCopulaType_Multivariate
			End If
		End Get
	End Property
	'--------------------------------------------------------------------
	'--------------------------------------------------------------------
	Private Sub ComboCopulaType_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ComboCopulaType_Bivariate.SelectedIndexChanged, ComboCopulaType_Multivariate.SelectedIndexChanged
		' Choosing the empirical type with no source range asks for one at once. A cancelled
		' prompt puts the previous type back with events off, so this handler does not run again.
		If m_PreventEvents = True Then Exit Sub

		If ComboCopulaType_SelectedItem = CopulaType.Empirical And ExcelSelectorEmpiricalSource.Text = "" Then
			Dim srcRange As Excel.Range = Me.QueryEmpiricalSource()
			If srcRange Is Nothing Then m_PreventEvents = True : ComboCopulaType_SelectedItem = m_CopulaType : m_PreventEvents = False : Exit Sub

			ExcelSelectorEmpiricalSource.Text = ExcelUtil.RangeToDialogDisplayString(srcRange)
			' A new empirical source can change the dimension count, so the view, copula and
			' attachment layout are all rebuilt.
			Me.UpdateWindow(DirtyState.ActiveViewChanged Or DirtyState.CopulaChanged Or DirtyState.AttachmentConfigurationChanged, False)
		Else
			Me.UpdateWindow(DirtyState.CopulaChanged, False)
		End If
	End Sub

#End Region

#Region "Display Instance Combo Box"

	'--------------------------------------------------------------------
	'--------------------------------------------------------------------
	Private Sub ComboDisplayInstance_PopulateControl(ByVal p_Instances As CorrelationAttachmentInstanceCollection)
		' The instances themselves are the items, so the combo shows each instance's string form
		' and SelectedItem gives back the instance object.
		With ComboDisplayInstance
			.Items.Clear()
			For Each instance As Object In p_Instances
				.Items.Add(instance)
			Next
		End With
	End Sub
	'--------------------------------------------------------------------
	'--------------------------------------------------------------------
	Private Property ComboDisplayInstance_SelectedItem() As CorrelationAttachmentInstance
		Get
			Return CType(ComboDisplayInstance.SelectedItem, CorrelationAttachmentInstance)
		End Get
		Set(ByVal Value As CorrelationAttachmentInstance)
			ComboDisplayInstance.SelectedItem = Value
		End Set
	End Property
	'--------------------------------------------------------------------
	'--------------------------------------------------------------------
	Private Sub ComboDisplayInstance_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ComboDisplayInstance.SelectedValueChanged
		If m_PreventEvents = True Then Exit Sub

		' The selection decides whose attachments label the grid and supply the marginals;
		' ActiveInstanceChanged makes the grid rebuild its captions.
		m_DisplayInstance = ComboDisplayInstance_SelectedItem
		UpdateWindow(DirtyState.ActiveInstanceChanged, False)
	End Sub

#End Region

#Region "ImageGrid"

	'--------------------------------------------------------------------
	'--------------------------------------------------------------------
	Private Sub ImageGrid_Configure()
		' One caption per copula position, used for both the row and column headers. Positions are
		' 1-based, so diagonal 0 shows position 1; an unattached position gets the missing-item
		' caption.
		Dim cornerText(m_NumDimensions - 1) As String

		For iDiagonal As Integer = 0 To m_NumDimensions - 1

			Dim attachment As CorrelationAttachmentInput = m_DisplayInstance(iDiagonal + 1)
			If attachment Is Nothing Then
				cornerText(iDiagonal) = GetWindowString("ImageGridCaption_MissingItem", CStr(iDiagonal + 1))
			Else
				cornerText(iDiagonal) = GetWindowString("ImageGridCaption_CellLocation", Me.DisplayableCellLocation(attachment.CellLocation))
                If attachment.Name <> "" Then cornerText(iDiagonal) &= vbCrLf & attachment.Name
			End If
		Next

		ImageGrid.ConfigureControl(cornerText, cornerText, 175, 175, 50, 50, True)
	End Sub
    Private Function DisplayableCellLocation(ByVal p_SourceLocation As String) As String
        Dim rng As Excel.Range
        ' The stored location is resolved against the active sheet for display; if it cannot be
        ' parsed, the raw text is shown.
        rng = ExcelUtil.RangeFromString(p_SourceLocation, CType(Root.ExcelApplication.ActiveSheet, Excel.Worksheet))
        If rng Is Nothing Then Return p_SourceLocation
        Return ExcelUtil.RangeToDialogDisplayString(rng)
    End Function

	'--------------------------------------------------------------------
	'--------------------------------------------------------------------
	Private Sub ImageGrid_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ImageGrid.MouseClick
		' Only elliptical copulas have editable coefficients, and only off-diagonal cells, since
		' the diagonal is fixed at 1.
		If CopulaUtil.CopulaTypeClassification(m_CopulaType) <> CopulaClassification.Elliptical Then Return

		Dim hitTest As DataGridView.HitTestInfo = ImageGrid.HitTest(e.X, e.Y)
		If hitTest.Type <> DataGridViewHitTestType.Cell Then Return
		If hitTest.ColumnIndex = hitTest.RowIndex Then Return

        UDCoefficientEditor_StartEditing(hitTest.RowIndex, hitTest.ColumnIndex)
    End Sub

	'--------------------------------------------------------------------
	'--------------------------------------------------------------------
	Private Sub ImageGrid_ImageRequest(ByVal p_Sender As Object, ByVal p_EventArgs As DecisionTools.Core.ImageGridRequestEventArgs) Handles ImageGrid.ImageRequest
		' The grid asks for images on demand: the diagonal gets the marginal histogram for that
		' position, other cells get a scatter plot of the pair. The grid is told to dispose each
		' bitmap it receives.
		Dim requestedGraph As Graph
		If p_EventArgs.RowIndex = p_EventArgs.ColumnIndex Then
			requestedGraph = Me.CreateHistogramGraph(True, p_EventArgs.RowIndex)
		Else
			requestedGraph = Me.CreateScatterGraph(True, p_EventArgs.RowIndex, p_EventArgs.ColumnIndex)
		End If
		If requestedGraph Is Nothing = False Then
            p_EventArgs.Image = requestedGraph.ConstructBitmap(New Size(p_EventArgs.Width, p_EventArgs.Height), False)
            p_EventArgs.ImageShouldBeDisposed = True
        End If
	End Sub
	'--------------------------------------------------------------------
	'--------------------------------------------------------------------
	Private Function CreateHistogramGraph(ByVal p_ForImageGrid As Boolean, ByVal p_DiagonalIndex As Integer) As DistributionGraph
		' In grid mode the legend, statistics table, delimiters, axes and grid lines are hidden so
		' the thumbnail is only the curve.
		Dim newGraph As New DistributionGraph(GraphUsage.Normal, Root.Language, "")

		If p_ForImageGrid Then
			CType(newGraph.Legend, StandardLegend).DisplayStatisticsTable = False
			newGraph.Delimiters.Visible = False
			newGraph.Legend.Visible = False
			newGraph.XAxis.DisplayAxis(True) = False
			newGraph.YAxis.DisplayAxis(True) = False
			newGraph.XAxis.DisplayGridLines = False
			newGraph.YAxis.DisplayGridLines = False
		End If


		' Without a usable marginal the empty graph is returned, so the cell still draws.
		Dim marginal As Distribution = Me.MakeMarginalDistribution(m_DisplayInstance(p_DiagonalIndex + 1))
		If marginal Is Nothing Then Return newGraph
		Dim marginalDataSource As New DistributionDataSource(marginal)
		newGraph.Curves.AddEx(CurveType.MarginalPDF, CurveClassification.Static, marginalDataSource, GetWindowString("GraphCurveDescription_Marginal"), -1)

		Return newGraph
	End Function
	'--------------------------------------------------------------------
	'--------------------------------------------------------------------
	Private Function CreateScatterGraph(ByVal p_ForImageGrid As Boolean, ByVal p_RowIndex As Integer, ByVal p_ColumnIndex As Integer) As ScatterGraph
		' A sample curve is created with no data so it can be styled now and given its data source
		' at the end.
		Dim newGraph As New ScatterGraph(GraphUsage.Normal, Root.Language, "")
		newGraph.Curves.AddEx(CurveType.Sample, CurveClassification.Static, Nothing, "Data", -1)
		newGraph.Curves(0).PointStyle = PointStyle.Dot
		newGraph.StandardizationAllowed = False
		newGraph.ConfidenceEllipsesAllowed = False

		If p_ForImageGrid Then
			newGraph.Delimiters.Visible = False
			newGraph.Legend.Visible = False
			newGraph.XAxis.DisplayAxis(True) = False
			newGraph.YAxis.DisplayAxis(True) = False
			newGraph.XAxis.DisplayGridLines = False
			newGraph.YAxis.DisplayGridLines = False

		End If

		' For elliptical copulas the title shows the cell's coefficient to three decimals; for
		' example 0.25 shows as 0.250.
		If CopulaUtil.CopulaTypeClassification(m_CopulaType) = CopulaClassification.Elliptical Then
			newGraph.Title.AutomaticMainText = Format(m_MatrixValues(p_RowIndex, p_ColumnIndex), "N3")
		End If

		' The column variable is on the x axis and the row variable on the y axis. A missing
		' marginal on either side returns the graph with no points.
		Dim xVarMarginal As Distribution = Me.MakeMarginalDistribution(m_DisplayInstance(p_ColumnIndex + 1))
		If xVarMarginal Is Nothing Then Return newGraph
		Dim yVarMarginal As Distribution = Me.MakeMarginalDistribution(m_DisplayInstance(p_RowIndex + 1))
		If yVarMarginal Is Nothing Then Return newGraph

		Dim samples(1, NUM_DISPLAY_SAMPLES - 1) As Double

		If m_CopulaType = CopulaType.Empirical Then

			' Empirical samples are already uniform values per dimension; they are mapped through
			' each marginal's PToX (its inverse CDF) for the two positions of this cell.
			For iRow As Integer = 0 To NUM_DISPLAY_SAMPLES - 1
				samples(0, iRow) = xVarMarginal.PToX(m_EmpiricalRawCopulaSamples(iRow, p_ColumnIndex))
				samples(1, iRow) = yVarMarginal.PToX(m_EmpiricalRawCopulaSamples(iRow, p_RowIndex))
			Next

		Else

			Dim copulaParams() As Double = Nothing

			Select Case CopulaUtil.CopulaTypeClassification(m_CopulaType)
			Case CopulaClassification.Archimedean
				ReDim copulaParams(0)
				copulaParams(0) = m_CopulaStdParameter
			Case CopulaClassification.Elliptical
				' The pair's coefficient must be finite and within [-1, 1], or the plot stays
				' empty. Exactly ±1 is pulled to ±0.9999, so the two-dimensional copula gets a
				' value strictly inside the range.
				Dim correlationParam As Double = m_MatrixValues(p_RowIndex, p_ColumnIndex)
				If DoubleUtil.IsFinite(correlationParam) = False Or (correlationParam < -1.0 Or correlationParam > 1) Then Return newGraph
				If Math.Abs(correlationParam) = 1.0 Then correlationParam *= 0.9999
				If m_CopulaType = CopulaType.StudentT Then
					ReDim copulaParams(1)
					copulaParams(0) = m_CopulaStdParameter
					copulaParams(1) = correlationParam
				Else
					ReDim copulaParams(0)
					copulaParams(0) = correlationParam
				End If
			End Select

			Dim cop As New Copula(m_CopulaType, 2, copulaParams)
			' Each unordered pair gets its own seed, and its mirror cell reuses it. With 4
			' dimensions, (2,0) and (0,2) both use 2*4+0 = 8, while (1,0) uses 4 and (2,1) uses 9.
			Dim seed As Integer = Math.Max(p_RowIndex, p_ColumnIndex) * m_NumDimensions + Math.Min(p_RowIndex, p_ColumnIndex) 'Don't let adjacent samples be the same sample
			Dim copulaSamples(,) As Double = cop.GenerateSamples(NUM_DISPLAY_SAMPLES, RandomNumberGenerator.Standard, seed, True)

			For iRow As Integer = 0 To NUM_DISPLAY_SAMPLES - 1

				' Below the diagonal, sample column 0 maps to x; above it the columns are swapped.
				' Mirror cells therefore show the same points with the axes exchanged.
				If p_RowIndex > p_ColumnIndex Then
					samples(0, iRow) = xVarMarginal.PToX(copulaSamples(iRow, 0))
					samples(1, iRow) = yVarMarginal.PToX(copulaSamples(iRow, 1))
				Else
					samples(0, iRow) = xVarMarginal.PToX(copulaSamples(iRow, 1))
					samples(1, iRow) = yVarMarginal.PToX(copulaSamples(iRow, 0))
				End If

			Next

		End If

		Dim ds As New ScatterDataSource(samples, Double.NaN, Double.NaN)
		newGraph.Curves(0).ChangeDataSource(ds, "")

		Return newGraph
	End Function
	'--------------------------------------------------------------------
	'--------------------------------------------------------------------
	Private Function MakeMarginalDistribution(ByVal p_SourceAttachment As CorrelationAttachmentInput) As Distribution
		' Returns Nothing when there is no attachment, no resolved function, or the function
		' cannot be built into a distribution; callers treat Nothing as "draw an empty graph".
		If p_SourceAttachment Is Nothing Then Return Nothing
		If p_SourceAttachment.ResolvedFunction = "" Then Return Nothing
		Dim dist As Distribution = Nothing
		Try
			dist = New Distribution(p_SourceAttachment.ResolvedFunction)
		Catch
			dist = Nothing
		End Try
		Return dist
	End Function

	'--------------------------------------------------------------------
	'--------------------------------------------------------------------
	Private Sub ImageGrid_SelectionChanged(ByVal p_Sender As Object, ByVal p_EventArgs As System.EventArgs) Handles ImageGrid.SelectionChanged
		If m_PreventEvents = True Then Exit Sub

		' A selection change triggers a repaint with no new dirty flags, just to refresh
		' visibility and button states.
		Me.UpdateWindow(DirtyState.None, False)
	End Sub

#End Region

#Region "Matrix Coefficient Editor"

	'--------------------------------------------------------------------
	'--------------------------------------------------------------------
	Private Sub UDCoefficientEditor_StartEditing(ByVal p_RowIndex As Integer, ByVal p_ColumnIndex As Integer)
		' The editor is centred horizontally on the clicked cell, 7 pixels below its top. The
		' start value is saved for Escape, and the timer shows the editor once the click has been
		' processed.
		Dim cellRect As Rectangle = ImageGrid.CellRectangle(p_RowIndex, p_ColumnIndex)
		Dim upLeft As Point = cellRect.Location
		upLeft.Offset((cellRect.Width - UDCoefficientEditor.Width) \ 2, 7)
		UDCoefficientEditor.Location = upLeft
		m_CoefficientEditorFocusState = 1
		m_CoefficientEditorRow = p_RowIndex
		m_CoefficientEditorColumn = p_ColumnIndex
		m_CoefficientEditorStartValue = m_MatrixValues(p_RowIndex, p_ColumnIndex)
		m_CoefficientEditorValueWasChanged = False
		TimerCoefficientEditor.Enabled = True
	End Sub
	'--------------------------------------------------------------------
	'--------------------------------------------------------------------
	Private Sub UDCoefficientEditor_FinishEditing(ByVal p_CancelChanges As Boolean)
		' State 2 at entry makes ValueChanged ignore events raised while hiding. On commit the
		' value is clamped to [-1, 1], for example 1.25 becomes 1.0, and written to both mirror
		' cells, whose images are redrawn.
		m_CoefficientEditorFocusState = 2
		UDCoefficientEditor.Visible = False

		If p_CancelChanges = False Then
			Dim value As Double = CDbl(UDCoefficientEditor.Value)
			If value < -1.0 Then value = -1.0
			If value > 1.0 Then value = 1.0
			m_MatrixValues(m_CoefficientEditorRow, m_CoefficientEditorColumn) = value
			m_MatrixValues(m_CoefficientEditorColumn, m_CoefficientEditorRow) = value
			ImageGrid.MarkGraphAsDirty(m_CoefficientEditorRow, m_CoefficientEditorColumn)
			ImageGrid.MarkGraphAsDirty(m_CoefficientEditorColumn, m_CoefficientEditorRow)
			ImageGrid.Refresh(False)
		ElseIf m_CoefficientEditorValueWasChanged Then
			' Values already written by ValueChanged, e.g. from the arrow keys, are put back.
			m_MatrixValues(m_CoefficientEditorRow, m_CoefficientEditorColumn) = m_CoefficientEditorStartValue
			m_MatrixValues(m_CoefficientEditorColumn, m_CoefficientEditorRow) = m_CoefficientEditorStartValue
			ImageGrid.MarkGraphAsDirty(m_CoefficientEditorRow, m_CoefficientEditorColumn)
			ImageGrid.MarkGraphAsDirty(m_CoefficientEditorColumn, m_CoefficientEditorRow)
			ImageGrid.Refresh(False)
        End If

		' The editor position resets to (0,0) and state returns to 0 so the next edit starts
		' clean.
		m_CoefficientEditorFocusState = 0
		m_CoefficientEditorRow = 0
		m_CoefficientEditorColumn = 0
		m_CoefficientEditorValueWasChanged = False
	End Sub
	'--------------------------------------------------------------------
	'--------------------------------------------------------------------
	Private Sub UDCoefficientEditor_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles UDCoefficientEditor.KeyPress
		' Enter and line feed are swallowed, Escape cancels the edit and restores the start value,
		' and any other key marks the value as changed.
		Select Case e.KeyChar
		Case ChrW(Keys.LineFeed) : e.Handled = True
		Case ChrW(Keys.Enter) : e.Handled = True
		Case ChrW(Keys.Escape) : UDCoefficientEditor_FinishEditing(True) : e.Handled = True
		Case Else : m_CoefficientEditorValueWasChanged = True
		End Select
	End Sub
	'--------------------------------------------------------------------
	'--------------------------------------------------------------------
	Private Sub UDCoefficientEditor_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles UDCoefficientEditor.ValueChanged
		' Live edits write both mirror cells and redraw them at once, but only in state 0; setting
		' the value while the editor is being shown or hidden is ignored.
		If m_CoefficientEditorFocusState <> 0 Then Exit Sub
		m_CoefficientEditorValueWasChanged = True
		Dim value As Double = CDbl(UDCoefficientEditor.Value)
		m_MatrixValues(m_CoefficientEditorRow, m_CoefficientEditorColumn) = value
		m_MatrixValues(m_CoefficientEditorColumn, m_CoefficientEditorRow) = value
		ImageGrid.MarkGraphAsDirty(m_CoefficientEditorRow, m_CoefficientEditorColumn)
		ImageGrid.MarkGraphAsDirty(m_CoefficientEditorColumn, m_CoefficientEditorRow)
		ImageGrid.Refresh(False)
	End Sub
	'--------------------------------------------------------------------
	'--------------------------------------------------------------------
	Private Sub UDCoefficientEditor_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles UDCoefficientEditor.LostFocus
		' The commit is deferred to the timer tick rather than done inside the focus event.
		m_CoefficientEditorFocusState = 2
		TimerCoefficientEditor.Enabled = True
	End Sub

	'--------------------------------------------------------------------
	'--------------------------------------------------------------------
	Private Sub TimerCoefficientEditor_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles TimerCoefficientEditor.Tick
		' State 1 shows the editor, focuses it, loads the coefficient rounded to 3 decimals and
		' selects all its text. State 2 commits. Other states, such as 3 or 4 after a click inside
		' the editor, do nothing except reset to 0.
		TimerCoefficientEditor.Enabled = False
		Select Case m_CoefficientEditorFocusState
		Case 1 '1 - will become visible
			UDCoefficientEditor.Visible = True
			UDCoefficientEditor.Focus()
			UDCoefficientEditor.Value = CDec(Math.Round(m_MatrixValues(m_CoefficientEditorRow, m_CoefficientEditorColumn), 3))
			UDCoefficientEditor.Select(0, 100)
		Case 2 '2 - will lose focus
			UDCoefficientEditor_FinishEditing(False)
		End Select
		m_CoefficientEditorFocusState = 0
	End Sub
	'--------------------------------------------------------------------
	'--------------------------------------------------------------------
	Private Sub UDCoefficientEditor_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles UDCoefficientEditor.MouseDown
		' Clicks inside the editor go from 3 to 4, so a pending tick does not treat them as state
		' 1 or 2.
		m_CoefficientEditorFocusState = 3
	End Sub
	'--------------------------------------------------------------------
	'--------------------------------------------------------------------
	Private Sub UDCoefficientEditor_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles UDCoefficientEditor.MouseUp
		If m_CoefficientEditorFocusState <> 3 Then Exit Sub
		m_CoefficientEditorFocusState = 4
	End Sub

#End Region

#Region "Attachment Editor Grid"

	'--------------------------------------------------------------------
	'--------------------------------------------------------------------
	Private Sub GridAttachments_ConfigureControl(ByVal p_AttachmentInstances As CorrelationAttachmentInstanceCollection)
		' One text column per instance and one row per copula position, with 1-based row headers.
		' A lone unnamed instance gets a blank header and fills the width; several instances keep
		' fixed 200-pixel columns.
		With Me.GridAttachments
			.SuspendLayout()
			DGVUtil.InitializeControl(GridAttachments, True)
			For Each instance As CorrelationAttachmentInstance In p_AttachmentInstances
				Dim headerText As String = instance.DisplayName
				If instance.Name = "" And p_AttachmentInstances.Count = 1 Then headerText = ""
				DGVUtil.AddTextColumn(GridAttachments, headerText, headerText, 200, True, True)
			Next

			.RowCount = 0 : .RowCount = m_NumDimensions
			.RowHeadersVisible = True
			For iRow As Integer = 0 To m_NumDimensions - 1
				.Rows(iRow).HeaderCell.Value = CStr(iRow + 1)
			Next
			.RowHeadersWidthSizeMode = DataGridViewRowHeadersWidthSizeMode.AutoSizeToDisplayedHeaders
			If p_AttachmentInstances.Count = 1 Then
				.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
			Else
				.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.None
			End If
			.SelectionMode = DataGridViewSelectionMode.ColumnHeaderSelect
			.MultiSelect = True
			.ClearSelection()
			' The top-left cell is selected so the attach, detach and instance commands always
			' have a cell to act on.
			.Rows(0).Cells(0).Selected = True
			.ResumeLayout()
		End With
	End Sub
	'--------------------------------------------------------------------
	'--------------------------------------------------------------------
	Private Sub GridAttachments_CellValueNeeded(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellValueEventArgs) Handles GridAttachments.CellValueNeeded
		' Column index is the instance, and row index plus 1 is the 1-based position. The text is
		' the input cell location, then " (n)" when InputIndex is above 0 (InputIndex 1 shows "
		' (2)"), then " - " and the input name when it has one. Any failure shows "???" instead of
		' raising an error.
		If m_PreventEvents = True Then Exit Sub
		Try
			'-------------- HORIZONTAL IS INSTANCE -------------
			Dim instance As CorrelationAttachmentInstance = m_AttachmentInstances.Item(e.ColumnIndex)

			'-------------- VERTICAL IS POSITION NUMBER -------------
			Dim position As Integer = e.RowIndex + 1

			'------------- Populate the Cell -------------
			Dim attachment As CorrelationAttachmentInput = instance.Item(position)
			Dim str As String
			If attachment Is Nothing Then
				str = ""
			Else
				str = ExcelUtil.RangeToDialogDisplayString(ExcelUtil.RangeFromString(attachment.CellLocation, CType(Root.ExcelApplication.ActiveSheet, Excel.Worksheet)))
				If attachment.InputIndex > 0 Then str &= " (" & CStr(attachment.InputIndex + 1) & ")"
				If attachment.Name <> "" Then str &= " - " & attachment.Name
			End If
			e.Value = str

		Catch ex As Exception
			e.Value = "???"
		End Try
	End Sub
	'--------------------------------------------------------------------
	'--------------------------------------------------------------------
	Private Function GridAttachments_FirstSelectedCell() As DataGridViewCell
		' With no selection, the current cell is used. Otherwise the smallest row and the smallest
		' column are taken separately; for example selected cells (2,0) and (0,1) give cell (0,0),
		' which need not itself be selected.
		If GridAttachments.SelectedCells.Count = 0 Then Return GridAttachments.CurrentCell
		Dim minRow As Integer = Integer.MaxValue
		Dim minCol As Integer = Integer.MaxValue
        For Each cell As DataGridViewCell In GridAttachments.SelectedCells
            minRow = Math.Min(minRow, cell.RowIndex)
            minCol = Math.Min(minCol, cell.ColumnIndex)
        Next
		Return GridAttachments.Rows(minRow).Cells(minCol)
	End Function

#End Region
	'--------------------------------------------------------------------
	'--------------------------------------------------------------------
	Private Sub ButtonHelp_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonHelp.Click
		Me.DisplayHelp()
	End Sub
    Private Sub Form_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = Windows.Forms.Keys.F1 Then e.Handled = True : Me.DisplayHelp()
    End Sub
    Private Sub DisplayHelp()
        ' The help topic follows the active view.
        If m_ActiveView = DialogView.CorrelationGrid Then
            Root.DisplayHelp(HelpContext.CopulaDefinitionWindow_GridView, Me)
        Else
            Root.DisplayHelp(HelpContext.CopulaDefinitionWindow_AttachementEditor, Me)
        End If
    End Sub

    '--------------------------------------------------------------------
    '--------------------------------------------------------------------
    Private Sub ButtonAttach_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonAttach.Click
        Try
            ' The selection is narrowed to its top-left cell, whose instance and 1-based position
            ' are passed to the attach dialog; only a True result rebuilds the grid.
            Dim firstCell As DataGridViewCell = Me.GridAttachments_FirstSelectedCell
            GridAttachments.ClearSelection()
            firstCell.Selected = True

            Dim dialog As New AttachMoreInputsDialog
            If dialog.ShowWindow(True, Me, m_NumDimensions, m_CopulaType, m_AttachmentInstances, m_AttachmentInstances.Item(GridAttachments.SelectedCells(0).ColumnIndex), GridAttachments.SelectedCells(0).RowIndex + 1, Me) = True Then Me.UpdateWindow(DirtyState.AttachmentConfigurationChanged, False)
        Catch ex As Exception
            DisplayDialogError(ex.Message)
        End Try
    End Sub

    '--------------------------------------------------------------------
    '--------------------------------------------------------------------
    Private Sub ButtonDetachInputs_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonDetachInputs.Click
        ' Each selected cell's attachment is removed from its instance. Only cell text changes, so
        ' AttachmentCellsChanged is enough to repaint.
        For Each cell As DataGridViewCell In GridAttachments.SelectedCells
            Dim instance As CorrelationAttachmentInstance = m_AttachmentInstances.Item(cell.ColumnIndex)
            Dim attachment As CorrelationAttachmentInput = instance.Item(cell.RowIndex + 1)
            instance.AttachedInputs.Remove(attachment)
        Next
        Me.UpdateWindow(DirtyState.AttachmentCellsChanged, False)
    End Sub
    '--------------------------------------------------------------------
    '--------------------------------------------------------------------
    Private Sub ButtonResize_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonResize.Click
        ' NUM_DISPLAY_SAMPLES also caps the dimension count. The prompt repeats until an integer
        ' from 2 to 1000 is entered; an empty answer cancels.
        Const minDimensions As Integer = 2
        Const maxDimensions As Integer = NUM_DISPLAY_SAMPLES
        Dim newSize As Integer

        Do
            Dim result As String = WindowsUtil.InputBox(Root.AppContext, GetWindowString("QueryPrompt_SpecifyCopulaDimensionality", minDimensions, maxDimensions), "")
            If result = "" Then Return 'query was canceled
            If StringUtil.IsInteger(result, minDimensions, maxDimensions) = True Then newSize = CInt(result) : Exit Do
            'query should be reasked
        Loop

        ' Shrinking detaches inputs at positions above the new size, and the matrix is resized
        ' before the attachment grid is rebuilt.
        Me.ChangeDimensionality(newSize)
        Me.UpdateWindow(DirtyState.AttachmentConfigurationChanged, False)

    End Sub
	'--------------------------------------------------------------------
	'--------------------------------------------------------------------
	Private Sub ButtonInstances_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonInstances.Click

		' Any earlier menu is disposed before a new one is built; Delete is enabled only while
		' more than one instance exists.
		If m_ContextMenu IsNot Nothing Then m_ContextMenu.Dispose() : m_ContextMenu = Nothing
		m_ContextMenu = New ContextMenu

		m_ContextMenu.MenuItems.Add(GetWindowString("MenuItem_CreateNewInstance"), AddressOf CreateNewInstance_MenuItemClicked)
		m_ContextMenu.MenuItems.Add(GetWindowString("MenuItem_RenameInstance"), AddressOf RenameInstance_MenuItemClicked)

		With m_ContextMenu.MenuItems.Add(GetWindowString("MenuItem_DeleteInstance"), AddressOf DeleteInstance_MenuItemClicked)
			.Enabled = m_AttachmentInstances.Count > 1
		End With

		m_ContextMenu.Show(ButtonInstances, New Point(0, ButtonInstances.Height + 3), LeftRightAlignment.Right)

	End Sub
	'--------------------------------------------------------------------
	'--------------------------------------------------------------------
	Private Sub CreateNewInstance_MenuItemClicked(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Instance names are stored in double quotes, so "Upper" is stored as a quoted string, and
        ' the duplicate check uses that quoted form.
        Dim newName As String = WindowsUtil.InputBox(Root.AppContext, GetWindowString("QueryPrompt_SpecifyNewInstanceName"), "")
		If newName = "" Then Exit Sub

		newName = """" & newName & """"
		If m_AttachmentInstances.HasItem(newName) Then DisplayDialogMessage(Me, GetWindowString("ValidationMessage_NameAlreadyInUse")) : Exit Sub

		Dim newInstance As New CorrelationAttachmentInstance(newName)
		m_AttachmentInstances.Add(newInstance)
		UpdateWindow(DirtyState.AttachmentConfigurationChanged, False)
	End Sub
	'--------------------------------------------------------------------
	'--------------------------------------------------------------------
	Private Sub RenameInstance_MenuItemClicked(ByVal sender As Object, ByVal e As System.EventArgs)

		' Renames the instance of the first selected column and selects that whole column. An
		' empty answer or an unchanged name does nothing, and the header is updated in place
		' without rebuilding the grid.
		Dim firstCell As DataGridViewCell = GridAttachments_FirstSelectedCell()
		GridAttachments.ClearSelection()
		GridAttachments.Columns(firstCell.ColumnIndex).Selected = True

		Dim instance As CorrelationAttachmentInstance = m_AttachmentInstances.Item(firstCell.ColumnIndex)

		Dim prevName As String
		' An unnamed instance starts the prompt empty rather than showing its display name.
		If instance.Name = "" Then prevName = "" Else prevName = instance.DisplayName

		Dim newName As String = WindowsUtil.InputBox(Root.AppContext, GetWindowString("QueryPrompt_SpecifyNewInstanceName"), prevName)
		If newName = "" Then Exit Sub
		If newName = prevName Then Exit Sub

		newName = """" & newName & """"
		If m_AttachmentInstances.HasItem(newName) Then DisplayDialogMessage(Me, GetWindowString("ValidationMessage_NameAlreadyInUse")) : Exit Sub


		instance.Name = newName
		GridAttachments.Columns(firstCell.ColumnIndex).HeaderCell.Value = instance.DisplayName
	End Sub
	'--------------------------------------------------------------------
	'--------------------------------------------------------------------
	Private Sub DeleteInstance_MenuItemClicked(ByVal sender As Object, ByVal e As System.EventArgs)

		' Selected cells widen to their whole columns, with the current cell's column as a
		' fallback. Deleting every instance is refused, so at least one always remains.
		For Each cell As DataGridViewCell In GridAttachments.SelectedCells
			GridAttachments.Columns(cell.ColumnIndex).Selected = True
		Next

		If GridAttachments.SelectedColumns.Count = 0 Then GridAttachments.Columns(GridAttachments.CurrentCell.ColumnIndex).Selected = True

		If GridAttachments.SelectedColumns.Count = m_AttachmentInstances.Count Then
			DisplayDialogMessage(Me, GetWindowString("ValidationMessage_CannotDeleteAllInstances"))
			Exit Sub
		End If

		Dim confirmText As String
		If GridAttachments.SelectedColumns.Count > 1 Then
			confirmText = GetWindowString("ConfirmationMessage_DeleteMultipleInstances")
		Else
            confirmText = GetWindowString("ConfirmationMessage_DeleteSingleInstance")
		End If

		If DisplayDialogOKCancelQuery(Me, confirmText) = False Then Exit Sub


		' Removal runs from the highest index down so earlier indexes stay valid; for example with
		' columns 0 and 2 of 3 selected, index 2 is removed, then index 0.
		For iCol As Integer = m_AttachmentInstances.Count - 1 To 0 Step -1
			If GridAttachments.Columns(iCol).Selected = True Then m_AttachmentInstances.RemoveAt(iCol)
		Next

		' If the displayed instance was deleted, the first one remaining takes its place before
		' the grid is rebuilt.
		If m_AttachmentInstances.IndexOf(m_DisplayInstance) < 0 Then m_DisplayInstance = m_AttachmentInstances.Item(0)

		UpdateWindow(DirtyState.ActiveInstanceChanged Or DirtyState.AttachmentConfigurationChanged, False)


	End Sub

	'--------------------------------------------------------------------
	'--------------------------------------------------------------------
	Private Sub ExcelSelectorLocation_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ExcelSelectorLocation.Click

		' Cancelling the range prompt leaves the current location text unchanged.
		Dim xrng As Excel.Range = ExcelUtil.RangeQueryUser(Root.ExcelApplication, Me, GetWindowString("QueryPrompt_SpecifyCopulaLocation"), _
		 "@RISK", ExcelSelectorLocation.Text, True)
		If xrng Is Nothing = False Then ExcelSelectorLocation.Text = ExcelUtil.RangeToDialogDisplayString(xrng)

	End Sub

	'--------------------------------------------------------------------
	'--------------------------------------------------------------------
	Private Sub UDStdParameter_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles UDStdParameter.GotFocus
		' The select-all on focus is deferred to a timer tick instead of being done inside
		' GotFocus.
		TimerStdParameterDelay.Enabled = True
	End Sub
	'--------------------------------------------------------------------
	'--------------------------------------------------------------------
	Private Sub TimerStdParameterDelay_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles TimerStdParameterDelay.Tick
		TimerStdParameterDelay.Enabled = False
		UDStdParameter.Select(0, 100)
	End Sub
	'--------------------------------------------------------------------
	'--------------------------------------------------------------------
	Private Sub UDStdParameter_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles UDStdParameter.ValueChanged
		If m_PreventEvents = True Then Exit Sub
		' A value change cancels any pending select-all, so the selection is not reset while the
		' user types.
		TimerStdParameterDelay.Enabled = False
		UpdateWindow(DirtyState.CopulaChanged, False)
	End Sub

	'--------------------------------------------------------------------
	'--------------------------------------------------------------------
	Private Sub CheckAllowInterpolation_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CheckAllowInterpolation.CheckedChanged
		If m_PreventEvents = True Then Exit Sub
        UpdateWindow(DirtyState.CopulaChanged, False)
	End Sub
	'--------------------------------------------------------------------
	'--------------------------------------------------------------------
	Private Sub ExcelSelectorEmpiricalSource_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ExcelSelectorEmpiricalSource.Click
		' The source is only replaced when QueryEmpiricalSource returns a range; a new range can
		' change dimensions, so view, copula and attachments are all rebuilt.
		Dim srcRange As Excel.Range = Me.QueryEmpiricalSource()
		If srcRange Is Nothing Then Exit Sub

		ExcelSelectorEmpiricalSource.Text = ExcelUtil.RangeToDialogDisplayString(srcRange)
		Me.UpdateWindow(DirtyState.ActiveViewChanged Or DirtyState.CopulaChanged Or DirtyState.AttachmentConfigurationChanged, False)
	End Sub
	'--------------------------------------------------------------------
	'ProgramSafety:Safe
	'Excel 2003: NoExcelInterface
	'--------------------------------------------------------------------
	Private Function QueryEmpiricalSource() As Excel.Range
		' Prompts until the selection has 2 to NUM_DISPLAY_SAMPLES columns, or returns Nothing
		' when the user cancels. If the column count would leave attachments beyond the new size,
		' the user must confirm they will be detached.
		Dim xrng As Excel.Range = Nothing
		Dim rngSize As Integer

		Do
			xrng = ExcelUtil.RangeQueryUser(Root.ExcelApplication, Me, GetWindowString("QueryPrompt_SelectEmpiricalSourceRange"), "@RISK", ExcelSelectorEmpiricalSource.Text, True)
			If xrng Is Nothing Then Return Nothing
			rngSize = xrng.Columns.Count
			If rngSize < 2 Then
                DisplayDialogError(GetWindowString("ValidationMessage_SelectAtLeastTwoColumnsOfData"))
                xrng = Nothing
            ElseIf rngSize > NUM_DISPLAY_SAMPLES Then
                DisplayDialogError(GetWindowString("ValidationMessage_SelectAtMostXColumnsOfData", NUM_DISPLAY_SAMPLES))
                xrng = Nothing
            End If
        Loop Until xrng Is Nothing = False

		If m_AttachmentInstances.HasAttachmentAtBiggerThanSpecifiedPosition(rngSize) = True Then
			If DisplayDialogOKCancelQuery(Me, GetWindowString("ValidationMessage_MakingChangeWillDetachInputs")) = False Then Return Nothing
		End If

		Return xrng
	End Function

	'--------------------------------------------------------------------
	'--------------------------------------------------------------------
	Private Sub OptionCorrelationGridView_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles OptionCorrelationGridView.Click
		' Bound to Click, not CheckedChanged, so setting Checked from UpdateWindow does not switch
		' the view.
		If m_PreventEvents = True Then Exit Sub
		m_ActiveView = DialogView.CorrelationGrid
		UpdateWindow(DirtyState.ActiveViewChanged, False)
	End Sub
	'--------------------------------------------------------------------
	'--------------------------------------------------------------------
	Private Sub OptionAttachmentEditorView_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles OptionAttachmentEditorView.Click
		If m_PreventEvents = True Then Exit Sub
        m_ActiveView = DialogView.AttachementEditor
        UpdateWindow(DirtyState.ActiveViewChanged, False)
	End Sub

	'--------------------------------------------------------------------
	'--------------------------------------------------------------------
	Private Sub ButtonOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonOK.Click
		' Resetting DialogResult to None keeps the modal form open when validation fails.
		If ValidateDialog() = False Then DialogResult = Windows.Forms.DialogResult.None
	End Sub

	'--------------------------------------------------------------------
	'--------------------------------------------------------------------
	Private Sub ButtonCheckMatrixConsistency_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonCheckMatrixConsistency.Click
		' True here means the user accepted the corrected matrix, so the images are redrawn with
		' it; a valid matrix only shows a message.
		If CheckMatrixConsistency(True) = True Then
			UpdateWindow(DirtyState.CopulaChanged, False)
		End If
	End Sub
#Region "Matrix Consistency"

	'--------------------------------------------------------------------
	'ProgramSafety:Safe
	'Excel 2003: NoExcelInterface
	'Calls: Nothing
	'--------------------------------------------------------------------
	Public Function DefaultMatrix(ByVal p_Size As Integer) As Double(,)
		' Identity matrix of the given size, for example size 3 gives 1s on the diagonal and 0
		' elsewhere.
		Dim matrix(p_Size - 1, p_Size - 1) As Double
		For iRow As Integer = 0 To p_Size - 1
			For iCol As Integer = 0 To p_Size - 1
				If iRow = iCol Then
					matrix(iRow, iCol) = 1.0
				Else
					matrix(iRow, iCol) = 0
				End If
			Next
		Next
		Return matrix
	End Function
	'--------------------------------------------------------------------
	'--------------------------------------------------------------------
	Public Sub ChangeDimensionality(ByVal p_NewSize As Integer)
		' A new size equal to the current one does nothing. Shrinking detaches inputs at positions
		' above the new size before the matrix is cut down.
		If p_NewSize = m_NumDimensions Then Exit Sub

		'Detach inputs as necessary
		If p_NewSize < m_NumDimensions Then
			m_AttachmentInstances.RemoveAttachmentsAtBiggerThanSpecifiedPosition(p_NewSize)
		End If

		'Resize existing matrix (if any)
		m_MatrixValues = ChangeDimensionality_ResizeMatrix(m_MatrixValues, p_NewSize)

		'Make state variables consistent
		m_NumDimensions = p_NewSize
		' The type is set again because the active combo may change, for example going from 2 to 3
		' dimensions moves from the bivariate to the multivariate list. Events are off so this
		' does not raise SelectedIndexChanged.
		Dim preventEvents As Boolean = m_PreventEvents
		m_PreventEvents = True
		ComboCopulaType_SelectedItem = m_CopulaType
		m_PreventEvents = preventEvents
	End Sub
	'--------------------------------------------------------------------
	'--------------------------------------------------------------------
	Private Function ChangeDimensionality_ResizeMatrix(ByVal p_OriginalMatrix(,) As Double, ByVal p_NewSize As Integer) As Double(,)
		' A size of 0 or less, or no matrix, returns Nothing; the same size returns the same
		' array. Otherwise the overlapping block is copied and new diagonal cells become 1, while
		' new off-diagonal cells stay 0. Example: resizing [[1,0.4],[0.4,1]] to 3 keeps that block
		' and adds a third row and column of 0 with 1 on the diagonal.
		If p_NewSize <= 0 Then Return Nothing
		If p_OriginalMatrix Is Nothing Then Return Nothing

		Dim overlapSize As Integer

		Dim origSize As Integer = p_OriginalMatrix.GetUpperBound(0) + 1
		If origSize = p_NewSize Then Return p_OriginalMatrix

		Dim matrix(p_NewSize - 1, p_NewSize - 1) As Double

		overlapSize = Math.Min(origSize, p_NewSize)

		For iRow As Integer = 0 To overlapSize - 1
			For iCol As Integer = 0 To overlapSize - 1
				matrix(iRow, iCol) = p_OriginalMatrix(iRow, iCol)
			Next
		Next
		For iExtra As Integer = overlapSize To p_NewSize - 1
			matrix(iExtra, iExtra) = 1.0
		Next

		Return matrix
	End Function

	'--------------------------------------------------------------------
	'--------------------------------------------------------------------
	Private Function CheckMatrixConsistency(ByVal p_ExplicitUserRequest As Boolean) As Boolean

		Dim bIsOK As Boolean
		Dim returnMatrix(,) As Double = Nothing

		' Returns whether the matrix passes; when it does not, returnMatrix receives a corrected
		' matrix offered to the user.
		bIsOK = Dtools.RiskCheckCorrelationMatrix(m_MatrixValues, returnMatrix)

		' For an explicit check, a valid matrix only shows a message and returns False, so the
		' caller does not repaint. During OK validation it returns True.
		If bIsOK = True Then
			If p_ExplicitUserRequest = True Then
                DisplayDialogMessage(Me, GetWindowString("ProgramMessage_MatrixIsValid"))
                Return False 'just means the window should not be automatically closed.
			Else
				Return True
			End If
		End If


		'Users may hit OK instead of CANCEL so query appropriately

		Dim queryText As String
		queryText = GetWindowString("ConfirmationMessage_CorrectMatrix")
		' Explicit check: OK takes the corrected matrix and returns True. OK validation instead
		' offers Yes (take the correction), No (keep the matrix) and Cancel (stop validation and
		' keep the dialog open).
		If p_ExplicitUserRequest = True Then
			If DisplayDialogOKCancelQuery(Me, queryText) = True Then
				m_MatrixValues = returnMatrix
				Return True
			Else
				Return False
			End If
		Else
			Select Case DisplayDialogYesNoCancelQuery(Me, queryText)
			Case DialogResult.Yes
				m_MatrixValues = returnMatrix
				Return True
			Case DialogResult.No
				Return True
			Case DialogResult.Cancel
				Return False
			Case Else
				Return False 'return false to maintain the default (published) behavior of this function
			End Select
		End If

	End Function

#End Region

End Class
