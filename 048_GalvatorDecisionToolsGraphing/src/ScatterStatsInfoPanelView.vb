' Shows a statistics grid for a scatter graph, with one column per curve that has a data source
' and one row per statistic. Graph dirty flags are mapped to the parts of the grid that need
' refreshing. When the structure changes, PrepareForUpdate rebuilds the curve list and the row and
' column counts. The structure, header and value methods all read that cached state, so it must
' run first. Rows are six statistics, preceded by a cell row when any curve has a cell location
' and followed by six delimiter rows when delimiters are visible. The header and value methods
' must fill rows in the same order.
Option Explicit On
Option Strict On

Imports Galvator.DecisionTools.Core

''' <summary>
''' An InfoPanelView object which displays summary statistics for a Scatter Graph object.
''' </summary>
''' <remarks></remarks>
Public Class ScatterStatsInfoPanelView
    Inherits InfoPanelView

    ''' <summary>
    ''' Starts as an empty array so that AssociatedCurve and the grid methods work before the first
    ''' rebuild.
    ''' </summary>
    Private m_CurvesToDisplay() As GraphCurve = New GraphCurve() {}
    Private m_NumRows As Integer
    Private m_NumColumns As Integer
    Private m_CellLocationVisible As Boolean
    Private m_DelimiterValuesVisible As Boolean

#Region "              Instantiation"

    Friend Sub New(ByVal p_Graph As ScatterGraph, ByVal p_Index As Integer)
        ' Passes the fixed panel title to the base view.
        MyBase.New(p_Graph, p_Index, "Statistics", False)
    End Sub

#End Region

