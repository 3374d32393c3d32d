Option Explicit On
Option Strict On
Option Infer Off

Imports System.IO
Imports System.Collections.Generic
Imports System.ComponentModel

''' <summary>
''' Grid that is specialized to display imagery of correlations matrices
''' </summary>
''' <remarks>Improvements that can be made
''' 1. Consider coding for images that can be scaled then cache that, because it would be nice to (1) update images without
''' regenerating all images or (2) cash non-bitmap imagery
''' </remarks>
Public Class ImageGrid
    Inherits System.Windows.Forms.UserControl

#Region " Member variables "
    Private m_ImageDragAndDropEnabled As Boolean = False
    Private m_AutoResizeEnabled As Boolean = True ' If this is disabled then the control will just fill the space, and cells will stay default size

    Private m_ImageCacheMaximumSize As Integer 'Whether the base class or derived class does the caching doesn't matter - this gets set at the control level

    Private m_NumRows As Integer
    Private m_NumColumns As Integer
    Private m_RowHeaders As String()
    Private m_ColumnHeaders As String()

    ''' <summary>
    ''' Point.Empty means no drag is pending, so a press exactly at (0,0) never arms a drag.
    ''' </summary>
    Private m_DragStartPosition As Point
    Private m_DragCursor As Cursor
    Private m_DragIcon As Icon
    Private m_Configured As Boolean = False

#End Region

