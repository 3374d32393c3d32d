Imports System.ComponentModel
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid.Views.Grid.ViewInfo
Imports Galvator.DT.Core
Imports Galvator.DT.CoreUI
Imports Galvator.DT.CoreUI.DGVUtil
Imports Galvator.DT.CoreUI.DXPopupMenuUtil
Imports Galvator.DT.Graphing
Imports Galvator.DT.ParseExcelFormula
Imports Galvator.Risk.Main
Imports Galvator.Risk.MainUI

Partial Public Class DefineCopulaDialog
    Inherits GalvatorDialog
    Implements IDefineCopulaDialog


#Region "Coefficient Grid Events"

    Private Sub DXNumericGridView_ShowingEditor(ByVal sender As Object, ByVal e As CancelEventArgs) Handles DXGridViewCoefficients.ShowingEditor, DXGridViewWeights.ShowingEditor
        Try
            Dim dv As DevExpress.XtraGrid.Views.Grid.GridView = TryCast(sender, DevExpress.XtraGrid.Views.Grid.GridView)
            If dv IsNot Nothing Then
                Dim xCol As Integer = dv.FocusedColumn.AbsoluteIndex
                Dim yCol As Integer = dv.GetDataSourceRowIndex(dv.FocusedRowHandle) 'The first column has been relabeled "Rank" so we need to use GetDataSourceRowIndex http://www.devexpress.com/Support/Center/p/Q335241.aspx
                ' Column 0 holds the row label, so data column k matches data-source row k-1.
                ' Equal indices mark the diagonal, which cannot be edited. Any exception leaves
                ' the editor allowed.
                If xCol - 1 = yCol Then e.Cancel = True
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub DXNumericGridView_RowCellStyle(ByVal sender As Object, ByVal e As DevExpress.XtraGrid.Views.Grid.RowCellStyleEventArgs) Handles DXGridViewCoefficients.RowCellStyle, DXGridViewWeights.RowCellStyle
        'more ideas for performance later at http://stackoverflow.com/questions/13199028/devexpress-xtragrid-gridview-rowcellstyle-formatting-is-not-working-on-empty-ce
        Try
            Dim dv As DevExpress.XtraGrid.Views.Grid.GridView = TryCast(sender, DevExpress.XtraGrid.Views.Grid.GridView)
            If dv IsNot Nothing Then
                Dim xCol As Integer = e.Column.AbsoluteIndex
                Dim yCol As Integer = dv.GetDataSourceRowIndex(e.RowHandle)

                ' Diagonal cells are shaded gray and the label column a lighter gray. Any
                ' exception leaves the default style.
                If xCol - 1 = yCol Then
                    e.Appearance.BackColor = Color.LightGray
                End If
                If xCol = 0 Then
                    e.Appearance.BackColor = Color.FromArgb(244, 244, 244)
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub AddRightClickMenuToCoefficientGrid()

        ' Each call adds another handler, so calling it twice would list the items twice.
        AddHandler DXGridViewCoefficients.PopupMenuShowing, Sub(sender As Object, e As DevExpress.XtraGrid.Views.Grid.PopupMenuShowingEventArgs)
                                                                If e.MenuType = DevExpress.XtraGrid.Views.Grid.GridMenuType.Row _
                                                                    Or e.MenuType = DevExpress.XtraGrid.Views.Grid.GridMenuType.Column Then
                                                                    Dim itemColl As DevExpress.Utils.Menu.DXMenuItemCollection = e.Menu.Items
                                                                    itemColl.Add(New DevExpress.Utils.Menu.DXMenuItem(Localizer.MenuItemText(DXGridCoefficients.Name, "CopyCoefficients", Nothing, Nothing, Nothing), AddressOf ExportImportMenu_CopyCoefficientsFromExcel))
                                                                    itemColl.Add(New DevExpress.Utils.Menu.DXMenuItem(Localizer.MenuItemText(DXGridCoefficients.Name, "PasteCoefficients", Nothing, Nothing, Nothing), AddressOf ExportImportMenu_PasteCoefficientsToExcel))
                                                                End If
                                                            End Sub
    End Sub

    Private Sub AddRightClickMenuToWeightGrid()

        AddHandler DXGridViewWeights.PopupMenuShowing, Sub(sender As Object, e As DevExpress.XtraGrid.Views.Grid.PopupMenuShowingEventArgs)
                                                           If e.MenuType = DevExpress.XtraGrid.Views.Grid.GridMenuType.Row _
                                                               Or e.MenuType = DevExpress.XtraGrid.Views.Grid.GridMenuType.Column Then
                                                               Dim itemColl As DevExpress.Utils.Menu.DXMenuItemCollection = e.Menu.Items
                                                               ' The weight grid reuses the coefficient text keys
                                                               ' but wires the weight handlers.
                                                               itemColl.Add(New DevExpress.Utils.Menu.DXMenuItem(Localizer.MenuItemText(DXGridWeights.Name, "CopyCoefficients", Nothing, Nothing, Nothing), AddressOf ExportImportMenu_CopyWeightsFromExcel))
                                                               itemColl.Add(New DevExpress.Utils.Menu.DXMenuItem(Localizer.MenuItemText(DXGridWeights.Name, "PasteCoefficients", Nothing, Nothing, Nothing), AddressOf ExportImportMenu_PasteWeightsToExcel))
                                                           End If
                                                       End Sub
    End Sub

    Private Sub DXDragDropEventsCoefficients_DragDrop(ByVal sender As Object, ByVal e As DevExpress.Utils.DragDrop.DragDropEventArgs) Handles DXDragDropEventsCoefficients.DragDrop
        'Reorder the coefficient columns and do not change them (contrast with what happens with percentile drop - there the primary operation is to set the percentile formula to whatever is between the percentiles)

        'Abort if the user attempts a multicolumn insert

        Dim oData As Integer() = DirectCast((CType(e, DevExpress.Utils.DragDrop.DXDragEventArgs)).Data, Integer())

        Dim intOldBlockMinIndex As Integer = oData.Min
        Dim intOldBlockMaxIndex As Integer = oData.Max

        ' The dragged indices must be contiguous. For indices 1 and 3 the span is 2 but the count
        ' is 2, so 2 > 1 and the drop is refused. The event is still marked handled so the grid
        ' does not move anything itself.
        If intOldBlockMaxIndex - intOldBlockMinIndex > oData.Count - 1 Then
            'multicolumn insertion logic is not implemented
            CType(e, DevExpress.Utils.DragDrop.DXDefaultEventArgs).Handled = True
            Exit Sub
        End If

        Dim view As GridView = CType(CType(e, DevExpress.Utils.DragDrop.DXDragEventArgs).Target, GridView)

        Dim hi As GridHitInfo
        ' The hit row comes from the current mouse position, not from the event arguments, so the
        ' drop targets the row under the cursor at the moment of the drop.
        hi = view.CalcHitInfo(view.GridControl.PointToClient(Control.MousePosition))

        Dim intNewOrder As New List(Of Integer)
        If hi.RowHandle < intOldBlockMinIndex Then

            Dim targetRow As Integer = hi.RowHandle
            ' With InsertType.After the target moves up one row; targetRow then marks the last row
            ' kept ahead of the block.
            If CType(e, DevExpress.Utils.DragDrop.DragOverEventArgsBase).InsertType = DevExpress.Utils.DragDrop.InsertType.After Then
                targetRow -= 1
            End If

            'Dropping on a row "before" the block that is being moved.
            'Now, act as if the block were inserted  at the targetRow.
            'This is a lot like "InsertBefore" logic, with the addition that we need to handle the block

            'The solution is to automatically reorder the coefficient columns so that the correlation is appropriate 
            'implement logic similar to insert before/after but for the block - new index -1 means reuse the existing column for the new location 

            If targetRow < intOldBlockMinIndex - 1 Then

                Dim intReorder As Integer
                For i = 0 To m_NumDimensions - 1
                    intReorder = -1
                    If i <= targetRow Then
                        intReorder = i 'unchanged
                    ElseIf i < intOldBlockMinIndex Then
                        ' Rows between the target and the block shift down by the block length,
                        ' and the block moves up to start just after targetRow. For a block of
                        ' 3..4, target 0 and six dimensions the list is 0,3,4,1,2,5.
                        intReorder = i + (intOldBlockMaxIndex - intOldBlockMinIndex) + 1
                    ElseIf i <= intOldBlockMaxIndex Then
                        intReorder = i - (intOldBlockMinIndex - targetRow - 1)
                    Else
                        intReorder = i 'unchanged
                    End If
                    intNewOrder.Add(intReorder)
                Next i

                ReorderBasedOnNewOrder(intNewOrder)

            End If

        End If

        If hi.RowHandle > intOldBlockMaxIndex Then

            Dim targetRow As Integer = hi.RowHandle
            If CType(e, DevExpress.Utils.DragDrop.DragOverEventArgsBase).InsertType = DevExpress.Utils.DragDrop.InsertType.After Then
                targetRow -= 1
            End If

            'Dropping on a row "after" the block that is being moved.
            'Now, act as if the block were inserted  at the targetRow.
            'This is a lot like "InsertAfter" logic, with the addition that we need to handle the block

            'The solution is to automatically reorder the coefficient columns so that the correlation is appropriate 

            If targetRow > intOldBlockMaxIndex Then

                Dim intReorder As Integer
                For i = 0 To m_NumDimensions - 1
                    intReorder = -1
                    If i < intOldBlockMinIndex Then
                        intReorder = i 'unchanged
                    ElseIf i <= intOldBlockMaxIndex Then
                        ' The block shifts down so its last row lands on targetRow, and the rows
                        ' it passes shift up by the block length. For a block of 1..2, target 4
                        ' and six dimensions the list is 0,3,4,1,2,5.
                        intReorder = i + (targetRow - intOldBlockMaxIndex)
                    ElseIf i <= targetRow Then
                        intReorder = i - (intOldBlockMaxIndex - intOldBlockMinIndex + 1)
                    Else
                        intReorder = i 'unchanged
                    End If
                    intNewOrder.Add(intReorder)
                Next i

                ReorderBasedOnNewOrder(intNewOrder)

            End If

        End If

        ' The drop is always marked handled, so the grid's default row move never runs on top of
        ' the reorder.
        CType(e, DevExpress.Utils.DragDrop.DXDefaultEventArgs).Handled = True

    End Sub

    Private Sub DXDragDropEventsCoefficients_DragOver(ByVal sender As Object, ByVal e As DevExpress.Utils.DragDrop.DragOverEventArgs) Handles DXDragDropEventsCoefficients.DragOver
        'validate that the drop is something we can accept

        Dim nDragOverGridEventArgs As DevExpress.XtraGrid.Views.Grid.DragOverGridEventArgs = DevExpress.XtraGrid.Views.Grid.DragOverGridEventArgs.GetDragOverGridEventArgs(e)
        'logic that makes sense with gridcolumns also makes sense with droppable variable

        e.InsertType = nDragOverGridEventArgs.InsertType
        ' The grid's computed indicator, action and cursor are copied so the drag looks like a
        ' normal row drag.
        e.InsertIndicatorLocation = nDragOverGridEventArgs.InsertIndicatorLocation

        CType(e, DevExpress.Utils.DragDrop.DXDragEventArgs).Action = nDragOverGridEventArgs.Action
        Cursor.Current = nDragOverGridEventArgs.Cursor
        nDragOverGridEventArgs.Handled = True
    End Sub

    Private Sub PalImageGrid_Configure()
        ' The same headers label rows and columns, since the matrix is square in input order.
        PalImageGrid.ConfigureControl(m_GridHeaders_MultiLine, m_GridHeaders_MultiLine,
                                                                125, 125, 38, 38, True, True, True)
    End Sub


    Private Sub PalImageGrid_MouseClick(sender As Object, e As MouseEventArgs) Handles PalImageGrid.MouseClick

        If e.Button = MouseButtons.Right Then
            'right-click is not like the other mouse clicks
            If m_DialogCorrelationMethod = CorrelationMethod.Matrix OrElse CopulaCoreUtil.CopulaTypeClassification(m_CopulaType) = CopulaClassification.Coefficients Then
                ' The copy/paste menu appears only when the matrix holds coefficients, under
                ' Precision or a coefficient copula.
                MakeExportImportMenu.ShowPopup(PalImageGrid, PalImageGrid.PointToClient(MousePosition))
            End If
        Else
            ' Counted clicks are eaten one by one and do nothing else, even editor requests.
            If m_NumberOfImageGridClicksToEat > 0 Then
                'Any logic sitting in response to this mouse click would be confusing since it is caused by something else
                m_NumberOfImageGridClicksToEat -= 1
                Exit Sub
            End If

            If m_CoefficientEditorFocusState = ActiveEditorState.UserEditing Then
                m_CoefficientEditorFocusState = ActiveEditorState.RequestToExitEditMode
                ' Exiting the editor is left to the timer tick, not done inside this click. The
                ' click it may cause afterwards is counted here so it is ignored.
                m_NumberOfImageGridClicksToEat = 1
                TimerCoefficientEditor.Enabled = True
            End If

            ' Editing follows the same rule as the menu, and Uneditable stops here.
            If m_DialogCorrelationMethod = CorrelationMethod.Matrix OrElse CopulaCoreUtil.CopulaTypeClassification(m_CopulaType) = CopulaClassification.Coefficients Then

                If m_CoefficientEditorFocusState = ActiveEditorState.UserEditing Then
                    'fine
                ElseIf m_CoefficientEditorFocusState = ActiveEditorState.RequestToExitEditMode Then
                    Exit Sub
                ElseIf m_CoefficientEditorFocusState = ActiveEditorState.Inactive Then
                    Dim ht As DataGridView.HitTestInfo = PalImageGrid.HitTest(e.X, e.Y)
                    If ht.Type = DataGridViewHitTestType.Cell Then
                        ' Diagonal cells are never opened for editing. The editor gets (row,
                        ' column).
                        If ht.ColumnIndex <> ht.RowIndex Then
                            DXSpinEditCoefficientEditor_StartEditing(ht.RowIndex, ht.ColumnIndex)
                        End If
                    End If
                End If
            End If

        End If

    End Sub

    Private Sub PalImageGrid_ImageRequest(ByVal p_Sender As Object, ByVal p_EventArgs As ImageGridRequestEventArgs) Handles PalImageGrid.ImageRequest

        ' Requests outside the matrix bounds produce no image. When the matrix is Nothing the
        ' bounds check is skipped.
        If Not m_MatrixValues Is Nothing AndAlso (p_EventArgs.RowIndex > UBound(m_MatrixValues, 1) OrElse p_EventArgs.ColumnIndex > UBound(m_MatrixValues, 2)) Then Exit Sub

        ' Only the Valid state draws thumbnails; every other state leaves the cell blank.
        Select Case m_ValidationState
            Case CopulaValidationState.Valid
                Dim nGraph As Graph
                If p_EventArgs.RowIndex = p_EventArgs.ColumnIndex Then
                    nGraph = CreateHistogramGraph(True, p_EventArgs.RowIndex)
                Else
                    nGraph = CreateScatterGraph(True, p_EventArgs.RowIndex, p_EventArgs.ColumnIndex)
                End If
                If Not nGraph Is Nothing Then
                    p_EventArgs.Image = nGraph.ConstructBitmap(New Size(p_EventArgs.Width, p_EventArgs.Height), True)
                    ' The bitmap is handed to the grid, which disposes it.
                    p_EventArgs.ImageShouldBeDisposed = True
                End If
        End Select

    End Sub

    Private Function CreateHistogramGraph(ByVal p_ForPalImageGrid As Boolean, ByVal p_DiagonalIndex As Integer) As Galvator.DT.Graphing.DistributionGraph

        Dim nGraph As New Galvator.DT.Graphing.DistributionGraph(DT.Graphing.GraphUsage.Normal, Context.Language, "")
        If p_ForPalImageGrid Then 'these are distribution defaults - redundant for marginal distributions
            CType(nGraph.Legend, StandardLegend).DisplayStatisticsTable = False
            nGraph.Delimiters.Visible = False
            nGraph.Legend.Visible = False
            nGraph.XAxis.DisplayAxis(True) = False
            nGraph.YAxis.DisplayAxis(True) = False
            nGraph.XAxis.DisplayGridLines = False
            nGraph.YAxis.DisplayGridLines = False
        End If
        ' Attached input positions are 1-based, so display index 0 is position 1.
        Dim mDistribution As Galvator.DT.Core.Distribution = MakeMarginalDistribution(m_DisplayInstance.AttachedInputAtPosition(p_DiagonalIndex + 1))

        ' An unresolvable marginal yields an empty graph, not Nothing, so the cell still gets a
        ' blank bitmap.
        If mDistribution Is Nothing Then Return nGraph

        Dim mDistributionDataSource As New DistributionDataSource(mDistribution)
        nGraph.Curves.AddEx(CurveType.DistributionCurve, CurveClassification.Standard, mDistributionDataSource, Localizer.MiscText("GraphCurveDescription_Marginal", Nothing, Nothing, Nothing), -1)
        nGraph.Curves(0).AutomaticColor = m_RiskContext.Preferences.Graphing.AutomaticColor(AutomaticGraphColor.DistSimulatedInput, False)

        Return nGraph
    End Function

    Private Function CreateScatterGraph(ByVal p_ForPalImageGrid As Boolean, ByVal p_RowIndex As Integer, ByVal p_ColumnIndex As Integer) As Galvator.DT.Graphing.ScatterGraph

        Dim nGraph As New Galvator.DT.Graphing.ScatterGraph(DT.Graphing.GraphUsage.Normal, Context.Language, "")
        nGraph.Curves.AddEx(CurveType.ScatterCurve, CurveClassification.Standard, Nothing, Localizer.MiscText("GraphCurveDescription_Data", Nothing, Nothing, Nothing), -1)
        nGraph.Curves(0).Color = m_RiskContext.Preferences.Graphing.AutomaticColor(AutomaticGraphColor.DistSimulatedInput, False)
        nGraph.Curves(0).PointStyle = DT.Graphing.PointStyle.SquareFilled
        nGraph.StandardizationAllowed = False
        nGraph.ConfidenceEllipsesAllowed = False
        If p_ForPalImageGrid Then 'these turn off various parts of the distribution graph
            nGraph.Delimiters.Visible = False
            nGraph.Legend.Visible = False
            nGraph.XAxis.DisplayAxis(True) = False
            nGraph.YAxis.DisplayAxis(True) = False
            nGraph.XAxis.DisplayGridLines = False
            nGraph.YAxis.DisplayGridLines = False
        End If
        If m_DialogCorrelationMethod = CorrelationMethod.Matrix OrElse CopulaCoreUtil.CopulaTypeClassification(m_CopulaType) = CopulaClassification.Coefficients Then
            ' Coefficients show with three decimals, so 0.5 reads "0.500".
            nGraph.ThumbnailText = Format(m_MatrixValues(p_RowIndex, p_ColumnIndex), "N3")
        End If

        Dim mXDistribution As Galvator.DT.Core.Distribution = MakeMarginalDistribution(m_DisplayInstance.AttachedInputAtPosition(p_ColumnIndex + 1))
        ' A missing marginal on either axis returns the graph with its curve still empty.
        If mXDistribution Is Nothing Then Return nGraph
        Dim mYDistribution As Galvator.DT.Core.Distribution = MakeMarginalDistribution(m_DisplayInstance.AttachedInputAtPosition(p_RowIndex + 1))
        If mYDistribution Is Nothing Then Return nGraph

        Dim nData(1, Me.NUM_DISPLAY_SAMPLES - 1) As Double

        'setup variables that depend on which cell of the image grid is being processed
        If m_CopulaType = Galvator.DT.Core.CopulaType.EmpiricalRaw Then
            ' EmpiricalRaw skips the copula and reads stored samples: rows are samples, columns
            ' are inputs. At least NUM_DISPLAY_SAMPLES rows are needed. The column input goes on X
            ' and the row input on Y.
            For i As Integer = 0 To NUM_DISPLAY_SAMPLES - 1
                nData(0, i) = mXDistribution.PToX(m_EmpiricalRawCopulaSamples(i, p_ColumnIndex))
                nData(1, i) = mYDistribution.PToX(m_EmpiricalRawCopulaSamples(i, p_RowIndex))
            Next
        Else


            'Implement scatter using the random numbers generated from the copula (same random numbers as the simulation may well be generated since
            'CopulaUtil.Generate... does offsetting by the dimension values so that the same random numbers are not used for different scatter plots 
            '(doing so would create high correlations between pdfs that at best would visually confuse us and more likely just create a correct yet unintended result) 

            Dim nCopulaParameters() As Double = Nothing
            Select Case Galvator.DT.Core.CopulaCoreUtil.CopulaTypeClassification(m_CopulaType)
                Case CopulaClassification.AdditionalParameter
                    ReDim nCopulaParameters(0)
                    nCopulaParameters(0) = m_CopulaStdParameter
                Case CopulaClassification.Coefficients
                    Dim dValue As Double = m_MatrixValues(p_RowIndex, p_ColumnIndex)
                    ' A non-finite coefficient or one outside [-1, 1] leaves the scatter curve
                    ' without data, though the thumbnail text is already set.
                    If (Not DoubleUtil.IsFinite(dValue)) Or (dValue < -1) Or (dValue > 1) Then
                        'coeffcient is invalid - don't show anything here 
                        Return nGraph
                    End If
                    'when correlation exactly equals 1, this takes the graph off screen - so do this trap to avoid that danger
                    If System.Math.Abs(dValue) = 1 Then dValue = dValue * 0.9999
                    ' EmpiricalFull takes two parameters, the standard parameter then the pair
                    ' coefficient. Other coefficient copulas take the coefficient alone.
                    ' Classifications not listed pass Nothing.
                    If m_CopulaType = CopulaType.EmpiricalFull Then
                        ReDim nCopulaParameters(1)
                        nCopulaParameters(0) = m_CopulaStdParameter
                        nCopulaParameters(1) = dValue
                    Else
                        ReDim nCopulaParameters(0)
                        nCopulaParameters(0) = dValue
                    End If
            End Select

            ' Each thumbnail builds a two-dimensional copula for just its pair, whatever the total
            ' dimension count.
            Dim nCopula As New Copula(m_CopulaType, 2, nCopulaParameters)
            'each pair's random numbers need to use a unique index 
            Dim nDimOffset As Integer = System.Math.Max(p_RowIndex, p_ColumnIndex) * m_NumDimensions + System.Math.Min(p_RowIndex, p_ColumnIndex)
            Dim nSamples(,) As Double = nCopula.GenerateSamples(NUM_DISPLAY_SAMPLES, RandomNumberGenerator.MersenneTwister, nDimOffset, True)
            For i As Integer = 0 To NUM_DISPLAY_SAMPLES - 1
                'handle case where we need to flip rows and columns here. the copula is assumed in this logic to be an upper-right matrix within the correlation matrix
                If p_RowIndex > p_ColumnIndex Then
                    nData(0, i) = mXDistribution.PToX(nSamples(i, 0))
                    nData(1, i) = mYDistribution.PToX(nSamples(i, 1))
                Else
                    nData(0, i) = mXDistribution.PToX(nSamples(i, 1))
                    nData(1, i) = mYDistribution.PToX(nSamples(i, 0))
                End If

            Next
        End If

        Dim nScatterDataSource As New ScatterDataSource(nData, Double.NaN, Double.NaN)
        nGraph.Curves(0).ChangeDataSource(nScatterDataSource, Nothing)

        Return nGraph

    End Function

    Private Function MakeMarginalDistribution(ByVal p_SourceAttachment As CorrelationAttachmentInput) As Galvator.DT.Core.Distribution
        'Generate a distribution for the marginal variable (return Nothing if the marginal variable is irrelevant or the distribution is unresolvable)

        If p_SourceAttachment Is Nothing Then Return Nothing

        ' An empty resolved function means the input has no distribution to show.
        If p_SourceAttachment.ResolvedFunction = "" Then Return Nothing

        Dim mResolvedDistribution As Galvator.DT.Core.Distribution = Nothing
        ' Any failure to build the distribution is treated as unresolvable and gives Nothing.
        Try
            mResolvedDistribution = New Galvator.DT.Core.Distribution(p_SourceAttachment.ResolvedFunction)
        Catch
            mResolvedDistribution = Nothing
        End Try

        Return mResolvedDistribution

    End Function

    Private Sub PalImageGrid_SelectionChanged(ByVal p_Sender As Object, ByVal p_EventArgs As EventArgs) Handles PalImageGrid.SelectionChanged
        ' Skipped while the dialog is being filled, so setup does not trigger a window update.
        ' Mono's grid clears its selection when it is disposed, after the other grids are gone.
        If m_PreventEvents OrElse Disposing Then Exit Sub


        UpdateWindow(DirtyState.None)

    End Sub

