''' <summary>
''' Builds, lays out and draws a band of rows, one PercentileBarItem per curve with a valid data
''' source, capped at the collection's NumDelimitedCurves. Calculate rebuilds the item array unless
''' a delimiter is being dragged; in that case it only recalculates the existing items. Layout
''' reserves a separator strip at the bottom of the source rectangle, then takes a band one font
''' height tall per item, lays out each item in it and positions the delimiters. ResetLayout clears
''' the visible flag, so Draw and delimiter positioning do nothing until Layout succeeds again.
''' Delimiter x positions are clamped to the band's edges before being passed to every item.
''' </summary>
Friend NotInheritable Class PercentileBar

    Private Const SEPARATOR_WIDTH As Integer = 3

    Private m_DelimiterCollection As DistributionDelimiterCollection

    Private m_Count As Integer
    Private m_Items() As PercentileBarItem

    Private m_ActuallyVisible As Boolean

    Private WithEvents m_LayoutRegion As Layout.LayoutRegion

    Public Sub New(ByVal p_DelimiterCollection As DistributionDelimiterCollection)
        MyBase.New()

        m_DelimiterCollection = p_DelimiterCollection

        m_LayoutRegion = New Layout.LayoutRegion
    End Sub

    Public ReadOnly Property Graph() As Graph
        Get
            Return m_DelimiterCollection.Graph
        End Get
    End Property

    Public ReadOnly Property DelimiterCollection() As DistributionDelimiterCollection
        Get
            Return m_DelimiterCollection
        End Get
    End Property

    Public ReadOnly Property Count() As Integer
        Get
            Return m_Count
        End Get
    End Property

    Public ReadOnly Property LayoutRect() As Rectangle
        Get
            Return m_LayoutRegion.Bounds
        End Get
    End Property

    Friend Sub Calculate(ByVal delimiterBeingDragged As Boolean)
        Dim tCurve As DistributedCurve
        Dim tIndex As Integer

        If Not delimiterBeingDragged Then
            m_Count = Math.Min(Me.Graph.Curves.CountWithDataSource, _
                               m_DelimiterCollection.NumDelimitedCurves)
            If m_Count > 0 Then
                ReDim m_Items(0 To m_Count - 1)
            Else
                m_Items = Nothing
            End If

            For Each tCurve In Me.Graph.Curves
                If Not (tCurve.DataSource Is Nothing _
                        OrElse Not tCurve.DataSource.IsValid) _
                        And tIndex < m_Count Then

                    m_Items(tIndex) = New PercentileBarItem(Me, tCurve)
                    tIndex += 1
                End If
            Next
            m_Count = tIndex
            If m_Count > 0 Then
                ReDim Preserve m_Items(0 To m_Count - 1)
            Else
                m_Items = Nothing
            End If
        End If

        For tIndex = 0 To m_Count - 1
            m_Items(tIndex).Calculate()
        Next tIndex
    End Sub

    Friend Sub ResetLayout()
        Dim li As PercentileBarItem

        m_ActuallyVisible = False
        m_LayoutRegion.ResetLayout()

        If Not m_Items Is Nothing Then
            For Each li In m_Items
                li.ResetLayout()
            Next li
        End If
    End Sub

    Friend Function Layout_DetermineRequiredThickness(ByVal g As Graphics, _
       ByVal includeSeparator As Boolean) _
       As Integer
        Dim tThickness As Integer
        tThickness = m_Count * DrawingSupport.FontHeight(m_DelimiterCollection.Font, g, True)
        If includeSeparator And m_Count > 0 _
        Then tThickness += CInt(Me.Graph.DPIScaleFactor * 3)
        Return tThickness
    End Function

    Friend Sub Layout( _
        ByVal g As Graphics, _
        ByRef sourceRect As Rectangle _
        )
        Dim ii As Integer
        Dim spaceRect As Rectangle
        Dim tRect As Rectangle

        If m_Count = 0 Then Exit Sub

        ' Leave SEPARATOR_WIDTH at the bottom for DifferededBar objects to draw into
        If Not RectangleSupport.PullOffRectangle( _
           sourceRect, RectangleSupport.RectangleSide.Bottom, _
           CInt(Me.Graph.DPIScaleFactor * SEPARATOR_WIDTH), spaceRect _
           ) _
        Then Exit Sub

        m_LayoutRegion.LayoutFromSource(sourceRect, Layout_DetermineRequiredThickness(g, False), _
           RectangleSupport.RectangleSide.Bottom)
        m_ActuallyVisible = True
        tRect = m_LayoutRegion.Bounds

        For ii = 0 To m_Count - 1
            m_Items(ii).Layout(g, tRect)
        Next ii

        ' Layout the delimiters, in the context of our bounding rectangle
        Layout_DelimiterPositioning(g, False)
    End Sub

    Friend Sub Layout_DelimiterPositioning(ByVal g As Graphics, _
       ByVal delimiterBeingDragged As Boolean)
        Dim ii, tLDL, tRDL As Integer
        Dim tRect As Rectangle

        If Not m_ActuallyVisible Then Exit Sub

        ' Get ready to position the delimiter lines
        tLDL = m_DelimiterCollection.LeftDelimiter.LayoutX
        tRDL = m_DelimiterCollection.RightDelimiter.LayoutX

        ' Force the delimiter lines to fall within our longest bounding rectangle, 
        '   constrained by the size of the y-axis
        tRect = m_LayoutRegion.Bounds
        If tLDL < tRect.Left Then tLDL = tRect.Left
        If tLDL > tRect.Right - 1 Then tLDL = tRect.Right
        If tRDL < tRect.Left Then tRDL = tRect.Left
        If tRDL > tRect.Right Then tRDL = tRect.Right

        ' Finally, position the delimiters
        For ii = 0 To m_Count - 1
            m_Items(ii).Layout_DelimiterPositioning(g, delimiterBeingDragged, _
                                                    tLDL, tRDL)
        Next ii
    End Sub

    Friend Sub Draw(ByVal g As Graphics)
        Dim ii As Integer

        If Not m_ActuallyVisible Then Exit Sub

        g.DrawRectangle(Me.Graph.ForegroundPen, m_LayoutRegion.Bounds)

        For ii = 0 To m_Count - 1
            m_Items(ii).Draw(g)
        Next ii
    End Sub

End Class
