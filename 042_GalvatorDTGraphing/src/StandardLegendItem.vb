' Builds, lays out and draws one curve's entry in a standard legend: a symbol box, a label beside
' it, and optionally a table of statistics beneath. Layout runs in phases that must be called in
' order after ResetLayoutState. Phase one builds the table rows and returns a preferred width.
' Phase two takes the final width, sets every region's bounds from the origin and returns the
' height. Phase three moves the regions into place and registers the item for interactivity. Draw
' then paints into those bounds, and a context menu on the item offers legend options and, if the
' curve allows it, curve removal.
Option Explicit On
Option Strict On

#Region " Imports "

Imports Galvator.DT.Core
Imports Galvator.DT.Graphing.Layout

#End Region

Friend NotInheritable Class StandardLegendItem

#Region " Constants "

    ''' <summary>
    ''' Base sizes in pixels at a font scale of 1. Layout_PhaseOne multiplies each one by
    ''' Graph.FontScaling into its m_ field, so a scale of 1.5 turns BOX_SIZE 16 into 24.
    ''' </summary>
    Private Const BOX_SIZE As Integer = 16
    Private Const BOX_TEXT_SEPARATION As Integer = 4
    Private Const BORDER_SIZE As Integer = 0
    Private Const TABLE_LABEL_SPACE As Integer = 7
    Private Const SPACE_BETWEEN_COLUMNS As Integer = 2

#End Region

