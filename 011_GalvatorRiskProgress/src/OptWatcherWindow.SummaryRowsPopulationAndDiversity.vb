' Fills three displays in the watcher window: summary rows for chosen solutions and
' efficient-frontier points, a population grid read from the evolutionary library, and a diversity
' color graph. The population grid is unbound: DXGridPopulation_Initialize builds its columns and
' attaches an empty source, PopulationTable_Update sets the row count and reloads the gene cache
' m_PopulationGenes, and CustomUnboundColumnData then pulls each cell on demand.
' ColorGraph_Initialize must size m_ColorArray before ColorGraph_Update fills and paints it. A
' timer defers the redraw until the diversity tab is visible. The display-text handlers format
' values with m_ProgressInfo while running and with m_StoppingInformation once stop mode is set.
Imports System.Collections.Generic
Imports DevExpress.Data
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports Galvator.DT.Core
Imports Galvator.DT.Core.EvLib
Imports Galvator.DT.CoreUI
Imports Galvator.DT.XLUtil
Imports Galvator.Utility.LookupE
Imports Galvator.Risk.Main

Partial Friend Class OptWatcherWindow
    Inherits GalvatorForm
    Implements IOptWatcherWindowStopped

#Region "Population Tab - Instance Members"

#End Region 'Population Tab - Instance Members

#Region "Diversity Graph - Instance Variables"
#End Region

