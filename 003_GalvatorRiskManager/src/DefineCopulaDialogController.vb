' Lets the user create or edit a copula or correlation-matrix definition through a modal dialog,
' then applies the outcome to the model. The shared Display function screens the source definition
' and may return early with a message or a delete prompt. Otherwise it builds a controller around
' the dialog, and DisplayDialog turns the modal result into a DefineCopulaDialogResult. While the
' dialog is open, the view raises events that this controller answers: it checks for overlapping
' tables and opens the options sub-dialogs, passing their results back to the view.
Imports System.Windows.Forms
Imports Microsoft.Office.Interop.Excel
Imports Galvator.DT.Core
Imports Galvator.DT.CoreUI
Imports Galvator.DT.XLUtil
Imports Galvator.Risk.Main
Imports Galvator.Risk.MainUI
Imports Galvator.Risk.ModelUI

Friend Class DefineCopulaDialogController : Inherits DialogController

#Region " DefineCopulaDialogResult enumeration "

	''' <summary>
	''' RemoveExistingCopula is returned only after DeleteFromModel has been called on the source
	''' definition. OK is returned only after the view has written the new definition.
	''' </summary>
	Friend Enum DefineCopulaDialogResult
		OK
		RemoveExistingCopula
		Cancel
	End Enum

#End Region

	'' constructor is private -- you must use the public Shared factory methods to display this dialog
	Private Sub New (ByVal p_Dialog As DefineCopulaDialog)
		MyBase.New(p_Dialog)
		m_View = p_Dialog
	End Sub

	Public Shared Function Display (ByVal p_SourceDefinition As CorrelationDefinition, _
																	ByVal p_TypeOfCorrelatedFunctions As TypeOfCorrelatedFunctions, _
																	Optional ByVal p_DisplayInstanceIndex As Integer = 0, _
																 Optional ByRef p_NewDefinition As CorrelationDefinition = Nothing _
																	) As DefineCopulaDialogResult

		' This check runs before the dialog is created, so a missing model scan fails fast. The
		' overlap handler depends on ModelScan later.
		If g_Context.ModelScan Is Nothing Then
			Throw New System.NullReferenceException("ModelScan")
		End If

		'' always load the dialog, to ensure that all strings are resources are loaded correctly
		Using copulaDialog As New DefineCopulaDialog(g_Context, p_SourceDefinition.CorrelationMethod, p_TypeOfCorrelatedFunctions)
			' Filled by ThereAreInputsInFormatUnsupportedByCopulaDialog. If it stays Nothing, the
			' dialog still cancels, just without a message.
			Dim unsupportedMessage As String = Nothing
			If Not p_SourceDefinition.IsNewDefinition Then
				' An existing definition with no Excel range has lost its table. The user may then
				' only remove it from the model, and is never shown the editor.
				If p_SourceDefinition.ExcelRange Is Nothing Then
					Dim deletedMessage As String = ""
					Select Case p_SourceDefinition.CorrelationMethod
						Case CorrelationMethod.Matrix
							deletedMessage = copulaDialog.Localizer.Message("CorrelationHasBeenDeleted", p_SourceDefinition.Name, Nothing, Nothing)
						Case CorrelationMethod.Copula
							deletedMessage = copulaDialog.Localizer.Message("CopulaHasBeenDeleted", p_SourceDefinition.Name, Nothing, Nothing)
					End Select
					' DisplayAlertsOffQueryAction.ReturnFalse is passed for when alerts are off.
					' A No answer leaves the definition in the model and returns Cancel.
					If g_Context.DisplayAppYesNoQuery(deletedMessage, DisplayAlertsOffQueryAction.ReturnFalse, Nothing) Then
						p_SourceDefinition.DeleteFromModel()
						Return DefineCopulaDialogResult.RemoveExistingCopula
					End If
					Return DefineCopulaDialogResult.Cancel
				End If
				' The format and deleted-range checks apply only to existing definitions. The
				' protected-sheet and size checks below apply to new definitions as well.
				If p_SourceDefinition.Attachments.ThereAreInputsInFormatUnsupportedByCopulaDialog(unsupportedMessage, p_SourceDefinition.CorrelationMethod) Then
					If unsupportedMessage IsNot Nothing Then
						g_Context.DisplayAppMessage(unsupportedMessage, False, Nothing)
					End If
					Return DefineCopulaDialogResult.Cancel
				End If
			End If
			If p_SourceDefinition.SomeInformationIsOnProtectedSheets() Then
				g_Context.DisplayAppMessage(copulaDialog.Localizer.Message("UnableToEditOnProtectedWorksheet", Nothing, Nothing, Nothing), False, Nothing)
				Return DefineCopulaDialogResult.Cancel
			End If
			' A definition with 1000 instances passes, while one with 1001 is refused. The "N0"
			' format renders the limit with group separators, such as "1,000".
			If p_SourceDefinition.Attachments.Count > 1000 Then
				g_Context.DisplayAppMessage(copulaDialog.Localizer.Message("AtMostXInstancesCanBeEdited", (1000).ToString("N0"), Nothing, Nothing), False, Nothing)
				Return DefineCopulaDialogResult.Cancel
			End If
			' Only the first instance's input count is compared with the per-method limit from
			' MaxNumAttachmentsInInterface.
			If p_SourceDefinition.Attachments.Count > 0 AndAlso p_SourceDefinition.Attachments(0).AttachedInputs.Count > CorrelationDefinition.MaxNumAttachmentsInInterface(p_SourceDefinition.CorrelationMethod) Then
				g_Context.DisplayAppMessage(copulaDialog.Localizer.Message("AtMostXInputsPerInstanceAllowed", CorrelationDefinition.MaxNumAttachmentsInInterface(p_SourceDefinition.CorrelationMethod).ToString("N0"), Nothing, Nothing), False, Nothing)
				Return DefineCopulaDialogResult.Cancel
			End If
			'' Create a DefineCopulaDialogController, initialize it, and display the dialog
			Dim copulaController As New DefineCopulaDialogController(copulaDialog)
			' Returning from inside the Using block still disposes the dialog after the modal
			' session and the model write have finished.
			Return copulaController.DisplayDialog(p_SourceDefinition, p_TypeOfCorrelatedFunctions, p_DisplayInstanceIndex, p_NewDefinition)
		End Using

	End Function

	Private Function DisplayDialog(p_SourceDefinition As CorrelationDefinition, _
																  p_TypeOfCorrelatedFunctions As TypeOfCorrelatedFunctions, _
																  p_DisplayInstanceIndex As Integer, _
																  ByRef p_NewDefinition As CorrelationDefinition) As DefineCopulaDialogResult

		'' initialize and display the dialog
		m_SourceDefinition = p_SourceDefinition
		' These fields are stored before the dialog is shown because the event handlers read them
		' while it is open.
		m_TypeOfCorrelatedFunctions = p_TypeOfCorrelatedFunctions
		m_View.SetUpDialogBeforeDisplaying(p_SourceDefinition, p_DisplayInstanceIndex)
		' The call blocks until the user closes the modal dialog.
		Dim dialogDialogResult As DialogResult = g_Context.DisplayModalDialog(Me, Nothing, Nothing)

		'' handle the result
		Select Case dialogDialogResult
			Case DialogResult.OK
				' p_NewDefinition is ByRef, so the definition the view writes reaches the caller
				' of Display.
				m_View.WriteNewCorrelationDefinitionToModel(p_NewDefinition)
				Return DefineCopulaDialogResult.OK
			' Abort is the dialog's way of asking to delete the existing definition.
			Case DialogResult.Abort
				p_SourceDefinition.DeleteFromModel()
				Return DefineCopulaDialogResult.RemoveExistingCopula
			Case DialogResult.Cancel
				Return DefineCopulaDialogResult.Cancel
			Case Else
				' Any result other than OK, Abort or Cancel is treated as an error instead of
				' being mapped to Cancel.
				Throw New ArgumentOutOfRangeException("DefineCopulaDialogReturnMode")
		End Select
	End Function

