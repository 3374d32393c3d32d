Imports Galvator.DecisionTools.Core

Public Class DistributionDataInfoPanelView
    Inherits InfoPanelView

    ' a flag set to give different values depending on the mode.
    ' if we are worrying about diffrences between the diffrent datasets'
    ' measured values.
    Private m_FitInputComparisonMode As Boolean


    ' this is the internal list that helps us to keep track
    ' of which curves are being shown at what point.
    Private m_SourceCurves As GraphCurve()
    Private m_NumRows As Integer


    Friend Sub New(ByVal p_Graph As DistributionGraph, ByVal p_Index As Integer)

        MyBase.New(p_Graph, p_Index, "Data", True)

        ' initialize an empty list for when there are no curves.
        ReDim m_SourceCurves(-1)
    End Sub

    ''' <summary>
    ''' A curve collection change rebuilds everything. Interior data changes only append rows.
    ''' Colour and description changes touch only the headers, and these flags can combine.
    ''' </summary>
    Friend Overrides Function DetermineRequiredUpdates(ByVal p_PanelDirt As InfoPanelDirtyState) As InfoPanelRequiredUpdates
        Dim returnVal As InfoPanelRequiredUpdates = InfoPanelRequiredUpdates.None
        ' if we have a major change then display the grid, the column headers, and the interior data.
        If (p_PanelDirt And InfoPanelDirtyState.CurveCollectionChange) <> 0 Then
            returnVal = returnVal Or InfoPanelRequiredUpdates.GridStructure Or InfoPanelRequiredUpdates.ColumnHeaders Or InfoPanelRequiredUpdates.InteriorData
            ' if we have a minor change
        ElseIf (p_PanelDirt And InfoPanelDirtyState.InteriorDataChange) <> 0 Then
            returnVal = returnVal Or InfoPanelRequiredUpdates.GridStructureAppended Or InfoPanelRequiredUpdates.InteriorData
        End If

        ' added for the data info panel.
        ' if the line colors change then update the column headers(if any).
        If (p_PanelDirt And InfoPanelDirtyState.CurveColorChange) <> 0 Then
            returnVal = returnVal Or InfoPanelRequiredUpdates.ColumnHeaders
        End If

        ' added for the data info panel.
        ' if the line descriptions change then update the column headers(if any).
        If (p_PanelDirt And InfoPanelDirtyState.CurveDescriptionChange) <> 0 Then
            returnVal = returnVal Or InfoPanelRequiredUpdates.ColumnHeaders
        End If

        Return returnVal
    End Function

    ' this sub updates required variables given the current user input.
    Friend Overrides Sub PrepareForUpdate(ByVal p_RequiredUpdates As InfoPanelRequiredUpdates)
        ' if there are curves to display then lets get the list of them.
        If (p_RequiredUpdates And InfoPanelRequiredUpdates.GridStructure) <> 0 Then
            m_SourceCurves = DetermineCurvesToDisplay()
        End If

        ' if there is a need for us to get the row count then get it and store it.
        If (p_RequiredUpdates And (InfoPanelRequiredUpdates.GridStructure Or InfoPanelRequiredUpdates.GridStructureAppended)) <> 0 Then
            ' The row count is computed from m_SourceCurves, so this must run after the curve list
            ' is refreshed. An appended-only update recounts rows against the existing curve list.
            m_NumRows = DetermineRowCount()
        End If

    End Sub

    ' gets the curves that we have to show.
    Private Function DetermineCurvesToDisplay() As GraphCurve()
        ' Returns an empty array so that Length checks downstream never see Nothing.
        If Graph.Curves Is Nothing Then Return New GraphCurve() {}

        ' Sized for every curve and trimmed afterwards. When none qualify, the trim leaves an
        ' empty array rather than Nothing.
        Dim returnVal(Graph.Curves.Count - 1) As GraphCurve
        Dim numCurves As Integer
            ' go through all of the curves that are there.
            For Each g As GraphCurve In Graph.Curves
                ' if the curve is viewable and a SimulationResultCurve then we can track it.
                If ((g.DataSource IsNot Nothing) AndAlso (TypeOf g Is SimResultCurve)) Then
                    ' Only SimResultCurves with a data source get in. Later loops cast every entry
                    ' to SimResultCurve and depend on this.
                    returnVal(numCurves) = g
                    numCurves += 1
                End If

            Next
            ' make an array with exactly as many elements as is needed.
            ReDim Preserve returnVal(numCurves - 1)

        ' return the array.  
        Return returnVal
    End Function

    ' gets the number of rows that we have to display.
    Private Function DetermineRowCount() As Integer

        ' if there are no curves to show then we have no rows.
        If m_SourceCurves.Length <= 0 Then Return 0



        Dim returnVal As Integer
        ' if there are curves then see what the max rows are in the bunch.
        For Each sResultCurve As SimResultCurve In m_SourceCurves
            ' if the curve isn't null then
            If sResultCurve.DataSource IsNot Nothing Then
                ' The number of rows is the sample total of the longest curve. Shorter curves are
                ' padded with blanks in FillDataCache.
                returnVal = Math.Max(returnVal, CType(sResultCurve.DataSource, SimResultDataSource)(DistributedDataSource.SampleDataQueryType.Total))
            End If
        Next
        Return returnVal

    End Function

    '' gets the number of rows in the table.
    ''' <summary>
    ''' Get the grid structure
    ''' </summary>
    ''' <param name="p_NumRows">Number of rows</param>
    ''' <param name="p_NumColumns">Number of Columns</param>
    ''' <remarks></remarks>
    Public Overrides Sub GetGridStructure(ByRef p_NumRows As Integer, ByRef p_NumColumns As Integer)
        ' Returns the values cached by the last PrepareForUpdate, not freshly computed ones.
        p_NumRows = m_NumRows
        p_NumColumns = m_SourceCurves.Length
    End Sub

    ' grabs the column header for each column
    ''' <summary>
    ''' Gets the column headers
    ''' </summary>
    ''' <param name="p_ColumnHeaders">The names of the variables used as colunm heads</param>
    ''' <param name="p_ColumnColors">The colors that need to be displayed</param>
    ''' <param name="p_AssociatedCurves">The indices of the curves that are associated with these variables</param>
    ''' <returns> The number of columns </returns>
    ''' <remarks></remarks>
    Public Overrides Function GetGridColumnHeaders(ByRef p_ColumnHeaders() As String, ByRef p_ColumnColors() As Integer, ByRef p_AssociatedCurves() As Integer) As Integer
        Dim cntr As Integer

        Dim numColumns As Integer = m_SourceCurves.Length

        ReDim p_ColumnHeaders(numColumns - 1)
        ReDim p_ColumnColors(numColumns - 1)
        ReDim p_AssociatedCurves(numColumns - 1)

        For Each sourceCurve As GraphCurve In m_SourceCurves
            p_ColumnHeaders(cntr) = sourceCurve.Description
            ' Converted to the COM RGB integer form that the grid expects.
            p_ColumnColors(cntr) = ColorUtil.ColorToCOMRGBInteger(sourceCurve.Color)
            ' Holds the curve's index in the graph, not the column position.
            p_AssociatedCurves(cntr) = sourceCurve.Index

            cntr += 1
        Next sourceCurve

        Return numColumns

    End Function

    ''' <summary>
    ''' Grabs the row heads. (there are none in this case)
    ''' </summary>
    ''' <param name="p_RowHeaders">Row Headers</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides Function GetGridRowHeaders(ByRef p_RowHeaders() As String) As Integer
        ' there are no row heads so return nothing.
        Return 0
    End Function

    ' throw an error, function is not supported in this tab
    Public Overrides Sub GetGridInteriorData(ByRef p_Values(,) As String)
        ' This panel supplies its cells through FillDataCache instead.
        Throw New GraphingException("GetGridInteriorData not supported in the InfoPanelTab type.")
    End Sub

    ' this function fills cache table with display strings.
    Public Overrides Sub FillDataCache(ByRef p_Values(,) As String, ByVal p_FirstRowIndex As Integer, ByVal p_CacheSize As Integer)
        If m_NumRows = 0 Then Exit Sub
        ' A first row past the end leaves p_Values untouched. The caller must size p_Values to
        ' hold at least the rows requested times the column count.
        If p_FirstRowIndex > (m_NumRows - 1) Then Exit Sub
        If m_SourceCurves.Length = 0 Then Exit Sub

        ' For example, with 100 rows, a first row of 90 and a cache size of 20, lastRow is clamped
        ' from 109 to 99, which gives 10 rows.
        Dim lastRow As Integer = p_FirstRowIndex + p_CacheSize - 1
        If lastRow > (m_NumRows - 1) Then lastRow = m_NumRows - 1

        Dim numRowsToShow As Integer = lastRow - p_FirstRowIndex + 1

        ' Reused for each curve. GetData may return fewer entries than requested.
        Dim dataArray As Double() = Nothing
        Dim numDataEntries As Integer

        ' Columns follow the order of m_SourceCurves, the same order used by GetGridColumnHeaders
        ' and AssociatedCurve.
        Dim fillColumn As Integer = 0
        Dim fillRow As Integer

        ' if we are showing data and data rounding then determing whether we actually should be using it from this
        ' graph.
        Dim dateScaling As Boolean = Graph.XAxis.DateScaling


        For Each sResultCurve As SimResultCurve In m_SourceCurves

            ' set the source for the set of results that we are modifying.
            Dim dSource As SimResultDataSource = CType(sResultCurve.DataSource, SimResultDataSource)

            ' first, get the data.
            dSource.GetData(p_FirstRowIndex, numRowsToShow, dataArray)

            ' get the number of data entries
            numDataEntries = dataArray.GetLength(0)

            ' fill the array with what we have so far.
            For fillRow = 0 To numRowsToShow - 1
                ' as long as it is still in the range then add a value.
                If fillRow <= numDataEntries - 1 Then
                    ' Always formatted as English. Date scaling on the X axis makes the values
                    ' render as dates.
                    p_Values(fillRow, fillColumn) = FormatUtil.FormatSimpleValue(dataArray(fillRow), dateScaling, PalLanguageID.English, "")
                Else
                    ' Blanks a cell where this curve has fewer samples than the longest one.
                    p_Values(fillRow, fillColumn) = ""
                End If
            Next fillRow

            fillColumn += 1

        Next sResultCurve

    End Sub

    ''' <summary>
    ''' Reading this property is not free of side effects. It runs PrepareForUpdate with the pending
    ''' updates, which can rebuild the curve list and the row count.
    ''' </summary>
    Public Overrides ReadOnly Property GetEnabledState() As Boolean
        Get
            ' going to update the panel because we want to enable or disable
            PrepareForUpdate(MyBase.m_UpdatesRequired)
            ' get the enabled state of the panel.
            If (m_SourceCurves Is Nothing OrElse m_SourceCurves.Length <= 0) Then Return False Else Return True

        End Get
    End Property
    ' This is the curve associated with the given value (see the base class).
    Public Overrides Function AssociatedCurve(ByVal p_ColIndex As Integer) As GraphCurve
        ' if the column is out of bounds then return nothing
        If p_ColIndex < 0 Or p_ColIndex > m_SourceCurves.Length - 1 Then Return Nothing
        ' otherwise return the curve at that index.
        Return m_SourceCurves(p_ColIndex)
    End Function

End Class