#Region "Log & History Tab - Shared Methods"
    ''' <summary>
    ''' Builds one summary row from the logged result for the given solution: description, trial
    ''' shown from 1, fitness, then one entry per adjustable cell. With 4 adjustable values the
    ''' array has upper bound 6, so 7 entries, and the values sit at indexes 3 to 6.
    ''' </summary>
    Private Function DefineSolutionRowData(ByVal p_WhichSolution As OptimizerWhichSolution) As Object()
        Dim description As String = Nothing
        Dim trial As Integer
        Dim solutionFitness As Double = Double.NaN
        Dim adjustableCellValues() As Double = New Double() {}

        description = OptSharedXLWatcherUtils.WhichSolutionToDisplayString(p_WhichSolution, ProductContext)

        Dim trialCount As Integer = 0
        Dim progressStep As Integer = 0
        Dim elapsedTime As Integer = 0
        Dim valueWithPenalties As Double = 0.0
        Dim constraintArray1() As Double = New Double() {}
        Dim constraintArray2() As Double = New Double() {}
        Dim constraintArray3() As Double = New Double() {}
        Dim extraData As ExtraLogDataType = Nothing

        ' Fills every ByRef local from the log, but only trial, solutionFitness and
        ' adjustableCellValues reach the row; the rest are read and dropped.
        OptSharedXLWatcherUtils.GetOptimizationResult(
                                Context, p_WhichSolution, m_Configuration.LogPath,
                                trialCount,
                                progressStep,
                                elapsedTime,
                                solutionFitness,
                                valueWithPenalties,
                                trial,
                                constraintArray1, constraintArray2, constraintArray3, adjustableCellValues,
                                extraData)
        Dim rowData(2 + adjustableCellValues.Length) As Object
        rowData(0) = description
        ' Adds 1 so the trial shown counts from 1, the same base as the placeholder 1 written by
        ' DefineEFRowData when no frontier solution exists.
        rowData(1) = trial + 1
        rowData(2) = solutionFitness
        For index As Integer = 3 To rowData.Length - 1
            rowData(index) = adjustableCellValues(index - 3)
        Next
        Return rowData
    End Function

    ''' <summary>
    ''' Builds one efficient-frontier row with the same layout as DefineSolutionRowData, except that
    ''' column 2 holds the constraining value of the found solution rather than its fitness. A NaN
    ''' fitness from the log marks a point with no solution, and the row is then filled with NaN
    ''' placeholders.
    ''' </summary>
    Private Function DefineEFRowData(ByVal p_ConstrainingValueIndex As Integer) As Object()
        Dim frontSolutionFitness As Double = Double.NaN
        Dim adjustableCellValues() As Double = New Double() {}
        Dim adjustableCellValuesCount As Integer = 0
        Dim trial As Integer = 0
        Dim constrainingValue As Double = 0

        frontSolutionFitness = OptSharedXLWatcherUtils.Log_EFGetFrontierSolution(Context, m_Configuration.LogPath,
                   p_ConstrainingValueIndex, adjustableCellValuesCount, trial, adjustableCellValues, constrainingValue)

        ' The row length follows whatever the log call left in adjustableCellValues, so if it
        ' stays empty the row has only the three leading entries.
        Dim rowData(2 + adjustableCellValues.Length) As Object

        If Double.IsNaN(frontSolutionFitness) Then
            ' Column 0 always shows the configured constraining value for this index, whether or
            ' not a solution was found.
            rowData(0) = m_Configuration.EFCollectionOfConstrainingValues_OptimizationOrder_Final(p_ConstrainingValueIndex)
            rowData(1) = 1  'Trial starts with 1 in XLL.
            rowData(2) = Double.NaN
            For index As Integer = 3 To rowData.Length - 1
                rowData(index) = Double.NaN
            Next
        Else
            rowData(0) = m_Configuration.EFCollectionOfConstrainingValues_OptimizationOrder_Final(p_ConstrainingValueIndex)
            rowData(1) = trial + 1
            rowData(2) = constrainingValue
            For index As Integer = 3 To rowData.Length - 1
                rowData(index) = adjustableCellValues(index - 3)
            Next
        End If

        Return rowData
    End Function

    ''' <summary>
    ''' Formats summary-grid cells; a Nothing value shows as blank, and columns not matched below
    ''' keep the grid's default text.
    ''' </summary>
    Private Sub DXGridSummary_Format(sender As Object, e As DevExpress.XtraGrid.Views.Base.CustomColumnDisplayTextEventArgs) Handles DXGridViewSummary.CustomColumnDisplayText
        If e.Value Is Nothing Then
            e.DisplayText = String.Empty
            Exit Sub
        End If

        Select Case e.Column.FieldName
            Case ACGColumnKeyTrial
                ' The trial is shown as a whole number with thousands separators, so 12345 shows
                ' as 12,345.
                e.DisplayText = FormatUtil.FormatSimpleValue(CDbl(e.Value), False, ProductContext.Language, "#,##0", False, False)
            Case ACGColumnKeyResult
                ' In constraint-solver mode the result uses a separate objective-value formatter,
                ' and the running or stopped state does not matter there.
                If Not m_Configuration.ConstraintSolverMode Then
                    If Not m_OptimizationStopMode Then
                        e.DisplayText = m_ProgressInfo.FormatOptimizationValue(CDbl(e.Value), OptQuantityType.TargetCell, -1)
                    Else
                        e.DisplayText = m_StoppingInformation.FormatOptimizationValue(CDbl(e.Value), OptQuantityType.TargetCell, -1)
                    End If
                Else
                    e.DisplayText = OptUtilsGeneral.ConstraintSolver_ObjFuncValToDisplayString(Context, CDbl(e.Value), False)
                End If
        End Select

        If e.Column.FieldName.StartsWith(ACGColumnKeyAdjustableCellPrefix) Then
            ' Assumes adjustable-cell columns start at absolute index 3, matching the row layout
            ' built by DefineSolutionRowData and DefineEFRowData; column 5 formats as adjustable
            ' cell 2.
            Dim adjustableCellIndex As Integer =
                e.Column.AbsoluteIndex - 3
            If Not m_OptimizationStopMode Then
                e.DisplayText =
                    m_ProgressInfo.FormatOptimizationValue(
                        CDbl(e.Value), OptQuantityType.AdjustableCell, adjustableCellIndex)
            Else
                e.DisplayText =
                    m_StoppingInformation.FormatOptimizationValue(
                         CDbl(e.Value), OptQuantityType.AdjustableCell, adjustableCellIndex)
            End If
        End If

    End Sub

#End Region

#Region "Population Tab - Shared Methods"

    ''' <summary>
    ''' Rebuilds the population grid columns from scratch: an index column, a result column, then
    ''' one column per adjustable cell, all unbound so values are fetched in
    ''' CustomUnboundColumnData.
    ''' </summary>
    Private Sub DXGridPopulation_Initialize()
        DXGridUtil.ApplyGridViewDefaults(DXGridViewPopulation)
        With DXGridViewPopulation
            .OptionsCustomization.AllowFilter = False
            .OptionsSelection.MultiSelectMode = GridMultiSelectMode.CellSelect
            .FocusRectStyle = DrawFocusRectStyle.RowFocus
            .GridControl.ForceInitialize()
            .Columns.Clear()
            ' Batches the column additions so the grid lays out once, at EndUpdate.
            .GridControl.BeginUpdate()

            'Index
            DXGridUtil.AddUnboundGridColumn(DXGridViewPopulation, POPColumnKeyIndex, String.Empty, UnboundColumnType.Integer, 60)

            'Result
            DXGridUtil.AddUnboundGridColumn(DXGridViewPopulation, POPColumnKeyResult,
                                            Localizer.GridColumnHeader(DXGridPopulation, "Result"),
                                            UnboundColumnType.Decimal, 100)

            'Adjustable Cells
            m_AdjustableCellsInfo = m_Configuration.AllAdjustableCellNames.ToArray()
            Dim adjustableCellsColumnCount As Integer = 0
            For Each adjustableCell In m_AdjustableCellsInfo
                ' The check comes before each add, so columns are added for counts 0 through 1024,
                ' giving at most 1025 adjustable-cell columns.
                If adjustableCellsColumnCount > 1024 Then Exit For
                DXGridUtil.AddUnboundGridColumn(DXGridViewPopulation,
                                                $"{POPColumnKeyAdjustableCellPrefix}{adjustableCellsColumnCount}",
                                                adjustableCell,
                                                UnboundColumnType.Decimal, 100)
                adjustableCellsColumnCount += 1
            Next adjustableCell

            ' Lets the last column take up any leftover width.
            .AutoFillColumn = .Columns.Last()

            .OptionsClipboard.CopyColumnHeaders = DevExpress.Utils.DefaultBoolean.False

            .GridControl.EndUpdate()
        End With

        ' Starts with zero rows; PopulationTable_Update sets the real row count later.
        DXGridUtil.AttachUnboundSource(DXGridViewPopulation, 0)

    End Sub

    ''' <summary>
    ''' Resizes the population grid to the given row count and reloads the gene cache. The row count
    ''' is set first because UpdatePopulationCollection loops over the view's RowCount.
    ''' </summary>
    Private Sub PopulationTable_Update(ByVal p_RowsCount As Integer)

        With DXGridPopulation
            TryCast(.DataSource, UnboundSource).SetRowCount(p_RowsCount)
            .RefreshDataSource()
            .Refresh()
        End With

        UpdatePopulationCollection()

    End Sub

    ''' <summary>
    ''' Reloads m_PopulationGenes with one gene array per grid row, keyed by the row index passed to
    ''' the library as the organism index.
    ''' </summary>
    Private Sub UpdatePopulationCollection()
        Try
            m_PopulationGenes.Clear()

