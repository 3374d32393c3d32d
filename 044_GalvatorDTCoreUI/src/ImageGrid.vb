' Turns a virtual-mode DataGridView (GridMain) into a grid of images that the client draws on
' demand. ConfigureControl must run first, because it sizes the grid, builds the image columns and
' creates the image cache, which is Nothing until then. When the grid needs a cell value, the
' cached BMP bytes are used, or ImageRequest is raised and the returned bitmap is encoded and
' cached under a row and column key. Resizing stretches cells but never below their configured
' size, and clears the cache so images are requested again at the new size. A left-drag over a
' cell raises ImageDragStarting, runs a drag-drop, then raises ImageDragCompleted.
Imports Galvator.DT.Core

Public Class PalImageGrid

#Region "Member variables"

    Private m_ImageDragAndDropEnabled As Boolean = False
    Private m_AutoResizeEnabled As Boolean = True
    Private m_ImageCacheMaximumSize As Integer

    Private m_NumRows As Integer
    Private m_NumColumns As Integer
    Private m_RowHeaders() As String
    Private m_ColumnHeaders() As String

    ''' <summary>
    ''' Point.Empty (what assigning Nothing gives) means no drag is pending; MouseMove only starts a
    ''' drag when this is non-empty.
    ''' </summary>
    Private m_DragStartPosition As Point
    ''' <summary>
    ''' Created lazily in GiveFeedback from m_DragIcon and reused for every later drag; both are
    ''' released in the Disposed handler.
    ''' </summary>
    Private m_DragCursor As Cursor
    Private m_DragIcon As Icon

    ''' <summary>
    ''' Stays False while ConfigureControl runs, so GridMain_Resize does not auto-resize a
    ''' half-built grid when its Size is set.
    ''' </summary>
    Private m_Configured As Boolean = False

    Private m_ImageCache As ImageCache

    ''' <summary>
    ''' The configured cell size, which auto-resizing never goes below.
    ''' </summary>
    Private m_StdColWidth As Integer
    Private m_StdRowHeight As Integer
    ''' <summary>
    ''' The size last applied by AutoResizeGridCells, compared against to detect a real change.
    ''' </summary>
    Private m_LastColWidth As Integer
    Private m_LastRowHeight As Integer

    Private m_AllowMultipleSelection As Boolean
    Private m_FullRowSelectionMode As Boolean

#End Region

#Region "Events"

    ''' <summary>
    ''' Raised from CellValueNeeded only on a cache miss; the handler fills in Image, or leaves it
    ''' Nothing for an empty cell.
    ''' </summary>
    Public Event ImageRequest(ByVal p_Sender As Object, ByVal p_EventArgs As ImageGridRequestEventArgs)
    Public Event ImageDragStarting(ByVal p_Sender As Object, ByVal p_EventArgs As ImageGridImageDragEventArgs)
    Public Event ImageDragCompleted(ByVal p_Sender As Object, ByVal p_EventArgs As ImageGridImageDragEventArgs)
    Public Event SelectionChanged(ByVal p_Sender As Object, ByVal p_EventArgs As EventArgs)

#End Region

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Private Sub ImageGrid_Disposed(sender As Object, e As EventArgs) Handles Me.Disposed

        ' Dispose of drag cursor
        If Me.m_DragCursor IsNot Nothing Then

            Me.m_DragCursor.Dispose()
            Me.m_DragCursor = Nothing

        End If
        If Me.m_DragIcon IsNot Nothing Then
            Me.m_DragIcon.Dispose()
            Me.m_DragIcon = Nothing
        End If

    End Sub