#Region " UI event handlers "

	Private Sub m_View_TestIfRangeOverlapsCopulaOrCorrelationTable(ByVal p_Range As Range, ByRef p_OverlappingDefinition As CorrelationDefinition) Handles m_View.TestIfRangeOverlapsCopulaOrCorrelationTable

		' The out parameter is cleared first, so Nothing means no conflicting table was found.
		p_OverlappingDefinition = Nothing
		Dim copulaDefinition As CorrelationDefinition = Nothing
		copulaDefinition = g_Context.ModelScan.GetModelCorrelationDefinition(p_Range)
		If copulaDefinition IsNot Nothing Then
			If m_SourceDefinition Is Nothing Then
				p_OverlappingDefinition = copulaDefinition
			End If
			If m_SourceDefinition.ExcelRange Is Nothing Then
				p_OverlappingDefinition = copulaDefinition
			End If
			' A range that lies on the definition being edited does not count as an overlap,
			' because only an equivalent range excuses it.
			If Not XLRange.Equivalent(m_SourceDefinition.ExcelRange, copulaDefinition.ExcelRange) Then
				p_OverlappingDefinition = copulaDefinition
			End If
		End If

	End Sub

	Private Sub m_View_DisplayRepeatedCorrelationOptionsDialog(ByVal p_MaxInputsPerInstance As Integer, ByVal p_DialogCorrelationMethod As CorrelationMethod, ByVal p_InstanceNamesInUse As List(Of String)) Handles m_View.DisplayRepeatedCorrelationOptionsDialog
		'' Display the repeated correlation options dialog
		MyBase.CloseTemporarily(Sub()

									' These start as Nothing and are passed to
									' RepeatedCorrelationOptionsDialogController.Display. Whatever
									' they hold afterwards is forwarded to the view together with
									' the chosen inputs.
									Dim layout As RepeatedCorrelationLayout = Nothing
									Dim instanceNames As RepeatedCorrelationInstanceNames = Nothing
									Dim oldSelectedInputs As List(Of String) = Nothing
									Dim newSelectedInputs As List(Of List(Of CorrelationAttachmentInput)) = RepeatedCorrelationOptionsDialogController.Display(Nothing, _
																																			 p_MaxInputsPerInstance, _
																																			 p_DialogCorrelationMethod, _
																																			 p_InstanceNamesInUse, _
																																			 layout, instanceNames, oldSelectedInputs)
									' The view receives the sub-dialog's result even if
									' newSelectedInputs comes back Nothing, and it decides what to
									' do with it.
									m_View.RepeatedCorrelationOptionsDialogClosed(newSelectedInputs, _
																				 layout, _
																				 instanceNames, _
																				 oldSelectedInputs)
								End Sub)

	End Sub

	''' <summary>
	''' Show the CopulaOptions dialog to pick which inputs to copulate
	''' </summary>
	''' <param name="p_InputsAlreadyInDialog">Attachments to display as starting content</param>
	''' <param name="p_MaxAttachmentCount">Maximum number of attachments allowed in this dialog</param>
	''' <remarks></remarks>
	Public Sub DisplayCopulaOptionsDialog(ByVal p_InputsAlreadyInDialog As CorrelationAttachmentInstanceCollection, _
																				ByVal p_MaxAttachmentCount As Integer) Handles m_View.DisplayCopulaOptionsDialog

		'' Display the copula options dialog
		MyBase.CloseTemporarily(Sub()

									Dim newInputs As List(Of CorrelationAttachmentInput) = Nothing
									Dim newInstance As CorrelationDefinition = Nothing
									' The correlation method and function type come from the
									' fields set in DisplayDialog. This is why the handler must
									' only run while that dialog is showing.
									Dim optionsResult As CopulaOptionsDialogResult = CopulaOptionsDialogController.Display(CopulaOptionsDialogMode.NewInstance,
																															Nothing, p_InputsAlreadyInDialog,
																															p_MaxAttachmentCount, m_SourceDefinition.CorrelationMethod, m_TypeOfCorrelatedFunctions, newInputs, newInstance)
									' Only the result code and the new inputs are handed back to
									' the view.
									m_View.CopulaOptionsDialogClosed(optionsResult, newInputs)

								End Sub)

	End Sub

#End Region

#Region " Member variables "

	''' <summary>
	''' Declared WithEvents so that the Handles clauses above connect the view's requests to this
	''' controller. It is assigned once in the constructor.
	''' </summary>
	Private WithEvents m_View As IDefineCopulaDialog
	' The copula definition the dialog was opened on (Nothing for a new copula).
	Private m_SourceDefinition As CorrelationDefinition
	''' <summary>
	''' Kept only to pass on to the copula options dialog.
	''' </summary>
	Dim m_TypeOfCorrelatedFunctions As TypeOfCorrelatedFunctions

#End Region

End Class