#Region "Load from Evolve"
            For index As Integer = 0 To DXGridViewPopulation.RowCount - 1

                ' Sized to the number of adjustable cells; passing scratchGenes(0) ByRef lets the
                ' library write the whole gene list into the buffer from element 0.
                Dim scratchGenes(m_Configuration.AllAdjustableCellNames_Count - 1) As Double
                Dim rc = EvOrgGetGenes(Context, m_Configuration.PopHandle, index, scratchGenes(0))
                ' A failed read is logged but the array is still stored, so that row shows zeros
                ' rather than missing entries.
                If rc <> 0 Then
                    LogEvLibError(Context, System.Reflection.MethodBase.GetCurrentMethod().Name, NameOf(EvOrgGetGenes), rc, False)
                End If

                m_PopulationGenes.Add(index, scratchGenes)
            Next
#End Region

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Supplies cell values on demand and handles reads only. Rows are listed in reverse library
    ''' order: with a population of 50, row 0 shows organism 49 and row 49 shows organism 0.
    ''' </summary>
    Private Sub DXGridViewPopulation_CustomUnboundColumnData(sender As Object, e As CustomColumnDataEventArgs) Handles DXGridViewPopulation.CustomUnboundColumnData
        If Not e.IsSetData AndAlso e.IsGetData Then

            Dim populationSizeInEvolve As Integer = m_Configuration.PopulationSize
            ' Caps the organism count at 1024 before computing the reversed index.
            Dim numOrgsAvailable As Integer = Math.Min(populationSizeInEvolve, 1024)

            Select Case e.Column.FieldName
                Case POPColumnKeyIndex
                    e.Value = e.ListSourceRowIndex + 1
                Case POPColumnKeyResult
                    Dim objFuncValue As Double = Double.NaN
                    Dim penalty As Double = Double.NaN
                    Dim isInvalid As Short
                    Dim rc As Short = EvOrgGetResult(Context, m_Configuration.PopHandle, numOrgsAvailable - e.ListSourceRowIndex - 1, objFuncValue, penalty, isInvalid)
                    If rc <> 0 Then
                        Context.DebugLog.WriteText($"Error calling EvOrgGetResult in {System.Reflection.MethodBase.GetCurrentMethod().Name} rc={rc}", False)
                    End If
                    ' Either of the two low bits of isInvalid marks the result unusable, so it is
                    ' shown as NaN instead of the objective value.
                    If (isInvalid And 3) = 0 Then
                        e.Value = objFuncValue
                    Else
                        e.Value = Double.NaN
                    End If
                Case Else
                    ' Gene columns are located relative to the first gene column, so the index and
                    ' result columns before them do not shift the gene index.
                    Dim adjustableCellStartColumnIndex As Integer = DXGridViewPopulation.Columns.Item(POPColumnKeyAdjustableCellPrefix & "0").AbsoluteIndex
                    If e.Column.FieldName.StartsWith(POPColumnKeyAdjustableCellPrefix) Then
                        ' Loads the cache lazily if a cell is requested before
                        ' PopulationTable_Update has filled it.
                        If m_PopulationGenes Is Nothing OrElse m_PopulationGenes.Count = 0 Then
                            UpdatePopulationCollection()
                        End If

                        ' Uses the same reversed organism index as the result column, so a row's
                        ' genes and result come from the same organism.
                        e.Value = m_PopulationGenes.Item(numOrgsAvailable - e.ListSourceRowIndex - 1)(e.Column.AbsoluteIndex - adjustableCellStartColumnIndex)
                    End If
            End Select


        End If
    End Sub

    ''' <summary>
    ''' Formats population-grid cells; unlike the summary grid, the gene index here is measured from
    ''' the first gene column, since this grid has only two leading columns.
    ''' </summary>
    Private Sub DXGridViewPopulation_CustomColumnDisplayText(sender As Object, e As CustomColumnDisplayTextEventArgs) Handles DXGridViewPopulation.CustomColumnDisplayText
        If e.Value Is Nothing Then
            e.DisplayText = String.Empty
            Exit Sub
        End If

        Select Case e.Column.FieldName
            Case POPColumnKeyIndex
                e.DisplayText = Format(CInt(e.Value), "#,##0")
            Case POPColumnKeyResult
                If Not m_Configuration.ConstraintSolverMode Then
                    If Not m_OptimizationStopMode Then
                        e.DisplayText = m_ProgressInfo.FormatOptimizationValue(CDbl(e.Value), OptQuantityType.TargetCell, -1)
                    Else
                        e.DisplayText = m_StoppingInformation.FormatOptimizationValue(CDbl(e.Value), OptQuantityType.TargetCell, -1)
                    End If
                Else
                    e.DisplayText = OptUtilsGeneral.ConstraintSolver_ObjFuncValToDisplayString(Context, CDbl(e.Value), False)
                End If
        End Select

        If e.Column.FieldName.StartsWith(POPColumnKeyAdjustableCellPrefix) Then
            Dim adjustableCellStartColumnIndex As Integer = DXGridViewPopulation.Columns.Item(POPColumnKeyAdjustableCellPrefix & "0").AbsoluteIndex
            If Not m_OptimizationStopMode Then
                e.DisplayText =
                    m_ProgressInfo.FormatOptimizationValue(CDbl(e.Value), OptQuantityType.AdjustableCell, e.Column.AbsoluteIndex - adjustableCellStartColumnIndex)
            Else
                e.DisplayText =
                    m_StoppingInformation.FormatOptimizationValue(CDbl(e.Value), OptQuantityType.AdjustableCell, e.Column.AbsoluteIndex - adjustableCellStartColumnIndex)
            End If
        End If

    End Sub

