Imports DevExpress.Data
Imports DevExpress.Utils
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports Galvator.DT.Core
Imports Galvator.DT.CoreUI
Imports Galvator.DT.Reporting
Imports Galvator.DT.XLUtil
Imports Galvator.Risk.Main
Imports Galvator.Risk.MainUI

Partial Public Class DefineCopulaDialog
	Inherits Galvator.DT.CoreUI.GalvatorDialog
	Implements IDefineCopulaDialog

	Public Event DisplayRepeatedCorrelationOptionsDialog As IDefineCopulaDialog.DisplayRepeatedCorrelationOptionsDialogEventHandler Implements IDefineCopulaDialog.DisplayRepeatedCorrelationOptionsDialog

#Region "Member variables concerning the instance being displayed and that instance's settings."

#End Region 'variables concerning the instance being displayed and that instance's settings

#Region "Member variables concerning all the instances (i.e. input data) on this dialog"
	''' <summary>
	''' the dialog's own copy of the source definition's instances; every edit works on it
	''' </summary>
	Private m_AttachmentInstances As CorrelationAttachmentInstanceCollection

#End Region

	''' <summary>
	''' Cancel returns before anything changes. A new instance always takes m_NameOfNewInstance as
	''' its name.
	''' </summary>
	Public Sub CopulaOptionsDialogClosed(ByVal p_DialogResult As CopulaOptionsDialogResult, ByVal p_NewAttachmentList As List(Of CorrelationAttachmentInput)) Implements IDefineCopulaDialog.CopulaOptionsDialogClosed
		Dim newInstance As CorrelationAttachmentInstance
		Select Case p_DialogResult
			Case CopulaOptionsDialogResult.Cancelled
				Return
			Case CopulaOptionsDialogResult.NewDefitionWithoutInputsRequested
				' give the new instance a blank correlation but a name and display name referring to whatever was chosen in the copula form
				newInstance = New CorrelationAttachmentInstance(m_RiskContext, m_NameOfNewInstance)
			Case CopulaOptionsDialogResult.NewInputsSelected
				' create a new instance because we need an unused name
				newInstance = New CorrelationAttachmentInstance(m_RiskContext, p_NewAttachmentList, m_NameOfNewInstance)
				' allow resizing if needed
				If p_NewAttachmentList.Count > m_NumDimensions Then
					ChangeDimensionality(p_NewAttachmentList.Count)
				End If
			Case CopulaOptionsDialogResult.CorrelationDefinitionChosen
				' This result belongs to another path, so it is rejected here.
				Throw New InvalidOperationException("Correlation definition chosen for new instance")
			Case Else
				Throw New ArgumentException("p_DialogResult")
		End Select

		' In InstanceView the display instance is left alone, and the new instance only appears as
		' another column.
		m_AttachmentInstances.Add(newInstance)
		' if we're *not* in the InstanceView mode, then we need to change to the new instance
		If m_ActiveView <> DialogView.InstanceView Then
			m_DisplayInstance = newInstance
		End If

		UpdateWindow(DirtyState.ActiveInstanceChanged Or DirtyState.AttachmentConfigurationChanged)
	End Sub

	Private Sub DXMenuItemAddMultipleInstances_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
		' estimate the max instances we can add (1000 for Copula, 2000 for Corr...)
		Dim availableInstancesLimit As Integer = If(m_DialogCorrelationMethod = CorrelationMethod.Copula, NUM_DISPLAY_SAMPLES, 2000)
		' (see if there is a constraint because we have fixed dimensionality)
		If Not DimensionalityChangeIsOK() Then
			' assume the new instances will have the same dimensionality as the last one
			availableInstancesLimit = m_NumDimensions
		End If

		' Raise an event which leads to the dialog where the user chooses the insts to make
		RaiseEvent DisplayRepeatedCorrelationOptionsDialog(availableInstancesLimit, m_DialogCorrelationMethod, m_AttachmentInstances.GetInstanceNames)
	End Sub

	''' <summary>
	''' Here we create the new instances for the choices the user selected in the dialog.
	''' </summary>
	''' <remarks>
	''' Developper's note:
	'''  This should be consistent with values in the combo box in 
	'''   frmriskcorrelation_repeatCorrelationOptions
	''' </remarks>
	Public Sub RepeatedCorrelationOptionsDialogClosed(ByVal p_NewAttachmentLists As List(Of List(Of CorrelationAttachmentInput)),
													  ByVal p_InRowsOrColumns As RepeatedCorrelationLayout,
													  ByVal p_InstanceNameOption As RepeatedCorrelationInstanceNames,
													  ByVal p_InstanceNames As List(Of String)) Implements IDefineCopulaDialog.RepeatedCorrelationOptionsDialogClosed
		' A null or empty list adds nothing and skips the window update.
		If p_NewAttachmentLists Is Nothing OrElse p_NewAttachmentLists.Count = 0 Then
			Return
		End If

		' Prevent too many instances
		If m_AttachmentInstances.Count + p_NewAttachmentLists.Count > NUM_DISPLAY_SAMPLES Then
			' NOTE: Never expect to come in here given the validation done when selecting the # of inst's
			' to add. So it's necessary to now Filter the Q.A Input dimensions in the UI dialog to match
			' this.
			m_RiskContext.DisplayFormMessage(Me, Localizer.Message("AtMostXInstancesCanBeEdited", NUM_DISPLAY_SAMPLES.ToString("N0")))
			Return
		End If

		' get largest positive integer in use as instance ID
		Dim largestNumericID As Integer = FindBiggestPositiveIntegerInUseAsInstanceName()
		Dim instanceID As String = Nothing
		For i As Integer = 0 To p_NewAttachmentLists.Count - 1
			' generate a new instance name
			If p_InstanceNameOption = RepeatedCorrelationInstanceNames.Integers Then
				largestNumericID += 1
				instanceID = largestNumericID.ToString
				' use the names which the dialog specifies
			Else
				' Without Generate, p_InstanceNames needs at least as many entries as
				' p_NewAttachmentLists.
				instanceID = p_InstanceNames.Item(i)
			End If

			' create the instance
			m_AttachmentInstances.Add(New CorrelationAttachmentInstance(m_RiskContext, p_NewAttachmentLists.Item(i),
																	 CorrelationDefinition.StringToInstanceNameFormula(instanceID)))
		Next

		' allow resizing if needed
		If p_NewAttachmentLists(0).Count > m_NumDimensions Then
			ChangeDimensionality(p_NewAttachmentLists(0).Count)
		End If
		UpdateWindow(DirtyState.AttachmentConfigurationChanged Or DirtyState.AttachmentCellsChanged Or DirtyState.TopPanelNeedsUpdate)
	End Sub

	Private Sub DXButtonMenuItemInstanceRename_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
		' store the index for the instance we're renaming
		Dim instanceIndex As Integer
		' instanceIndex is used later as this instance's column index in GridInstances, taken
		' before the re-sort.
		Dim instanceToRename As CorrelationAttachmentInstance = GetSelectedInstance(True, instanceIndex)

		' Correlation attached to the default instance is in Excel coordinate space.
		' In reality, when renaming, it is the display form that is externalized
		' to the FormInputBox Function
		Dim InstanceDispName As String
		' An empty Name marks the default instance, which is offered as blank text in the input
		' box.
		If instanceToRename.Name = "" Then
			InstanceDispName = ""
		Else
			InstanceDispName = instanceToRename.DisplayName

			' The risk context can't be used here because it will return a size too small for display name
			' and there is no setFormText anymore to change the text.
			' Instead, m_DefaultInput could be modified to be a display formula not to include default instance,
			' and this propagated wherever m_DefaultInput is manipulated
		End If

		' An empty reply or unchanged text leaves the instance as it is.
		Dim newInstanceName As String = m_RiskContext.DisplayFormInputBox(Me, Localizer.Message("SpecifyNewNameForInstance"), InstanceDispName)
		' see if the name changed
		If newInstanceName <> "" AndAlso newInstanceName <> InstanceDispName Then
			' make sure the name is being cast as a ref
			newInstanceName = """" & newInstanceName & """"

			' The duplicate check uses the quoted form, because that is how names are stored. For
			' example, typing Q1 is checked as "Q1" with the quotes.
			If m_AttachmentInstances.HasItem(newInstanceName) Then
				' can't have two instances with the same name
				m_RiskContext.DisplayFormError(Me, Localizer.Message("NameAlreadyInUse"))
				Return
			End If
			' The name is assigned only after the duplicate check, so a rejected name never
			' reaches the collection.
			instanceToRename.Name = newInstanceName

			' re-sort the insts
			m_AttachmentInstances.Sort()

			' When renaming instance, don't update 'BottomView' widgets b/c of performance penalty.
			If m_ActiveView = DialogView.InstanceView Then
				' change the column header for this point
				GridInstances.Columns(instanceIndex).HeaderCell.Value = instanceToRename.DisplayName

				' re-sort the columns
				For newIndex As Integer = 0 To m_AttachmentInstances.Count - 1
					' Columns are matched to instances by header text, so this relies on display
					' names being distinct. Only the first matching column is moved.
					Dim shortName As String = m_AttachmentInstances.Item(newIndex).DisplayName
					For Each Col As DataGridViewColumn In GridInstances.Columns
						If shortName.Equals(Col.HeaderCell.Value) Then
							' we've found the column which matches the header
							GridInstances.Columns.Remove(Col)
							GridInstances.Columns.Insert(newIndex, Col)
							' both the remove/insert and setting the DisplayIndex is necessary in order for the actual display to update
							Col.DisplayIndex = newIndex
							Exit For
						End If
					Next
				Next
			Else
				' When renaming instance, don't update 'BottomView' widgets b/c of performance penalty.
				UpdateWindow(DirtyState.TopPanelNeedsUpdate)
			End If
		End If
	End Sub

	Private Sub DXMenuItemInstanceDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
		' We can't delete the last instance.
		If m_AttachmentInstances.Count < 2 Then
			Return
		End If

		If m_ActiveView = DialogView.InstanceView Then
			DXMenuItemInstanceDelete_InstanceView()
		Else
			DXMenuItemInstanceDelete_OtherViews()
		End If
	End Sub

	Private Sub DXMenuItemInstanceDelete_InstanceView()
		' our behavior is a little different if we're in the Instance View than in any other
		' view, because if we're in instance view, we may have multiple instances selected
		' for deletion, whereas in any other view, we can only have one active instance.
		Dim instancesCurrentlySelected As List(Of Integer) = DGVUtil.IndicesOfColumnsOverlappingSelection(GridInstances)
		For Each i As Integer In instancesCurrentlySelected
			GridInstances.Columns(i).Selected = True
		Next

		' makes sure we're not trying to delete everything
		If instancesCurrentlySelected.Count = m_AttachmentInstances.Count Then
			m_RiskContext.DisplayFormError(Me, Localizer.Message("CannotDeleteAllInstances"))
			Return
		End If

		' we have three possibilities:
		' 1) the selection is empty - this is the only possibility if this dialog is being called within a range 
		'    statistics context
		' 2) the selection includes only one instance, which is know to be the SELECTED instance
		' 3) the selection includes MULTIPLE instances.
		' make the prompt for the user match
		Dim deletionPrompt As String
		' An empty selection falls through to the multi-instance prompt, and the loop below then
		' removes nothing.
		If instancesCurrentlySelected.Count = 1 Then
			' Column indices are used directly as instance indices, which holds because rename
			' keeps the columns in collection order.
			Dim instanceToDelete As CorrelationAttachmentInstance = m_AttachmentInstances.Item(instancesCurrentlySelected(0))
			deletionPrompt = GetDeletionConfirmationPrompt(instanceToDelete)
		Else
			deletionPrompt = Localizer.Message("ConfirmDeleteSelectedInstances")
		End If

		If m_RiskContext.DisplayFormOKCancelQuery(Me, deletionPrompt) = False Then
			Return
		End If

		' The loop runs backwards so each RemoveAt leaves lower indices still to be checked
		' unchanged. For example, removing 1 and 3 from five instances removes 3 first, so 1 still
		' points at the right item.
		For i As Integer = m_AttachmentInstances.Count - 1 To 0 Step -1
			If instancesCurrentlySelected.Contains(i) Then
				m_AttachmentInstances.RemoveAt(i)
			End If
		Next

		' make sure there is a 'Current Instance', else if deleted the last sel.
		If m_AttachmentInstances.IndexOf(m_DisplayInstance) < 0 Then
			' Set to 'Current Instance' to 1st
			m_DisplayInstance = m_AttachmentInstances.Item(0)
		End If

		UpdateWindow(DirtyState.AttachmentConfigurationChanged)
	End Sub

	Private Sub DXMenuItemInstanceDelete_OtherViews()
		Dim deletionPrompt As String = GetDeletionConfirmationPrompt(m_DisplayInstance)
		If Not m_RiskContext.DisplayFormOKCancelQuery(Me, deletionPrompt) Then
			Return
		End If

		' The caller guarantees at least two instances, so Item(0) exists after the removal.
		m_AttachmentInstances.RemoveAt(m_AttachmentInstances.IndexOf(m_DisplayInstance))
		m_DisplayInstance = m_AttachmentInstances.Item(0)

		UpdateWindow(DirtyState.ActiveInstanceChanged Or DirtyState.AttachmentConfigurationChanged)
	End Sub

	Private Function GetDeletionConfirmationPrompt(ByVal p_Instance As CorrelationAttachmentInstance) As String
		' An empty Name identifies the default instance, which gets its own wording.
		If p_Instance.Name = "" Then
			Return Localizer.Message("ConfirmDeleteDefaultInstance")
		Else
			Return Localizer.Message("ConfirmDeleteXInstance", p_Instance.DisplayName)
		End If
	End Function

	'''<summary>
	''' Returns the Max (Largest) Positive Integer in use as an instance Name. Used as seed value
	'''  to generate values to new instances created in the Instance Wizard. Gives no guarentee that
	'''  the returned value is free.
	''' Does not explicitly handle Overflow.
	''' </summary>
	Private Function FindBiggestPositiveIntegerInUseAsInstanceName() As Integer
		Dim biggestNumberValue As Integer = 0

		For instanceIndex As Integer = 0 To m_AttachmentInstances.Count - 1
			' Strip off ""'s from name string if any
			Dim currValue As String = m_AttachmentInstances.Item(instanceIndex).Name.Replace(Chr(34), "")

			' AndAlso makes CDbl and CInt run only on numeric text. Values like 2.5, 0, negatives
			' or anything above NUM_DISPLAY_SAMPLES never become the result. For example, names 5,
			' 5000 and 2.5 give 5.
			If IsNumeric(currValue) AndAlso DoubleUtil.IsIntegerDoubleValue(CDbl(currValue)) _
				AndAlso CInt(currValue) <= NUM_DISPLAY_SAMPLES AndAlso CInt(currValue) > biggestNumberValue Then

				biggestNumberValue = CInt(currValue)
			End If
		Next instanceIndex

		Return biggestNumberValue
	End Function

	Private Sub ComboCopulaType_InitializeControls()
		' configure the bivariate combobox items
		Dim bivariateItems As ComboBoxItemCollection = PalComboEditCopulaTypeBivariate.Properties.Items
		' Each combo holds its own list, and the two lists are rebuilt from scratch on every call.
		bivariateItems.Clear()
		For Each copType As CopulaType In CopulaCoreUtil.GetCopulaList(False, True)
			bivariateItems.Add(New CopulaTypeDisplayItem(copType, False, m_CorrelationStringServer))
		Next

		' configure the multivariate combobox items
		Dim mutivariateItems As ComboBoxItemCollection = PalComboEditCopulaTypeMultivariate.Properties.Items
		mutivariateItems.Clear()
		For Each copType As CopulaType In CopulaCoreUtil.GetCopulaList(True, True)
			mutivariateItems.Add(New CopulaTypeDisplayItem(copType, False, m_CorrelationStringServer))
		Next
	End Sub

	Private Sub ComboCopulaType_Update()
		Dim dimension As Integer = m_NumDimensions
		' A dimension of 0 shows the multivariate combo. A dimension of 1 hides both, while
		' ComboCopulaType_ActiveControl still returns the bivariate one.
		PalComboEditCopulaTypeMultivariate.Visible = (dimension > 2 Or dimension = 0)
		PalComboEditCopulaTypeBivariate.Visible = (dimension = 2)
	End Sub

	Private Property ComboCopulaType_SelectedItem() As CopulaType
		Get
			With ComboCopulaType_ActiveControl
				If .SelectedItem Is Nothing Then
					' With nothing selected, the getter returns CopulaType value 0.
					Return CType(0, CopulaType)
				Else
					Return CType(.SelectedItem, CopulaTypeDisplayItem).CopulaType
				End If
			End With
		End Get
		Set(ByVal value As CopulaType)
			' Set the active control to the value specified 
			With ComboCopulaType_ActiveControl
				' A match in the active combo ends the property at once. The inactive combo is
				' only searched when the value is missing from the active list.
				For testIndex As Integer = 0 To .Properties.Items.Count - 1
					If CType(.Properties.Items(testIndex), CopulaTypeDisplayItem).CopulaType = value Then
						.SelectedIndex = testIndex
						Exit Property
					End If
				Next
				' No match clears the active combo's selection.
				.SelectedIndex = -1
			End With
			' Set the inactive control - perhaps in multistate mode
			With ComboCopulaType_InActiveControl
				For testIndex As Integer = 0 To .Properties.Items.Count - 1
					If CType(.Properties.Items(testIndex), CopulaTypeDisplayItem).CopulaType = value Then
						.SelectedIndex = testIndex
						Exit Property
					End If
				Next
				.SelectedIndex = -1
			End With
		End Set
	End Property

	Private ReadOnly Property ComboCopulaType_ActiveControl() As PalComboEdit
		Get
			' The same dimension test as ComboCopulaType_Update, so the active control is always
			' the one shown, apart from dimension 1.
			If m_NumDimensions > 2 Or m_NumDimensions = 0 Then
				Return PalComboEditCopulaTypeMultivariate
			Else
				Return PalComboEditCopulaTypeBivariate
			End If
		End Get
	End Property

	Private ReadOnly Property ComboCopulaType_InActiveControl() As PalComboEdit
		Get
			If m_NumDimensions > 2 Or m_NumDimensions = 0 Then
				Return PalComboEditCopulaTypeBivariate
			Else
				Return PalComboEditCopulaTypeMultivariate
			End If
		End Get
	End Property

	Private Sub ComboCopulaType_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PalComboEditCopulaTypeMultivariate.SelectedIndexChanged, PalComboEditCopulaTypeBivariate.SelectedIndexChanged
		' Set while code changes the combo itself, so programmatic selections don't start an
		' update or a source prompt.
		If m_PreventEvents Then
			Return
		End If

		' 46769 - pop up a dialog box to let the user find the data for the empirical copula
		If ComboCopulaType_SelectedItem = CopulaType.Empirical And ExcelTextEditEmpiricalSource.Text = "" Then
			' query datasource and see if it succeeds
			Dim empiricalSourceSelected As Microsoft.Office.Interop.Excel.Range = QueryEmpiricalSource()
			If empiricalSourceSelected Is Nothing Then
				' reset the combo-box to the state it was in
				m_PreventEvents = True
				ComboCopulaType_SelectedItem = m_CopulaType
				m_PreventEvents = False
				Return
			End If
			' populate the box with the datasource, update
			ExcelTextEditEmpiricalSource.Text = XLRange.ToDialogDisplayString(empiricalSourceSelected)
			' A new empirical source changes the attachment setup and the view as well as the
			' copula, hence the wider flags.
			UpdateWindow(DirtyState.AttachmentConfigurationChanged Or DirtyState.ActiveViewChanged Or DirtyState.CopulaChanged)
			Return
		End If

		UpdateWindow(DirtyState.CopulaChanged)
	End Sub

	Private Sub PalComboEditDisplayInstance_PopulateControl(ByVal p_Instances As CorrelationAttachmentInstanceCollection)
		With PalComboEditDisplayInstance.Properties.Items
			.Clear()
			' The instance objects themselves are stored as items, which the SelectedItem getter
			' relies on when it casts back.
			For Each instance As Object In p_Instances
				PalComboEditDisplayInstance.Properties.Items.Add(instance)
			Next instance
		End With
	End Sub

	Private Property PalComboEditDisplayInstance_SelectedItem() As CorrelationAttachmentInstance
		Get
			Return CType(PalComboEditDisplayInstance.SelectedItem, CorrelationAttachmentInstance)
		End Get
		Set(ByVal value As CorrelationAttachmentInstance)
			PalComboEditDisplayInstance.SelectedItem = value
		End Set
	End Property

	Private Sub PalComboEditDisplayInstance_SelectedValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PalComboEditDisplayInstance.SelectedValueChanged
		If m_PreventEvents Then
			Return
		End If

		' Changing the value of the combo box will update the active correlation instance
		' so we need to capture that change.
		m_DisplayInstance = PalComboEditDisplayInstance_SelectedItem

		UpdateWindow(DirtyState.ActiveInstanceChanged)
	End Sub

	Private Function TheGrid(ByVal p_WhichGrid As WhichNumericGrid) As GridControl
		Select Case p_WhichGrid
			Case WhichNumericGrid.Coefficients
				Return DXGridCoefficients
			Case WhichNumericGrid.Weights
				Return DXGridWeights
			Case Else
				' Only the two numeric grids are mapped, so any other value throws.
				Throw New ArgumentException("p_WhichGrid not recognized")
		End Select
	End Function

	Private Function TheGridView(ByVal p_WhichGrid As WhichNumericGrid) As GridView
		Select Case p_WhichGrid
			Case WhichNumericGrid.Coefficients
				Return DXGridViewCoefficients
			Case WhichNumericGrid.Weights
				Return DXGridViewWeights
			Case Else
				Throw New ArgumentException("p_WhichGrid not recognized")
		End Select
	End Function

	''' <summary>
	''' Used by the Rank Vector, Coefficients and Inputs grids (both Simple and Complex)
	''' </summary>
	Private Sub DXNumericGrid_Initialize(ByVal p_WhichGrid As WhichNumericGrid)
		' Apply common settings first
		DXGridUtil.ApplyGridViewDefaults(TheGridView(p_WhichGrid))
		TheGridView(p_WhichGrid).OptionsSelection.MultiSelectMode = DevExpress.XtraGrid.Views.Grid.GridMultiSelectMode.RowSelect
		TheGridView(p_WhichGrid).RowHeight = 36
		Select Case p_WhichGrid
			Case WhichNumericGrid.Coefficients
				AddRightClickMenuToCoefficientGrid()
			Case WhichNumericGrid.Weights
				AddRightClickMenuToWeightGrid()
		End Select
	End Sub

	''' <summary>
	''' Method to add/remove grid columns.
	''' USED BY: Rank Vector, Matrix Correlations
	''' </summary>
	Private Sub DXNumericGrid_Update(ByVal p_WhichGrid As WhichNumericGrid)

		' EndUpdate is in the Finally block, so the view is never left locked when a step below
		' throws.
		TheGridView(p_WhichGrid).BeginUpdate()

		Try
			' The unbound source gets one row per dimension.
			DXGridUtil.AttachUnboundSource(TheGridView(p_WhichGrid), m_NumDimensions)

			' Free up existing array - ready for new size if requested
			Select Case p_WhichGrid
				Case WhichNumericGrid.Coefficients
					' ReDim takes an upper bound, so this gives m_NumDimensions + 1 slots and only
					' 0 to m_NumDimensions - 1 are filled. For example, 3 dimensions gives slots 0
					' to 3, with slot 3 left Nothing.
					ReDim m_CoefficientMatrixManagers(m_NumDimensions)
				Case WhichNumericGrid.Weights
					ReDim m_WeightMatrixManagers(m_NumDimensions)
			End Select

			' Destroy past columns
			TheGridView(p_WhichGrid).Columns.Clear()

			' Apply settings for the first column, common to ALL tabs
			Dim headerColumn As GridColumn = DXGridUtil.AddUnboundGridColumn(TheGridView(p_WhichGrid), "Row Header", "", UnboundColumnType.String,
				80, False, False, False, False, False, False, True, False, HorzAlignment.Default, HorzAlignment.Default, True, False, False)
			headerColumn.AppearanceCell.TextOptions.Trimming = Trimming.EllipsisCharacter
			' A memo editor lets the multi-line header text show its line breaks.
			Dim columnHeaderEditor As New RepositoryItemMemoEdit()
			' ensures that empty cells don't expand
			columnHeaderEditor.AutoHeight = True
			TheGrid(p_WhichGrid).RepositoryItems.Add(columnHeaderEditor)
			headerColumn.ColumnEdit = columnHeaderEditor

			For NewIndex As Integer = 0 To m_NumDimensions - 1
				Dim gridColumn As GridColumn = DXGridUtil.AddUnboundGridColumn(TheGridView(p_WhichGrid), "MatrixColumn" & (NewIndex + 1).ToString, m_GridHeaders_MultiLine(NewIndex),
					UnboundColumnType.String, 0, False, True, False, False, False, False, True, False, HorzAlignment.Default, HorzAlignment.Default, True, False, False)
				gridColumn.MinWidth = 60

				Dim cellEditor As New RepositoryItemTextEdit()
				TheGrid(p_WhichGrid).RepositoryItems.Add(cellEditor)
				gridColumn.ColumnEdit = cellEditor
				Select Case p_WhichGrid
					Case WhichNumericGrid.Coefficients
						m_CoefficientMatrixManagers(NewIndex) = New DisplayTextManager(cellEditor)
						' Coefficients are limited to -1 through 1, the same range enforced again
						' when a value is stored.
						m_CoefficientMatrixManagers(NewIndex).ConfigureDoubleField(m_RiskContext, Localizer.ValidationName(DXGridCoefficients, "Coefficient"), TextManagerPercentSupport.AllowPercentDefaultNonPercent, -1, 1)
					Case WhichNumericGrid.Weights
						m_WeightMatrixManagers(NewIndex) = New DisplayTextManager(cellEditor)
						' Weights are limited to 0 through 100, again matching the check when a
						' value is stored.
						m_WeightMatrixManagers(NewIndex).ConfigureDoubleField(m_RiskContext, Localizer.ValidationName(DXGridWeights, "Weights"), TextManagerPercentSupport.AllowPercentDefaultNonPercent, 0, 100)
				End Select
			Next
		Catch ex As Exception
			' To trace a shared addin problem.
			Throw
		Finally
			TheGridView(p_WhichGrid).EndUpdate()
		End Try
	End Sub

	''' <summary>
	''' Used by the Rank Vector, Coefficients and Inputs grids (both Simple and Complex)
	''' </summary>
	Private Sub DXGridViewCoefficients_CustomUnboundColumnData(ByVal sender As Object, ByVal e As CustomColumnDataEventArgs) Handles DXGridViewCoefficients.CustomUnboundColumnData
		DXNumericGrid_CustomUnboundColumnData(sender, e, WhichNumericGrid.Coefficients)
	End Sub

	''' <summary>
	''' Used by the Rank Vector, Coefficients and Inputs grids (both Simple and Complex)
	''' </summary>
	Private Sub DXGridViewWeights_CustomUnboundColumnData(ByVal sender As Object, ByVal e As CustomColumnDataEventArgs) Handles DXGridViewWeights.CustomUnboundColumnData
		DXNumericGrid_CustomUnboundColumnData(sender, e, WhichNumericGrid.Weights)
	End Sub

	''' <summary>
	''' Used by the Rank Vector, Coefficients or Adjustment Weights grids (both Simple and Complex)
	''' </summary>
	Private Sub DXNumericGrid_CustomUnboundColumnData(ByVal sender As Object, ByVal e As CustomColumnDataEventArgs, ByVal p_WhichGrid As WhichNumericGrid)

		Dim RowIndex As Integer = e.ListSourceRowIndex
		Dim ColIndex As Integer = e.Column.ColumnHandle

		If e.IsGetData Then
			' Special case - so we don't delete the only adjustment weight on screen.
			If p_WhichGrid = WhichNumericGrid.Weights AndAlso RowIndex = ColIndex - 1 Then
				Return
			End If

			' The header column shows the same text as the matrix column headers, indexed by row.
			If ColIndex = 0 Then
				e.Value = m_GridHeaders_MultiLine(RowIndex)
			Else
				Select Case p_WhichGrid
					Case WhichNumericGrid.Coefficients
						e.Value = m_CoefficientMatrixManagers(ColIndex - 1).DoubleToDisplayText(m_MatrixValues(RowIndex, ColIndex - 1))
					Case WhichNumericGrid.Weights
						e.Value = m_WeightMatrixManagers(ColIndex - 1).DoubleToDisplayText(m_AdjustmentWeightValues(RowIndex, ColIndex - 1))
				End Select
			End If
		ElseIf e.IsSetData Then

			If e.Value Is Nothing Then Return

			Dim TestDoubleValue As Double
			If p_WhichGrid = WhichNumericGrid.Coefficients Then
				' The value is read through the column's text manager rather than from e.Value, so
				' it is parsed the same way the cell is displayed.
				TestDoubleValue = m_CoefficientMatrixManagers(ColIndex - 1).ReadDoubleFromControl()
			Else
				TestDoubleValue = m_WeightMatrixManagers(ColIndex - 1).ReadDoubleFromControl()
			End If
			' Don't set the cell's value if it is invalid (to allow the user to fix it)
			If Double.IsNaN(TestDoubleValue) Then Return

			Select Case p_WhichGrid
				Case WhichNumericGrid.Coefficients
					' An out-of-range value is dropped without a message, and the old value shows
					' again after refresh.
					If (TestDoubleValue >= -1) AndAlso (TestDoubleValue <= 1) Then
						' Store the value temporarily
						m_MatrixValues(RowIndex, ColIndex - 1) = TestDoubleValue
						m_MatrixValues(ColIndex - 1, RowIndex) = TestDoubleValue
						' Refresh the grid to show other affected cells
						DXGridViewCoefficients.RefreshData()
					End If
				Case WhichNumericGrid.Weights
					If (TestDoubleValue >= 0) AndAlso (TestDoubleValue <= 100) Then
						' Store the value temporarily
						m_AdjustmentWeightValues(RowIndex, ColIndex - 1) = TestDoubleValue
						m_AdjustmentWeightValues(ColIndex - 1, RowIndex) = TestDoubleValue
						' Refresh the grid to show other affected cells
						DXGridViewWeights.RefreshData()
					End If
			End Select
		End If
	End Sub

End Class
