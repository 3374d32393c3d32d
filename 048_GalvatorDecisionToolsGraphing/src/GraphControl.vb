Imports Galvator.DecisionTools.Core

Public Class GraphControl

#Region " Declarations "

    Private m_Graph As Graph
    Private m_HostInterface As NETHostInterface
    Private m_Redraw As Boolean
    Private m_RightClickEnabled As Boolean
    Private m_ChartInExcelEnabled As Boolean
    Private m_InfoPanelEnabled As Boolean
    Private m_HelpFilePath As String

    'Text Editing fields
    Private m_EditTextEvent As EditTextHostEvent
    ''' <summary>
    ''' Decides whether an edit ended indirectly (focus loss, resize, click) is accepted or
    ''' cancelled.
    ''' </summary>
    Private m_EditTextWasChangedByUser As Boolean

    'Variables that support our differentiation between "click", and 'drag' events, when the user clicks on a clickable link
    Private m_LookForDragOperationState As Integer
    Private m_DragOperationX As Integer
    Private m_DragOperationY As Integer

    'Fields related to infopanel
    Private Const INFO_PANEL_DATA_CACHE_SIZE As Integer = 1000
    ''' <summary>
    ''' Nothing unless the active view supports cache filling.
    ''' </summary>
    Private m_InfoPanelDataCache(,) As String
    Private m_InfoPanelCacheFirstRowIndex As Integer

    Private Enum ControlDisplayMode
        StandardDisplay
        NoAttachedGraph
        DisplayError
    End Enum

#End Region

#Region " Exposed events "

    Public Event GraphChange(ByVal sender As Object, ByVal e As EventArgs)
    Public Event ChartInExcelRequest(ByVal sender As Object, ByVal e As EventArgs)
    Public Event ModalDialogOpen(ByVal sender As Object, ByVal e As EventArgs)
    Public Event ModalDialogClose(ByVal sender As Object, ByVal e As EventArgs)

    Public Sub RaiseModalDialogOpenEvent()
        RaiseEvent ModalDialogOpen(Me, New EventArgs)
    End Sub

    Public Sub RaiseModalDialogCloseEvent()
        RaiseEvent ModalDialogClose(Me, New EventArgs)
    End Sub

#End Region

#Region " Construction and initialization "

    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        'Position controls properly
        SplitView.Location = ClientRectangle.Location
        SplitView.Size = ClientRectangle.Size
        PictureCache.Location = SplitView.Panel1.ClientRectangle.Location
        PictureCache.Size = SplitView.Panel1.ClientRectangle.Size

        'TextError
        TextError.Location = New Point(30, 30)
        With TextError
            ' Leaves a 30 px margin on each side of the error box.
            .Size() = New Size(Me.ClientRectangle.Width - 60, 100)
        End With

        'InfoPanel
        InfoPanelGrid.Location = New Point(0, ComboPanelView.Bottom - 1)
        ' The combo is one pixel wider than the panel, and the grid starts one pixel above the
        ' combo's bottom, so their borders overlap.
        ComboPanelView.Width = SplitView.Panel2.Width + 1

        'Other UI settings
        m_Redraw = True
        m_RightClickEnabled = True
        m_ChartInExcelEnabled = False
        m_InfoPanelEnabled = True

        'Synchronize UI settings in  host control
        UpdateControl(True)
    End Sub

#End Region

#Region " Setting up link to graph "

    Public Property Graph() As Graph
        Get
            Graph = m_Graph
        End Get
        Set(ByVal Value As Graph)
            'If nothing has changed, then exit
            If (Value Is m_Graph) Then Exit Property

            'Release existing interfaces
            ReleaseGraph()

            'Set new graph
            m_Graph = Value

            If (Not (m_Graph Is Nothing)) Then
                'Create a new host interface object
                m_HostInterface = New NETHostInterface(Value, Me)

                'Set the properties of the Graph Host Interface to reflect the needs of our Host
                m_HostInterface.ChartInExcelEnabled = m_ChartInExcelEnabled
                m_HostInterface.HelpFilePath = m_HelpFilePath
                ' While Redraw is off, the host blocks update events.
                m_HostInterface.BlockUpdateEvents = (Not (m_Redraw))
            End If

            'Configure infopanel
            ConfigureInfoPanel()

            'Update the control image
            UpdateControl(True)
        End Set
    End Property

    ''' <summary>
    ''' Only the host interface is disposed here; the graph itself is just dropped.
    ''' </summary>
    Private Sub ReleaseGraph()
        m_Graph = Nothing
        If Not m_HostInterface Is Nothing Then
            m_HostInterface.Dispose()
            m_HostInterface = Nothing
        End If
    End Sub

#End Region