#Region "Configure control"

    ''' <summary>
    ''' Header widths of -1 (or any value not above zero) keep the grid's default, which is still
    ''' scaled by the form's DPI factor at the row header step even when p_ScaleDimensionsForDPI is
    ''' False.
    ''' </summary>
    Public Sub ConfigureControl(ByVal p_RowHeaders() As String, ByVal p_ColumnHeaders() As String, _
                                ByVal p_ColumnWidth As Integer, ByVal p_RowHeight As Integer, _
                                Optional ByVal p_RowHeaderWidth As Integer = -1, _
                                Optional ByVal p_ColumnHeaderHeight As Integer = -1, _
                                Optional ByVal p_ScaleDimensionsForDPI As Boolean = True, _
                                Optional ByVal p_AllowMultipleSelection As Boolean = False, _
                                Optional ByVal p_FullRowSelectionMode As Boolean = False)

        Dim A As Integer
        Dim l_MaxImagesToCache As Integer
        Dim l_ScaleFactor As Double

        ' Disable caching until complete
        Me.m_Configured = False

        ' Scale up dimensions for DPI when required
        If p_ScaleDimensionsForDPI = True Then

            ' With a factor of 1.5, a column width of 100 becomes 150 and a row height of 40
            ' becomes 60.
            l_ScaleFactor = WindowAPI.DPIScaleFactor(Me.FindForm)

            p_ColumnWidth = CInt(l_ScaleFactor * p_ColumnWidth)
            p_RowHeight = CInt(l_ScaleFactor * p_RowHeight)

            If p_RowHeaderWidth > 0 Then p_RowHeaderWidth = CInt(l_ScaleFactor * p_RowHeaderWidth)
            If p_ColumnHeaderHeight > 0 Then p_ColumnHeaderHeight = CInt(l_ScaleFactor * p_ColumnHeaderHeight)

        End If

        ' Keep a copy of the headers
        Me.m_NumRows = p_RowHeaders.Length
        Me.m_NumColumns = p_ColumnHeaders.Length
        ' Arrays are reference types, so the caller's header arrays are held as they are, and
        ' later changes to their elements show up when the headers are next painted.
        Me.m_RowHeaders = p_RowHeaders
        Me.m_ColumnHeaders = p_ColumnHeaders

        ' Create standard column width and last column width parameters,
        ' as well as standard and last row height parameters, for grid resizing
        Me.m_StdColWidth = p_ColumnWidth
        Me.m_LastColWidth = p_ColumnWidth
        Me.m_StdRowHeight = p_RowHeight
        Me.m_LastRowHeight = p_RowHeight

        ' Create multi selection parameter
        Me.m_AllowMultipleSelection = p_AllowMultipleSelection
        Me.m_FullRowSelectionMode = p_FullRowSelectionMode

        ' Maximum number of images that can be cached
        l_MaxImagesToCache = CInt(5000000 / (p_RowHeight * p_ColumnWidth))
        If l_MaxImagesToCache <= 0 Then l_MaxImagesToCache = 1
        If l_MaxImagesToCache > 10000 Then l_MaxImagesToCache = 10000
        ' A new cache replaces any earlier one, so reconfiguring drops every image cached for the
        ' old layout.
        Me.m_ImageCache = New ImageCache(l_MaxImagesToCache)

        With Me.GridMain

            ' Suspend its layout
            .SuspendLayout()

            ' Set multi selection and full row selection mode parameters
            .MultiSelect = Me.m_AllowMultipleSelection
            If Me.m_FullRowSelectionMode = True Then .SelectionMode = DataGridViewSelectionMode.FullRowSelect

            ' Set location and size
            .Location = New Point(0, 0)
            .Size = New Size(Me.Width, Me.Height)

            ' DPI scale factor
            Dim l_ColumnHeaderHeightScaleFactor As Double = WindowAPI.DPIScaleFactor(Me.FindForm)

            ' Row header width
            If p_RowHeaderWidth > -1 Then
                .RowHeadersWidth = (p_RowHeaderWidth)
            Else
                .RowHeadersWidth = CInt(l_ColumnHeaderHeightScaleFactor * .RowHeadersWidth)
            End If

            ' Column Header height
            If p_ColumnHeaderHeight > -1 Then
                .ColumnHeadersHeight = p_ColumnHeaderHeight
            Else
                ' Defaults the column header height to the row header width, which makes the
                ' top-left corner cell square.
                .ColumnHeadersHeight = .RowHeadersWidth
            End If

            ' Virtual mode
            .VirtualMode = True
            .AutoGenerateColumns = False

            ' Set the row height
            .RowTemplate.Height = p_RowHeight

            ' Disable column and row resizing
            .ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.DisableResizing
            .RowHeadersWidthSizeMode = DataGridViewRowHeadersWidthSizeMode.DisableResizing

            ' Load data into column collection
            .Columns.Clear()

            ' Rows are removed before the columns are rebuilt, and RowCount is set again only
            ' after AddRange, because the grid needs columns before it can hold rows.
            .RowCount = 0

            ' Column width
            Dim l_ColumnArray(m_NumColumns - 1) As DataGridViewImageColumn
            For A = 0 To m_NumColumns - 1
                l_ColumnArray(A) = New DataGridViewImageColumn

                With l_ColumnArray(A)
                    .Width = p_ColumnWidth
                    ' Equal fill weights keep every column the same share of width if the grid is
                    ' ever set to fill mode.
                    .FillWeight = 1
                End With
            Next


            .Columns.AddRange(l_ColumnArray)

            .RowCount = m_NumRows

            ' Resize cells
            If m_AutoResizeEnabled = True Then AutoResizeGridCells()

            ' Resume layout
            .ResumeLayout()

        End With

        ' Enable caching
        Me.m_Configured = True

    End Sub

    ''' <summary>
    ''' Read by ConfigureControl and GridMain_Resize; changing it does not resize cells until the
    ''' next configuration or resize.
    ''' </summary>
    Public Property AutoResizeEnabled() As Boolean

        Get

            Return Me.m_AutoResizeEnabled

        End Get

        Set(ByVal value As Boolean)

            Me.m_AutoResizeEnabled = value

        End Set

    End Property

    Public Property ImageDragAndDropEnabled() As Boolean
        Get

            Return Me.m_ImageDragAndDropEnabled

        End Get
        Set(ByVal value As Boolean)

            Me.m_ImageDragAndDropEnabled = value
            ' Clears a pending drag start, so a button already held down cannot begin a drag after
            ' the feature is switched off.
            If value = False Then m_DragStartPosition = Nothing

        End Set
    End Property

#End Region

    ''' <summary>
    ''' With True, the cache is emptied first, so the repaint re-raises ImageRequest for every
    ''' visible cell instead of reusing stored bytes.
    ''' </summary>
    Public Overloads Sub Refresh(ByVal p_ForceUpdateOfAllGraphs As Boolean)

        ' Clear image cache to force updating
        If p_ForceUpdateOfAllGraphs = True And Me.m_ImageCache IsNot Nothing Then
            m_ImageCache.Clear()
        End If

        ' Call 'normal' update
        MyBase.Refresh()

    End Sub

    ''' <summary>
    ''' Drops only the cached bytes for this cell; the new image is requested the next time the grid
    ''' asks for that cell's value, for example on a repaint.
    ''' </summary>
    Public Sub MarkGraphAsDirty(ByVal p_RowIndex As Integer, ByVal p_ColumnIndex As Integer)

        m_ImageCache.RemoveItem(p_RowIndex & "," & p_ColumnIndex)

    End Sub

#Region "Grid control"

    Private Sub GridMain_CellValueNeeded(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellValueEventArgs) Handles GridMain.CellValueNeeded

        ' Raise event to that client should supply an image
        Static l_Guard As Boolean = False

        If l_Guard = False Then

            l_Guard = True

            Try
                ' The comma keeps keys apart, so row 2 column 10 gives "2,10" and row 21 column 0
                ' gives "21,0".
                Dim l_CacheKey As String = e.RowIndex & "," & e.ColumnIndex

                If Me.m_ImageCache.HasItem(l_CacheKey) Then
                    e.Value = Me.m_ImageCache.GetItem_ByteArray(l_CacheKey)
                Else
                    Dim l_ImageGridRequestEventArgs As ImageGridRequestEventArgs

                    Dim l_Offset As Integer
                    ' The requested image is a few pixels smaller than the cell, by 5 in full-row
                    ' mode and 3 otherwise. A 150 x 60 cell asks for 147 x 57 in the normal mode.
                    If m_FullRowSelectionMode Then
                        l_Offset = 5
                    Else
                        l_Offset = 3
                    End If

                    l_ImageGridRequestEventArgs = New ImageGridRequestEventArgs(e.RowIndex, e.ColumnIndex, _
                                                                                Me.GridMain.Columns(e.ColumnIndex).Width - l_Offset, _
                                                                                Me.GridMain.Rows(e.RowIndex).Height - l_Offset)

                    RaiseEvent ImageRequest(Me, l_ImageGridRequestEventArgs)

                    If l_ImageGridRequestEventArgs.Image IsNot Nothing Then

                        Dim l_ImageBytes As Byte()

                        ' The bitmap is encoded before it can be disposed, so the cache and the
                        ' cell keep their own bytes, not the client's bitmap.
                        l_ImageBytes = ByteArrayFromBitmap(l_ImageGridRequestEventArgs.Image)

                        If l_ImageGridRequestEventArgs.ImageShouldBeDisposed Then
                            l_ImageGridRequestEventArgs.Image.Dispose()
                        End If

                        Me.m_ImageCache.AddItem(l_CacheKey, l_ImageBytes)
                        e.Value = l_ImageBytes
                    Else
                        ' Nothing is not cached, so an empty cell raises ImageRequest again each
                        ' time its value is needed.
                        e.Value = Nothing
                    End If

                End If

            Finally

                l_Guard = False

            End Try

        End If

    End Sub

    ''' <summary>
    ''' Encodes as BMP, and returns Nothing for a Nothing bitmap. The stream is presized to 4 bytes
    ''' per pixel plus 100, so a 100 x 50 bitmap starts with 20,100 bytes and 32-bit data fits
    ''' without the stream growing.
    ''' </summary>
    Public Function ByteArrayFromBitmap(ByVal p_Bitmap As Bitmap) As Byte()

        Dim l_Bytes As Byte()

        If p_Bitmap Is Nothing Then

            l_Bytes = Nothing

        Else

            ' BUGFIX: Dispose MemoryStream - addresses OutOfMemoryException in 32-bit process
            Using l_MS As New IO.MemoryStream(4 * p_Bitmap.Height * p_Bitmap.Width + 100)

                p_Bitmap.Save(l_MS, Imaging.ImageFormat.Bmp)
                l_Bytes = l_MS.ToArray()

            End Using

        End If

        Return l_Bytes

    End Function

    Private Sub GridMain_CellPainting(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellPaintingEventArgs) Handles GridMain.CellPainting

        ' Paint header cells
        If (e.ColumnIndex = -1 And e.RowIndex >= 0) Or (e.ColumnIndex >= 0 And e.RowIndex = -1) Then

            Dim l_IsRowHeader As Boolean
            Dim l_Str As String

            ' Marking the event handled stops the grid drawing its own header content over the
            ' custom text.
            e.Handled = True

            ' Draw background
            e.PaintBackground(e.CellBounds, m_FullRowSelectionMode)

            ' Get required text
            If e.ColumnIndex = -1 Then
                l_IsRowHeader = True
                l_Str = Me.m_RowHeaders(e.RowIndex)
            Else
                l_IsRowHeader = False
                l_Str = Me.m_ColumnHeaders(e.ColumnIndex)
            End If

            ' Draw text
            Using l_Brush As New SolidBrush(Color.Black)
                Using l_StringFormat As New StringFormat

                    l_StringFormat.Alignment = StringAlignment.Center
                    l_StringFormat.LineAlignment = StringAlignment.Center

                    DrawingUtil.DrawTextInRectangle(e.Graphics, l_Str, Me.GridMain.Font, _
                                                    l_Brush, e.CellBounds, l_StringFormat, _
                                                    l_IsRowHeader)
                End Using
            End Using

        End If

    End Sub

    Private Sub GridMain_SelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles GridMain.SelectionChanged

        RaiseEvent SelectionChanged(Me, e)

    End Sub

    ''' <summary>
    ''' Coordinates are relative to the inner grid, which is placed at 0,0 and so lines up with this
    ''' control.
    ''' </summary>
    Public Function HitTest(ByVal x As Integer, ByVal y As Integer) As DataGridView.HitTestInfo

        Return Me.GridMain.HitTest(x, y)

    End Function

    Public ReadOnly Property CurrentRow() As Integer

        Get
            ' Requires a current cell; with none, CurrentCell is Nothing and reading its index
            ' fails.
            Return Me.GridMain.CurrentCell.RowIndex
        End Get

    End Property

    Public ReadOnly Property CurrentColumn() As Integer

        Get
            Return Me.GridMain.CurrentCell.ColumnIndex
        End Get

    End Property

    ''' <summary>
    ''' Takes row then column, while GetCellDisplayRectangle takes column then row. Passing False
    ''' returns the whole cell bounds even when part of the cell is scrolled out of view.
    ''' </summary>
    Default Public ReadOnly Property CellRectangle(ByVal p_RowIndex As Integer, ByVal p_ColumnIndex As Integer) As Rectangle
        Get

            Return Me.GridMain.GetCellDisplayRectangle(p_ColumnIndex, p_RowIndex, False)

        End Get
    End Property

    Public ReadOnly Property GetSelectedRowIndices() As List(Of Integer)
        Get

            Return DGVUtil.IndicesOfRowsOverlappingSelection(Me.GridMain)

        End Get
    End Property