#Region "              Implementation of InfoPanelView interface"

    ' The Graph method AddDirt handles firing the UpdateReady and RedrawRequested events during calcs.
    '  This method's job is to translate Graph dirty notifications into the proper set of InfoPanel
    '  dirty notifications.
    Friend Overrides Function DetermineRequiredUpdates(ByVal p_PanelDirt As InfoPanelDirtyState) As InfoPanelRequiredUpdates

        ' Starts at None and ORs in the updates for each dirty flag that is set, so several kinds
        ' of dirt combine.
        DetermineRequiredUpdates = InfoPanelRequiredUpdates.None

        ' Adding or removing curves, or toggling delimiters, changes the row or column count and
        ' forces a full rebuild. Colour and description changes only touch the column headers.
        If (p_PanelDirt And InfoPanelDirtyState.CurveCollectionChange) <> 0 Then
            DetermineRequiredUpdates = DetermineRequiredUpdates Or InfoPanelRequiredUpdates.GridStructure _
                                        Or InfoPanelRequiredUpdates.ColumnHeaders Or InfoPanelRequiredUpdates.RowHeaders _
                                        Or InfoPanelRequiredUpdates.InteriorData
        End If

        If (p_PanelDirt And InfoPanelDirtyState.CurveColorChange) <> 0 Then
            DetermineRequiredUpdates = DetermineRequiredUpdates Or InfoPanelRequiredUpdates.ColumnHeaders
        End If

        If (p_PanelDirt And InfoPanelDirtyState.CurveDescriptionChange) <> 0 Then
            DetermineRequiredUpdates = DetermineRequiredUpdates Or InfoPanelRequiredUpdates.ColumnHeaders
        End If

        If (p_PanelDirt And InfoPanelDirtyState.DelimiterVisibilityChange) <> 0 Then
            DetermineRequiredUpdates = DetermineRequiredUpdates Or InfoPanelRequiredUpdates.GridStructure _
                                        Or InfoPanelRequiredUpdates.ColumnHeaders Or InfoPanelRequiredUpdates.RowHeaders _
                                        Or InfoPanelRequiredUpdates.InteriorData
        End If

        If (p_PanelDirt And InfoPanelDirtyState.InteriorDataChange) <> 0 Then
            DetermineRequiredUpdates = DetermineRequiredUpdates Or InfoPanelRequiredUpdates.InteriorData
        End If

    End Function

    Friend Overrides Sub PrepareForUpdate(ByVal p_RequiredUpdates As InfoPanelRequiredUpdates)

        ' Without a structure update, the cached curve list and counts are kept as they are.
        If (p_RequiredUpdates And InfoPanelRequiredUpdates.GridStructure) = 0 Then Exit Sub  'nothing to do

        ' Sized for every curve, then trimmed to the curves that have a data source.
        ReDim m_CurvesToDisplay(Graph.Curves.Count - 1)

        Dim CurveCtr As Integer
        Dim currCurve As ScatterCurve
        ' The ScatterCurve loop variable casts each item, so a curve of another type in the
        ' collection would throw InvalidCastException.
        For Each currCurve In Graph.Curves
            If currCurve.DataSource IsNot Nothing Then
                m_CurvesToDisplay(CurveCtr) = currCurve
                CurveCtr = CurveCtr + 1
            End If
        Next
        ' With no curve kept, CurveCtr is 0 and ReDim Preserve to -1 leaves an empty array, giving
        ' a zero-column grid.
        ReDim Preserve m_CurvesToDisplay(CurveCtr - 1)
        m_NumColumns = CurveCtr

        'Determine Cell Location Visibility.
        m_CellLocationVisible = False
        For Each currCurve In m_CurvesToDisplay
            ' One curve with a cell location adds the cell row for all columns. Each column then
            ' shows its own curve's location, which may be empty.
            If currCurve.CellLocation <> "" Then m_CellLocationVisible = True
        Next

        'Determine delimiter visibility.
        m_DelimiterValuesVisible = Graph.Delimiters.Visible

        ' Six statistic rows, plus one cell row, plus six delimiter rows. For example, with both
        ' options visible the grid has 13 rows.
        m_NumRows = 6
        If m_CellLocationVisible = True Then m_NumRows += 1
        If m_DelimiterValuesVisible = True Then m_NumRows += 6

    End Sub

    Public Overrides Sub GetGridStructure(ByRef p_NumRows As Integer, ByRef p_NumColumns As Integer)
        p_NumRows = m_NumRows
        p_NumColumns = m_NumColumns
    End Sub

    Public Overrides Function GetGridColumnHeaders(ByRef p_ColumnHeaders() As String, ByRef p_ColumnColors() As Integer, ByRef p_AssociatedCurves() As Integer) As Integer

        ReDim p_ColumnHeaders(m_NumColumns - 1)
        ReDim p_ColumnColors(m_NumColumns - 1)
        ReDim p_AssociatedCurves(m_NumColumns - 1)

        Dim currCurveCtr As Integer
        Dim currCurve As ScatterCurve
        For Each currCurve In m_CurvesToDisplay
            p_ColumnHeaders(currCurveCtr) = currCurve.Description
            p_ColumnColors(currCurveCtr) = ColorUtil.ColorToCOMRGBInteger(currCurve.Color)
            ' Records the curve's own Index so each column can be mapped back to its curve.
            p_AssociatedCurves(currCurveCtr) = currCurve.Index
            currCurveCtr = currCurveCtr + 1
        Next

        GetGridColumnHeaders = m_NumColumns

    End Function

    Public Overrides Function GetGridRowHeaders(ByRef p_RowHeaders() As String) As Integer

        ReDim p_RowHeaders(m_NumRows - 1)

        Dim i As Integer = 0
        If m_CellLocationVisible Then
            p_RowHeaders(i) = Graph.GetString("Statistic_LabelText_Cell")
            i += 1
        End If
        ' A leading "|" is added to the first row of each group: X/Y statistics, correlations and
        ' delimiters.
        p_RowHeaders(i) = "|" & Graph.GetString("Statistic_Scatter_LabelText_XMean")
        i += 1
        p_RowHeaders(i) = Graph.GetString("Statistic_Scatter_LabelText_XStdDev")
        i += 1
        p_RowHeaders(i) = Graph.GetString("Statistic_Scatter_LabelText_YMean")
        i += 1
        p_RowHeaders(i) = Graph.GetString("Statistic_Scatter_LabelText_YStdDev")
        i += 1
        p_RowHeaders(i) = "|" & Graph.GetString("Statistic_Scatter_LabelText_PearsonCorrCoeff")
        i += 1
        p_RowHeaders(i) = Graph.GetString("Statistic_Scatter_LabelText_RankCorrCoeff")
        i += 1
        If m_DelimiterValuesVisible Then
            p_RowHeaders(i) = "|" & Graph.GetString("Statistic_Scatter_LabelText_DelimiterX")
            i += 1
            p_RowHeaders(i) = Graph.GetString("Statistic_Scatter_LabelText_DelimiterY")
            i += 1
            p_RowHeaders(i) = Graph.GetString("Statistic_Scatter_LabelText_Quadrant1")
            i += 1
            p_RowHeaders(i) = Graph.GetString("Statistic_Scatter_LabelText_Quadrant2")
            i += 1
            p_RowHeaders(i) = Graph.GetString("Statistic_Scatter_LabelText_Quadrant3")
            i += 1
            p_RowHeaders(i) = Graph.GetString("Statistic_Scatter_LabelText_Quadrant4")
            i += 1

        End If

        GetGridRowHeaders = m_NumRows

    End Function

    Public Overrides Sub GetGridInteriorData(ByRef p_Values(,) As String)

        ReDim p_Values(m_NumRows - 1, m_NumColumns - 1)

        Dim currCurveCtr As Integer
        Dim currCurve As ScatterCurve
        Dim i As Integer
        ' The row counter restarts for each column, and rows are filled in the same order
        ' GetGridRowHeaders uses.
        For Each currCurve In m_CurvesToDisplay
            i = 0

            With currCurve
                If m_CellLocationVisible Then p_Values(i, currCurveCtr) = .CellLocation : i += 1

                If Not .DataSource Is Nothing Then
                    With CType(.DataSource, ScatterDataSource)

                        p_Values(i, currCurveCtr) = .GetStatistic(New ScatterStatistic(ScatterStatisticType.XMean)).ValueText(Graph, False) : i += 1
                        p_Values(i, currCurveCtr) = .GetStatistic(New ScatterStatistic(ScatterStatisticType.XStdDeviation)).ValueText(Graph, False) : i += 1
                        p_Values(i, currCurveCtr) = .GetStatistic(New ScatterStatistic(ScatterStatisticType.YMean)).ValueText(Graph, False) : i += 1
                        p_Values(i, currCurveCtr) = .GetStatistic(New ScatterStatistic(ScatterStatisticType.YStdDeviation)).ValueText(Graph, False) : i += 1
                        p_Values(i, currCurveCtr) = .GetStatistic(New ScatterStatistic(ScatterStatisticType.PearsonCorrelationCoefficient)).ValueText(Graph, False) : i += 1
                        p_Values(i, currCurveCtr) = .GetStatistic(New ScatterStatistic(ScatterStatisticType.RankCorrelationCoefficient)).ValueText(Graph, False) : i += 1
                        If m_DelimiterValuesVisible Then
                            ' When the graph reports an error, the six delimiter cells are left
                            ' unset, but the row index still advances by six.
                            If Graph.ErrorText = "" Then
                                Dim ScatterD As ScatterDelimiters = CType(Graph.Delimiters, ScatterDelimiters)
                                ' The delimiter value is formatted using this curve's raw X spread
                                ' as its scale, and in English whatever the graph's language.
                                p_Values(i, currCurveCtr) = FormatUtil.FormatDistributedValue(ScatterD.XValue, ( _
                                        .XMaximum(False) - .XMinimum(False)), Graph.XAxis.DateScaling, PalLanguageID.English) : i += 1
                                p_Values(i, currCurveCtr) = FormatUtil.FormatDistributedValue(ScatterD.YValue, ( _
                                        .YMaximum(False) - .YMinimum(False)), Graph.YAxis.DateScaling, PalLanguageID.English) : i += 1
                                Dim Values() As Double = Nothing
                                ' currCurveCtr is the column's position among the displayed
                                ' curves, not the curve's Index. Each of the four returned
                                ' fractions is shown as a percentage, so 0.253 becomes "25.3%".
                                ScatterD.GetQuadrantPercentages(currCurveCtr, Values)
                                p_Values(i, currCurveCtr) = Values(0).ToString("0.0%") : i += 1
                                p_Values(i, currCurveCtr) = Values(1).ToString("0.0%") : i += 1
                                p_Values(i, currCurveCtr) = Values(2).ToString("0.0%") : i += 1
                                p_Values(i, currCurveCtr) = Values(3).ToString("0.0%") : i += 1
                            Else
                                'No-op.
                                i += 6
                            End If
                        End If
                    End With
                End If

            End With

            currCurveCtr = currCurveCtr + 1
        Next

    End Sub

    Public Overrides Sub FillDataCache(ByRef p_Values(,) As String, ByVal p_FirstRowIndex As Integer, ByVal p_CacheSize As Integer)
        ' This view supports only the whole-grid methods above.
        Throw New GraphingException("FillDataCache not supported in this InfoPanelView type.")
    End Sub

    Public Overrides ReadOnly Property GetEnabledState() As Boolean
        Get
            Return True
        End Get
    End Property

    Public Overrides Function AssociatedCurve(ByVal p_ColIndex As Integer) As GraphCurve
        ' Out-of-range columns, including any column on an empty grid, return Nothing instead of
        ' raising.
        If (p_ColIndex < 0) Or ((p_ColIndex > m_CurvesToDisplay.Length - 1)) Then Return Nothing
        AssociatedCurve = m_CurvesToDisplay(p_ColIndex)
    End Function

#End Region

End Class
