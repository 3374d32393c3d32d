' Holds the copula dialog's state enums and the helpers that work on its matrices and selections.
' The matrix helpers drop or reorder matching rows and columns of square matrices. A consistency
' check may replace the coefficient matrix. The selection helpers turn what the active view has
' selected into 1-based correlation positions, then into attached inputs. Inputs use 1-based
' positions, while matrices and grid rows use 0-based indices, so each helper adds or subtracts
' one at that boundary. ReorderBasedOnNewOrder renumbers inputs, reorders both matrices the same
' way and then refreshes the window.
Imports System.ComponentModel
Imports DevExpress.XtraGrid.Columns
Imports Galvator.DT.Core
Imports Galvator.DT.Core.Graphics
Imports Galvator.DT.Core.GraphLibraries
Imports Galvator.DT.CoreUI
Imports Galvator.DT.CoreUI.Graphics
Imports Galvator.DT.XLUtil

Imports Galvator.Risk.MainUI
Imports Galvator.Risk.Main
Imports Galvator.Risk.ResultsUI

Imports Galvator.DT.XLUtil.XLApplication


Partial Public Class DefineCopulaDialog
	Inherits GalvatorDialog
	Implements IDefineCopulaDialog

	'how is the dialog displayed now?

	'matrix data set based on combo box selections and changes to the matrix

	'flags to track the state of the editor
	Private Enum ActiveEditorState
		Inactive
		RequestToEnterEditMode
		RequestToExitEditMode
		UserEditing
	End Enum

	''' <summary>
	''' Members take the values 0 to 9 in the order declared, so inserting or moving one shifts the
	''' value of every member after it.
	''' </summary>
	Private Enum TLPanelRows
		Name
		Description
		CoefficientLocation
		WeightCheckbox
		WeightLocation
		MiscParameters
		EmpiricalSourceRange
		Instance
		Separator1
		Body
	End Enum

	Private Enum CopulaValidationState
		Valid
		StandardParameterOutOfRange
		StandardParameterMustBeInteger
		InvalidEmpiricalSourceRange
		EmpiricalSourceRangeTooFewColumns
		EmpiricalSourceRangeTooManyColumns
		EmpiricalSourceRangeHasBlanks
		EmpiricalSourceRangeHasNonNumericValues
	End Enum

	''' <summary>
	''' Values are powers of two so several changes can be OR-ed into one UpdateWindow call, as
	''' ReorderBasedOnNewOrder does; All is -1, which has every bit set and so contains every flag.
	''' </summary>
	<Flags>
	Private Enum DirtyState
		None = 0
		ActiveViewChanged = 1
		ActiveInstanceChanged = 2
		CopulaChanged = 4
		AttachmentConfigurationChanged = 8
		AttachmentCellsChanged = 16
		DisplayWeightsModeChanged = 32
		TopPanelNeedsUpdate = 64
		All = -1
	End Enum

	Private Enum WhichNumericGrid
		Coefficients
		Weights
	End Enum

	''' <summary>
	''' Builds a smaller square matrix without the rows and matching columns at the given 0-based
	''' indices, keeping the rest in their old order. Example: from a 4x4 matrix with positions
	''' {1,3}, rows 0 and 2 are kept, and new(0,1) is old(0,2). A null matrix gives Nothing; an
	''' empty position list returns the same array instance, not a copy.
	''' </summary>
	Private Function RemovePositionsFromMatrix(p_OriginalMatrix As Double(,), p_PositionsToRemove As IEnumerable(Of Integer)) As Double(,)

		If p_OriginalMatrix Is Nothing Then
			Return Nothing
		End If

		If p_PositionsToRemove Is Nothing Then
			Throw New ArgumentNullException(NameOf(p_PositionsToRemove))
		End If

		' Count enumerates the sequence once; ToDictionary below enumerates it again.
		If p_PositionsToRemove.Count = 0 Then
			Return p_OriginalMatrix
		End If

        'convert our list of integers to a dictionary
        Dim l_OriginalRowIndicesToDrop As Dictionary(Of Integer, Integer) = p_PositionsToRemove.ToDictionary(Function(x) x)

        'we will always copy the entries into the upper left corner of the new matrix
        'so we need to know the new row/column Number (0-based) for all cells that don't get dropped, so we know where we need to copy the other values to
		Dim l_AllOldRowIndices As New List(Of Integer)()
		' Only dimension 0 is read, so the matrix is assumed square.
		For i As Integer = 0 To (p_OriginalMatrix.GetUpperBound(0) + 1) - 1
			If Not l_OriginalRowIndicesToDrop.ContainsKey(i) Then
                l_AllOldRowIndices.Add(i)
            End If
        Next

		Dim l_NewNumberOfRowsAndColumns As Integer = l_AllOldRowIndices.Count
		Dim l_NewSubMatrix(l_NewNumberOfRowsAndColumns - 1, l_NewNumberOfRowsAndColumns - 1) As Double
		For row As Integer = 0 To l_NewNumberOfRowsAndColumns - 1
			For newCol As Integer = 0 To l_NewNumberOfRowsAndColumns - 1
				l_NewSubMatrix(row, newCol) = p_OriginalMatrix(l_AllOldRowIndices(row), l_AllOldRowIndices(newCol))
			Next
		Next

		Return l_NewSubMatrix

	End Function

	''' <summary>
	''' p_NewOrder(old 0-based index) gives the new 0-based index and must hold each of 0 to n-1
	''' once for an n x n matrix. New cell (r,c) is read from the old cell at the inverse-mapped
	''' indices. Example: order {2,0,1} inverts to {1,2,0}, so new row 0 is old row 1, matching
	''' ReorderBasedOnNewOrder moving input 2 to position 1. A null matrix (such as absent weights)
	''' gives Nothing.
	''' </summary>
	Private Function ReorderMatrix(p_OriginalMatrix As Double(,), p_NewOrder As List(Of Integer)) As Double(,)

		If p_OriginalMatrix Is Nothing Then
			Return Nothing
		End If

        Dim l_NewOrderOneIndexedByPosition As List(Of Integer) = ConvertOrderArrayToOneIndexedByNewCorrelationPosition(p_NewOrder)

        Dim l_NewSubMatrix(p_NewOrder.Count - 1, p_NewOrder.Count - 1) As Double
        For row As Integer = 0 To p_NewOrder.Count - 1
            For newCol As Integer = 0 To p_NewOrder.Count - 1
                l_NewSubMatrix(row, newCol) = p_OriginalMatrix(l_NewOrderOneIndexedByPosition(row), l_NewOrderOneIndexedByPosition(newCol))
            Next
        Next

        Return l_NewSubMatrix
    End Function

	''' <summary>
	''' Asks DTools whether the coefficient matrix is valid; weights are passed only for the Matrix
	''' method. When it is not, the user may take the corrected matrix, which then replaces
	''' m_MatrixValues. The return value tells the caller whether to go on.
	''' </summary>
	Private Overloads Function CheckMatrixConsistency(p_ExplicitUserRequest As Boolean) As Boolean

		Dim l_CorrectedMatrix As Double(,) = Nothing
		Dim l_MatrixCheckResult As Boolean = DTools.RiskCheckCorrelationMatrix(m_MatrixValues, If(m_DialogCorrelationMethod = CorrelationMethod.Matrix, m_AdjustmentWeightValues, Nothing), l_CorrectedMatrix)

		'how is the matrix check result interpreted?
		Dim l_MatrixIsOK As Boolean
		If l_MatrixCheckResult Then
			If p_ExplicitUserRequest Then
                'tell the user the matrix is OK
                m_RiskContext.DisplayFormError(Me, Localizer.Message("MatrixIsValid"), Nothing)
                ' On an explicit check of a valid matrix, the result is False after the message is
                ' shown.
                l_MatrixIsOK = False
			Else
                'Matches behavior for copula fit
                'user didn't tell us the matrix was bad, so don't bother telling them it was OK
                l_MatrixIsOK = True
			End If
		Else
            ' Explicit requests offer only OK or Cancel; implicit checks add a No choice that
            ' keeps the uncorrected matrix.
            Dim l_CorrectQuery As String = Localizer.Message("ConfirmCorrectMatrix")
            If p_ExplicitUserRequest Then
				'user requested the check - tell them the matrix is bad
				If m_RiskContext.DisplayFormOKCancelQuery(Me, l_CorrectQuery) Then
					'replace the matrix with the corrected version of it
					m_MatrixValues = l_CorrectedMatrix
					l_MatrixIsOK = True
				Else
					l_MatrixIsOK = False
				End If
			Else
                Select Case m_RiskContext.DisplayAppYesNoCancelQuery(l_CorrectQuery)
                    Case DialogResult.Yes
                        'replace the matrix with the corrected version of it
                        m_MatrixValues = l_CorrectedMatrix
                        l_MatrixIsOK = True
                    Case DialogResult.No
                        ' No leaves m_MatrixValues as it was but still reports the matrix as
                        ' acceptable.
                        l_MatrixIsOK = True
                    ' Any result other than Yes or No, such as Cancel, stops the caller.
                    Case Else  'cancel
                        l_MatrixIsOK = False
                End Select
            End If
		End If
		Return l_MatrixIsOK

	End Function

	''' <summary>
	''' Is at least one value in this array set to something other than 0?
	''' </summary>
	Private Function GotNonZeroValuesIn2DArray(p_Array As Double(,)) As Boolean
		' A null array counts as having no non-zero values.
		If p_Array Is Nothing Then
			Return False
		End If

		' LBound and UBound are used, so arrays whose lower bounds are not zero are scanned
		' correctly; a NaN entry compares unequal to 0 and so counts as non-zero.
		For row As Integer = LBound(p_Array, 1) To UBound(p_Array, 1)
			For col As Integer = LBound(p_Array, 2) To UBound(p_Array, 2)
				If p_Array(row, col) <> 0 Then
					Return True
				End If
			Next
		Next
		Return False
	End Function

	''' <summary>
	''' Rebuilds both header arrays at length m_NumDimensions from m_DisplayInstance, so both must
	''' be current before this is called. Index i holds the input at 1-based position i+1. An empty
	''' position gets the localized missing-item text with its 1-based number; otherwise the
	''' multi-line and single-line arrays differ only in the last DisplayText argument.
	''' </summary>
	Private Sub UpdateGridHeaders()
		ReDim m_GridHeaders_MultiLine(m_NumDimensions - 1)
		ReDim m_GridHeaders_SingleLine(m_NumDimensions - 1)
		For i As Integer = 0 To m_NumDimensions - 1
			Dim l_Input As CorrelationAttachmentInput = m_DisplayInstance.AttachedInputAtPosition(i + 1)
			If l_Input Is Nothing Then
				m_GridHeaders_MultiLine(i) = Localizer.GridColumnHeader(PalImageGrid, "MissingItemX", CStr(i + 1))
                m_GridHeaders_SingleLine(i) = Localizer.GridColumnHeader(PalImageGrid, "MissingItemX", CStr(i + 1))
            Else
                m_GridHeaders_MultiLine(i) = l_Input.DisplayText(m_RiskContext.ExcelApplication, True, True)
                m_GridHeaders_SingleLine(i) = l_Input.DisplayText(m_RiskContext.ExcelApplication, True, False)
            End If
        Next
	End Sub

	''' <summary>
	''' Inverts the permutation: the result at a new index holds the old index that moves there.
	''' Both the indices and the values are 0-based. Example: {2,0,1} gives {1,2,0}.
	''' </summary>
	Private Function ConvertOrderArrayToOneIndexedByNewCorrelationPosition(p_NewOrder As List(Of Integer)) As List(Of Integer)
		Dim l_Key As Integer() = New Integer(p_NewOrder.Count - 1) {}
		For i As Integer = 0 To p_NewOrder.Count - 1
			l_Key(p_NewOrder(i)) = i
		Next

		Return l_Key.ToList()
	End Function

	''' <summary>
	''' Input positions are 1-based, so each is shifted down to index p_NewOrder, then shifted back
	''' up. Example: order {2,0,1} moves position 1 to 3 and position 2 to 1. Both matrices are then
	''' reordered with the same order so their rows stay aligned with the inputs.
	''' </summary>
	Private Sub ReorderBasedOnNewOrder(p_NewOrder As List(Of Integer))

		For Each l_Instance As CorrelationAttachmentInstance In m_AttachmentInstances
			For Each l_Input As CorrelationAttachmentInput In l_Instance.AttachedInputs
				l_Input.CorrelationPosition = p_NewOrder(l_Input.CorrelationPosition - 1) + 1
			Next
		Next

		m_MatrixValues = ReorderMatrix(m_MatrixValues, p_NewOrder)
		m_AdjustmentWeightValues = ReorderMatrix(m_AdjustmentWeightValues, p_NewOrder)

		'these are overly-conservative, but we move things around enough that we update both
		UpdateWindow(DirtyState.AttachmentConfigurationChanged Or DirtyState.AttachmentCellsChanged)
	End Sub

	''' <summary>
	''' In the instance view, grid columns map one-to-one to m_AttachmentInstances, so the first
	''' selected cell's column picks the instance and is returned through p_ColumnIndex.
	''' p_HighlightColumn turns the selection into that whole column. In every other view
	''' m_DisplayInstance is returned and p_ColumnIndex is left unchanged.
	''' </summary>
	Private Function GetSelectedInstance(p_HighlightColumn As Boolean, ByRef p_ColumnIndex As Integer) As CorrelationAttachmentInstance
		Dim l_FirstSelectedCell As DataGridViewCell = Nothing
		If m_ActiveView = DialogView.InstanceView Then
			l_FirstSelectedCell = DGVUtil.FirstSelectedCell(GridInstances)

			If p_HighlightColumn Then
				GridInstances.ClearSelection()
				GridInstances.Columns(l_FirstSelectedCell.ColumnIndex).Selected = True
			End If

			p_ColumnIndex = l_FirstSelectedCell.ColumnIndex

			Return m_AttachmentInstances(l_FirstSelectedCell.ColumnIndex)
		Else
			Return m_DisplayInstance
		End If

	End Function

	''' <summary>
	''' Keeps prompting for an Excel range until one yields enough inputs of the requested type, or
	''' the user cancels the prompt, which returns Nothing. Each rejected range shows a message and
	''' prompts again.
	''' </summary>
	Private Function PromptUserForSomeUncorrelatedInputs(p_TypeOfCorrelatedFunctions As TypeOfCorrelatedFunctions, p_Prompt As String, p_MinInputCount As Integer, p_MaxInputCount As Integer, Optional p_StartPosition As Integer = 1) As List(Of CorrelationAttachmentInput)

		Do

            Dim l_PreliminaryRange As Microsoft.Office.Interop.Excel.Range = XLRange.QueryUser(m_RiskContext.ExcelApplication, p_Prompt, Context.ProductName, "", True)
            If l_PreliminaryRange Is Nothing Then
                Return Nothing
            End If

            ' A protected sheet cannot be written to by code, so the user is sent back to choose
            ' another range.
            If XLWorksheet.IsProtectedFromChangesViaCode(CType(l_PreliminaryRange.Parent, Microsoft.Office.Interop.Excel.Worksheet)) Then
                m_RiskContext.DisplayFormError(Me, Localizer.Message("SelectedCorrelationRangeIsProtected"), ExcelTextEditLocation)
            Else

                'do we already have an instance covering this range
                If m_AttachmentInstances.HasAttachmentInRange(l_PreliminaryRange) Then
                    Dim l_ExistingInstanceWarning As String = If(m_DialogCorrelationMethod = CorrelationMethod.Matrix, If(m_TypeOfCorrelatedFunctions = TypeOfCorrelatedFunctions.RegularDistribution, Localizer.Message("SomeSelectedInputsAlreadyAddedToCorrelation"), Localizer.Message("SomeSelectedTimeSeriesAlreadyAddedToCorrelation")), Localizer.Message("SomeSelectedInputsAlreadyAddedToCopula"))
                    m_RiskContext.DisplayFormMessage(Me, l_ExistingInstanceWarning)
                Else
					Dim l_CorrelationDefinition As CorrelationDefinition = m_RiskContext.ModelScan.GetModelCorrelationDefinition(l_PreliminaryRange)
					' A non-null definition means the range already belongs to a correlation in
					' the model; that case is rejected as an overlap further down.
					If l_CorrelationDefinition Is Nothing Then

                        Dim l_ExistingInputsDefinition As CorrelationDefinition = Nothing
                        Dim l_ExistingTimeSeriesDefinition As CorrelationDefinition = Nothing
                        Dim l_ErrorMessageForSpearman As String = Nothing
                        Dim l_ErrorMessageForTimeSeries As String = Nothing

                        ' Attachments are built for both function types, whatever was requested,
                        ' so the messages below can tell the user when the range holds only the
                        ' other type.
                        Dim l_SpearmanAttachmentsWithSpecifiedPosition As List(Of CorrelationAttachmentInput) = m_RiskContext.ModelScan.ConstructNewCorrelationAttachments(m_DialogCorrelationMethod, TypeOfCorrelatedFunctions.RegularDistribution, l_PreliminaryRange, 1, CorrelationDefinition.MaxNumAttachmentsInInterface(m_DialogCorrelationMethod), False, l_ExistingInputsDefinition, l_ErrorMessageForSpearman)
                        Dim l_SpearmanAttachmentsWithSpecifiedTypesOfInputs As List(Of CorrelationAttachmentInput) = m_RiskContext.ModelScan.ConstructNewCorrelationAttachments(m_DialogCorrelationMethod, TypeOfCorrelatedFunctions.TimeSeries, l_PreliminaryRange, 1, CorrelationDefinition.MaxNumAttachmentsInInterface(m_DialogCorrelationMethod), False, l_ExistingTimeSeriesDefinition, l_ErrorMessageForTimeSeries)

                        Select Case p_TypeOfCorrelatedFunctions

                            Case TypeOfCorrelatedFunctions.RegularDistribution

                                If Not String.IsNullOrEmpty(l_ErrorMessageForSpearman) Then
                                    'there was a report. Tell the user
                                    m_RiskContext.DisplayFormMessage(Me, Localizer.Message("FunctionCannotBeCorrelated", l_ErrorMessageForSpearman))
                                    Continue Do
                                ElseIf l_ExistingInputsDefinition IsNot Nothing Then
                                    m_RiskContext.DisplayFormMessage(Me, Localizer.Message("SomeSelectedInputsAlreadyCorrelated"))
                                    Continue Do
                                ElseIf l_SpearmanAttachmentsWithSpecifiedPosition.Count = 0 Then
                                    If l_SpearmanAttachmentsWithSpecifiedTypesOfInputs.Count = 0 Then
                                        m_RiskContext.DisplayFormMessage(Me, Localizer.Message("NoInputsInSelectedRange"))
                                    Else
                                        m_RiskContext.DisplayFormMessage(Me, Localizer.Message("OnlyTimeSeriesInSelectedRange"))
                                    End If
                                    Continue Do
                                ElseIf l_SpearmanAttachmentsWithSpecifiedPosition.Count < p_MinInputCount Then
									' The plural message takes the minimum count formatted with
									' group separators.
									m_RiskContext.DisplayFormMessage(Me, If(p_MinInputCount = 1, Localizer.Message("SelectRangeWithAtLeastOneInput"), Localizer.Message("SelectRangeWithAtLeastXInputs", p_MinInputCount.ToString("N0"))))
									Continue Do
								End If

							Case TypeOfCorrelatedFunctions.TimeSeries

                                If l_ExistingTimeSeriesDefinition IsNot Nothing Then
                                    m_RiskContext.DisplayFormMessage(Me, Localizer.Message("SomeSelectedTimeSeriesAlreadyCorrelated"))
                                    Continue Do
                                ElseIf l_SpearmanAttachmentsWithSpecifiedTypesOfInputs.Count = 0 Then
                                    If l_SpearmanAttachmentsWithSpecifiedPosition.Count = 0 Then
                                        m_RiskContext.DisplayFormMessage(Me, Localizer.Message("NoTimeSeriesInSelectedRange"))
                                    Else
                                        m_RiskContext.DisplayFormMessage(Me, Localizer.Message("OnlyDistributionsInSelectedRange"))
                                    End If
                                    Continue Do
                                ElseIf l_SpearmanAttachmentsWithSpecifiedTypesOfInputs.Count < p_MinInputCount Then
                                    m_RiskContext.DisplayFormMessage(Me, Localizer.Message("SelectRangeWithAtLeastXInputs", p_MinInputCount.ToString("N0")))
                                    Continue Do
                                End If

							Case Else
								Throw New ArgumentOutOfRangeException(NameOf(p_TypeOfCorrelatedFunctions))
						End Select

                        ' The final list is built again for the requested type, starting at
                        ' p_StartPosition so new inputs can follow positions already in use.
                        Dim l_ErrorMessage As String = Nothing
                        'now use this code to retrieve the list itself
                        Dim l_CandidateInputs As List(Of CorrelationAttachmentInput) = m_RiskContext.ModelScan.ConstructNewCorrelationAttachments(m_DialogCorrelationMethod, p_TypeOfCorrelatedFunctions, l_PreliminaryRange, p_StartPosition, CorrelationDefinition.MaxNumAttachmentsInInterface(m_DialogCorrelationMethod), False, l_CorrelationDefinition, l_ErrorMessage)

                        ' Extra inputs past p_MaxInputCount are dropped from the end, so the
                        ' earliest ones in the list's order are kept.
                        If l_CandidateInputs.Count > p_MaxInputCount Then
                            l_CandidateInputs.RemoveRange(p_MaxInputCount, l_CandidateInputs.Count - p_MaxInputCount)
                        End If
                        Return l_CandidateInputs
                    Else
                        m_RiskContext.DisplayFormMessage(Me, Localizer.Message("SelectedRangeOverlapsExistingOne"))
                    End If
                End If


            End If

        Loop

    End Function

	''' <summary>
	'''  <para> Under some circumstances, user can't change the dimensionality of the matrix</para>
	''' </summary>
	Private Function DimensionalityChangeIsOK() As Boolean
		' Returns False for copula types that support only two dimensions and for Archimedian, so
		' callers cannot add or remove dimensions for those types.
		Return Not (CopulaCoreUtil.CopulaTypeOnlySupports2D(m_CopulaType) Or m_CopulaType = CopulaType.Archimedian)
	End Function

	''' <summary>
	''' Returns 1-based correlation positions for the active view's selection. Numeric grids map
	''' view rows to data source rows, the graph grid uses its selected row indices, and the
	''' instance grid uses the rows the selection touches. For any view not listed, Nothing is
	''' returned.
	''' </summary>
	Private Function GetSelectedCorrelationPositions(p_SelectEntireRowsInInstanceGrid As Boolean, Optional p_RequireConsecutiveSelectionInSingleColumn As Boolean = False, Optional p_DisplayMessages As Boolean = False) As List(Of Integer)
		Dim l_SelectedCorrelationPositions As List(Of Integer) = Nothing
		Select Case m_ActiveView
			Case DialogView.CoefficientView
				l_SelectedCorrelationPositions = GetCorrelationPositionsFromNumericGrid(DXGridViewCoefficients)
			Case DialogView.WeightView
				l_SelectedCorrelationPositions = GetCorrelationPositionsFromNumericGrid(DXGridViewWeights)
			Case DialogView.GraphView
                ' PalImageGrid row indices are 0-based, so each is shifted by one.
                l_SelectedCorrelationPositions = (PalImageGrid.GetSelectedRowIndices).Select(Function(x) x + 1).ToList
			Case DialogView.InstanceView
                l_SelectedCorrelationPositions = DGVUtil.IndicesOfRowsOverlappingSelection(GridInstances)
				If p_RequireConsecutiveSelectionInSingleColumn Then
					If DGVUtil.IndicesOfColumnsOverlappingSelection(GridInstances).Count > 1 Then
						If p_DisplayMessages Then
							m_RiskContext.DisplayFormMessage(Me, Localizer.Message("SelectCellsInSingleColumn"))
						End If
						Return New List(Of Integer)
					ElseIf 1 + l_SelectedCorrelationPositions.Max - l_SelectedCorrelationPositions.Min <> l_SelectedCorrelationPositions.Count Then
						If p_DisplayMessages Then
							m_RiskContext.DisplayFormMessage(Me, Localizer.Message("SelectConsecutiveCells"))
						End If
						Return New List(Of Integer)
					End If
				End If
				' Rows are selected with the 0-based indices before these are shifted to 1-based
				' positions.
				If p_SelectEntireRowsInInstanceGrid Then
					For Each l_CorrelationPos As Integer In l_SelectedCorrelationPositions
						GridInstances.Rows(l_CorrelationPos).Selected = True
					Next
				End If
				l_SelectedCorrelationPositions = (l_SelectedCorrelationPositions.Select(Function(x) x + 1)).ToList
		End Select

		Return l_SelectedCorrelationPositions

	End Function

	''' <summary>
	''' View row handles are mapped through GetDataSourceRowIndex, so sorting or filtering in the
	''' grid does not change which correlation position is reported.
	''' </summary>
	Private Function GetCorrelationPositionsFromNumericGrid(p_GridView As DevExpress.XtraGrid.Views.Grid.GridView) As List(Of Integer)
        Dim l_CorrelationPositionsInSelection As New List(Of Integer)
        Dim l_ArrayOfSelectedRowIndices As Integer() = p_GridView.GetSelectedRows()
        For i As Integer = 0 To l_ArrayOfSelectedRowIndices.Length - 1
            l_CorrelationPositionsInSelection.Add(p_GridView.GetDataSourceRowIndex(l_ArrayOfSelectedRowIndices(i)) + 1)
        Next
		Return l_CorrelationPositionsInSelection

	End Function

    ''' <summary>
    ''' The instance view can span several instances, so it reads cells directly. Every other view
    ''' resolves positions against the single instance GetSelectedInstance returns; positions with
    ''' no input are skipped.
    ''' </summary>
    Private Function GetSelectedInputs() As List(Of CorrelationAttachmentInput)
		If m_ActiveView = DialogView.InstanceView Then
			Return GetInputsSelectedInInstanceGrid()
		End If

		Dim l_ResultList As New List(Of CorrelationAttachmentInput)

		Dim l_SelectedCorrelationPositions As List(Of Integer) = GetSelectedCorrelationPositions(False)
		If l_SelectedCorrelationPositions.Count > 0 Then
			Dim l_ColumnIndex As Integer
			'get all inputs in correlation that are in selected positions
			Dim l_Instance As CorrelationAttachmentInstance = GetSelectedInstance(False, l_ColumnIndex)
			If l_Instance IsNot Nothing Then
				For Each i As Integer In l_SelectedCorrelationPositions
					AddInputToListBasedOnPosition(l_ResultList, l_Instance, i)
				Next
			End If
		End If
		Return l_ResultList
	End Function

    ''' <summary>
    ''' Each cell's column picks the instance and its row plus one gives the position. With no
    ''' selected cells, the current cell is used instead.
    ''' </summary>
    Private Function GetInputsSelectedInInstanceGrid() As List(Of CorrelationAttachmentInput)
        Dim l_ResultList As New List(Of CorrelationAttachmentInput)
        If GridInstances.SelectedCells.Count = 0 Then
            AddInputToListBasedOnPosition(l_ResultList, m_AttachmentInstances(GridInstances.CurrentCell.ColumnIndex), GridInstances.CurrentCell.RowIndex + 1)
        Else
            For Each l_DGVC As DataGridViewCell In GridInstances.SelectedCells
                AddInputToListBasedOnPosition(l_ResultList, m_AttachmentInstances(l_DGVC.ColumnIndex), l_DGVC.RowIndex + 1)
            Next
        End If
        Return l_ResultList
    End Function

	''' <summary>
	''' Positions with no attached input are skipped, so the list can be shorter than the positions
	''' requested.
	''' </summary>
	Private Sub AddInputToListBasedOnPosition(p_List As List(Of CorrelationAttachmentInput), p_Instance As CorrelationAttachmentInstance, p_CorrelationPosition As Integer)
		Dim l_Input As CorrelationAttachmentInput = p_Instance.AttachedInputAtPosition(p_CorrelationPosition)
		If l_Input IsNot Nothing Then
			p_List.Add(l_Input)
		End If
	End Sub

#Region " Windows Form Designer generated code "

#End Region

End Class