#End Region

#Region "Mouse support"

    Private Sub GridMain_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles GridMain.Click

        ' Forwards events from the inner grid, so subscribers to this control's own mouse and
        ' click events receive them.
        Me.OnClick(e)

    End Sub

    Private Sub GridMain_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles GridMain.MouseClick

        Me.OnMouseClick(e)

    End Sub

    Private Sub GridMain_MouseDown(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles GridMain.MouseDown

        ' Record mouse cursor location when mouse button goes down
        Dim l_HitTestInfo As DataGridView.HitTestInfo

        If e.Button = Windows.Forms.MouseButtons.Left And m_ImageDragAndDropEnabled = True Then
            Me.m_DragStartPosition = e.Location

        End If

        ' Select under cursor when right mouse is pressed
        If e.Button = Windows.Forms.MouseButtons.Right Then
            ' A right click moves the current cell to the cell under the pointer, so whatever
            ' follows acts on that cell; clicks on headers or empty space leave it unchanged.
            l_HitTestInfo = Me.GridMain.HitTest(e.X, e.Y)

            If l_HitTestInfo.RowIndex >= 0 And l_HitTestInfo.ColumnIndex >= 0 Then
                Me.GridMain.CurrentCell = GridMain.Rows(l_HitTestInfo.RowIndex).Cells(l_HitTestInfo.ColumnIndex)
            End If

        End If

        Me.OnMouseDown(e)

    End Sub

    Private Sub GridCorrelation_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) _
                                                                                Handles GridMain.MouseUp

        ' Mark as not dragging
        Me.m_DragStartPosition = Nothing

        Me.OnMouseUp(e)

    End Sub

    Private Sub GridCorrelation_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) _
                                                                        Handles GridMain.MouseMove
        ' Potentially start drag operation when mouse is moved over map
        Dim l_DragThreshold As Integer = 5
        Dim l_DragObject As DataObject
        Dim l_HitTestInfo As DataGridView.HitTestInfo
        Dim l_ImageGridImageDragEventArgs As ImageGridImageDragEventArgs
        Dim l_RowIndex As Integer
        Dim l_ColumnIndex As Integer

        ' Check button state and whether we are already dragging
        If e.Button = Windows.Forms.MouseButtons.Left And Me.m_DragStartPosition.IsEmpty = False Then

            ' Left button is down and we have a starting position - check if distance is threshold
            ' for a drag operation.
            If DrawingUtil.PointDistance(e.Location, Me.m_DragStartPosition) >= l_DragThreshold Then

                ' First, see if we are clicking over an image
                l_HitTestInfo = Me.GridMain.HitTest(e.Location.X, e.Location.Y)

                If l_HitTestInfo.ColumnIndex >= 0 And l_HitTestInfo.RowIndex >= 0 Then

                    l_ImageGridImageDragEventArgs = New ImageGridImageDragEventArgs(l_HitTestInfo.RowIndex, l_HitTestInfo.ColumnIndex, e.Location)
                    RaiseEvent ImageDragStarting(Me, l_ImageGridImageDragEventArgs)

                    If l_ImageGridImageDragEventArgs.Cancel Then

                        ' Drag request has been 'cancelled' by the client.
                        Me.m_DragStartPosition = Nothing
                        Return

                    End If

                    ' Start DragDrop.  No need to specify effect to be used
                    ' since dragging receiver will choose and return effect.
                    l_DragObject = New DataObject
                    ' The data carries the grid itself under this format name; a drop target reads
                    ' it with the same name.
                    l_DragObject.SetData("GalvatorGraphDrag", Me.GridMain)
                    Me.GridMain.AllowDrop = True
                    ' DoDragDrop blocks until the drop finishes or is abandoned, so the lines
                    ' after it run once the drag is over, whatever the outcome.
                    Me.GridMain.DoDragDrop(l_DragObject, DragDropEffects.Copy)
                    Me.GridMain.AllowDrop = False
                    Me.m_DragStartPosition = Nothing

                    l_RowIndex = l_HitTestInfo.RowIndex
                    l_ColumnIndex = l_HitTestInfo.ColumnIndex

                    ' Cursor.Position is in screen coordinates, while ImageDragStarting received
                    ' grid-relative coordinates.
                    RaiseEvent ImageDragCompleted(Me, New ImageGridImageDragEventArgs(l_RowIndex, l_ColumnIndex, Cursor.Position))

                End If

            End If

        End If

    End Sub

    Private Sub GridCorrelation_GiveFeedback(ByVal sender As Object, ByVal e As System.Windows.Forms.GiveFeedbackEventArgs) _
                                                                Handles GridMain.GiveFeedback

        ' Show cross when moving over mapping areas
        e.UseDefaultCursors = False
        If m_DragCursor Is Nothing Then
            m_DragIcon = My.Resources.Drag
            m_DragCursor = New System.Windows.Forms.Cursor(m_DragIcon.Handle)
        End If
        Cursor.Current = m_DragCursor

    End Sub