#Region " Update the control "

    ''' <summary>
    ''' Resizing ends any open edit. It is accepted only if the user typed in it.
    ''' </summary>
    Private Sub GraphControl_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        'When Resize occurs, we force an EndEditText Event
        EndEditText(Not (m_EditTextWasChangedByUser))
    End Sub

    Private Sub SplitView_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles SplitView.Resize
        ' Holding Ctrl while resizing keeps the chart pane fixed, so the info panel takes the
        ' change. Otherwise the info panel keeps its width.
        If My.Computer.Keyboard.CtrlKeyDown Then
            SplitView.FixedPanel = FixedPanel.Panel1
        Else
            SplitView.FixedPanel = FixedPanel.Panel2
        End If
        UpdateControl(True)
    End Sub

    ''' <summary>
    ''' Runs after the splitter is dragged, to lay the picture out again.
    ''' </summary>
    Private Sub SplitView_ClientSizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles SplitView.SplitterMoved
        UpdateControl(True)
    End Sub

    ''' <summary>
    ''' Mouse and edit paths pass False because the pane size has not changed.
    ''' </summary>
    Friend Sub UpdateControl(ByVal p_LayoutInteriorControls As Boolean)
        ' Per-control guard against re-entry. Work done here, such as collapsing Panel2, changing
        ' the image, or GraphChange handlers, can call UpdateControl again; those nested calls
        ' return at once. Finally clears the flag even on the early Returns.
        Static StaticReentry As Boolean
        If StaticReentry Then Return
        StaticReentry = True

        Dim UpdateFlags As UpdateFlags   'Flags indicates whether we need to update the image or infopanel
        Dim ImageChanged As Boolean
        Dim InfoPanelChanged As Boolean
        Dim NeedToDisplayError As Boolean
        Dim NeedToRaiseChangeEvent As Boolean

        Try
            'Handle the case of no attached graph
            If m_HostInterface Is Nothing Then
                SetInteriorControlVisibility(ControlDisplayMode.NoAttachedGraph)
                Return
            End If

            'Figure out visibility of "SplitView.Panel2" (the pane on the right that contains the info panel.
            SplitView.Panel2Collapsed = Not (m_InfoPanelEnabled AndAlso
                (Not (m_Graph.Legend Is Nothing)) AndAlso
                (Not (m_Graph.Legend.InfoPanelActiveViewObject Is Nothing)))

            'Call graph host interface to get graph data up to date
            'GraphHostInterface.UpdateControl is, by design, a quick and inexpensive call.
            If p_LayoutInteriorControls Then
                PictureCache.Location = SplitView.Panel1.ClientRectangle.Location
                PictureCache.Size = SplitView.Panel1.ClientRectangle.Size
            End If
            Dim DesiredCursor As ControlCursor
            ' SplitterWidth is passed in 96-DPI units, not raw pixels.
            UpdateFlags = m_HostInterface.UpdateControl(PictureCache, Me.SplitterWidth, DesiredCursor)
            ImageChanged = (UpdateFlags And Graphing.UpdateFlags.ImageChanged) <> 0
            InfoPanelChanged = (UpdateFlags And Graphing.UpdateFlags.InfoPanelChanged) <> 0
            NeedToDisplayError = (UpdateFlags And Graphing.UpdateFlags.ErrorDisplayed) <> 0
            NeedToRaiseChangeEvent = (UpdateFlags And Graphing.UpdateFlags.RaiseExternalChangeEvent) <> 0

            'Decide if we need to display the error display text box
            If NeedToDisplayError Then
                'Display the graph's current error text
                TextError.Text = (ControlChars.CrLf & m_Graph.ErrorText)
                'Show error, but leave visible all other parts of the control
                SetInteriorControlVisibility(ControlDisplayMode.DisplayError)
                ' In error mode the image, cursor and info panel are left as they were.
                ' GraphChange is not raised.
                Return
            End If

            'Don't display error message
            PictureCache.Cursor = CursorFromEnum(DesiredCursor)
            If ImageChanged Then
                ' The bitmap is replaced only when the host reports a new image.
                PictureCache.Image = CType(m_Graph.ControlHostBitmap(), Bitmap)
            End If
            SetInteriorControlVisibility(ControlDisplayMode.StandardDisplay)

            'Update infopanel if required
            If InfoPanelChanged Then UpdateInfoPanel()

            'Check if we need to issue a GraphChange event
            If NeedToRaiseChangeEvent Then
                ' GraphChange is raised last, after the image and info panel are current. A
                ' handler that calls UpdateControl is ignored by the re-entry guard.
                RaiseEvent GraphChange(Me, New EventArgs)
            End If

        Finally
            StaticReentry = False
        End Try
    End Sub

    Private Sub SetInteriorControlVisibility(ByVal p_DisplayMode As ControlDisplayMode)
        ' StandardDisplay shows only the split view, DisplayError shows only the error box, and
        ' NoAttachedGraph hides both.
        SplitView.Visible = (p_DisplayMode = ControlDisplayMode.StandardDisplay)
        TextError.Visible = (p_DisplayMode = ControlDisplayMode.DisplayError)

        ' The combo boxes are only evaluated in standard mode, where a graph is attached. The
        ' small combo also needs at least one view.
        If p_DisplayMode = ControlDisplayMode.StandardDisplay Then
            ComboPanelView.Visible = (
                (Not (m_Graph.Legend Is Nothing) AndAlso (Not (m_Graph.Legend.InfoPanelActiveViewObject Is Nothing))) And
                m_InfoPanelEnabled)
            ComboPanelViewSmall.Visible = (
                (Not (m_Graph.Legend Is Nothing) AndAlso (Not (m_Graph.Legend.InfoPanelActiveViewObject Is Nothing)) AndAlso m_Graph.Legend.InfoPanelViewCount > 0) And
                m_InfoPanelEnabled)
        End If
    End Sub

    Private Function CursorFromEnum(ByVal p_CursorValue As ControlCursor) As Cursor
        Select Case p_CursorValue
            Case ControlCursor.DefaultCursor : Return Cursors.Default
            Case ControlCursor.Crosshair : Return Cursors.Cross
            Case ControlCursor.IBeam : Return Cursors.IBeam
            Case ControlCursor.SizeNSEW : Return Cursors.SizeAll
            Case ControlCursor.SizeNS : Return Cursors.SizeNS
            Case ControlCursor.SizeWE : Return Cursors.SizeWE
            Case ControlCursor.ScatterIcon : Return Cursors.Hand
            Case Else : Return Cursors.Default
        End Select
    End Function

#End Region

#Region " UI Settings "

    Public Property Redraw() As Boolean
        Get
            Redraw = m_Redraw
        End Get
        Set(ByVal Value As Boolean)
            m_Redraw = Value
            If Not m_HostInterface Is Nothing Then
                m_HostInterface.BlockUpdateEvents = (Not (m_Redraw))
            End If
            ' Turning Redraw back on catches up with a full update. Turning it off leaves the
            ' current image.
            If m_Redraw Then UpdateControl(True)
        End Set
    End Property

    Public Property RightClickEnabled() As Boolean
        Get
            RightClickEnabled = m_RightClickEnabled
        End Get
        Set(ByVal Value As Boolean)
            m_RightClickEnabled = Value
        End Set
    End Property

    Public Property InfoPanelEnabled() As Boolean
        Get
            InfoPanelEnabled = m_InfoPanelEnabled
        End Get
        Set(ByVal Value As Boolean)
            If Value = m_InfoPanelEnabled Then Return
            m_InfoPanelEnabled = Value
            ' With no graph or legend, the value is only stored. ConfigureInfoPanel applies it
            ' when a graph is attached.
            If m_Graph Is Nothing OrElse m_Graph.Legend Is Nothing Then Exit Property
            m_Graph.Legend.InfoPanelEnabled = m_InfoPanelEnabled
            UpdateControl(True)
        End Set
    End Property

    Public Property ChartInExcelEnabled() As Boolean
        Get
            ChartInExcelEnabled = m_ChartInExcelEnabled
        End Get
        Set(ByVal Value As Boolean)
            m_ChartInExcelEnabled = Value
            If Not m_HostInterface Is Nothing Then
                m_HostInterface.ChartInExcelEnabled = Value
            End If
        End Set
    End Property

    Public Property SplitterWidth(Optional ByVal p_ScaleUsingDPI As Boolean = True) As Integer
        Get
            Using G As Graphics = Me.CreateGraphics
                ' Returns the width of everything right of the splitter, scaled to 96 DPI. For
                ' example, width 893 with distance 640 gives 253 px, which is 169 at 144 DPI.
                Return CType((SplitView.Width - SplitView.SplitterDistance) / (G.DpiX / 96.0), Integer)
            End Using
        End Get
        Set(ByVal Value As Integer)
            Using G As Graphics = Me.CreateGraphics
                ' Converts 96-DPI units back to pixels. The splitter is kept at least 10 px from
                ' the left edge, so the chart pane never vanishes.
                Dim SplitterPosition As Integer = (SplitView.Width - CType(Value * G.DpiX / 96.0, Integer))
                If SplitterPosition < 10 Then SplitterPosition = 10
                SplitView.SplitterDistance = SplitterPosition
            End Using
        End Set
    End Property

    Public Property HelpFilePath() As String
        Get
            Return m_HelpFilePath
        End Get
        Set(ByVal Value As String)
            m_HelpFilePath = Value
            If Not m_HostInterface Is Nothing Then
                m_HostInterface.HelpFilePath = Value
            End If
        End Set
    End Property

#End Region

#Region " Send mouse events to graph "

    Private Sub MouseDownEventHandler(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles PictureCache.MouseDown, Me.MouseDown

        'Check if we've got a Host Interface object.  If not, just exit
        If m_HostInterface Is Nothing Then Return

        'Before we do anything, see if we have an outstanding EditTextHostEvent object or an active TextEditControl.
        If Not (m_EditTextEvent Is Nothing) Then EndEditText(Not (m_EditTextWasChangedByUser))

        'Event handling on this event is different when we have "left", 'middle" or 'right" mouse clicks
        'If we have a 'right-click', & right-clicks are ignored, then this is where we stop processing the event
        m_LookForDragOperationState = 0
        ' When right-clicks are disabled, the press never reaches the graph. Any pending text edit
        ' has already been ended above.
        If (e.Button = System.Windows.Forms.MouseButtons.Right) And (Not m_RightClickEnabled) Then Return

        'Send the mouse event and then update the control    
        m_HostInterface.MouseEventOccurred(MouseEventType.Down, e)

        'Follow our Textbox edit process,
        If m_LookForDragOperationState = 0 And m_EditTextEvent Is Nothing _
                    And e.Button = System.Windows.Forms.MouseButtons.Left And Not m_HostInterface.InteractionIsCaptured Then
            ' Arming happens only for a left press that did not open a text edit and was not
            ' captured by the graph. Any other press leaves the state at 0, so every move is
            ' forwarded.
            m_LookForDragOperationState = 1
            m_DragOperationX = e.Location.X
            m_DragOperationY = e.Location.Y
        Else
            m_LookForDragOperationState = 0
        End If

        'Update the control
        UpdateControl(False)
    End Sub

    Private Sub MouseMoveEventHandler(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles PictureCache.MouseMove, Me.MouseMove
        If m_HostInterface Is Nothing Then Return

        'Event handling on this event is different when we have "left", 'middle" or 'right" mouse clicks
        'If we have a 'right-click', & right-clicks are ignored, then this is where we stop processing the event
        If (e.Button = System.Windows.Forms.MouseButtons.Right) And (Not m_RightClickEnabled) Then Return

        'Follow our Textbox edit process,
        If (e.Button = System.Windows.Forms.MouseButtons.Left) And (m_LookForDragOperationState = 2) Then
            ' A plain left press arms the state at 1. The first move with the button held sets it
            ' to 2, and the second resets it to 0. Neither move is sent to the graph, so only the
            ' third and later moves reach it as a drag.
            m_LookForDragOperationState = 0
        ElseIf (e.Button = System.Windows.Forms.MouseButtons.Left) And (m_LookForDragOperationState = 1) Then
            m_LookForDragOperationState = 2
        Else
            m_LookForDragOperationState = 0
            'Send the mouse event to the Graph Host and then update the control    
            m_HostInterface.MouseEventOccurred(MouseEventType.Move, e)
            UpdateControl(False)
        End If
    End Sub

    Private Sub MouseUpEventHandler(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles PictureCache.MouseUp, Me.MouseUp
        If m_HostInterface Is Nothing Then Return

        'Event handling on this event is different when we have "left", 'middle" or 'right" mouse clicks
        'If we have a 'right-click', & right-clicks are ignored, then this is where we stop processing the event
        If (e.Button = System.Windows.Forms.MouseButtons.Right) And (Not m_RightClickEnabled) Then Return

        'Change parameter for textedit logic
        m_LookForDragOperationState = 0

        'Send the mouse event to the Graph Host and then update the control    
        m_HostInterface.MouseEventOccurred(MouseEventType.Up, e)
        UpdateControl(False)
    End Sub

#End Region

#Region " Edit text event "

    Friend Sub EditTextEvent(ByVal p_EditTextEvent As EditTextHostEvent)
        m_LookForDragOperationState = 0
        ' Cancels any edit still open but keeps the text box visible, because it is reused
        ' straight away for the new edit.
        EndEditText(True, True)
        m_EditTextEvent = p_EditTextEvent
        With TextEditControl
            .Font = p_EditTextEvent.FontNET
            .Location = New Point(p_EditTextEvent.Left, p_EditTextEvent.Top)
            .Size = New Size(p_EditTextEvent.Width, p_EditTextEvent.Height)
            .TextAlign = p_EditTextEvent.TextAlignmentNET
            .ForeColor = p_EditTextEvent.TextColorNET
            .BackColor = p_EditTextEvent.BackgroundColorNET
            .Text = p_EditTextEvent.OriginalText
            .SelectAll()
            .Visible = True
            .Focus()
            .Refresh()
        End With
    End Sub

    Private Sub EndEditText(ByVal Cancel As Boolean, Optional ByVal p_NewEditEventComing As Boolean = False)
        'End the current EditText Event.
        m_EditTextWasChangedByUser = False  'Reset the "text was changed by user" flag
        m_LookForDragOperationState = 0
        If m_EditTextEvent Is Nothing Then Exit Sub
        ' A hidden text box always cancels, whatever the caller asked.
        If TextEditControl.Visible = False Then Cancel = True
        If Cancel Then
            m_EditTextEvent.Cancel()
        Else
            m_EditTextEvent.Accept(TextEditControl.Text)
        End If
        m_EditTextEvent = Nothing
        If TextEditControl.Visible And (Not p_NewEditEventComing) Then TextEditControl.Visible = False
        ' Redraws so the graph shows the accepted or restored text.
        UpdateControl(False)
    End Sub

    Private Sub TextEditControl_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextEditControl.KeyPress
        Select Case e.KeyChar
            ' Enter accepts and Esc (27) cancels. Any other key marks the text as changed, so
            ' losing focus, resizing or clicking elsewhere accepts it rather than cancelling.
            Case CType(ControlChars.Lf, Char), CType(ControlChars.Cr, Char) : EndEditText(False, False)
            Case Chr(27) : EndEditText(True, False)
            Case Else : m_EditTextWasChangedByUser = True
        End Select
    End Sub

    Private Sub TextEditControl_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextEditControl.LostFocus
        EndEditText(Not (m_EditTextWasChangedByUser), False)
    End Sub

#End Region

#Region " Context menu event "

    Friend Sub ContextMenuEvent(ByVal p_ContextMenuHostEvent As ContextMenuHostEvent)
        Dim ObjectToUse As Control = CType(PictureCache, Control)
        ' When the picture is hidden, for example in error mode, the menu is anchored on the
        ' control itself.
        If Not PictureCache.Visible Then ObjectToUse = Me
        Dim WindowsMenu = p_ContextMenuHostEvent.RootMenu.ConvertToNETNativeContextMenu
        'Disable shortcut (key sequence) to avoid rare fatal error.
        SendKeys.SendWait("%")
        WindowsMenu.Show(ObjectToUse, Me.PointToClient(Windows.Forms.Cursor.Position))
    End Sub

#End Region

#Region " Info Panel event handling "

    Private Sub ConfigureInfoPanel()
        'Set up info panel
        ComboPanelView.ConfigureForGraph(Nothing)
        ComboPanelViewSmall.ConfigureForGraph(Nothing)
        If m_Graph Is Nothing Then Return
        If m_Graph.Legend Is Nothing Then Return
        ComboPanelView.ConfigureForGraph(m_Graph)
        ComboPanelViewSmall.ConfigureForGraph(m_Graph)
        m_Graph.Legend.InfoPanelEnabled = m_InfoPanelEnabled
    End Sub

    Public Sub UpdateInfoPanel()
        'Update ComboBox Views 

        If m_Graph Is Nothing OrElse m_Graph.Legend Is Nothing OrElse
         (Not (m_InfoPanelEnabled)) Then Exit Sub
        ComboPanelView.UpdateControl()

        'Get current view object
        Dim ActiveInfoPanelView As InfoPanelView = m_Graph.Legend.InfoPanelActiveViewObject
        If ActiveInfoPanelView Is Nothing Then Exit Sub

        'Check if update is necessary.  If so, release info panel
        Dim RequiredUpdates As InfoPanelRequiredUpdates = ActiveInfoPanelView.BeginUpdate()
        ' Returns before SuspendLayout when nothing changed, so suspend and resume stay paired.
        If RequiredUpdates = Graphing.InfoPanelRequiredUpdates.None Then Exit Sub
        InfoPanelGrid.SuspendLayout()

        'Check if need to re-create grid rows and columns.
        'This is a "global reset", which will trigger on transition between differing infopanel types
        'If this trigger, then set all flags that we don't bother to check specifically later in the sub
        If (RequiredUpdates And Graphing.InfoPanelRequiredUpdates.GridStructure) <> 0 Then
            UpdateInfoPanel_GridStructure(InfoPanelGrid, ActiveInfoPanelView)
        End If
        If (RequiredUpdates And Graphing.InfoPanelRequiredUpdates.GridStructureAppended) <> 0 Then
            UpdateInfoPanel_GridStructureAppended(InfoPanelGrid, ActiveInfoPanelView)
        End If


        'Check if we need to update the grid column headers
        If (RequiredUpdates And Graphing.InfoPanelRequiredUpdates.ColumnHeaders) <> 0 Then
            UpdateInfoPanel_GridColumnHeaders(InfoPanelGrid, ActiveInfoPanelView)
        End If

        'If grid is set to use a cache rather than being loaded in entirety, then most of our filling happens
        'automatically in the Cell Value Needed event
        If Not (ActiveInfoPanelView.SupportsCacheFilling) Then

            'Check if we need to change row headers
            If (RequiredUpdates And Graphing.InfoPanelRequiredUpdates.RowHeaders) <> 0 Then
                ' In virtual mode, row labels and data come from CellValueNeeded instead.
                UpdateInfoPanel_RegularGridRowHeaders(InfoPanelGrid, ActiveInfoPanelView)
            End If

            'Check if we need to update the inner contents of the grid
            If (RequiredUpdates And Graphing.InfoPanelRequiredUpdates.InteriorData) <> 0 Then
                UpdateInfoPanel_RegularGridInteriorData(InfoPanelGrid, ActiveInfoPanelView)
            End If
        Else
            If (RequiredUpdates And (Graphing.InfoPanelRequiredUpdates.InteriorData Or Graphing.InfoPanelRequiredUpdates.GridStructureAppended)) <> 0 Then
                m_InfoPanelCacheFirstRowIndex = -1
                InfoPanelGrid.Invalidate()
            End If
        End If

        ' Sizing is redone only when the headers change, since that is when columns may have been
        ' rebuilt.
        If (RequiredUpdates And Graphing.InfoPanelRequiredUpdates.ColumnHeaders) <> 0 Then
            UpdateInfoPanel_ConfigureColumnSizing()
        End If

        'Enable screen updating for the info panel grid
        InfoPanelGrid.ResumeLayout()
    End Sub

    Private Sub UpdateInfoPanel_GridStructure(ByVal p_Grid As DataGridView, ByVal p_InfoPanelView As InfoPanelView)
        'To be run when we are switching from one infopanel type to another
        'Need to set columns and rows to their appropriate values
        'Also need to set that defaults for the p_grid object are enough to make things match MS Office
        p_Grid.RowHeadersVisible = False    'Hide gray header on left

        p_Grid.EnableHeadersVisualStyles = False
        p_Grid.Font = StockFonts.GetStockFont(8.25)

        'Add columns to the grid
        Dim i As Integer
        Dim NumRows As Integer
        Dim NumColumns As Integer
        p_Grid.Columns.Clear()
        p_Grid.Rows.Clear()
        p_InfoPanelView.GetGridStructure(NumRows, NumColumns)
        ' The loop is inclusive, so the grid gets NumColumns + 1 columns. Column 0 holds row
        ' labels or numbers, and columns 1..NumColumns hold data.
        For i = 0 To NumColumns
            p_Grid.Columns.Add("Col" & i, "")
            With p_Grid.Columns(i)
                'Don't allow sorting
                .SortMode = DataGridViewColumnSortMode.NotSortable
                'Allow resizability only for data columns (column 0 contains row numbers).
                'Also, only for tables with 2 or more columns.  (With 1 column, user could hide column and then
                'but unable to figure out how to "unhide" it, because no adjacent column to "grab" for resize)
                If i > 0 And NumColumns > 1 Then
                    .Resizable = DataGridViewTriState.True
                Else
                    .Resizable = DataGridViewTriState.False
                End If
            End With
        Next i
        p_Grid.RowCount = NumRows

        'Discard any old data cache
        InfoPanel_ClearDataCache()

        'Create a brand new data cache if necessary
        If p_InfoPanelView.SupportsCacheFilling Then
            ' One cache row per cached grid row, with data columns only. For example, NumColumns 3
            ' gives a 1000 x 3 array, indices (999, 2).
            ReDim m_InfoPanelDataCache(INFO_PANEL_DATA_CACHE_SIZE - 1, NumColumns - 1)
        End If

        'Indicate whether or not infopanel is "Virtual"
        p_Grid.VirtualMode = p_InfoPanelView.SupportsCacheFilling

    End Sub

    Private Sub UpdateInfoPanel_GridStructureAppended(ByVal p_Grid As DataGridView, ByVal p_InfoPanelView As InfoPanelView)
        'To be run each time info panel is changed
        'Set total # of rows depending on size of data table
        Dim NumRows As Integer
        Dim NumColumns As Integer
        p_InfoPanelView.GetGridStructure(NumRows, NumColumns)
        p_Grid.RowCount = NumRows
    End Sub

    Private Sub UpdateInfoPanel_GridColumnHeaders(ByVal p_Grid As DataGridView, ByVal p_InfoPanelView As InfoPanelView)
        'Sets the column headers for the Info Panel Grid Display.  Also sets font weight and background color

        'Get the names and colors from the current p_InfoPanelView
        Dim ColumnNames() As String = Nothing   'Will hold names of columns.
        Dim BackgroundColors() As Integer = Nothing  'Will hold column color
        Dim ColumnFlags() As Integer = Nothing  'Flags 

        'Send names/colors from view into wrapper class, and translate from Bitfield to Enum
        Dim NumColumns As Integer = p_InfoPanelView.GetGridColumnHeaders(ColumnNames, BackgroundColors, ColumnFlags)

        'Move names and colors into grid columns
        For i As Integer = 0 To NumColumns - 1
            ' Header i belongs to grid column i + 1, because column 0 is the label column.
            With p_Grid.Columns(i + 1)
                'Set contents of column header
                .HeaderText = ColumnNames(i)

                'Set background color of header cell
                Dim MyColor As Color = ColorUtil.COMRGBIntegerToColor(BackgroundColors(i))
                .HeaderCell.Style.BackColor = MyColor
                .HeaderCell.Style.ForeColor = ColorUtil.RecommendedTextColor(MyColor)
            End With
        Next i

        'Make first (barely visible) column with labels, light yellow background
        p_Grid.Columns(0).DefaultCellStyle.BackColor = Color.FromArgb(255, 255, 255, 224)

    End Sub

    Private Sub UpdateInfoPanel_RegularGridRowHeaders(ByVal p_Grid As DataGridView, ByVal p_InfoPanelView As InfoPanelView)

        'Sets the grid row headers for the Info Panel Grid display.  (Normal case, not for Cache grid)

        Dim RowLabels() As String = Nothing
        Dim TotalRows As Integer = p_InfoPanelView.GetGridRowHeaders(RowLabels)

        ' Add the labels to the current page of the grid
        Dim RowIndex As Integer
        For RowIndex = 0 To TotalRows - 1
            Dim RowLabel As String = RowLabels(RowIndex)
            ' A leading "|" marks a row that starts a new group. It is stripped from the label,
            ' and the row's Tag makes CellPainting draw a border above it.
            If RowLabel.StartsWith("|") Then
                RowLabel = RowLabel.Substring(1)
                p_Grid.Rows(RowIndex).Tag = "Border"
            Else
                p_Grid.Rows(RowIndex).Tag = Nothing
            End If
            p_Grid.Rows(RowIndex).Cells(0).Value = RowLabel
        Next
    End Sub

    Private Sub UpdateInfoPanel_RegularGridInteriorData(ByVal p_Grid As DataGridView, ByVal p_InfoPanelView As InfoPanelView)
        'Sets Interior data for normal (non-cache) info panel.

        'Get main data table from infopanelview  array by
        'array (rather than by copying cell by cell).  This is to avoid an expensive "resize" of the array, every time
        'we try to add a new cell.
        Dim MainDataTable As String(,) = Nothing
        p_InfoPanelView.GetGridInteriorData(MainDataTable)
        Dim NumRows As Integer = UBound(MainDataTable, 1) + 1
        Dim NumColumns As Integer = UBound(MainDataTable, 2) + 1
        ' The table must match the grid exactly, not counting label column 0. On any mismatch
        ' nothing is copied.
        If NumRows <> p_Grid.Rows.Count Or NumColumns <> p_Grid.Columns.Count - 1 Then Exit Sub

        'Start copy of main data table.
        For ColumnIndex As Integer = 0 To NumColumns - 1
            For RowIndex As Integer = 0 To NumRows - 1
                p_Grid.Rows(RowIndex).Cells(ColumnIndex + 1).Value = MainDataTable(RowIndex, ColumnIndex)
            Next
        Next
    End Sub

    Private Sub UpdateInfoPanel_ConfigureColumnSizing()
        'Setup proper column sizing

        'Set first column to a default safe value, then resize to proper fit
        If Not InfoPanelGrid.VirtualMode Then
            InfoPanelGrid.AutoResizeColumn(0)
        Else
            ' In virtual mode column 0 holds only row numbers, so a fixed width is used instead of
            ' measuring every row.
            InfoPanelGrid.Columns(0).Width = 45
        End If

        'If we have one column, then first column '0' is for labels.
        If InfoPanelGrid.Columns.Count = 1 Then
            ' With a single column, only the label column exists, so it fills the panel.
            InfoPanelGrid.Columns(0).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
            Exit Sub
        End If

        'If we have two columns, then second column '1' is the data column
        If InfoPanelGrid.Columns.Count = 2 Then
            InfoPanelGrid.Columns(1).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
            Exit Sub
        End If

        'Otherwise, for 3 columns or more, the first data column is not auto-sized.
        InfoPanelGrid.Columns(1).AutoSizeMode = DataGridViewAutoSizeColumnMode.None
    End Sub

    Private Sub InfoPanel_ClearDataCache()
        ' -1 marks the cache as empty, forcing a refill on the next CellValueNeeded.
        m_InfoPanelCacheFirstRowIndex = -1
        m_InfoPanelDataCache = Nothing
    End Sub

    Private Sub InfoPanelGrid_CellPainting(ByVal sender As Object, ByVal e As DataGridViewCellPaintingEventArgs) Handles InfoPanelGrid.CellPainting
        'Handles the drawing of the border between sets of data
        If e.RowIndex <= 0 Then Return
        ' Row 0 and the header row (-1) never get a border.
        If Not InfoPanelGrid.Rows(e.RowIndex).Tag Is Nothing Then
            e.Handled = True
            ' The cell is painted in full first, so the 2 px line drawn afterwards stays on top of
            ' it.
            e.Paint(e.ClipBounds, DataGridViewPaintParts.All)

            Using BorderPen As Pen = New Pen(Color.Black, 2)
                e.Graphics.DrawLine(BorderPen,
                       New Point(e.CellBounds.Left, e.CellBounds.Top + 1),
                       New Point(e.CellBounds.Right, e.CellBounds.Top + 1))
            End Using
        End If
    End Sub

    Private Sub InfoPanelGrid_CellValueNeeded(ByVal sender As Object, ByVal e As DataGridViewCellValueEventArgs) Handles InfoPanelGrid.CellValueNeeded
        'Ask for string value of cell code.  We assume that the grid has it's VirtualMode property = set to true
        Dim CurrentGrid As DataGridView = CType(sender, DataGridView)
        ' -1 means no new block has been chosen yet.
        Dim NewCacheFirstRowIndex As Integer = -1

        'If we're dealing with column 0 (the row numbers), or we are requesting a row not in our cache, then fill the cache.
        If e.ColumnIndex = 0 Then
            ' Column 0 shows the 1-based row number (row index 4 shows "5"). It is never read from
            ' the cache, which is why the cache has no column for it.
            e.Value = CStr(e.RowIndex + 1)
            Exit Sub
        End If
        ' The cache holds INFO_PANEL_DATA_CACHE_SIZE consecutive rows starting at
        ' m_InfoPanelCacheFirstRowIndex. It is refilled when it is empty (-1) or the requested row
        ' lies outside that block.
        If m_InfoPanelCacheFirstRowIndex < 0 OrElse
         e.RowIndex < m_InfoPanelCacheFirstRowIndex OrElse
         e.RowIndex > m_InfoPanelCacheFirstRowIndex + INFO_PANEL_DATA_CACHE_SIZE - 1 Then
            'We need a new cache that includes the rows we are looking for

            'Decide whether to start cache block 50 rows above the current row
            NewCacheFirstRowIndex = e.RowIndex - 50
            If NewCacheFirstRowIndex < 0 Then NewCacheFirstRowIndex = 0
            If NewCacheFirstRowIndex + INFO_PANEL_DATA_CACHE_SIZE - 1 >= CurrentGrid.RowCount Then
                If INFO_PANEL_DATA_CACHE_SIZE > CurrentGrid.RowCount Then
                    NewCacheFirstRowIndex = 0
                Else
                    NewCacheFirstRowIndex = CurrentGrid.RowCount - INFO_PANEL_DATA_CACHE_SIZE
                End If
            End If

            'Refill row cache
            m_Graph.Legend.InfoPanelActiveViewObject.FillDataCache(m_InfoPanelDataCache, NewCacheFirstRowIndex, INFO_PANEL_DATA_CACHE_SIZE)
            ' The first row index is recorded only after the fill, so later lookups subtract it to
            ' find the cache row. For example, grid row 2000 with first row 1950 reads cache row
            ' 50, and grid column 3 reads cache column 2.
            m_InfoPanelCacheFirstRowIndex = NewCacheFirstRowIndex
        End If

        'Assign value to info panel
        e.Value = m_InfoPanelDataCache(e.RowIndex - m_InfoPanelCacheFirstRowIndex, e.ColumnIndex - 1)

    End Sub

    Private Sub GraphControl_VisibleChanged(sender As Object, e As System.EventArgs) Handles MyBase.VisibleChanged
        'This call can throw an error with zero columns
        'Reconfigure info panel
        On Error Resume Next
        ' Errors here are ignored, for example Columns(0) with zero columns before any view is
        ' loaded.
        UpdateInfoPanel_ConfigureColumnSizing()
        On Error GoTo 0
    End Sub

#End Region

#Region " Chart in Excel event "

    Friend Sub OnChartInExcelRequest()
        RaiseEvent ChartInExcelRequest(Me, New EventArgs)
    End Sub

#End Region

End Class