#End Region

#Region "Diversity Graph - Shared Methods"

    Friend Sub ColorGraph_UpdateUsingTimer()
        ' Only enables the timer; the actual redraw runs on the next tick, and only while the
        ' diversity tab is selected.
        If DXTabControlWatcher.SelectedTabPage Is DXTabPageDiversity Then
            TimerForColorGraph.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Sizes m_ColorArray to organisms by genes, each dimension capped by its maximum constant.
    ''' ReDim clears any previous colors. Any error jumps to the end and leaves the earlier sizes
    ''' and array unchanged.
    ''' </summary>
    Friend Sub ColorGraph_Initialize()

        On Error GoTo Veryerr

        'Size the array that stores color info (which org is what color)
        If m_AdjustableCellsInfo.Count > MAXGENESINCOLORTABLE Then
            m_NumGenesInColorGraph = MAXGENESINCOLORTABLE
        Else
            m_NumGenesInColorGraph = m_AdjustableCellsInfo.Count
        End If

        If m_Configuration.PopulationSize > MAXORGSINCOLORTABLE Then
            m_NumOrgsInColorGraph = MAXORGSINCOLORTABLE
        Else
            m_NumOrgsInColorGraph = m_Configuration.PopulationSize
        End If
        ReDim m_ColorArray(0 To m_NumOrgsInColorGraph - 1, 0 To m_NumGenesInColorGraph - 1)
Veryerr:

    End Sub

    ''' <summary>
    ''' When drawOnly is False, rebuilds m_ColorArray from the library's current gene values, then
    ''' paints one rectangle per organism and gene. Genes are counted across adjustable groups in
    ''' order, so whichGene is a running index over all groups.
    ''' </summary>
    Friend Sub ColorGraph_Update(ByVal drawOnly As Boolean)

        Dim geneMethod As OptimizerSolvingMethod
        Dim adjustableGroupIndex As Integer
        Dim genesCount As Integer
        Dim whichGene As Integer = 0
        Dim whichOrg As Integer
        Dim dblarray() As Double = {}
        Dim dOrgValues(,) As Double
        Dim geneValue As Double
        Dim cellWidth As Single
        Dim cellHeight As Single
        Dim min As Double
        Dim max As Double
        Dim coloraddr As Integer
        Dim startTickCount As Long
        Dim endTickCount As Long
        Dim x As Single
        Dim y As Single
        Dim lognum As Integer

        Try

            'Update the Diversity grid
            startTickCount = GetTickCount()
            If Not drawOnly Then
                ReDim dOrgValues(0 To m_NumOrgsInColorGraph - 1, 0 To m_NumGenesInColorGraph - 1)
                For adjustableGroupIndex = 0 To m_Configuration.AdjustableGroupCount - 1
                    genesCount = EvChrGetGeneCount(ProductContext, m_Configuration.PopHandle, adjustableGroupIndex)
                    ' A negative gene count ends the whole update before anything is drawn.
                    If genesCount < 0 Then Exit Sub
                    geneMethod = CType(m_Configuration.AdjustableGroupSolvingMethods_Item(adjustableGroupIndex), OptimizerSolvingMethod)
                    For groupGeneIndex As Integer = 0 To genesCount - 1
                        ' Leaves both loops once the graph has as many genes as it can hold.
                        If whichGene > m_NumGenesInColorGraph - 1 Then
                            GoTo GenesCollected
                        End If
                        ' Recipe and Budget genes are binned directly by their position in the
                        ' gene's range; all other genes get their color from their rank among the
                        ' distinct values seen.
                        If geneMethod = OptimizerSolvingMethod.Recipe OrElse geneMethod = OptimizerSolvingMethod.Budget Then
                            lognum = EvGeneGetRange(ProductContext, m_Configuration.PopHandle, adjustableGroupIndex, groupGeneIndex, min, max, Nothing)
                            If lognum <> 0 Then
                                LogEvLibError(ProductContext, "colorgraph_update", "evgenegetrange", lognum, False)
                            End If
                            For whichOrg = 0 To m_NumOrgsInColorGraph - 1
                                lognum = EvGeneGetValue(ProductContext, m_Configuration.PopHandle, adjustableGroupIndex, whichOrg, groupGeneIndex, geneValue)
                                If lognum <> 0 Then
                                    LogEvLibError(ProductContext, "colorgraph_update", "evgenegetvalue", lognum, False)
                                End If
                                ' Maps the value onto 16 bins by its place in the gene's range.
                                ' With min 0 and max 10, a value of 5 gives bin 8 and a value of
                                ' 10 gives 16, which the clamp below turns into 15. When max
                                ' equals min every value gets bin 0.
                                m_ColorArray(whichOrg, whichGene) = If(max = min, 0, CInt((geneValue - min) * 16 / (max - min)))
                            Next
                        Else
                            'Must be a real-valued parameter
                            'gather up values of this gene for all the orgs
                            'this is needed for color graph
                            For whichOrg = 0 To m_NumOrgsInColorGraph - 1
                                lognum = EvGeneGetValue(ProductContext, m_Configuration.PopHandle, adjustableGroupIndex, whichOrg, groupGeneIndex, geneValue)
                                If lognum <> 0 Then
                                    LogEvLibError(ProductContext, "colorgraph_update", "evgenegetvalue", lognum, False)
                                End If
                                ' All non-binned genes share one sorted list of distinct values,
                                ' capped through maxSize 256, so a color reflects a value's rank
                                ' across every such gene, not within its own gene.
                                ColorGraph_AddToSortedDoubleArray(dblarray, geneValue, 256)
                                ' -16384 marks the cell as rank-based, so the pass below knows to
                                ' look its value up in dblarray.
                                m_ColorArray(whichOrg, whichGene) = -16384
                                dOrgValues(whichOrg, whichGene) = geneValue
                            Next
                        End If
                        whichGene += 1
                    Next
                Next