#End Region

#Region "Other functions"

    Public ReadOnly Property CurrentImageBitmap() As Bitmap
        Get

            Dim l_ImageBytes() As Byte
            Dim l_ImageBitmap As Bitmap

            ' Reads the first selected cell, so at least one cell must be selected. In
            ' multi-selection, which one comes first is up to the grid.
            l_ImageBytes = CType(Me.GridMain.SelectedCells(0).Value, Byte())

            If l_ImageBytes Is Nothing Then

                l_ImageBitmap = Nothing

            Else
                ' BUGFIX: Dispose MemoryStream - addresses OutOfMemoryException in 32-bit process
                Using l_ImageStream As New IO.MemoryStream(l_ImageBytes)
                    ' The caller gets a new Bitmap decoded from the cached BMP bytes and is
                    ' responsible for disposing it.
                    l_ImageBitmap = New Bitmap(l_ImageStream)
                End Using
            End If

            Return l_ImageBitmap

        End Get
    End Property

    Public Sub SelectCell(ByVal p_Row As Integer, ByVal p_Column As Integer)

        With Me.GridMain

            ' Indices out of range are silently ignored. Otherwise any earlier selection is
            ' cleared, so only this cell ends up selected, even when multiple selection is
            ' allowed.
            If p_Row >= 0 And p_Row < m_NumRows And p_Column >= 0 And p_Column < m_NumColumns Then

                .ClearSelection()
                .Rows(p_Row).Cells(p_Column).Selected = True

            End If

        End With

    End Sub

    Private Sub GridMain_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles GridMain.Resize

        If m_AutoResizeEnabled = True And m_Configured = True Then

            Dim l_ResizeRequired As Boolean

            Me.GridMain.SuspendLayout()

            Try

                l_ResizeRequired = AutoResizeGridCells()

            Finally

                ' Finally ensures layout resumes even if resizing throws, so the grid is never
                ' left suspended.
                Me.GridMain.ResumeLayout()

            End Try

            ' Necessary to clear caches and reload so that we don't get the stretched
            ' out images in cached icons
            If l_ResizeRequired = True Then Me.Refresh(True)

        End If

    End Sub


    ''' <summary>
    ''' Spreads the grid's client area evenly across cells and returns True when the column width or
    ''' row height changed. For example, a grid 620 wide with 40-wide row headers and 4 columns
    ''' gives (620 - 40 - 2) / 4 = 144.5, which CInt rounds to the even 144.
    ''' </summary>
    Private Function AutoResizeGridCells() As Boolean

        Dim A As Integer
        Dim l_AutoResizeRequired As Boolean = False
        Dim l_NewColWidth As Integer = CInt((Me.GridMain.Width - Me.GridMain.RowHeadersWidth - 2) / m_NumColumns)
        Dim l_NewRowHeight As Integer = CInt((Me.GridMain.Height - Me.GridMain.ColumnHeadersHeight - 3) / m_NumRows)

        ' Calculate the new column width
        If l_NewColWidth < Me.m_StdColWidth Then l_NewColWidth = Me.m_StdColWidth

        ' Calculate the new row height
        If l_NewRowHeight < Me.m_StdRowHeight Then l_NewRowHeight = Me.m_StdRowHeight

        ' Resize columns
        If l_NewColWidth <> m_LastColWidth Then

            For A = 0 To m_NumColumns - 1
                Me.GridMain.Columns(A).Width = l_NewColWidth
            Next

            m_LastColWidth = l_NewColWidth
            l_AutoResizeRequired = True

        End If

        ' Resize rows
        If l_NewRowHeight <> m_LastRowHeight Then

            For A = 0 To m_NumRows - 1
                Me.GridMain.Rows(A).Height = l_NewRowHeight
            Next

            m_LastRowHeight = l_NewRowHeight
            l_AutoResizeRequired = True

        End If

        ' Toggle scrollbars if necessary
        If l_NewRowHeight <> m_StdRowHeight And l_NewColWidth <> m_StdColWidth Then
            Me.GridMain.ScrollBars = ScrollBars.None
        Else
            Me.GridMain.ScrollBars = ScrollBars.Both
        End If

        Return l_AutoResizeRequired

    End Function

    ''' <summary>
    ''' Hidden rows still count in m_NumRows, so auto-resizing still divides the height among them.
    ''' </summary>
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

''' <summary>
''' Cancel is read only after ImageDragStarting; setting it during ImageDragCompleted has no effect.
''' </summary>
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

''' <summary>
''' Width and Height give the image size the grid wants, which is a few pixels less than the cell.
''' The handler sets Image, and the grid disposes it after encoding unless ImageShouldBeDisposed is
''' set to False.
''' </summary>
Public Class ImageGridRequestEventArgs

    Public RowIndex As Integer
    Public ColumnIndex As Integer
    Public Width As Integer
    Public Height As Integer
    Public Image As Bitmap
    Public ImageShouldBeDisposed As Boolean

    Friend Sub New(ByVal p_RowIndex As Integer, ByVal p_ColumnIndex As Integer, _
                            ByVal p_Width As Integer, ByVal p_Height As Integer)

        Me.RowIndex = p_RowIndex
        Me.ColumnIndex = p_ColumnIndex
        Me.Width = p_Width
        Me.Height = p_Height

        ' The default hands ownership of the bitmap to the grid; a handler that reuses one bitmap
        ' across requests must set this to False.
        Me.ImageShouldBeDisposed = True

    End Sub

End Class