#Region " Fields "

    Private m_Graph As Graph
    Private m_Legend As StandardLegend
    Private m_Curve As GraphCurve

    Private m_IsHighlighted As Boolean
    ''' <summary>
    ''' Scaled sizes, valid only after Layout_PhaseOne. Phase two and Draw both read them.
    ''' </summary>
    Private m_BoxSize As Integer
    Private m_BoxTextSeparation As Integer
    Private m_BorderSize As Integer
    Private m_TableLabelSpace As Integer
    Private m_SpaceBetweenColumns As Integer

    ''' <summary>
    ''' Set in phase one. It is true only when the legend supports a table, the curve has a valid
    ''' data source, the caller asked for the table, and at least one row was built.
    ''' </summary>
    Private m_StatisticsTableVisible As Boolean
    Private m_CurveLabelText As String
    ''' <summary>
    ''' Table rows in the order of the legend's statistics. This is Nothing until phase one runs and
    ''' again after ResetLayoutState.
    ''' </summary>
    Private m_TableItems() As LegendTableItem
    ''' <summary>
    ''' Declared WithEvents so its DisplayContextMenu event reaches the handler below. This region
    ''' covers the whole item, so a right-click anywhere on the entry opens the menu.
    ''' </summary>
    Private WithEvents m_LayoutRegion As LayoutRegion
    Private m_ImageRegion As LayoutRegion
    Private m_CurveLabelRegion As LayoutRegion
    Private m_TableRegion As LayoutRegion
    ''' <summary>
    ''' Height of one table row, measured from the detail font in phase two. It stays 0 when no
    ''' table is shown.
    ''' </summary>
    Private m_TableRowHeight As Integer

#End Region

#Region " Construction / Destruction "

    ''' <summary>
    ''' p_Legend must not be Nothing, because its Graph is read at once. The regions are created
    ''' with no bounds; the layout phases fill them in.
    ''' </summary>
    Public Sub New(p_Legend As StandardLegend, p_Curve As GraphCurve, p_LabelText As String, p_IsHighlighted As Boolean)
        m_Legend = p_Legend
        m_Graph = p_Legend.Graph
        m_Curve = p_Curve
        m_CurveLabelText = p_LabelText
        m_IsHighlighted = p_IsHighlighted

        ' Allocate layout regions
        m_LayoutRegion = New LayoutRegion
        m_ImageRegion = New LayoutRegion
        ' Only the label region is a TextLayoutRegion. It is built horizontal, near-aligned and
        ' tied to the legend.
        m_CurveLabelRegion = New TextLayoutRegion(m_Legend, TextOrientation.Horizontal, StringAlignment.Near, False)
        m_TableRegion = New LayoutRegion

    End Sub

#End Region

#Region " Public Interface "

    ''' <summary>
    ''' Clears everything the layout phases compute, so the next pass starts fresh. The scaled sizes
    ''' are not cleared because phase one recomputes them.
    ''' </summary>
    Public Sub ResetLayoutState()
        m_StatisticsTableVisible = False
        m_TableItems = Nothing

        m_LayoutRegion.ResetLayout()
        m_ImageRegion.ResetLayout()
        m_CurveLabelRegion.ResetLayout()
        m_TableRegion.ResetLayout()

        m_TableRowHeight = 0

    End Sub

    ''' <summary>
    ''' Returns the preferred width: the wider of the label line (box, gap and label text, capped at
    ''' p_MaximumLabelWidth) and the table (widest left text, column gap and widest right text),
    ''' plus the border on both sides.
    ''' </summary>
    Public Function Layout_PhaseOne(g As Graphics, p_DisplayStatisticsTableIfPossible As Boolean, p_MaximumLabelWidth As Integer) As Integer

        Dim labelWidth As Integer
        Dim tableWidth As Integer

        Dim detailFont As Font = m_Legend.DetailFont

        ' Build the statistics table
        Using m_StringFormat As New StringFormat(StringFormatFlags.NoWrap)
            m_StringFormat.Alignment = StringAlignment.Far

            ' The plain And evaluates SupportsStatisticsTable every time. The AndAlso skips
            ' IsValid whenever the data source is Nothing, because the test to its left is then
            ' False.
            If (m_Legend.SupportsStatisticsTable) And _
               (Not m_Curve.DataSource Is Nothing) AndAlso _
                m_Curve.DataSource.IsValid Then
                m_TableItems = ConstructTable(m_Curve)
                ' On this path ConstructTable returns an array, possibly of length zero, so
                ' reading Length cannot fail. An empty table counts as not visible even when one
                ' was requested.
                m_StatisticsTableVisible = p_DisplayStatisticsTableIfPossible And (m_TableItems.Length > 0)

            Else
                m_TableItems = Nothing
                m_StatisticsTableVisible = False

            End If

            ' Layout scaling constants for graph, we are able to handle mixed resolution displays at higher resolutions
            Dim fontScale As Double = m_Graph.FontScaling
            ' CInt rounds half to even. At a scale of 1.5, TABLE_LABEL_SPACE 7 gives 10.5, which
            ' becomes 10; SPACE_BETWEEN_COLUMNS 2 gives 3.
            m_BoxSize = CInt(BOX_SIZE * fontScale)
            m_BoxTextSeparation = CInt(BOX_TEXT_SEPARATION * fontScale)
            m_BorderSize = CInt(BORDER_SIZE * fontScale)
            m_TableLabelSpace = CInt(TABLE_LABEL_SPACE * fontScale)
            m_SpaceBetweenColumns = CInt(SPACE_BETWEEN_COLUMNS * fontScale)

            ' Calculate the preferred width for the main label
            labelWidth = m_BoxSize + m_BoxTextSeparation + DrawingSupport.StringWidth(g, m_Legend.MainFont, m_CurveLabelText)
            ' Capping the width does not cut the label short. Phase two measures its height at the
            ' narrower width, so the text wraps instead.
            If labelWidth > p_MaximumLabelWidth Then
                labelWidth = p_MaximumLabelWidth
            End If

            ' Calculte the preferred width for the table
            If m_StatisticsTableVisible Then
                Dim maximumLeftItemWidth As Integer = 0
                Dim maximumRightItemWidth As Integer = 0

                For i As Integer = 0 To m_TableItems.Length - 1
                    maximumLeftItemWidth = Math.Max(maximumLeftItemWidth, DrawingSupport.StringWidth(g, detailFont, m_TableItems(i).LeftText))
                    ' The right column is measured with the same far-aligned, no-wrap format that
                    ' DrawTable uses to draw it.
                    maximumRightItemWidth = Math.Max(maximumRightItemWidth, DrawingSupport.StringWidth(g, detailFont, m_TableItems(i).RightText, m_StringFormat))
                Next i

                ' For example, a widest label of 60 and a widest value of 40 at scale 1 give 60 +
                ' 2 + 40 = 102.
                tableWidth = maximumLeftItemWidth + m_SpaceBetweenColumns + maximumRightItemWidth
            Else
                tableWidth = 0
            End If
        End Using

        ' The legend width is the maximum of the width of the label and the width
        ' of the table (including buffers on either side)
        Return 2 * m_BorderSize + Math.Max(labelWidth, tableWidth)

    End Function

    ''' <summary>
    ''' Works from the final width, which the caller may set wider than phase one's preferred width.
    ''' The label gets whatever remains after the border, box and gap, and its wrapped height is
    ''' measured at that width.
    ''' </summary>
    Public Function Layout_PhaseTwo(g As Graphics, p_LegendWidth As Integer) As Integer

        ' Lay out the main label and the symbol
        Dim labelWidth As Integer = p_LegendWidth - 2 * m_BorderSize - m_BoxSize - m_BoxTextSeparation
        Dim labelHeight As Integer = CInt(Math.Ceiling(g.MeasureString(m_CurveLabelText, m_Legend.MainFont, labelWidth).Height))
        ' Centres the shorter of box and label against the taller, using half their height
        ' difference rounded up. A label 24 high beside a box 16 high gives 4, so the box moves
        ' down 4. A label 10 high gives ceiling of -3, which is -3, so the label moves down 3 and
        ' the box stays at the top.
        Dim verticalOffset As Integer = CInt(Math.Ceiling(0.5 * (labelHeight - m_BoxSize)))

        m_CurveLabelRegion.Bounds = New Rectangle( _
                                                m_BorderSize + m_BoxSize + m_BoxTextSeparation, _
                                                m_BorderSize - Math.Min(0, verticalOffset), _
                                                labelWidth, labelHeight)

        m_ImageRegion.Bounds = New Rectangle( _
                                            m_BorderSize, m_BorderSize + Math.Max(0, verticalOffset), _
                                            m_BoxSize, m_BoxSize)

        ' Lay out the section containing the table of statistics.  Always leave room
        ' for at least one line of statistics
        Dim currentY As Integer = m_BorderSize + Math.Max(labelHeight, m_BoxSize)
        Dim tableRegionHeight As Integer
        ' The table starts below the taller of label and box, plus the scaled label gap. With no
        ' table, tableRegionHeight stays 0, and the table region becomes a zero-height strip at
        ' the bottom.
        If m_StatisticsTableVisible Then
            currentY += m_TableLabelSpace
            m_TableRowHeight = DrawingSupport.FontHeight(m_Legend.DetailFont, g, True)
            ' Five rows with a row height of 15 give a table 75 high.
            tableRegionHeight = m_TableItems.GetLength(0) * m_TableRowHeight
        End If
        ' The table region spans the full width inside the borders. DrawTable anchors the left
        ' column to its left edge and the right column to its right edge.
        m_TableRegion.Bounds = New Rectangle(m_BorderSize, currentY, p_LegendWidth - 2 * m_BorderSize, tableRegionHeight)
        currentY += tableRegionHeight

        ' That's the total legend height
        m_LayoutRegion.Bounds = New Rectangle(0, 0, p_LegendWidth, currentY)

        ' The height includes everything laid out above. All bounds are still relative to (0, 0)
        ' until phase three moves them.
        Return currentY

    End Function

    ''' <summary>
    ''' Moves all four regions by the same offset so they keep their relative positions. It then
    ''' registers the whole item with the graph under the default cursor and returns the item's
    ''' final bounds.
    ''' </summary>
    Public Function Layout_PhaseThree(x As Integer, y As Integer) As Rectangle
        m_LayoutRegion.Shift(x, y)
        m_ImageRegion.Shift(x, y)
        m_CurveLabelRegion.Shift(x, y)
        m_TableRegion.Shift(x, y)

        m_LayoutRegion.RegisterForInteractivity(m_Graph, ControlCursor.DefaultCursor)

        Return m_LayoutRegion.Bounds

    End Function

    ''' <summary>
    ''' Draws the specified legend item to the current bounds.
    ''' </summary>
    ''' <param name="g">The graphics device to draw to.</param>
    Public Sub Draw(g As Graphics)
        Using labelTextBrush As Brush = New SolidBrush(m_Legend.Color)

            ' Debug only:  If DebugLayout is set, Render distinct backgrounds for each
            ' region in the layout
            If m_Graph.DebugLayout Then
                ' The whole region is filled first, so the smaller regions painted after it remain
                ' visible on top.
                m_LayoutRegion.FillBoundsRectangle(g, Color.Red)
                m_CurveLabelRegion.FillBoundsRectangle(g, Color.Blue)
                m_ImageRegion.FillBoundsRectangle(g, Color.BlueViolet)
                m_TableRegion.FillBoundsRectangle(g, Color.DarkSalmon)

            End If

            ' Draw the graph symbol
            m_Curve.DrawLegendImage(g, m_ImageRegion.Bounds, m_IsHighlighted, False)

            ' Draw the label text
            g.DrawString(m_CurveLabelText, m_Legend.MainFont, labelTextBrush, m_CurveLabelRegion.Bounds)

            ' Draw the table
            If m_StatisticsTableVisible Then
                ' m_StatisticsTableVisible is true only when m_TableItems holds at least one row,
                ' so DrawTable always has rows to draw.
                DrawTable(g)

            End If
        End Using
    End Sub


    ''' <summary>
    ''' Draws a half-transparent rule 3 pixels above the table top in the legend colour. Row i is
    ''' then drawn at the table top plus i row heights: the left text starts at the left edge, and
    ''' the right text is far-aligned so it ends at the right edge.
    ''' </summary>
    Private Sub DrawTable(g As Graphics)

        ' Draw table items
        Using textBrush As Brush = New SolidBrush(m_Legend.Color)
            ' Alpha 128 out of 255 makes the rule about half as opaque as the text.
            Using lightColorPen As New Pen(Color.FromArgb(128, m_Legend.Color))
                Dim detailFont As Font = m_Legend.DetailFont
                Dim y, leftX, rightX, i As Integer

                ' Draw an underline in the first row that defines the effective "top" of the table,
                ' below any standard legend text or above the main table region
                Using leftFormat As New StringFormat(StringFormatFlags.NoWrap)
                    leftFormat.Alignment = StringAlignment.Near

                    Using rightFormat As New StringFormat(StringFormatFlags.NoWrap)
                        rightFormat.Alignment = StringAlignment.Far

                        leftX = m_TableRegion.Bounds.Left
                        rightX = m_TableRegion.Bounds.Right

                        ' Draw the items
                        g.DrawLine(lightColorPen, leftX, m_TableRegion.Bounds.Top - 3, rightX, m_TableRegion.Bounds.Top - 3)

                        For i = 0 To m_TableItems.GetLength(0) - 1
                            y = m_TableRegion.Bounds.Top + i * m_TableRowHeight
                            g.DrawString(m_TableItems(i).LeftText, detailFont, textBrush, leftX, y, leftFormat)
                            g.DrawString(m_TableItems(i).RightText, detailFont, textBrush, rightX, y, rightFormat)
                        Next i
                    End Using
                End Using
            End Using
        End Using
    End Sub

#End Region

#Region " Private Implementation "

    ''' <summary>
    ''' Returns Nothing when there is no curve, no data source, or an invalid one. Otherwise it
    ''' returns one row per selected statistic that yields text, in the legend's order, trimmed to
    ''' the rows actually filled.
    ''' </summary>
    Private Function ConstructTable(p_Curve As GraphCurve) As LegendTableItem()

        ' If no data source, there's no statistics table
        If p_Curve Is Nothing Then
            Return Nothing

        ElseIf p_Curve.DataSource Is Nothing Then
            Return Nothing

        ElseIf Not p_Curve.DataSource.IsValid() Then
            Return Nothing
        Else
            ' Alloc enough entries to add all of the customer statistics, plus a max 
            ' of two items in the generic loop below, one for the entry and one optional
            ' row for errors, plus optional rows for sampled
            Dim retVal(m_Legend.Statistics.Count + 2 - 1) As LegendTableItem
            Dim nextRow As Integer = 0

            ' Run through dictionary of selected statistics for curve, adding text items
            ' needed to build the table
            For Each ss As SelectableStatDefinition In m_Legend.Statistics

                ' Handle pre-defined statistics separately as they are handled differently
                If ss.Selected Then
                    ' A custom statistic is fetched from the curve by its InternalName. If the
                    ' curve returns Nothing, no row is added.
                    If TypeOf ss.StatisticDefinition Is CustomStatistic Then
                        ' Handle Custom Statistic
                        Dim prepareUsingCustomStatKey As String = CType(ss.StatisticDefinition, CustomStatistic).InternalName
                        Dim customStat As CustomStatistic = p_Curve.CustomStatisticGetData(prepareUsingCustomStatKey)
                        If Not customStat Is Nothing Then
                            retVal(nextRow).LeftText = customStat(m_Graph)
                            retVal(nextRow).RightText = customStat.ValueText(m_Graph, False)
                            nextRow += 1
                        End If

                    ElseIf TypeOf ss.StatisticDefinition Is DistributionSampleCountStatistic Then
                        ' Handle sampled points count
                        Dim distDS As DistributedDataSource = CType(p_Curve.DataSource, DistributedDataSource)

                        If distDS.IsSampledData Then
                            retVal(nextRow).LeftText = m_Graph.GetString("StandardLegend_LegendText_Values")

                            ' The count appears as "valid / total" only when some samples are not
                            ' valid, for example "95 / 100"; otherwise only the valid count is
                            ' shown.
                            If (distDS(DistributedDataSource.SampleDataQueryType.Valid) < distDS(DistributedDataSource.SampleDataQueryType.Total)) Then
                                retVal(nextRow).RightText = CStr(distDS(DistributedDataSource.SampleDataQueryType.Valid)) & _
                                    " / " & CStr(distDS(DistributedDataSource.SampleDataQueryType.Total))
                            Else
                                retVal(nextRow).RightText = CStr(distDS(DistributedDataSource.SampleDataQueryType.Valid))
                            End If
                            nextRow += 1

                            ' The errors row and the filtered row are each added only when their
                            ' count is above zero.
                            If (distDS(DistributedDataSource.SampleDataQueryType.Errors) > 0) Then
                                retVal(nextRow).LeftText = m_Graph.GetString("StandardLegend_LegendText_Errors")
                                retVal(nextRow).RightText = CStr(distDS(DistributedDataSource.SampleDataQueryType.Errors))
                                nextRow += 1
                            End If

                            If (distDS(DistributedDataSource.SampleDataQueryType.Filtered) > 0) Then
                                retVal(nextRow).LeftText = m_Graph.GetString("StandardLegend_LegendText_Filtered")
                                retVal(nextRow).RightText = CStr(distDS(DistributedDataSource.SampleDataQueryType.Filtered))
                                nextRow += 1
                            End If
                        End If
                    Else
                        ' handle all other base statistics.  If curve does not have this statistic, skip it
                        If ConstructTableRow(ss.StatisticDefinition, p_Curve, retVal(nextRow)) Then
                            nextRow += 1
                        End If
                    End If
                End If
            Next

            ' Resize the array to hold exactly the number of defined rows
            ReDim Preserve retVal(nextRow - 1)
            ' After ReDim Preserve to nextRow - 1, exactly nextRow rows remain. With no rows the
            ' upper bound is -1, giving a zero-length array rather than Nothing, which the Length
            ' check in phase one depends on.
            Return retVal
        End If
    End Function

    ''' <summary>
    ''' Returns False and leaves p_LegendRow untouched when the data source has no value for the
    ''' statistic. The caller ensures DataSource is not Nothing before calling.
    ''' </summary>
    Private Function ConstructTableRow(p_StatisticDefinition As Statistic, p_Curve As GraphCurve, ByRef p_LegendRow As LegendTableItem) As Boolean

        Dim statisticContainer As Statistic = p_Curve.DataSource.GetStatistic(p_StatisticDefinition)
        If statisticContainer Is Nothing Then
            Return False
        Else
            ' The label text comes from indexing the statistic by the graph, and the value text
            ' comes from ValueText, just as for custom statistics.
            p_LegendRow.LeftText = statisticContainer(p_Curve.Graph)
            p_LegendRow.RightText = statisticContainer.ValueText(p_Curve.Graph, False)
            Return True
        End If

    End Function

    Private Sub m_LayoutRegion_DisplayContextMenu(sender As Object, ea As DisplayContextMenuEventArgs) _
    Handles m_LayoutRegion.DisplayContextMenu
        ' The legend options item is always offered. The remove item appears only when the curve
        ' is user-removable.
        ea.Menu.AddMenuItem(m_Graph, "LegendOptions", AddressOf Command_LegendOptions)
        If m_Curve.UserRemovable Then
            ea.Menu.AddMenuItem(m_Graph, "RemoveCurve", AddressOf Command_RemoveCurve)
        End If
    End Sub

    Private Sub Command_LegendOptions(sourceMenuItem As ContextMenuItem)
        m_Graph.ShowOptionsDialogInContext(m_Legend)
    End Sub

    Private Sub Command_RemoveCurve(sourceMenuItem As ContextMenuItem)
        ' Removes the curve from its owning collection by its current index.
        m_Curve.Curves.RemoveAt(m_Curve.Index)
    End Sub

#End Region

End Class
