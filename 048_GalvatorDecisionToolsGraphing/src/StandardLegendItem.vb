' Lays out and draws one legend entry: a curve's legend image, its wrapped label and, optionally,
' a two-column table of that curve's statistic names and values. Layout runs in three phases that
' must be called in order. Phase one builds the table, scales the sizes and returns the width
' needed. Phase two fixes heights for a given width, with every region placed relative to (0,0).
' Phase three shifts the regions to their final position and registers the item for interaction.
' Draw then paints from those regions, and a context menu offers legend options and, for removable
' curves, removal.
Imports System
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports Galvator.DecisionTools.Core
Imports Galvator.DecisionTools.Graphing.Layout

Friend NotInheritable Class StandardLegendItem
    '
    'StandardLegendItem models the sort of item found in StandardLegend.
    'It draws one or two columns of variable-width text along with a graphical image.
    '
    'Note that the image in the legend is not of fixed size.  This is so label font size
    'can scale with the graph.
    '
    Private Const BOX_SIZE As Integer = 16
    Private Const BOX_TEXT_SEPARATION As Integer = 4
    Private Const BORDER_SIZE As Integer = 0
    Private Const TABLE_LABEL_SPACE As Integer = 7
    Private Const SPACE_BETWEEN_COLUMNS As Integer = 2
    '
    Private m_Graph As Graph
    Private m_Legend As StandardLegend
    Private m_Curve As GraphCurve
    ''' <summary>
    ''' Passed through to the curve's legend image drawing.
    ''' </summary>
    Private m_IsHighlighted As Boolean
    '
    Private m_BoxSize As Integer
    Private m_BoxTextSeparation As Integer
    Private m_BorderSize As Integer
    Private m_TableLabelSpace As Integer
    Private m_SpaceBetweenColumns As Integer
    '
    Private m_StatisticsTableVisible As Boolean
    Private m_CurveLabelText As String
    ''' <summary>
    ''' Rows built by ConstructTable, or Nothing when the curve has no valid data or the legend has
    ''' no statistics.
    ''' </summary>
    Private m_TableItems As LegendTableItem()
    '
    ' Layout region
    '
    Private WithEvents m_LayoutRegion As LayoutRegion
    Private m_ImageRegion As LayoutRegion
    Private m_CurveLabelRegion As LayoutRegion
    Private m_TableRegion As LayoutRegion
    ''' <summary>
    ''' Set in phase two from the detail font height; DrawTable steps down by this amount per row.
    ''' </summary>
    Private m_TableRowHeight As Integer
    '
    Public Sub New(ByVal p_Legend As StandardLegend, ByVal p_Curve As GraphCurve, _
      ByVal p_LabelText As String, ByVal p_IsHighlighted As Boolean)
        '
        m_Legend = p_Legend
        m_Graph = p_Legend.Graph
        m_Curve = p_Curve
        m_CurveLabelText = p_LabelText
        m_IsHighlighted = p_IsHighlighted
        '
        m_LayoutRegion = New LayoutRegion
        m_ImageRegion = New LayoutRegion
        'Note, as usual, that we don't use the orientation/horzalign properties of the
        'TextLayoutRegion.  Rather, we let the overall specification of both orientation
        'and horizontal alignment within the Gestalt be set by the Legend.
        m_CurveLabelRegion = New TextLayoutRegion(m_Legend, TextOrientation.Horizontal, StringAlignment.Near, False)
        m_TableRegion = New LayoutRegion
        '
    End Sub
    '
    Public Sub ResetLayoutState()
        m_StatisticsTableVisible = False
        m_TableItems = Nothing
        m_LayoutRegion.ResetLayout()
        m_ImageRegion.ResetLayout()
        m_CurveLabelRegion.ResetLayout()
        m_TableRegion.ResetLayout()
        m_TableRowHeight = 0
    End Sub
    '
    Public Function Layout_PhaseOne(ByVal g As Graphics, ByVal p_DisplayStatisticsTableIfPossible As Boolean, ByVal p_MaximumLabelWidth As Integer) As Integer
        '
        'Here we're concerned with width, but not exact height.  We measure both the
        'label text and the table text (including official width of the legend
        'image) and set our width at the max, possibly constrained.
        '
        Dim requiredLabelTextWidth As Integer
        Dim maxTableLeftTextWidth As Integer
        Dim maxTableRightTextWidth As Integer
        Dim i As Integer
        Dim dpiScale As Double
        Dim sf As StringFormat
        Dim detailFont As Font = m_Legend.DetailFont
        '
        sf = New StringFormat(StringFormatFlags.NoWrap)
        sf.Alignment = StringAlignment.Far
        '
        'Check to see if there's a statistics table to draw
        '
        If m_Legend.SupportsStatisticsTable And Not m_Curve.DataSource Is Nothing AndAlso m_Curve.DataSource.IsValid Then
            m_TableItems = ConstructTable(m_Curve)
            m_StatisticsTableVisible = (p_DisplayStatisticsTableIfPossible And m_TableItems.Length > 0)
        Else
            m_TableItems = Nothing
            m_StatisticsTableVisible = False
        End If
        '
        'Determine space requirements for two common cases
        '
        dpiScale = m_Graph.DPIScaleFactor
        ' For example, a scale of 1.5 gives a box of 24 and a separation of 6. The table label
        ' space becomes CInt(10.5), which rounds to the even value 10.
        m_BoxSize = CInt(BOX_SIZE * dpiScale)
        m_BoxTextSeparation = CInt(BOX_TEXT_SEPARATION * dpiScale)
        m_BorderSize = CInt(BORDER_SIZE * dpiScale)
        m_TableLabelSpace = CInt(TABLE_LABEL_SPACE * dpiScale)
        m_SpaceBetweenColumns = CInt(SPACE_BETWEEN_COLUMNS * dpiScale)
        '
        requiredLabelTextWidth = m_BoxSize + m_BoxTextSeparation + DrawingSupport.StringWidth(g, m_Legend.MainFont, m_CurveLabelText)
        If requiredLabelTextWidth > p_MaximumLabelWidth Then requiredLabelTextWidth = p_MaximumLabelWidth
        Dim totalTableRequiredWidth As Integer
        If m_StatisticsTableVisible Then
            For i = 0 To m_TableItems.Length - 1
                maxTableLeftTextWidth = Math.Max(maxTableLeftTextWidth, DrawingSupport.StringWidth(g, detailFont, m_TableItems(i).LeftText))
                ' The right column is measured with the same far-aligned, no-wrap format DrawTable
                ' uses.
                maxTableRightTextWidth = Math.Max(maxTableRightTextWidth, DrawingSupport.StringWidth(g, detailFont, m_TableItems(i).RightText, sf))
            Next i
            totalTableRequiredWidth = maxTableLeftTextWidth + m_SpaceBetweenColumns + maxTableRightTextWidth
        Else
            totalTableRequiredWidth = 0
        End If
        '
        sf.Dispose()
        ' The item is as wide as the wider of the label line and the two table columns, plus the
        ' border on both sides.
        Return 2 * m_BorderSize + Math.Max(requiredLabelTextWidth, totalTableRequiredWidth)
        '
    End Function
    '
    Public Function Layout_PhaseTwo(ByVal g As Graphics, ByVal p_LegendWidth As Integer) As Integer
        '
        'Here we're concerned with height.  The available width is fixed.
        '
        '***** N.B. ***** This method depends on m_StatisticsTableVisible
        '                 and the scaled sizes having been set by Phase One.
        '
        Dim totalHeight As Integer
        Dim labelTextHeight As Integer
        ' Space left for the label text after the borders, the image box and the gap.
        Dim labelTextWidth As Integer = p_LegendWidth - 2 * m_BorderSize - m_BoxSize - m_BoxTextSeparation
        '
        labelTextHeight = CInt(Math.Ceiling(g.MeasureString(m_CurveLabelText, m_Legend.MainFont, labelTextWidth).Height))
        '
        ' Set the label and picture regions
        '
        Dim imageMaxY As Integer = CInt(Math.Ceiling(0.5 * (labelTextHeight - m_BoxSize)))
        Dim tableHeight As Integer
        m_CurveLabelRegion.Bounds = New Rectangle(m_BorderSize + m_BoxSize + m_BoxTextSeparation, m_BorderSize - Math.Min(0, imageMaxY), labelTextWidth, labelTextHeight)
        m_ImageRegion.Bounds = New Rectangle(m_BorderSize, m_BorderSize + Math.Max(0, imageMaxY), m_BoxSize, m_BoxSize)
        ' The row is as tall as the taller of the label and the image.
        totalHeight = m_BorderSize + Math.Max(labelTextHeight, m_BoxSize)
        '
        'Find the table height
        '
        If m_StatisticsTableVisible Then
            ' This gap leaves room for the separator line that DrawTable draws 3 pixels above the
            ' table.
            totalHeight = totalHeight + m_TableLabelSpace
            m_TableRowHeight = DrawingSupport.FontHeight(m_Legend.DetailFont, g, True)
            tableHeight = m_TableItems.GetLength(0) * m_TableRowHeight
        End If
        ' The table region is set even when hidden, with a height of 0.
        m_TableRegion.Bounds = New Rectangle(m_BorderSize, totalHeight, p_LegendWidth - 2 * m_BorderSize, tableHeight)
        '
        'Final results
        '
        totalHeight = totalHeight + tableHeight
        '
        'Set the overall region
        '
        m_LayoutRegion.Bounds = New Rectangle(0, 0, p_LegendWidth, totalHeight)
        '
        Return totalHeight
    End Function
    '
    Public Function Layout_PhaseThree(ByVal x As Integer, ByVal y As Integer) As Rectangle
        '
        m_LayoutRegion.Shift(x, y)
        m_ImageRegion.Shift(x, y)
        m_CurveLabelRegion.Shift(x, y)
        m_TableRegion.Shift(x, y)
        ' Registration lets the region raise the context-menu event handled below.
        m_LayoutRegion.RegisterForInteractivity(m_Graph, ControlCursor.DefaultCursor)
        Return m_LayoutRegion.Bounds
        '
    End Function
    '
    Private Function ConstructTable(ByVal p_Curve As GraphCurve) As LegendTableItem()
        '
        'Fill the legend display item with pairs of statistics
        '(in string form).
        '
        Dim itemNum As Integer
        Dim selectableStatDef As SelectableStatDefinition
        Dim curveInfoSection As LegendTableItem()
        '
        If p_Curve Is Nothing Then Return Nothing
        If p_Curve.DataSource Is Nothing Then Return Nothing
        If Not p_Curve.DataSource.IsValid Then Return Nothing
        '
        ReDim curveInfoSection(m_Legend.Statistics.Count + 2 - 1)
        itemNum = 0
        '
        'Go through the legend's selected statistics
        '
        For Each selectableStatDef In m_Legend.Statistics
            If selectableStatDef.Selected Then
                If TypeOf selectableStatDef.StatisticDefinition Is CustomStatistic Then
                    ' Custom statistic values come from the curve by internal name; a curve
                    ' without a value gets no row.
                    Dim internalName As String = CType(selectableStatDef.StatisticDefinition, CustomStatistic).InternalName
                    Dim customData As CustomStatistic = p_Curve.CustomStatisticGetData(internalName)
                    If customData IsNot Nothing Then
                        curveInfoSection(itemNum).LeftText = customData.DialogDisplayString(m_Graph)
                        curveInfoSection(itemNum).RightText = customData.ValueText(m_Graph, False)
                        itemNum = itemNum + 1
                    End If
                ElseIf TypeOf selectableStatDef.StatisticDefinition Is DistributionSampleCountStatistic Then
                    ' Sample-count rows read the curve's data source as a DistributedDataSource.
                    Dim sampled As DistributedDataSource = CType(p_Curve.DataSource, DistributedDataSource)
                    If sampled.IsSampledData Then
                        curveInfoSection(itemNum).LeftText = m_Graph.GetString("StandardLegend_LegendText_Values")
                        ' For example, 95 valid out of 100 total shows "95 / 100"; when all are
                        ' valid it shows just "100".
                        If (sampled(DistributedDataSource.SampleDataQueryType.Valid) < sampled(DistributedDataSource.SampleDataQueryType.Total)) Then
                            curveInfoSection(itemNum).RightText = sampled(DistributedDataSource.SampleDataQueryType.Valid) & " / " & sampled(DistributedDataSource.SampleDataQueryType.Total)
                        Else
                            curveInfoSection(itemNum).RightText = CStr(sampled(DistributedDataSource.SampleDataQueryType.Valid))
                        End If
                        itemNum = itemNum + 1
                        If sampled(DistributedDataSource.SampleDataQueryType.Errors) > 0 Then
                            curveInfoSection(itemNum).LeftText = m_Graph.GetString("StandardLegend_LegendText_Errors")
                            curveInfoSection(itemNum).RightText = CStr(sampled(DistributedDataSource.SampleDataQueryType.Errors))
                            itemNum = itemNum + 1
                        End If
                        If sampled(DistributedDataSource.SampleDataQueryType.Filtered) > 0 Then
                            curveInfoSection(itemNum).LeftText = m_Graph.GetString("StandardLegend_LegendText_Filtered")
                            curveInfoSection(itemNum).RightText = CStr(sampled(DistributedDataSource.SampleDataQueryType.Filtered))
                            itemNum = itemNum + 1
                        End If
                    End If
                Else
                    ' The array element is passed ByRef so ConstructTableRow fills it in place. On
                    ' False the slot is left for the next statistic.
                    If ConstructTableRow(selectableStatDef.StatisticDefinition, p_Curve, curveInfoSection(itemNum)) Then
                        itemNum = itemNum + 1
                    End If
                End If
            End If
        Next selectableStatDef
        ' Trims to the rows actually filled. With no rows this yields an empty array, which phase
        ' one treats as no table.
        ReDim Preserve curveInfoSection(itemNum - 1)
        Return curveInfoSection
    End Function
    '
    Private Function ConstructTableRow(ByVal p_StatisticDefinition As Statistic, ByVal p_Curve As GraphCurve, ByRef p_LegendRow As LegendTableItem) As Boolean
        '
        Dim l_Statistic As Statistic = p_Curve.DataSource.GetStatistic(p_StatisticDefinition)
        If l_Statistic Is Nothing Then Return False
        p_LegendRow.LeftText = l_Statistic.DialogDisplayString(p_Curve.Graph)
        p_LegendRow.RightText = l_Statistic.ValueText(p_Curve.Graph, False)
        Return True
        '
    End Function
    '
    Public Sub Draw(ByVal g As Graphics)
        '
        Dim labelBrush As Brush = New SolidBrush(m_Legend.Color)
        '
        ' Draw in the region bounds
        '
        If m_Graph.DebugLayout Then
            m_LayoutRegion.FillBoundsRectangle(g, Color.Red)
            m_CurveLabelRegion.FillBoundsRectangle(g, Color.Blue)
            m_ImageRegion.FillBoundsRectangle(g, Color.BlueViolet)
            m_TableRegion.FillBoundsRectangle(g, Color.DarkSalmon)
        End If
        '
        m_Curve.DrawLegendImage(g, m_ImageRegion.Bounds, m_IsHighlighted)
        ' Drawing into the rectangle wraps the label within the same width phase two measured.
        g.DrawString(m_CurveLabelText, m_Legend.MainFont, labelBrush, m_CurveLabelRegion.Bounds)
        '
        If m_StatisticsTableVisible Then DrawTable(g)
        '
        labelBrush.Dispose()
        '
    End Sub
    '
    Private Sub DrawTable(ByVal g As Graphics)
        '
        ' Set stringformats
        '
        Dim labelBrush As Brush = New SolidBrush(m_Legend.Color)
        Dim stripePen As Pen = New Pen(Color.FromArgb(128, m_Legend.Color))
        Dim detailFont As Font = m_Legend.DetailFont
        Dim sfall As StringFormat = New StringFormat(StringFormatFlags.NoWrap)
        sfall.Alignment = StringAlignment.Near
        Dim i As Integer
        Dim left As Integer
        Dim right As Integer
        Dim y As Integer
        Dim sfright As StringFormat = New StringFormat(StringFormatFlags.NoWrap)
        sfright.Alignment = StringAlignment.Far
        '
        ' Draw the separator line and the table rows
        '
        left = m_TableRegion.Bounds.Left
        right = m_TableRegion.Bounds.Right
        ' The separator line sits 3 pixels above the table, inside the space phase two reserved
        ' for it.
        g.DrawLine(stripePen, left, m_TableRegion.Bounds.Top - 3, right, m_TableRegion.Bounds.Top - 3)
        For i = 0 To m_TableItems.GetLength(0) - 1
            ' Rows are spaced at the fixed row height. The left text is aligned to the left edge
            ' and the right text ends at the right edge.
            y = m_TableRegion.Bounds.Top + i * m_TableRowHeight
            g.DrawString(m_TableItems(i).LeftText, detailFont, labelBrush, left, y, sfall)
            g.DrawString(m_TableItems(i).RightText, detailFont, labelBrush, right, y, sfright)
        Next i
        '
        ' Dispose of drawing objects
        '
        stripePen.Dispose()
        labelBrush.Dispose()
        sfall.Dispose()
        sfright.Dispose()
        '
    End Sub
    '
    ' COMMAND AND CONTEXT MENU HANDLING
    '
    Private Sub m_LayoutRegion_DisplayContextMenu(ByVal sender As Object, ByVal ea As DisplayContextMenuEventArgs) Handles m_LayoutRegion.DisplayContextMenu
        '
        ea.Menu.AddMenuItem(m_Graph, "LegendOptions", AddressOf Me.Command_LegendOptions)
        ' Removal is offered only when the curve allows it.
        If m_Curve.UserRemovable Then ea.Menu.AddMenuItem(m_Graph, "RemoveCurve", AddressOf Me.Command_RemoveCurve)
        '
    End Sub
    '
    Private Sub Command_LegendOptions(ByVal sourceMenuItem As ContextMenuItem)
        m_Graph.ShowOptionsDialogInContext(m_Legend)
    End Sub
    '
    Private Sub Command_RemoveCurve(ByVal sourceMenuItem As ContextMenuItem)
        ' Removes the curve from its owning collection at its own index.
        m_Curve.Curves.RemoveAt(m_Curve.Index)
    End Sub
    '
End Class