#End Region 'Coefficent Grid Events

#Region "Instance Grid Configuration and Events"

    Private Sub GridInstances_ConfigureControl(ByVal p_AttachmentInstances As CorrelationAttachmentInstanceCollection)

        Dim dgv As DataGridView = GridInstances

        dgv.SuspendLayout()

        'mercilessly copied from PercentileEditor
        InitializeControl(GridInstances, True)

        For Each nAttachmentInstance As CorrelationAttachmentInstance In p_AttachmentInstances
            Dim nColumnName As String = nAttachmentInstance.DisplayName
            ' A single unnamed instance gets a blank header.
            If nAttachmentInstance.Name = "" And p_AttachmentInstances.Count = 1 Then nColumnName = ""
            Dim nColumn As DataGridViewTextBoxColumn = AddTextColumn(GridInstances, nColumnName, nColumnName, 200, True, True)
            nColumn.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
            nColumn.FillWeight = 1
            nColumn.MinimumWidth = 100
        Next

        dgv.Rows.Clear()

        'Use virtual mode for performance. rows must be added manually for every cell (in storage) that 
        dgv.RowCount = m_NumDimensions
        dgv.RowHeadersVisible = True
        For i As Integer = 0 To m_NumDimensions - 1
            ' Row headers are 1-based to match attached input positions.
            dgv.Rows(i).HeaderCell.Value = CStr(i + 1)
        Next
        dgv.RowHeadersWidthSizeMode = DataGridViewRowHeadersWidthSizeMode.AutoSizeToDisplayedHeaders


        If p_AttachmentInstances.Count = 1 Then
            dgv.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
        Else
            dgv.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.None
        End If

        ' Starts in column selection; MouseDown switches the mode when a row or column header is
        ' clicked.
        dgv.SelectionMode = DataGridViewSelectionMode.ColumnHeaderSelect
        dgv.MultiSelect = True

        dgv.ClearSelection()
        ' At least one dimension and one instance are required here, or the first cell does not
        ' exist.
        dgv.Rows(0).Cells(0).Selected = True

        dgv.ResumeLayout()
        dgv = Nothing

    End Sub


    Private Sub GridInstances_CellValueNeeded(ByVal sender As Object, ByVal e As DataGridViewCellValueEventArgs) Handles GridInstances.CellValueNeeded
        'Caution this gets called for every cell that is visible. 

        If m_PreventEvents = True Then Exit Sub

        Try
            Dim mAttachmentColumnIndex As Integer = e.ColumnIndex
            Dim mMarginalIndex As Integer = e.RowIndex + 1 'change from 0-based to 1-based rows


            Dim mAttachmentInput As CorrelationAttachmentInput = m_AttachmentInstances.Item(mAttachmentColumnIndex).AttachedInputAtPosition(mMarginalIndex)
            Dim mDisplayStr As String
            If mAttachmentInput Is Nothing Then
                mDisplayStr = ""
            Else
                mDisplayStr = mAttachmentInput.DisplayText(m_RiskContext.ExcelApplication, True, False)
            End If
            e.Value = mDisplayStr
        Catch ex As Exception
            e.Value = "???" 'display this if there is an internal error
        End Try

    End Sub

    Private Sub GridInstances_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles GridInstances.MouseDown
        'this will keep the instance grid selection mode to "select entire row or entire column" - doesn't allow user to select individual cells
        Try
            Dim ht As DataGridView.HitTestInfo = GridInstances.HitTest(e.X, e.Y)
            ' Only header hits change the mode; clicks on cells keep the current mode.
            If ht.ColumnIndex = -1 AndAlso ht.RowIndex >= 0 Then
                'on a row header
                If GridInstances.SelectionMode <> DataGridViewSelectionMode.RowHeaderSelect Then
                    GridInstances.SelectionMode = DataGridViewSelectionMode.RowHeaderSelect
                End If
            ElseIf ht.RowIndex = -1 AndAlso ht.ColumnIndex >= 0 Then
                'on a column header
                If GridInstances.SelectionMode <> DataGridViewSelectionMode.ColumnHeaderSelect Then
                    GridInstances.SelectionMode = DataGridViewSelectionMode.ColumnHeaderSelect
                End If
            End If

        Catch ex As Exception
        End Try

    End Sub