#Region " Autoresized storage "
    Private m_ImageCache As ImageCache

    ''' <summary>
    ''' Standard sizes are minimums: automatic resizing never makes cells smaller than these.
    ''' </summary>
    Private m_StdColWidth As Integer
    Private m_StdRowHeight As Integer

    ''' <summary>
    ''' The last applied sizes let AutoResizeGridCells skip the per-row and per-column updates when
    ''' nothing changed.
    ''' </summary>
    Private m_LastColWidth As Integer
    Private m_LastRowHeight As Integer

#End Region

#Region " Events "
    Public Event ImageRequest(ByVal p_Sender As Object, ByVal p_EventArgs As ImageGridRequestEventArgs)
    Public Event ImageDragStarting(ByVal p_Sender As Object, ByVal p_EventArgs As ImageGridImageDragEventArgs)
    Public Event ImageDragCompleted(ByVal p_Sender As Object, ByVal p_EventArgs As ImageGridImageDragEventArgs)
    Public Event SelectionChanged(ByVal p_Sender As Object, ByVal p_EventArgs As System.EventArgs)
#End Region

#Region " Constructor / imports / exports / refresh"
    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub ImageGrid_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        If Me.m_DragCursor IsNot Nothing Then
            Me.m_DragCursor.Dispose()
            Me.m_DragCursor = Nothing
        End If
        If Me.m_DragIcon IsNot Nothing Then
            Me.m_DragIcon.Dispose()
            Me.m_DragIcon = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Configures the image display grid. Must be called prior to using.
    ''' </summary>
    Public Sub ConfigureControl(ByVal p_RowHeaders As String(), ByVal p_ColumnHeaders As String(), ByVal p_ColumnWidth As Integer, ByVal p_RowHeight As Integer, Optional ByVal p_RowHeaderWidth As Integer = -1, Optional ByVal p_ColumnHeaderHeight As Integer = -1, Optional ByVal p_ScaleDimensionsForDPI As Boolean = True)

        Dim i As Integer
        Dim l_NewColumns() As DataGridViewImageColumn
        Dim l_MaxItems As Integer
        Dim l_ScaleFactor As Double
        Dim l_Grid As DataGridView

        'Set the flag which log the state of whether the control has been configured
        m_Configured = False

        'Scale factor for any DPI/resolution settings that are not 96
        'NOTE: the "new" high resolution form setting must be on so that changing DPI does not change the displayed font size
        If p_ScaleDimensionsForDPI Then
            l_ScaleFactor = WinFormUtil.DPIScaleFactor(Me.FindForm)
            p_ColumnWidth = CInt(l_ScaleFactor * p_ColumnWidth)
            p_RowHeight = CInt(l_ScaleFactor * p_RowHeight)

            'See if header sizes need to be scaled
            'NOTE: the "new" high resolution form setting must be on so that changing DPI does not change the displayed font size
            If p_RowHeaderWidth > 0 Then
                p_RowHeaderWidth = CInt(l_ScaleFactor * p_RowHeaderWidth)
            End If

            If p_ColumnHeaderHeight > 0 Then
                p_ColumnHeaderHeight = CInt(l_ScaleFactor * p_ColumnHeaderHeight)
            End If

        End If

        'Note the number of rows, columns, and their values
        m_NumRows = p_RowHeaders.Length
        m_NumColumns = p_ColumnHeaders.Length
        m_RowHeaders = p_RowHeaders
        m_ColumnHeaders = p_ColumnHeaders

        m_StdColWidth = p_ColumnWidth
        m_LastColWidth = p_ColumnWidth
        m_StdRowHeight = p_RowHeight
        m_LastRowHeight = p_RowHeight

        'Use an image cache to store product images so that as the grid is resized, it does not need to reproduce those images 
        'Set the number of products that can be held in the image cache to big enough that the user will have to scroll up/down to see them all
        l_MaxItems = CInt(5000000 / (p_RowHeight * p_ColumnWidth))
        If l_MaxItems <= 0 Then
            l_MaxItems = 1
        ElseIf l_MaxItems > 10000 Then
            l_MaxItems = 10000
        End If
        m_ImageCache = New ImageCache(l_MaxItems)

        'Resize the grid
        l_Grid = Me.GridMain
        l_Grid.SuspendLayout()

        ' The grid is moved to fill the control from its origin, replacing the designer's
        ' placement. From then on HitTest coordinates match this control's coordinates.
        l_Grid.Location = New Point(0, 0)
        l_Grid.Size = New Size(Me.Width, Me.Height)

        'Change the size of the row and column headers for DPI scaling
        l_ScaleFactor = WinFormUtil.DPIScaleFactor(Me.FindForm)
        If p_RowHeaderWidth > -1 Then
            l_Grid.RowHeadersWidth = p_RowHeaderWidth
        Else
            l_Grid.RowHeadersWidth = CInt(l_ScaleFactor * l_Grid.RowHeadersWidth)
        End If
        If p_ColumnHeaderHeight > -1 Then
            l_Grid.ColumnHeadersHeight = p_ColumnHeaderHeight
        Else
            l_Grid.ColumnHeadersHeight = CInt(l_ScaleFactor * l_Grid.ColumnHeadersHeight)
        End If


        'NOTE: re "ColumnSizeMode = None" - it is crucial that no column or row size mode be set to a function other than None, since
        'None is the only mode that doesn't require calculating the size for each cell.  This calculation might seem innocuous until
        'you realize that it is happening for every cell EVERY time the grid is repainted - over and over and over.  In my testing
        'of this, the calculation overwhelmes the painting code and calculating the cell size is 20 times slower than painting it.

        l_Grid.VirtualMode = True
        ' In virtual mode cells hold no values; every value comes from CellValueNeeded, which
        ' reads the image cache.
        l_Grid.AutoGenerateColumns = False
        l_Grid.RowTemplate.Height = p_RowHeight

        l_Grid.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        l_Grid.RowHeadersWidthSizeMode = DataGridViewRowHeadersWidthSizeMode.DisableResizing

        'Set up columns
        l_Grid.Columns.Clear()
        ' Rows must be cleared before the columns are replaced, and RowCount is set only after
        ' columns exist, because a grid with rows but no columns throws.
        l_Grid.RowCount = 0

        ReDim l_NewColumns(m_NumColumns - 1)
        For i = 0 To (m_NumColumns - 1)
            l_NewColumns(i) = New DataGridViewImageColumn()

            With l_NewColumns(i)
                .Width = p_ColumnWidth
                ' DataGridView rejects a total FillWeight above 65535. The default of 100 per
                ' column would fail past 655 columns; a weight of 1 allows up to 65535.
                .FillWeight = 1
            End With
        Next
        l_Grid.Columns.AddRange(l_NewColumns)

        'Now that the columns are defined, set up the rows
        l_Grid.RowCount = m_NumRows

        'Set up the cells of the grid
        If m_AutoResizeEnabled Then
            AutoResizeGridCells()
        End If
        l_Grid.ResumeLayout()
        l_Grid = Nothing
        m_Configured = True

    End Sub

    ''' <summary>
    ''' Determines whether or not the image grid will adjust cell sizes to fill the form
    ''' </summary>
    Public Property AutoResizeEnabled() As Boolean
        Get
            Return m_AutoResizeEnabled
        End Get
        Set(ByVal value As Boolean)
            m_AutoResizeEnabled = value
        End Set
    End Property

    ''' <summary>
    ''' Determines whether or not graphs can be dragged and dropped 
    ''' </summary>
    Public Property ImageDragAndDropEnabled() As Boolean
        Get
            Return m_ImageDragAndDropEnabled
        End Get
        Set(ByVal value As Boolean)
            m_ImageDragAndDropEnabled = value
            If value = False Then
                ' Disabling drag also drops any press already recorded, so a move in progress
                ' cannot start a drag.
                Me.m_DragStartPosition = New Point()
            End If
        End Set
    End Property

    ''' <summary>
    ''' New refresh function: this handles whether or not the update is forced
    ''' </summary>
    Public Overloads Sub Refresh(ByVal p_ForceUpdateOfAllGraphs As Boolean)
        'If the graphs need to be updated then clear the cache (forcing repopulation of values)
        If p_ForceUpdateOfAllGraphs And (m_ImageCache IsNot Nothing) Then
            ' Clearing the cache makes every visible cell raise ImageRequest again during the
            ' repaint.
            m_ImageCache.Clear()
        End If

        'Do the standard dispaly update
        MyBase.Refresh()
    End Sub

    Public Sub MarkGraphAsDirty(ByVal p_RowIndex As Integer, ByVal p_ColumnIndex As Integer)
        ' Throws if called before ConfigureControl, because the cache is created there. It does
        ' not repaint; call Refresh to show the new image.
        Me.m_ImageCache.RemoveItem(p_RowIndex & "," & p_ColumnIndex)
    End Sub

#End Region

#Region " GridMain methods "
    Private Sub GridMain_CellValueNeeded(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellValueEventArgs) Handles GridMain.CellValueNeeded
        'This is to prevent erratic behavior caused by the grid reusing a cell while updating
        Static s_IsCurrentlyUpdating As Boolean = False

        If s_IsCurrentlyUpdating Then
            Return
        End If

        s_IsCurrentlyUpdating = True
        Try
            Dim l_Key As String

            ' The key is "row,column", e.g. "2,5". MarkGraphAsDirty must build exactly the same
            ' text to remove an entry.
            l_Key = e.RowIndex & "," & e.ColumnIndex
            If m_ImageCache.HasItem(l_Key) Then
                e.Value = CObj(m_ImageCache.GetItem_ByteArray(l_Key))
            Else
                'Try to request an image from external code
                Dim l_ReqEventArgs As ImageGridRequestEventArgs
                ' The requested size is 3 pixels smaller than the cell in each direction; e.g. a
                ' 120 x 80 cell asks for 117 x 77.
                l_ReqEventArgs = New ImageGridRequestEventArgs(e.RowIndex, e.ColumnIndex, Me.GridMain.Columns(e.ColumnIndex).Width - 3, Me.GridMain.Rows(e.RowIndex).Height - 3)
                RaiseEvent ImageRequest(Me, l_ReqEventArgs)

                ' When no image is returned nothing is cached, so the same cell is requested again
                ' on every later paint.
                If l_ReqEventArgs.Image IsNot Nothing Then
                    'If the image was available from external code, put it in the cache
                    Dim l_Data As Byte()
                    ' Storing BMP bytes rather than the Bitmap means the cache never depends on
                    ' the requested image's lifetime, so that image can be disposed right after
                    ' this.
                    l_Data = ByteArrayFromBitmap(l_ReqEventArgs.Image)

                    'If the image needs to be disposed then do it now
                    If l_ReqEventArgs.ImageShouldBeDisposed Then
                        l_ReqEventArgs.Image.Dispose()
                    End If

                    'Put it in the cache and display it
                    m_ImageCache.AddItem(l_Key, l_Data)
                    e.Value = CObj(l_Data)
                Else
                    'If an image was not returned from external code, simply blank it
                    e.Value = Nothing
                End If
            End If
        Finally
            s_IsCurrentlyUpdating = False
        End Try
    End Sub

    Public Function ByteArrayFromBitmap(ByVal p_Bitmap As Bitmap) As Byte()
        If p_Bitmap Is Nothing Then
            Return Nothing
        Else
            Dim pImageOut() As Byte

            ' Capacity is an estimate of 4 bytes per pixel plus 100 for headers; e.g. 100 x 100
            ' gives 40,100. The stream grows if the guess is short.
            Using ms As New MemoryStream(CInt(4 * p_Bitmap.Height * p_Bitmap.Width) + 100)
                p_Bitmap.Save(ms, System.Drawing.Imaging.ImageFormat.Bmp)
                pImageOut = ms.ToArray()
            End Using

            Return pImageOut
        End If
    End Function

    Private Sub GridMain_CellPainting(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellPaintingEventArgs) Handles GridMain.CellPainting
        Dim p_Displayed As Boolean
        Dim p_text As String
        ' Custom painting covers only row and column headers. The top-left corner and the image
        ' cells use default painting.
        If (e.ColumnIndex = -1 And e.RowIndex >= 0) Or (e.ColumnIndex >= 0 And e.RowIndex = -1) Then
            e.Handled = True
            e.PaintBackground(e.CellBounds, False)

            If e.ColumnIndex = -1 Then
                p_Displayed = True
                p_text = m_RowHeaders(e.RowIndex)
            Else
                p_Displayed = False
                p_text = m_ColumnHeaders(e.ColumnIndex)
            End If

            Using p_Brush As New SolidBrush(Color.Black), p_Format As New StringFormat
                p_Format.Alignment = StringAlignment.Center
                p_Format.LineAlignment = StringAlignment.Center
                DrawingUtil.DrawTextInRectangle(e.Graphics, p_text, Me.GridMain.Font, p_Brush, e.CellBounds, p_Format, p_Displayed)
            End Using
        End If
    End Sub

    Private Sub GridMain_SelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles GridMain.SelectionChanged
        RaiseEvent SelectionChanged(Me, e)
    End Sub

    Public Function HitTest(ByVal x As Integer, ByVal y As Integer) As System.Windows.Forms.DataGridView.HitTestInfo
        Return Me.GridMain.HitTest(x, y)
    End Function

    Public ReadOnly Property CurrentRow() As Integer
        Get
            ' Throws if the grid has no current cell.
            Return Me.GridMain.CurrentCell.RowIndex
        End Get
    End Property

    Public ReadOnly Property CurrentColumn() As Integer
        Get
            Return Me.GridMain.CurrentCell.ColumnIndex
        End Get
    End Property

    Default Public ReadOnly Property CellRectangle(ByVal p_RowIndex As Integer, ByVal p_ColumnIndex As Integer) As Rectangle
        Get
            ' The argument order is swapped here: this property takes row then column, while
            ' GetCellDisplayRectangle takes column then row.
            Return Me.GridMain.GetCellDisplayRectangle(p_ColumnIndex, p_RowIndex, False)
        End Get
    End Property

    Private Sub GridMain_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles GridMain.Click
        ' Grid clicks and mouse events are re-raised on this control so handlers attached to it
        ' receive them.
        Me.OnClick(e)
    End Sub

    Private Sub GridMain_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles GridMain.MouseClick
        Me.OnMouseClick(e)
    End Sub

    Private Sub GridMain_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles GridMain.MouseDown
        If e.Button = Windows.Forms.MouseButtons.Left And m_ImageDragAndDropEnabled Then
            Me.m_DragStartPosition = e.Location
        End If

        If e.Button = Windows.Forms.MouseButtons.Right Then
            'Move the current cell that the grid is reporting to the right-clicked cell
            Dim l_HitTest As DataGridView.HitTestInfo
            l_HitTest = Me.GridMain.HitTest(e.X, e.Y)
            If l_HitTest.RowIndex >= 0 And l_HitTest.ColumnIndex >= 0 Then
                ' Moves the current cell so CurrentRow and CurrentColumn report the right-clicked
                ' cell, e.g. for a context menu.
                Me.GridMain.CurrentCell = Me.GridMain.Rows(l_HitTest.RowIndex).Cells(l_HitTest.ColumnIndex)
            End If
        End If

        Me.OnMouseDown(e)
    End Sub

    Private Sub GridCorrelation_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles GridMain.MouseUp
        Me.m_DragStartPosition = New Point()
        Me.OnMouseUp(e)
    End Sub

    Private Sub GridCorrelation_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles GridMain.MouseMove
        If e.Button = Windows.Forms.MouseButtons.Left And (Not Me.m_DragStartPosition.IsEmpty) Then
            ' The mouse must move at least 5 pixels from the press point before a drag starts, so
            ' ordinary clicks never start one.
            If DrawingUtil.PointDistance(e.Location, Me.m_DragStartPosition) >= 5 Then
                'Check to see if the drag start point is on a product/shift/graph pairing
                '(*) Check to see if the start point is within a product/shift/graph pairing 
                Dim p_HitTest As DataGridView.HitTestInfo
                p_HitTest = Me.GridMain.HitTest(e.Location.X, e.Location.Y)

                'Determine which product/shift pairing it is and what kind of graph data is on it
                If (p_HitTest.ColumnIndex >= 0 And p_HitTest.RowIndex >= 0) Then
                    'Start the drag and drop
                    Dim p_IgdArgs As ImageGridImageDragEventArgs
                    p_IgdArgs = New ImageGridImageDragEventArgs(p_HitTest.RowIndex, p_HitTest.ColumnIndex, e.Location)
                    RaiseEvent ImageDragStarting(Me, p_IgdArgs)
                    ' A handler can set Cancel to stop the drag; the pending press is cleared so
                    ' no further drag starts until the button is pressed again.
                    If p_IgdArgs.Cancel Then
                        Me.m_DragStartPosition = New Point
                        Exit Sub
                    End If

                    Dim p_dataobj As DataObject = New DataObject()
                    ' The data carries the grid control, not the image. Receivers identify it by
                    ' this format name and must get the cell's content some other way.
                    p_dataobj.SetData("GalvatorGraphDrag", Me.GridMain)
                    Me.GridMain.AllowDrop = True
                    ' DoDragDrop blocks until the drop ends. The grid accepts drops only while its
                    ' own drag is in progress.
                    Me.GridMain.DoDragDrop(p_dataobj, DragDropEffects.Copy)
                    Me.GridMain.AllowDrop = False

                    'Reset the drag start point so that we do not drag again until the mouse button is clicked again
                    Me.m_DragStartPosition = New Point()

                    ' Unlike ImageDragStarting, which reports grid client coordinates, this
                    ' reports Cursor.Position in screen coordinates.
                    RaiseEvent ImageDragCompleted(Me, New ImageGridImageDragEventArgs(p_HitTest.RowIndex, p_HitTest.ColumnIndex, Cursor.Position))
                End If
            End If
        End If
    End Sub

    ' Make the grid use the custom cursor
    Private Sub GridCorrelation_GiveFeedback(ByVal sender As System.Object, ByVal e As System.Windows.Forms.GiveFeedbackEventArgs) Handles GridMain.GiveFeedback
        e.UseDefaultCursors = False
        If Me.m_DragCursor Is Nothing Then
            ' Created once on first feedback and reused for later drags; it is disposed when the
            ' control is disposed.
            m_DragIcon = My.Resources.ResourceCollection.DragIcon
            m_DragCursor = New Cursor(m_DragIcon.Handle)
        End If
        Cursor.Current = Me.m_DragCursor
    End Sub

    Public ReadOnly Property CurrentImageBitmap() As Bitmap
        Get
            Dim l_ImageData As Byte()
            ' Throws if nothing is selected. The returned Bitmap is new on each call and belongs
            ' to the caller.
            l_ImageData = DirectCast(Me.GridMain.SelectedCells(0).Value, Byte())

            If l_ImageData Is Nothing Then
                Return Nothing
            Else
                ' The stream stays open for the bitmap's lifetime, as the bitmap reads from it.
                Dim l_ImageStream As New MemoryStream(l_ImageData)
                Dim l_Bitmap As Bitmap
                l_Bitmap = New Bitmap(l_ImageStream)
                Return l_Bitmap
            End If
        End Get
    End Property

    Public Sub SelectCell(ByVal p_Row As Integer, ByVal p_Column As Integer)
        ' Indices out of range are ignored without error.
        If p_Row >= 0 And p_Row < m_NumRows And p_Column >= 0 And p_Column < m_NumColumns Then
            Me.GridMain.ClearSelection()
            Me.GridMain.Rows(p_Row).Cells(p_Column).Selected = True
        End If
    End Sub

#End Region

#Region " Sizing stuff "
    Private Sub GridMain_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles GridMain.Resize
        If Not (m_AutoResizeEnabled And m_Configured) Then Exit Sub

        Dim l_cellFormatChanged As Boolean

        Me.GridMain.SuspendLayout()

        Try
            l_cellFormatChanged = AutoResizeGridCells()

        Finally
            Me.GridMain.ResumeLayout()
        End Try

        ' Cached images were generated at the old cell size, so any size change clears the cache
        ' and every visible image is requested again.
        If l_cellFormatChanged Then
            Me.Refresh(True)
        End If
    End Sub

    'Best effort to cleanly size the grid so that given the grid's dimensions, all rows and columns are visible
    Private Function AutoResizeGridCells() As Boolean
        'This is a sub that modifies the column width such that all 
        'the rows will be visible (if they are too short then they will be increased).
        'Columns will not be drawn too narrow, however.

        'This boolean indicates whether or not a change was made
        Dim l_SomethingWasChanged As Boolean
        Dim l_ColWidth As Integer
        Dim l_RowHeight As Integer
        Dim i As Integer

        l_SomethingWasChanged = False

        'Start with the column width
        l_ColWidth = CInt((Me.GridMain.Width - Me.GridMain.RowHeadersWidth - 2) / m_NumColumns)
        If l_ColWidth < m_StdColWidth Then
            l_ColWidth = m_StdColWidth
        End If

        'Now the row height
        l_RowHeight = CInt((Me.GridMain.Height - Me.GridMain.ColumnHeadersHeight - 3) / m_NumRows)
        If l_RowHeight < m_StdRowHeight Then
            l_RowHeight = m_StdRowHeight
        End If

        'Update the columns if the width is different
        If Not l_ColWidth = m_LastColWidth Then
            For i = 0 To m_NumColumns - 1 'correlations
                Me.GridMain.Columns(i).Width = l_ColWidth
            Next
            m_LastColWidth = l_ColWidth
            l_SomethingWasChanged = True
        End If

        'Update the rows if the height is different
        If Not l_RowHeight = m_LastRowHeight Then
            For i = 0 To m_NumRows - 1 'correlations
                Me.GridMain.Rows(i).Height = l_RowHeight
            Next
            m_LastRowHeight = l_RowHeight
            l_SomethingWasChanged = True
        End If

        ' Not binds tighter than And, so scroll bars are hidden only when both dimensions were
        ' stretched past their minimum. If either one sits at its minimum the cells may overflow,
        ' so both bars are shown.
        If Not l_RowHeight = m_StdRowHeight And Not l_ColWidth = m_StdColWidth Then
            Me.GridMain.ScrollBars = System.Windows.Forms.ScrollBars.None
        Else
            Me.GridMain.ScrollBars = System.Windows.Forms.ScrollBars.Both
        End If

        Return l_SomethingWasChanged
    End Function

#End Region

#Region " Row and column visibility "
    Public Property RowVisible(ByVal p_RowIndex As Integer) As Boolean
        Get
            Return Me.GridMain.Rows(p_RowIndex).Visible
        End Get
        Set(ByVal value As Boolean)
            Me.GridMain.Rows(p_RowIndex).Visible = value
        End Set
    End Property

    Public Property ColumnVisible(ByVal p_ColumnIndex As Integer) As Boolean
        Get
            Return Me.GridMain.Columns(p_ColumnIndex).Visible
        End Get
        Set(ByVal value As Boolean)
            Me.GridMain.Columns(p_ColumnIndex).Visible = value
        End Set
    End Property
#End Region

End Class

#Region " Event Args "
Public Class ImageGridImageDragEventArgs
    Public RowIndex As Integer
    Public ColumnIndex As Integer
    Public Location As Point
    Public Cancel As Boolean

    Friend Sub New(ByVal p_RowIndex As Integer, ByVal p_ColumnIndex As Integer, ByVal p_Location As Point)
        Me.RowIndex = p_RowIndex
        Me.ColumnIndex = p_ColumnIndex
        Me.Location = p_Location
    End Sub
End Class

Public Class ImageGridRequestEventArgs
    Public RowIndex As Integer
    Public ColumnIndex As Integer
    Public Width As Integer
    Public Height As Integer
    Public Image As Bitmap
    Public ImageShouldBeDisposed As Boolean
    Friend Sub New(ByVal p_RowIndex As Integer, ByVal p_ColumnIndex As Integer, ByVal p_Width As Integer, ByVal p_Height As Integer)
        Me.RowIndex = p_RowIndex
        Me.ColumnIndex = p_ColumnIndex
        Me.Width = p_Width
        Me.Height = p_Height
        ' Defaults to True, so a handler that keeps its bitmap must set this to False or the grid
        ' disposes it after copying.
        Me.ImageShouldBeDisposed = True
    End Sub
End Class

#End Region