GenesCollected:

                'modify both the color & dorgvalues array for the real genes
                For whichGene = 0 To m_NumGenesInColorGraph - 1
                    For whichOrg = 0 To m_NumOrgsInColorGraph - 1
                        coloraddr = m_ColorArray(whichOrg, whichGene)
                        ' Turns raw entries into color indexes 0 to 15. For rank-based cells, with
                        ' dblarray holding 1.5, 2.0 and 3.7, a value of 3.7 gets rank 2 and color
                        ' 2, while rank 17 would wrap to color 1. Other values are clamped to the
                        ' 0 to 15 range.
                        Select Case coloraddr
                            Case -16384
                                'Last time, this gene was a real, so look up the color in this
                                'same array with this org's curent value: (modulo 16) to fit in the color array:
                                coloraddr = ColorGraph_FindInDoubleArray(dblarray, dOrgValues(whichOrg, whichGene))
                                If coloraddr <> 0 Then coloraddr = coloraddr Mod 16
                            Case Is < 0
                                coloraddr = 0
                            Case Is > 15
                                coloraddr = 15
                        End Select
                        m_ColorArray(whichOrg, whichGene) = coloraddr
                    Next
                Next

            End If

            'the number of unique values needs to fit into < 16 bins (colors)
            cellWidth = populationcolorgraph.Width / m_NumGenesInColorGraph
            cellHeight = populationcolorgraph.Height / m_NumOrgsInColorGraph
            ' Draws straight onto the control's surface, so the picture is not kept by the control
            ' and lasts only until it is next repainted.
            Using g As Graphics = populationcolorgraph.CreateGraphics()
                For whichGene = 0 To m_NumGenesInColorGraph - 1
                    For whichOrg = 0 To m_NumOrgsInColorGraph - 1
                        'calculate the color for this org in this gene
                        Dim cellColor As Color
                        ' QBColor maps the index 0 to 15 to one of the 16 classic colors; its
                        ' integer has a zero alpha byte, so the next line makes the color opaque.
                        cellColor = Color.FromArgb(QBColor((m_ColorArray(whichOrg, whichGene))))
                        cellColor = Color.FromArgb(255, cellColor)
                        Using mybrush As New SolidBrush(cellColor)
                            x = cellWidth * whichGene
                            y = cellHeight * whichOrg
                            g.FillRectangle(mybrush, x, y, cellWidth, cellHeight)
                        End Using
                    Next
                Next
            End Using
            endTickCount = GetTickCount()
            DebugLog.WriteText(String.Format("color table update time: {0} milliseconds.", endTickCount - startTickCount), False)
            ' Adds this update's time to the running total spent on population displays.
            m_TimeSpentUpdatingPopulationInfo = m_TimeSpentUpdatingPopulationInfo + (endTickCount - startTickCount)
            Exit Sub

        Catch ex As Exception
            DebugLog.WriteText($"Error in ColorGraph_Update: {ex.Message}", False)
        End Try

    End Sub


    ''' <summary>
    ''' Inserts a value into an ascending array of distinct values and returns the new upper bound.
    ''' For example, 4 added to 1, 3, 5 stops the search at index 2, grows the array to four
    ''' entries, shifts 5 to index 3 and gives 1, 3, 4, 5. A value already present leaves the array
    ''' unchanged.
    ''' </summary>
    Private Function ColorGraph_AddToSortedDoubleArray(ByRef theArray() As Double,
                                                       ByVal TheValue As Double, ByVal maxSize As Integer) As Integer
        Dim arraysize As Integer
        Dim iNext As Integer
        Dim I As Integer

        'This function builds an array in sort order. It is used for Color Graph only.
        'It adds a double to a array (if that double is not already in the array),
        'and also sorts it. Once the array gets to size maxSize (256 for ColorGraph) then no
        'more numbers can be added.

        'Find out if the array exists and how many elements are there
        On Error Resume Next
        ' An empty array gives -1 here directly, while a Nothing array raises an error that is
        ' caught and also treated as -1, so in both cases the search loop is skipped and iNext
        ' stays 0.
        arraysize = UBound(theArray)
        If Err.Number <> 0 Then
            arraysize = -1
        End If
        On Error GoTo 0

        'Check if the number is already in the array and find the point
        'at which the number can be inserted while keeping the array sorted.
        'If the number is already in array then return the size of the array (ourloop ends at arraysize)
        For iNext = 0 To arraysize
            If theArray(iNext) = TheValue Then
                ColorGraph_AddToSortedDoubleArray = arraysize
                Exit Function
            ElseIf theArray(iNext) > TheValue Then
                Exit For
            End If
        Next

        ' Once the upper bound reaches maxSize (257 entries), the array stops growing: the shift
        ' pushes the last entry out, and a value larger than all entries leaves iNext past the end
        ' and is not stored.
        If arraysize < maxSize Then
            arraysize += 1
            ReDim Preserve theArray(arraysize)
        End If

        'move all subsequent elements (of the array) down one poistion to create
        'a slot for this number. Add the number to the empty slot.
        For I = arraysize - 1 To iNext Step -1
            theArray(I + 1) = theArray(I)
        Next

        'add the number to the array in the created slot.
        If iNext <= arraysize Then
            theArray(iNext) = TheValue
        End If
        ColorGraph_AddToSortedDoubleArray = arraysize

    End Function


    ''' <summary>
    ''' Returns the first index holding the value by linear search, or 0 when it is absent, so 0
    ''' means either the first entry or not found.
    ''' </summary>
    Private Function ColorGraph_FindInDoubleArray(ByVal theArray() As Double, ByVal TheValue As Double) As Integer
        Dim last As Integer
        Dim I As Integer

        On Error Resume Next  ' In case there are no genes...or some other mishap
        last = UBound(theArray)
        ' With a Nothing array UBound fails, last stays 0 and the function returns 0; a
        ' one-element array also returns 0, its only index.
        If last = 0 Then Exit Function
        On Error GoTo 0

        For I = 0 To last
            If theArray(I) = TheValue Then
                Return I
            End If
        Next I
        Return 0


    End Function

    Private Sub TimerForColorGraph_Timer() Handles TimerForColorGraph.Tick
        ' Disabled first so each request from ColorGraph_UpdateUsingTimer causes a single redraw;
        ' errors jump to the end of the handler.
        TimerForColorGraph.Enabled = False
        On Error GoTo Err

        ' Skips the redraw until the first trial has initialized the window, since the library
        ' population may not be ready before then.
        If Me.m_GotInitializedAfterFirstTrial Then
            Me.ColorGraph_Update(False)
        End If

Err:

    End Sub

#End Region

End Class