#End Region  'Instance Grid Configuration and Events

    ' Make a popup menu for the export/Import menu
    Private Function MakeExportImportMenu() As DevExpress.Utils.Menu.DXPopupMenu
        ' A fresh menu is built on every right-click.
        Dim myPopupMenu As DevExpress.Utils.Menu.DXPopupMenu = New DevExpress.Utils.Menu.DXPopupMenu
        myPopupMenu.MenuViewType = DevExpress.Utils.Menu.MenuViewType.Standard
        'Add appropriate items
        AddMenuItem(myPopupMenu, Localizer.MenuItemText(DXGridCoefficients.Name, "CopyCoefficients", Nothing, Nothing, Nothing), AddressOf ExportImportMenu_CopyCoefficientsFromExcel)
        AddMenuItem(myPopupMenu, Localizer.MenuItemText(DXGridCoefficients.Name, "PasteCoefficients", Nothing, Nothing, Nothing), AddressOf ExportImportMenu_PasteCoefficientsToExcel)

        Return myPopupMenu

    End Function

    Private Sub ExportImportMenu_PasteCoefficientsToExcel(ByVal sender As System.Object, ByVal e As System.EventArgs)
        PasteValuesToExcel(True)
    End Sub

    Private Sub ExportImportMenu_PasteWeightsToExcel(ByVal sender As System.Object, ByVal e As System.EventArgs)
        PasteValuesToExcel(False)
    End Sub

    Private Sub ExportImportMenu_CopyCoefficientsFromExcel(ByVal sender As System.Object, ByVal e As System.EventArgs)
        CopyValuesFromExcel(True)
    End Sub

    Private Sub ExportImportMenu_CopyWeightsFromExcel(ByVal sender As System.Object, ByVal e As System.EventArgs)
        CopyValuesFromExcel(False)
    End Sub



End Class
