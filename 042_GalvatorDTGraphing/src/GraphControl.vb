Imports System.ComponentModel
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Grid.ViewInfo
Imports DevExpress.Utils
Imports DevExpress.Utils.Menu
Imports DevExpress.Data
Imports DevExpress.XtraBars
Imports Galvator.DT.Core
Imports Galvator.DT.CoreUI
Imports Drawing = System.Drawing

''' <summary>
''' A chart image beside an optional info panel grid. Mouse input goes to the graph's host
''' interface, and this control handles in-place edits, drag starts, context menus and exports.
''' </summary>
<System.Runtime.InteropServices.ComVisible(False)>
Public Class GraphControl

    Private Enum ControlDisplayMode
        StandardDisplay
        NoAttachedGraph
        DisplayError
    End Enum

#Region " Private Constants "
    Private Const INFO_PANEL_DATA_CACHE_SIZE As Integer = 1000              'The maximum number of result values in the info panel data cache
    Private Const INFO_PANEL_MAX_NUM_ROWS_TO_COPY As Integer = 250000       'Maximum number of rows allowed on copy from the graph info panel
#End Region

#Region " Private Objects "
    Private m_Graph As Graph
    Private m_HostInterface As NETHostInterface
    Private m_Redraw As Boolean = False
    Private m_RightClickEnabled As Boolean
    Private m_ChartInExcelEnabled As Boolean
    Private m_InfoPanelEnabled As Boolean
    Private m_InfoPanelRememberView As Boolean
    Private m_ContextHelpAllowed As Boolean
    Private m_SupportsCacheFilling As Boolean
    Private m_EditTextEvent As EditTextHostEvent
    Private m_EditTextWasChangedByUser As Boolean
    Private m_EditMultiValuesEvent As MultiEditTextHostEvent
    Private m_EditMultiValuesWereChangedByUser As Boolean
    Private m_InfoPanelRowHeaders() As String
    Private m_InfoPanelInteriorData(,) As String
    Private m_InfoPanelDataCache(,) As String
    Private m_InfoPanelCacheFirstRowIndex As Integer
    Private m_InfoPanelRememberedViews As New Generic.Dictionary(Of Integer, String)
    ''' <summary>
    ''' Point.Empty here means that no left-button press is waiting to turn into a drag.
    ''' </summary>
    Private m_PotentialDragStartPosition As Drawing.Point = Drawing.Point.Empty
#End Region

#Region " Friend Graph Change Event "

    Public Event GraphChange(ByVal sender As Object, ByVal e As EventArgs)

#End Region

#Region " Friend Chart In Excel Request Event "

    Public Event ChartInExcelRequest(ByVal sender As Object, ByVal e As EventArgs)

#End Region

#Region " Friend Modal Dialog Events "

    Public Event ModalDialogOpen(ByVal sender As Object, ByVal e As EventArgs)
    Public Event ModalDialogClose(ByVal sender As Object, ByVal e As EventArgs)

#End Region

#Region " StartDrag "
    Public Event StartDrag(ByVal sender As Object, ByVal e As GraphStartDragEventArgs)
#End Region

#Region " Friend Open / Close Options Dialog Events "

    ''' <summary>
    ''' A handler can set p_Cancel to True, and the value flows back through
    ''' RaiseOptionsDialogDisplayedEvent to its caller.
    ''' </summary>
    Public Event OptionsDialogDisplayed(ByRef p_Cancel As Boolean)
    Public Event OptionsDialogClosed(ByVal p_DialogResult As System.Windows.Forms.DialogResult)

#End Region

#Region " Friend Modal Dialog Methods "

    Friend Sub RaiseModalDialogOpenEvent()
        RaiseEvent ModalDialogOpen(Me, New EventArgs)
    End Sub

    Friend Sub RaiseModalDialogCloseEvent()
        RaiseEvent ModalDialogClose(Me, New EventArgs)
    End Sub

    Friend Sub RaiseOptionsDialogDisplayedEvent(ByRef p_Cancel As Boolean)
        RaiseEvent OptionsDialogDisplayed(p_Cancel)
    End Sub

    Friend Sub RaiseOptionsDialogCloseEvent(ByVal p_Result As System.Windows.Forms.DialogResult)
        RaiseEvent OptionsDialogClosed(p_Result)
    End Sub


#End Region

#Region " Public Constructor "
    Public Sub New()
        MyBase.New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        SplitView.Location = Me.ClientRectangle.Location
        SplitView.Size = Me.ClientRectangle.Size

        TextError.Location = New Drawing.Point(30, 30)
        TextError.Size = New Drawing.Size(Me.ClientRectangle.Width - 60, 100)

        m_RightClickEnabled = True
        m_ChartInExcelEnabled = False
        m_InfoPanelEnabled = True
        m_InfoPanelRememberView = True

        ' The default legend width is 175 pixels at 96 DPI. At 144 DPI the setter scales it to 262
        ' (175 × 1.5 = 262.5, rounded to even) and places the splitter that far from the right
        ' edge.
        Me.SplitterWidth(True) = DefaultSplitterWidth96DPI

        ' The comparison reads as (UsageMode = Designtime) = False, so it is True only at run
        ' time. In the designer m_Redraw stays False and UpdateControl never draws.
        If LicenseManager.UsageMode = LicenseUsageMode.Designtime = False Then
            If Not Me.DesignMode = True Then
                Me.AllowDrop = True

                m_Redraw = True
                UpdateControl(True)
            End If
        End If
    End Sub
#End Region

#Region " Public GraphControl Properties "

    Public Property Graph() As Graph
        Get
            Graph = m_Graph
        End Get
        Set(ByVal p_Graph As Graph)
            ' A new graph releases the old host interface before the new one is created. The new
            ' interface takes the current ChartInExcelEnabled and Redraw settings.
            If p_Graph IsNot m_Graph Then 'Allow assignment to the currently assigned graph. This is meant to force a repaint.
                ReleaseGraph()
                m_Graph = p_Graph
                If m_Graph IsNot Nothing Then
                    m_HostInterface = New NETHostInterface(p_Graph, Me)
                    m_HostInterface.ChartInExcelEnabled = m_ChartInExcelEnabled
                    ' BlockUpdateEvents always mirrors Not Redraw, here and in the Redraw setter,
                    ' so GraphChange is not raised while drawing is suspended.
                    m_HostInterface.BlockUpdateEvents = Not m_Redraw
                End If
                ConfigureInfoPanel()
                UpdateControl(True)
            End If
        End Set
    End Property

    Private Sub ReleaseGraph()
        m_Graph = Nothing

        If m_HostInterface IsNot Nothing Then
            m_HostInterface.Dispose()
            m_HostInterface = Nothing
        End If
    End Sub

#End Region

#Region " GraphControl Resize Event "

    Private Sub GraphControl_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        ' A resize ends any open text edit. It is accepted only if the user typed something,
        ' because the box would otherwise sit at a stale position.
        EndEditText(Not m_EditTextWasChangedByUser)
    End Sub

#End Region

#Region " Resizing and Docking Event Handlers "
    Private Sub SplitView_Resize(sender As Object, e As EventArgs) Handles SplitView.Resize
        ' Holding Ctrl while resizing keeps the chart panel's width and lets the info panel absorb
        ' the change. Normally the info panel width stays fixed.
        If My.Computer.Keyboard.CtrlKeyDown Then
            SplitView.FixedPanel = FixedPanel.Panel1
        Else
            SplitView.FixedPanel = FixedPanel.Panel2
        End If

        UpdateControl(True)
    End Sub

    Private Sub SplitView_ClientSizeChanged(sender As Object, e As EventArgs) Handles SplitView.SplitterMoved
        UpdateControl(True)
    End Sub
#End Region

#Region " GraphControl Update Method "

    Private m_inUpdateControl As Boolean
    Friend Sub UpdateControl(ByVal p_LayoutInteriorControls As Boolean)
        ' This guard stops UpdateControl from re-entering itself through the resize and visibility
        ' events it causes. While Redraw is False the call does nothing. The Finally clears the
        ' flag on every exit path after it is set, including the early Exit Sub returns.
        If Not m_Redraw OrElse m_inUpdateControl Then Exit Sub
        m_inUpdateControl = True
        Try

            'Handle the no graph attached state
            If m_HostInterface Is Nothing Then
                ' With no host interface the split view and error box are both hidden, and nothing
                ' else is updated.
                SetInteriorControlVisibility(ControlDisplayMode.NoAttachedGraph)
                Exit Sub
            End If

            'Update the control
            SplitView.Panel2Collapsed = (Not m_InfoPanelEnabled OrElse m_Graph.Legend Is Nothing OrElse m_Graph.Legend.InfoPanelActiveViewObject Is Nothing)
            Dim l_CursorValue As ControlCursor
            ' The host interface renders into PictureCache using the DPI-normalised splitter
            ' width. It returns a bit mask of what changed and passes the cursor to use back by
            ' reference.
            Dim l_UpdateFlags As UpdateFlags = m_HostInterface.UpdateControl(PictureCache, Me.SplitterWidth(), l_CursorValue)
            Dim l_ImageChanged As Boolean = (l_UpdateFlags And UpdateFlags.ImageChanged) <> 0
            Dim l_InfoPanelChanged As Boolean = (l_UpdateFlags And UpdateFlags.InfoPanelChanged) <> 0
            Dim l_ErrorDisplayed As Boolean = (l_UpdateFlags And UpdateFlags.ErrorDisplayed) <> 0
            Dim l_RaiseExternalChangeEvent As Boolean = (l_UpdateFlags And UpdateFlags.RaiseExternalChangeEvent) <> 0

            'Update image if error has occurred and bail
            If l_ErrorDisplayed Then
                ' The leading new line starts the error message one line below the top of the box.
                TextError.Text = vbNewLine & m_Graph.ErrorText
                SetInteriorControlVisibility(ControlDisplayMode.DisplayError)
                Exit Sub
            End If

            'Update image cursor
            PictureCache.Cursor = CursorFromEnum(l_CursorValue)

            'Update the image if it has changed
            If l_ImageChanged Then
                'Release memory from the bimtap property assigned to the picture cache before setting new image property
                'Setting a new image property does not release the memory associated with the previous image or bitmap
                'This used to manifest itself as the the memory reported by the application continuing to grow even
                'though the graph object itself was being release in some applications.
                Using PictureCache.Image
                    ' The Using block captured the old image before this assignment, so it is the
                    ' old bitmap that gets disposed at End Using, never the new one. The clone
                    ' gives the picture box its own bitmap, separate from the graph's
                    ' ControlHostBitmap.
                    PictureCache.Image = (If(m_Graph.ControlHostBitmap Is Nothing, Nothing, CType(m_Graph.ControlHostBitmap.Clone(), System.Drawing.Bitmap)))
                End Using
            End If

            ' SETTING THE VISIBILITY WILL CAUSE THE INTERNAL SIZING TO BE REPERFORMED
            SetInteriorControlVisibility(ControlDisplayMode.StandardDisplay)

            'Update the info panel if it has changed
            If l_InfoPanelChanged Then UpdateInfoPanel()

            ' GraphChange is raised only when the host asks for it and update events are not
            ' blocked.
            If l_RaiseExternalChangeEvent AndAlso m_HostInterface.BlockUpdateEvents = False Then RaiseEvent GraphChange(Me, New EventArgs)

        Finally
            m_inUpdateControl = False
        End Try
    End Sub
#End Region

#Region " Private GraphControl Methods "

    Private Sub SetInteriorControlVisibility(ByVal p_DisplayMode As ControlDisplayMode)
        SplitView.Visible = (p_DisplayMode = ControlDisplayMode.StandardDisplay)
        TextError.Visible = (p_DisplayMode = ControlDisplayMode.DisplayError)
        If p_DisplayMode = ControlDisplayMode.StandardDisplay Then
            ' The full view combo shows when a view is active. The small combo shows only when
            ' views exist but none is active, so one can still be chosen.
            ComboPanelView.Visible = ((m_Graph.Legend IsNot Nothing AndAlso m_Graph.Legend.InfoPanelActiveViewObject IsNot Nothing) And m_InfoPanelEnabled)
            ComboPanelViewSmall.Visible = (m_Graph.Legend IsNot Nothing AndAlso m_Graph.Legend.InfoPanelActiveViewObject Is Nothing AndAlso m_Graph.Legend.InfoPanelViewCount > 0 And m_InfoPanelEnabled)
        End If
    End Sub

#End Region

#Region " Private Conversion Methods "

    Private Function CursorFromEnum(ByVal p_CursorValue As ControlCursor) As System.Windows.Forms.Cursor
        Select Case p_CursorValue
            Case ControlCursor.DefaultCursor
                Return Cursors.Default
            Case ControlCursor.Crosshair
                Return Cursors.Cross
            Case ControlCursor.IBeam
                Return Cursors.IBeam
            Case ControlCursor.SizeNSEW
                Return Cursors.SizeAll
            Case ControlCursor.SizeNS
                Return Cursors.SizeNS
            Case ControlCursor.SizeWE
                Return Cursors.SizeWE
            Case ControlCursor.ScatterIcon
                Return Cursors.Hand
            Case Else
                CursorFromEnum = Cursors.Default
        End Select
    End Function

#End Region

#Region " Public GraphControl Property - Redraw "
    Public Property Redraw() As Boolean
        Get
            Redraw = m_Redraw
        End Get
        Set(ByVal p_Redraw As Boolean)
            m_Redraw = p_Redraw
            If m_HostInterface IsNot Nothing Then
                m_HostInterface.BlockUpdateEvents = Not m_Redraw
            End If
            ' Turning Redraw on forces a full update. Turning it off only stops later updates and
            ' leaves the current picture as it is.
            If m_Redraw Then
                UpdateControl(True)
            End If
        End Set
    End Property
#End Region

#Region " Public GraphControl Property - Right click enabled "
    Public Property RightClickEnabled() As Boolean
        Get
            RightClickEnabled = m_RightClickEnabled
        End Get
        Set(ByVal p_RightClickEnabled As Boolean)
            m_RightClickEnabled = p_RightClickEnabled
        End Set
    End Property
#End Region

#Region " Public GraphControl Properties -  InfoPanel "

    Public Property InfoPanelEnabled() As Boolean
        Get
            InfoPanelEnabled = m_InfoPanelEnabled
        End Get
        Set(ByVal value As Boolean)
            ' Setting the current value again changes nothing and causes no redraw.
            If value = m_InfoPanelEnabled Then Exit Property
            m_InfoPanelEnabled = value

            If m_Graph IsNot Nothing AndAlso m_Graph.Legend IsNot Nothing Then
                m_Graph.Legend.InfoPanelEnabled = m_InfoPanelEnabled
                UpdateControl(True)
            End If
        End Set
    End Property

    Public Property InfoPanelRememberView() As Boolean
        Get
            InfoPanelRememberView = m_InfoPanelRememberView
        End Get
        Set(ByVal value As Boolean)
            m_InfoPanelRememberView = value
        End Set
    End Property

    ''' <summary>
    ''' A value passed from the graph native code when the info panel view is changed.
    ''' </summary>
    Friend Sub InfoPanelSetRememberedView(ByVal p_View As String)
        ' Views are remembered by the graph's MagicNumber, so graphs with the same MagicNumber
        ' share one remembered view. The dictionary lives as long as this control, across Graph
        ' reassignments.
        If m_Graph IsNot Nothing Then m_InfoPanelRememberedViews(m_Graph.MagicNumber) = p_View
    End Sub

#End Region

#Region " Public GraphControl Properties - Chart In Excel "

    Public Property ChartInExcelEnabled() As Boolean
        Get
            ChartInExcelEnabled = m_ChartInExcelEnabled
        End Get
        Set(ByVal p_ChartInExcelEnabled As Boolean)
            m_ChartInExcelEnabled = p_ChartInExcelEnabled
            If m_HostInterface IsNot Nothing Then m_HostInterface.ChartInExcelEnabled = p_ChartInExcelEnabled
        End Set
    End Property

#End Region

#Region " Public GraphControl Properties - SplitterWidth "
    'Property to get and set the graph legend width
    Public Property SplitterWidth(Optional ByVal p_ScaleUsingDPI As Boolean = True) As Integer
        Get
            Dim TheWidth As Integer = SplitView.Width - SplitView.SplitterDistance
            If p_ScaleUsingDPI Then
                Using g As Drawing.Graphics = Me.CreateGraphics
                    ' The getter turns screen pixels back into 96-DPI units. For example, an
                    ' 893-pixel split with the splitter at 726 gives 167, which is reported as 111
                    ' at 144 DPI.
                    TheWidth = TheWidth / (g.DpiX / 96.0)
                End Using
            End If
            Return TheWidth
        End Get
        Set(ByVal value As Integer)
            If p_ScaleUsingDPI Then
                Using g As Drawing.Graphics = Me.CreateGraphics
                    value = value * g.DpiX / 96.0
                End Using
            End If
            Dim l_SplitterDistance As Integer = SplitView.Width - value
            ' The chart panel never shrinks below 10 pixels, even when the requested legend width
            ' is as large as the whole split.
            If l_SplitterDistance < 10 Then l_SplitterDistance = 10
            SplitView.SplitterDistance = l_SplitterDistance
        End Set
    End Property

    Private Const DefaultSplitterWidth96DPI As Integer = 175
#End Region

#Region " Public GraphControl Property - HelpFilePath "
    Public Property HelpFilePath() As String
        Get
            HelpFilePath = ""
        End Get
        Set(ByVal value As String)
        End Set
    End Property
#End Region

#Region " Mouse Event Handlers "
    Private Sub MouseDownEventHandler(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDown, PictureCache.MouseDown
        If m_HostInterface Is Nothing Then Exit Sub
        ' A press on the chart closes any open edit first, so the chart never receives a click
        ' while an edit box is open.
        If m_EditTextEvent IsNot Nothing Then EndEditText((Not m_EditTextWasChangedByUser))
        If m_EditMultiValuesEvent IsNot Nothing Then EndEditMultiValues((Not m_EditMultiValuesWereChangedByUser))
        If e.Button = MouseButtons.Right And Not m_RightClickEnabled Then Exit Sub
        m_HostInterface.MouseEventOccurred(MouseEventType.Down, e)
        ' This is checked after the chart has seen the press. If the press opened a text edit, or
        ' the host captured the interaction, no drag start is recorded.
        If m_EditTextEvent Is Nothing And e.Button = Windows.Forms.MouseButtons.Left And Not m_HostInterface.InteractionIsCaptured Then
            SetPotentialDragAndDropStartPosition(e.Location)
        Else
            ResetDragAndDrop()
        End If
        UpdateControl(False)
    End Sub

    Private Sub MouseMoveEventHandler(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseMove, PictureCache.MouseMove
        If m_HostInterface Is Nothing Then Exit Sub
        ' Once the pointer moves 5 or more pixels from the press, StartDrag is raised. If a
        ' handler reports DragOccurred, this move is not passed on to the chart.
        If e.Button = Windows.Forms.MouseButtons.Left AndAlso CheckStartDragOperation(e.Location) Then Exit Sub
        If e.Button = MouseButtons.Right And Not m_RightClickEnabled Then Exit Sub
        m_HostInterface.MouseEventOccurred(MouseEventType.Move, e)
        UpdateControl(False)
    End Sub

    Private Sub MouseUpEventHandler(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseUp, PictureCache.MouseUp
        If m_HostInterface Is Nothing Then Exit Sub
        ResetDragAndDrop()
        If e.Button = MouseButtons.Right And Not m_RightClickEnabled Then Exit Sub
        m_HostInterface.MouseEventOccurred(MouseEventType.Up, e)
        UpdateControl(False)
    End Sub

    Private Sub MouseDoubleClickEventHandler(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDoubleClick, PictureCache.MouseDoubleClick
        If m_HostInterface Is Nothing Then Exit Sub
        If e.Button = MouseButtons.Right Then Exit Sub
        ResetDragAndDrop()
        m_HostInterface.MouseEventOccurred(MouseEventType.DoubleClick, e)
        UpdateControl(False)
    End Sub

    Private Sub ResetDragAndDrop()
        ' Nothing for a Point is Point.Empty, which CheckStartDragOperation reads as no pending
        ' drag. A press at exactly (0,0) is therefore never treated as a drag start.
        m_PotentialDragStartPosition = Nothing
    End Sub

    Private Sub SetPotentialDragAndDropStartPosition(ByVal p_Location As Drawing.Point)
        m_PotentialDragStartPosition = p_Location
    End Sub

    Private Function CheckStartDragOperation(ByVal p_Location As System.Drawing.Point) As Boolean
        If (m_PotentialDragStartPosition.IsEmpty) Then Return False
        If (DrawingUtil.PointDistance(p_Location, m_PotentialDragStartPosition) < 5) Then Return False
        Dim sdea As New GraphStartDragEventArgs(p_Location)
        RaiseEvent StartDrag(Me, sdea)
        ' The pending position is cleared whether or not a handler started a drag, so StartDrag is
        ' raised at most once per mouse press.
        ResetDragAndDrop()
        Return sdea.DragOccurred
    End Function

#End Region

#Region " Friend Edit Text Event "
    Friend Sub EditTextEvent(ByVal p_EditTextEvent As EditTextHostEvent)
        ' Reset drag operation checks
        ResetDragAndDrop()

        'Only edit one thing at a time
        EndEditText(True, True)

        'Record the info for this edit
        m_EditTextEvent = p_EditTextEvent

        'Create the text box and give the input focus to it after putting in the initial text
        With TextEditControl
            ' TextEditControl and PictureCache share SplitView.Panel1, and PictureCache fills it
            ' from (0,0). The chart coordinates from the edit event can therefore be used directly
            ' as the box location.
            .Font = p_EditTextEvent.FontNET
            .Location = New Drawing.Point(p_EditTextEvent.Left, p_EditTextEvent.Top)
            .Size = New Drawing.Size(p_EditTextEvent.Width, p_EditTextEvent.Height)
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

    Private Sub EndEditText(ByVal Cancel As Boolean, _
                            Optional ByVal p_NewEditEventComing As Boolean = False)
        ' The changed flag is cleared before anything else, so the next edit always starts as
        ' unchanged.
        m_EditTextWasChangedByUser = False
        ResetDragAndDrop()
        If m_EditTextEvent Is Nothing Then Exit Sub
        ' A hidden edit box always cancels, so text left in a box nobody can see is never
        ' accepted.
        If Not TextEditControl.Visible Then Cancel = True
        If Cancel Then m_EditTextEvent.Cancel() Else m_EditTextEvent.Accept(TextEditControl.Text)
        m_EditTextEvent = Nothing
        ' When another edit follows at once, the box stays visible because the caller repositions
        ' it and refills it right away.
        If TextEditControl.Visible And Not p_NewEditEventComing Then TextEditControl.Visible = False
        UpdateControl(False)
    End Sub

    Private Sub TextEditControl_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextEditControl.KeyPress
        Select Case e.KeyChar
            ' Line feed and carriage return accept the text even if it was not changed, and Escape
            ' cancels. Any other key marks the text as changed, so a later loss of focus accepts
            ' it.
            Case Chr(10)
                EndEditText(False)
            Case Chr(13)
                EndEditText(False)
            Case Chr(27)
                EndEditText(True)
            Case Else
                m_EditTextWasChangedByUser = True
                'Do nothing else
        End Select
    End Sub

    Private Sub TextEditControl_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextEditControl.LostFocus
        ' Losing focus accepts the text only when a key other than Enter or Escape was typed;
        ' otherwise the edit is cancelled.
        EndEditText((Not m_EditTextWasChangedByUser))
    End Sub

#End Region

#Region " Friend Edit Multi Values Event "
    Friend Sub EditMultiValuesEvent(ByVal p_MultiEditTextEvent As MultiEditTextHostEvent)
        ' Reset drag operation checks
        ResetDragAndDrop()

        'Only edit one thing at a time
        EndEditMultiValues(True, True)

        'Record the info for this edit
        m_EditMultiValuesEvent = p_MultiEditTextEvent

        'Create the text boxes and give the input focus to the first one after putting in the initial text
        Dim l_OldTextBoxes As Generic.List(Of TextBoxWithCaption) = PictureCache.Controls.OfType(Of TextBoxWithCaption)().ToList()
        For Each l_OldTextBox As TextBoxWithCaption In l_OldTextBoxes
            RemoveHandler l_OldTextBox.KeyPress_TextBox, AddressOf MultiValuesEditControl_KeyPress
            RemoveHandler l_OldTextBox.LostFocus, AddressOf MultiValuesEditControl_LostFocus
            RemoveHandler l_OldTextBox.TextChanged_TextBox, AddressOf MultiValuesEditControl_TextChanged
        Next
        PictureCache.Controls.Clear()
        For Each l_OldTextBox As TextBoxWithCaption In l_OldTextBoxes
            l_OldTextBox.Dispose()
        Next

        ' One TextBoxWithCaption is made for each key in OriginalValues. The key is kept in Tag,
        ' which EndEditMultiValues later uses to build the result dictionary.
        For Each l_DictionaryKey As String In m_EditMultiValuesEvent.OriginalValues.Keys()

            'Create the new TextBoxWithCaption control
            Dim l_TextBoxWithCaption As New TextBoxWithCaption
            l_TextBoxWithCaption.Name = "TextBoxWithCaption_" & l_DictionaryKey.ToString()
            l_TextBoxWithCaption.Tag = l_DictionaryKey.ToString()
            l_TextBoxWithCaption.Visible = False

            'Add an event handler to capture when the user is typing text
            AddHandler l_TextBoxWithCaption.KeyPress_TextBox, AddressOf MultiValuesEditControl_KeyPress

            'Add an event handler to capture when the user has changed focus
            AddHandler l_TextBoxWithCaption.LostFocus, AddressOf MultiValuesEditControl_LostFocus

            'Add an event handler to capture when the data in the TextBoxWithCaption.TextBox control changes
            AddHandler l_TextBoxWithCaption.TextChanged_TextBox, AddressOf MultiValuesEditControl_TextChanged

            'Add the new TextBoxWithCaption to the PictureCache control collection
            PictureCache.Controls.Add(l_TextBoxWithCaption)

        Next

        'Size, position, and set the text for each of the TextBoxWithCaption controls on the PictureCache control
        Dim l_LastTextBoxWithCaption As TextBoxWithCaption = Nothing

        ' This second pass stacks the boxes in Controls order, with the first at the event's
        ' Left/Top and each following one directly below the previous. Only the first box gets
        ' focus.
        For Each l_Control As System.Windows.Forms.Control In PictureCache.Controls

            'Assure it is a TextBoxWithCaption control
            If l_Control.GetType() Is GetType(TextBoxWithCaption) Then

                'Map the control to a TextBoxWithCaption control
                Dim l_TextBoxWithCaption As TextBoxWithCaption = l_Control

                'Get the tag (original data key) associated with the TextBoxWithCaption control
                Dim l_Tag As String = l_TextBoxWithCaption.Tag.ToString()

                'Get the font that will be used in the TextBoxWithCaption control
                Dim l_Font As Drawing.Font = New GraphFont(7.5).EffectiveFont(Me.Graph)

                'Get the size of the caption based on the contributing factors
                Dim l_CaptionSize As Drawing.Size = TextRenderer.MeasureText(l_Tag & "= ", l_Font)

                'The original value associated with the specific TextBoxWithCaption control
                Dim l_OriginalValue As String = m_EditMultiValuesEvent.OriginalValues.Item(l_Tag).ToString()

                'Get the size of the contributing factor
                Dim l_ContributingFactorValueSize As Drawing.Size = System.Windows.Forms.TextRenderer.MeasureText(l_OriginalValue, l_Font)

                'Set the properties of the TextBoxWithCaption control
                With l_TextBoxWithCaption

                    'Set the label caption
                    .CaptionText = l_Tag & "= "

                    'Set the caption font
                    .CaptionFont = New Drawing.Font(l_Font, FontStyle.Bold)

                    'Set the caption size
                    .CaptionSize = New Drawing.Size(l_CaptionSize.Width, p_MultiEditTextEvent.Height)

                    'Set the font for the TextBoxWithCaption textbox
                    .TextBox.Font = l_Font

                    'Set the size and alignment for the TextBoxWithCaption TextBox control.
                    'The textbox width is the width of the initial data
                    .TextBox.Size = New Drawing.Size(l_ContributingFactorValueSize.Width, p_MultiEditTextEvent.Height)
                    .TextBox.TextAlign = HorizontalAlignment.Left

                    'Set the text color
                    .TextBox.ForeColor = Color.Black

                    'Set the background color
                    .TextBox.BackColor = Color.Orange

                    'Set the original text
                    .TextBox.Text = l_OriginalValue

                    'Set the TextBoxWithCaption control position to that of the DisplayText element
                    If l_LastTextBoxWithCaption Is Nothing Then

                        'Position the control
                        .Location = New Drawing.Point(p_MultiEditTextEvent.Left, p_MultiEditTextEvent.Top)

                    Else

                        'Position the control below and at the same left-most coordinate as the previous TextBoxWithCaption
                        .Location = New Drawing.Point(p_MultiEditTextEvent.Left, l_LastTextBoxWithCaption.Location.Y + l_LastTextBoxWithCaption.Height)

                    End If

                    'Show the TextBoxWithCaption
                    .Visible = True

                    'Set the first TextBoxWithCaption visible to allow the edit option without a full refresh of the graph
                    If l_LastTextBoxWithCaption Is Nothing Then

                        'Give the visible TextBoxWithCaption control focus
                        .TextBox.Focus()

                    End If

                    'Re-draw the TextBoxWithCaption control if it was sized and has to be redrawn
                    .Refresh()

                    'Set the last used TextBoxWithCaption control
                    l_LastTextBoxWithCaption = l_TextBoxWithCaption

                End With

            End If

        Next

    End Sub

    Private Sub EndEditMultiValues(ByVal Cancel As Boolean, _
                                   Optional ByVal p_NewEditEventComing As Boolean = False)

        m_EditTextWasChangedByUser = False
        ResetDragAndDrop()
        If m_EditMultiValuesEvent Is Nothing Then Exit Sub

        'Test for a hidden TextBoxWithCaption control before leaving focus, meant to no-op the update
        For Each l_Control As System.Windows.Forms.Control In PictureCache.Controls
            ' If any caption box is hidden, the whole multi-value edit is cancelled rather than
            ' partly accepted.
            If l_Control.GetType() Is GetType(TextBoxWithCaption) _
            AndAlso Not CType(l_Control, TextBoxWithCaption).Visible Then
                Cancel = True
                Exit For
            End If
        Next

        'Cancel or calculate the new values based on the user inputs
        If Cancel Then

            'Call the cancel method in reponse to the user pressing the escape key with focus in the text box
            m_EditMultiValuesEvent.Cancel()

        Else

            'Create a dictionary object to create and store the data between the value edit boxes and native code
            Dim l_Dictionary As New Generic.Dictionary(Of String, String)

            'Iterate through the TextBoxWithCaption controls placed on the PictureCache contol collection
            For Each l_Control As System.Windows.Forms.Control In PictureCache.Controls

                'Test the control by type
                If l_Control.GetType() Is GetType(TextBoxWithCaption) Then

                    'Cast the object
                    Dim l_TextBoxWithCaption As TextBoxWithCaption = l_Control

                    'Get the the interior text box if the interior textbox value is empty add the original value to the dictionary
                    'or add the new value to the dictionary

                    If l_TextBoxWithCaption.TextBox.Text Is String.Empty Then

                        'The value is empty
                        l_Dictionary.Add(l_TextBoxWithCaption.Tag.ToString(), m_EditMultiValuesEvent.OriginalValues.Item(l_TextBoxWithCaption.Tag.ToString()).ToString())

                    Else

                        'The value is changed
                        l_Dictionary.Add(l_TextBoxWithCaption.Tag.ToString(), l_TextBoxWithCaption.TextBox.Text)

                    End If

                End If

            Next

            'Call the accept method in response to the user pressing any key other than the escape key, with a set of TextBoxWithCaption controls
            '(passing back a dictionary of the original keys and associated edit values)
            m_EditMultiValuesEvent.Accept(l_Dictionary)

        End If

        'Set all the TextBoxWithCaption controls visible property to False on the PictureCache control
        For Each l_Control As System.Windows.Forms.Control In PictureCache.Controls

            'Test the control by type
            If l_Control.GetType() Is GetType(TextBoxWithCaption) Then

                'Hide the TextBoxWithCaption control
                If l_Control.Visible And Not p_NewEditEventComing Then l_Control.Visible = False

            End If

        Next

        ' The event is cleared before the redraw, so UpdateControl never sees a finished edit as
        ' still open.
        m_EditMultiValuesEvent = Nothing
        UpdateControl(False)

    End Sub

    Private Sub MultiValuesEditControl_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)

        Select Case e.KeyChar
            Case Chr(10)
                ' Enter or line feed accepts only when a change to a box's text was recorded;
                ' Escape always cancels.
                EndEditMultiValues(Not m_EditMultiValuesWereChangedByUser)
            Case Chr(13)
                EndEditMultiValues(Not m_EditMultiValuesWereChangedByUser)
            Case Chr(27)
                EndEditMultiValues(True)
        End Select

    End Sub

    Private Sub MultiValuesEditControl_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        EndEditMultiValues(Not m_EditMultiValuesWereChangedByUser)
    End Sub

    Private Sub MultiValuesEditControl_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        'Set this True when the text of an edit box changes, including when the original text is assigned
        m_EditMultiValuesWereChangedByUser = True
    End Sub

#End Region

#Region " Friend Context Menu Event "

    Friend Sub ContextMenuEvent(ByVal p_ContextMenuHostEvent As ContextMenuHostEvent)
        Dim l_Control As Control
        If PictureCache.Visible Then l_Control = PictureCache Else l_Control = Me

        Dim l_PopupMenu As DXPopupMenu = p_ContextMenuHostEvent.RootMenu.ConvertToDXContextMenu()
        SendKeys.SendWait("%")
        l_PopupMenu.ShowPopup(l_Control, PointToClient(Windows.Forms.Cursor.Position))
    End Sub

#End Region

#Region " Public Export Menu Functions "

    Public Sub ConstructStandardExportMenu(ByVal p_Menu As DXPopupMenu, Optional ByVal p_FirstItemBeginGroups As Boolean = False)
        Dim l_Enabled As Boolean = (m_Graph IsNot Nothing AndAlso m_Graph.ErrorText Is Nothing) OrElse
            Me.Graph.ErrorText = ""
        DXPopupMenuUtil.AddMenuItem(p_Menu, m_Graph.GetString("MenuText_CopyGraph"), AddressOf DXDropButtonExport_Action, l_Enabled, p_FirstItemBeginGroups, GraphExportAction.CopyGraph, Nothing)
        ' Copying the graph together with the info panel is offered only while an info panel view
        ' is active.
        If m_Graph.Legend IsNot Nothing AndAlso m_Graph.Legend.InfoPanelActiveViewObject IsNot Nothing Then DXPopupMenuUtil.AddMenuItem(p_Menu, m_Graph.GetString("MenuText_CopyGraphAndInfoPanel"), AddressOf DXDropButtonExport_Action, l_Enabled, False, GraphExportAction.CopyGraphAndGrid, Nothing)
        DXPopupMenuUtil.AddMenuItem(p_Menu, m_Graph.GetString("MenuText_PrintGraph"), AddressOf DXDropButtonExport_Action, l_Enabled, True, GraphExportAction.PrintGraph, Nothing)
        DXPopupMenuUtil.AddMenuItem(p_Menu, m_Graph.GetString("MenuText_SaveImageFile"), AddressOf DXDropButtonExport_Action, l_Enabled, False, GraphExportAction.SaveImageFile, Nothing)
        If m_ChartInExcelEnabled Then DXPopupMenuUtil.AddMenuItem(p_Menu, m_Graph.GetString("MenuText_ChartInExcel"), AddressOf DXDropButtonExport_Action, l_Enabled, False, GraphExportAction.ChartInExcel, Nothing)
    End Sub

    Public Sub ConstructStandardExportMenu(ByVal p_Menu As BarItemLinkCollection, Optional ByVal p_FirstItemBeginGroups As Boolean = False)
        Dim l_Enabled As Boolean = (m_Graph IsNot Nothing AndAlso m_Graph.ErrorText Is Nothing) OrElse
            (Me.Graph.ErrorText = "")
        DXPopupMenuUtil.AddBarButtonItem(p_Menu, m_Graph.GetString("MenuText_CopyGraph"), AddressOf DXDropButtonExport_Action, l_Enabled, p_FirstItemBeginGroups, GraphExportAction.CopyGraph, Nothing)
        If (m_Graph.Legend IsNot Nothing AndAlso m_Graph.Legend.InfoPanelActiveViewObject IsNot Nothing) Then
            DXPopupMenuUtil.AddBarButtonItem(p_Menu, m_Graph.GetString("MenuText_CopyGraphAndInfoPanel"), AddressOf DXDropButtonExport_Action, l_Enabled, False, GraphExportAction.CopyGraphAndGrid, Nothing)
        End If
        DXPopupMenuUtil.AddBarButtonItem(p_Menu, m_Graph.GetString("MenuText_PrintGraph"), AddressOf DXDropButtonExport_Action, l_Enabled, True, GraphExportAction.PrintGraph, Nothing)
        DXPopupMenuUtil.AddBarButtonItem(p_Menu, m_Graph.GetString("MenuText_SaveImageFile"), AddressOf DXDropButtonExport_Action, l_Enabled, False, GraphExportAction.SaveImageFile, Nothing)
        If m_ChartInExcelEnabled Then DXPopupMenuUtil.AddBarButtonItem(p_Menu, m_Graph.GetString("MenuText_ChartInExcel"), AddressOf DXDropButtonExport_Action, l_Enabled, False, GraphExportAction.ChartInExcel, Nothing)
    End Sub

#End Region

#Region " Export Combo Click Event Handler "

    Private Sub DXDropButtonExport_Action(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If m_Graph Is Nothing Then Exit Sub
        Dim exportAction As GraphExportAction
        ' Menu actions come either from a DXMenuItem or from a BarManager's pressed link. In both
        ' cases the GraphExportAction is taken from the item's Tag; any other sender is ignored.
        If GetType(DXMenuItem).IsInstanceOfType(sender) Then
            exportAction = CType(CType(sender, DXMenuItem).Tag, GraphExportAction)
        ElseIf GetType(BarManager).IsInstanceOfType(sender) Then
            exportAction = CType(CType(CType(CType(sender, BarManager).PressedLink, BarButtonItemLink).Item, BarItem).Tag, GraphExportAction)
        Else
            Exit Sub
        End If

        Select Case exportAction
            Case GraphExportAction.CopyGraph
                ' Copy and save both use the graph's current layout size in pixels.
                m_Graph.CopyToClipoard(ImageClipboardFormat.ClipboardFormatNativeGraphObject, False, m_Graph.LayoutRect.Width, m_Graph.LayoutRect.Height, True)
            Case GraphExportAction.CopyGraphAndGrid
                CopyGraphAndInfoPanel()
            Case GraphExportAction.PrintGraph
                m_Graph.Print()
            Case GraphExportAction.SaveImageFile
                m_Graph.SaveImageFileQuery(m_Graph.LayoutRect.Width, m_Graph.LayoutRect.Height)
            Case GraphExportAction.ChartInExcel
                RaiseEvent ChartInExcelRequest(Me, New EventArgs)
        End Select

    End Sub

#End Region

#Region " Info Panel Configuration, Update and Export "
    Private Sub ConfigureInfoPanel()
        If m_Graph Is Nothing = False AndAlso m_InfoPanelEnabled AndAlso m_InfoPanelRememberView Then
            Dim rememberedView As String = Nothing
            ' A remembered view that the legend rejects is ignored, so the panel still configures
            ' with the legend's current view.
            If m_InfoPanelRememberedViews.TryGetValue(m_Graph.MagicNumber, rememberedView) Then
                Try
                    m_Graph.Legend.InfoPanelActiveView = rememberedView
                Catch ex As Exception
                End Try
            End If
        End If

        ' Both combos are detached first, so they never stay bound to a previous graph when the
        ' new graph is Nothing or has no legend.
        ComboPanelView.ConfigureForGraph(Nothing, Nothing)
        ComboPanelViewSmall.ConfigureForGraph(Nothing, Nothing)

        If m_Graph Is Nothing = False AndAlso m_Graph.Legend Is Nothing = False Then
            ComboPanelView.ConfigureForGraph(Me, m_Graph)
            ComboPanelViewSmall.ConfigureForGraph(Me, m_Graph)
            m_Graph.Legend.InfoPanelEnabled = m_InfoPanelEnabled
        End If
    End Sub

    Public Sub UpdateInfoPanel()
        If m_Graph Is Nothing Then Exit Sub
        If m_Graph.Legend Is Nothing Then Exit Sub
        If m_InfoPanelEnabled = False Then Exit Sub
        ComboPanelView.UpdateControl()
        Dim l_InfoPanelView As InfoPanelView = m_Graph.Legend.InfoPanelActiveViewObject
        If l_InfoPanelView Is Nothing Then Exit Sub

        'Get required updates
        Dim l_RequiredUpdates As InfoPanelRequiredUpdates = l_InfoPanelView.BeginUpdate()

        'Test for no updates
        If l_RequiredUpdates = InfoPanelRequiredUpdates.None Then Exit Sub

        'Update the cache filling property
        m_SupportsCacheFilling = l_InfoPanelView.SupportsCacheFilling

        'Start update
        InfoPanelGridView.BeginDataUpdate()

        'If new grid structure is required configure for it and clear data
        If (l_RequiredUpdates And InfoPanelRequiredUpdates.GridStructure) Then UpdateInfoPanel_GridStructure(InfoPanelGridView, l_InfoPanelView)

        'If grid structure was appended then update new row count
        If (l_RequiredUpdates And InfoPanelRequiredUpdates.GridStructureAppended) Then UpdateInfoPanel_GridStructureAppended(InfoPanelGridView, l_InfoPanelView)

        'If column headers are required configure for them
        If (l_RequiredUpdates And InfoPanelRequiredUpdates.ColumnHeaders) Then UpdateInfoPanel_GridColumnHeaders(InfoPanelGridView, l_InfoPanelView)

        'If the view does not fill a data cache then get the row headers and interior data
        If l_InfoPanelView.SupportsCacheFilling = False Then

            'Get the row headers if required
            If (l_RequiredUpdates And InfoPanelRequiredUpdates.RowHeaders) Then l_InfoPanelView.GetGridRowHeaders(m_InfoPanelRowHeaders)

            'Get the interior data if required
            If (l_RequiredUpdates And InfoPanelRequiredUpdates.InteriorData) Then l_InfoPanelView.GetGridInteriorData(m_InfoPanelInteriorData)

        End If

        'Set column sizing if column headers are required
        If (l_RequiredUpdates And InfoPanelRequiredUpdates.ColumnHeaders) Then UpdateInfoPanel_ConfigureColumnSizing()

        'Update
        InfoPanelGridView.EndDataUpdate()
        InfoPanelGrid.RefreshDataSource()
        InfoPanelGridView.FocusInvalidRow()
    End Sub

    Private Sub UpdateInfoPanel_GridStructure(ByVal p_Grid As GridView, ByVal p_InfoPanelView As InfoPanelView)

        'Configure the Grid View
        DXGridUtil.ApplyGridViewDefaults(p_Grid)

        'Clear the grid
        p_Grid.Columns.Clear()

        'Get the grid structure to set the number of autoheight columns
        Dim l_RowCount As Integer
        Dim l_ColumnCount As Integer
        p_InfoPanelView.GetGridStructure(l_RowCount, l_ColumnCount)

        'Set the number of skeleton grid columns themselves
        Const InteriorColumnMinWidth96DPI As Integer = 75
        ' The 75-pixel minimum is scaled by the form's DPI factor, so at a factor of 1.5 it
        ' becomes about 112 pixels.
        Dim InteriorColumnMinWidth As Integer = InteriorColumnMinWidth96DPI * WindowAPI.DPIScaleFactor(Me.ParentForm)
        Dim l_FillWidth As Integer

        ' The loop runs 0 To l_ColumnCount inclusive. Column 0 holds row headers and columns
        ' 1..l_ColumnCount hold data, so three data columns give Col0..Col3.
        For l_ColumnIndex = 0 To l_ColumnCount
            Dim l_Column0 As Boolean = l_ColumnIndex = 0
            l_FillWidth = If(l_Column0, 0, InteriorColumnMinWidth)
            ' The data columns fill the panel only when there is more than one of them. A single
            ' data column is sized in UpdateInfoPanel_ConfigureColumnSizing instead.
            Dim l_IsFillColumn As Boolean = l_Column0 = False And l_ColumnCount > 1
            Dim l_NewColumn As GridColumn = DXGridUtil.AddUnboundGridColumn(p_Grid, "Col" & l_ColumnIndex, Nothing, UnboundColumnType.Object, l_FillWidth, l_Column0,,,,, False, l_IsFillColumn)
            ' Only the row-header column gets a minimum width (45 pixels at 96 DPI). The data
            ' columns keep their fill width as their lower bound.
            l_NewColumn.MinWidth = If(l_Column0, 45 * WindowAPI.DPIScaleFactor(Me.ParentForm), Nothing)
            If p_InfoPanelView.SupportsColumnSorting Then
                l_NewColumn.SortMode = ColumnSortMode.Custom
                ' Views that sort get custom sorting on every column, with an initial ascending
                ' sort on the row-header column.
                If l_ColumnIndex = 0 Then l_NewColumn.SortOrder = ColumnSortOrder.Ascending
            End If
        Next

        DXGridUtil.AttachUnboundSource(p_Grid, l_RowCount)
        InfoPanel_ClearDataCache()
        ' The cache is INFO_PANEL_DATA_CACHE_SIZE rows by the data column count.
        ' InfoPanel_ClearDataCache has just set the first row index to -1, so the next cell
        ' request refills it.
        If p_InfoPanelView.SupportsCacheFilling Then ReDim m_InfoPanelDataCache(INFO_PANEL_DATA_CACHE_SIZE - 1, l_ColumnCount - 1)

        'Telemetry
        If p_InfoPanelView.GetType Is GetType(DistributionDataInfoPanelView) Then Me.Graph.AppContext?.Telemetry?.RecordEvent_Graphing_LegendDataGrid()
    End Sub

    Private Sub UpdateInfoPanel_GridStructureAppended(ByVal p_Grid As GridView, ByVal p_InfoPanelView As InfoPanelView)

        'Get the grid structure to set the number of autoheight columns
        Dim l_RowCount As Integer
        Dim l_ColumnCount As Integer
        p_InfoPanelView.GetGridStructure(l_RowCount, l_ColumnCount)
        ' Appending only changes the row count of the existing unbound source; the columns are
        ' kept. The cache is still discarded because its rows may no longer line up.
        TryCast(p_Grid.GridControl.DataSource, UnboundSource).SetRowCount(l_RowCount)

        If p_InfoPanelView.SupportsCacheFilling Then
            InfoPanel_ClearDataCache()
            ReDim m_InfoPanelDataCache(INFO_PANEL_DATA_CACHE_SIZE - 1, l_ColumnCount - 1)
        End If

        'Telemetry
        If p_InfoPanelView.GetType Is GetType(DistributionDataInfoPanelView) Then Me.Graph.AppContext?.Telemetry?.RecordEvent_Graphing_LegendDataGrid()
    End Sub

    Private Sub UpdateInfoPanel_GridColumnHeaders(ByVal p_Grid As GridView, ByVal p_InfoPanelView As InfoPanelView)
        Dim l_Headers() As String = Nothing
        Dim l_BackColors() As Integer = Nothing
        Dim l_FontSizes() As Integer = Nothing
        Dim l_ColumnCount As Integer = p_InfoPanelView.GetGridColumnHeaders(l_Headers, l_BackColors, l_FontSizes) - 1
        Dim l_TextColor As Color
        Dim l_InfoPanelGridColumn As GridColumn
        For l_ColumnIndex As Integer = 0 To l_ColumnCount
            ' The header arrays are 0-based over the data columns only, so grid column index + 1
            ' skips the row-header column.
            l_InfoPanelGridColumn = p_Grid.Columns(l_ColumnIndex + 1)
            l_InfoPanelGridColumn.Caption = l_Headers(l_ColumnIndex)
            ' Each header's back colour comes from a COM RGB integer, and its text colour is
            ' picked to contrast with that background.
            l_TextColor = ColorUtil.COMRGBIntegerToColor(l_BackColors(l_ColumnIndex), False)
            l_InfoPanelGridColumn.AppearanceHeader.BackColor = l_TextColor
            l_InfoPanelGridColumn.AppearanceHeader.ForeColor = ColorUtil.TextConstrastColor(l_TextColor)
        Next
        p_Grid.Columns(0).AppearanceCell.BackColor = Drawing.Color.Beige
        ' The beige row-header cells are switched off in Windows high-contrast mode so the system
        ' colours apply.
        p_Grid.Columns(0).AppearanceCell.Options.UseBackColor = Not Windows.Forms.SystemInformation.HighContrast
    End Sub

    Private Sub UpdateInfoPanel_ConfigureColumnSizing()
        If InfoPanelGridView.Columns.Count = 0 Then Exit Sub

        'Test to see what sort of column sizing is being used for the grid
        If InfoPanelGridView.Columns.Count <= 2 Then

            'Testing for a narrow window
            InfoPanelGridView.HorzScrollVisibility = ScrollVisibility.Never

            'Scroll the grid to the first column
            Dim l_ViewInfo As GridViewInfo = InfoPanelGridView.GetViewInfo
            Dim l_Column1 As GridColumn = InfoPanelGridView.Columns.FirstOrDefault
            Dim l_Column1Left = l_ViewInfo.GetColumnLeftCoord(l_Column1)
            InfoPanelGridView.LeftCoord = l_Column1Left

            'Assign a best fit value to the fill width of the second column
            Dim l_Column2 As GridColumn = InfoPanelGridView.Columns.LastOrDefault
            DXGridUtil.ApplyBestFit(InfoPanelGridView, GridBestFitMode.Fast, -1, l_Column2.FieldName, 0, 300)

            'Set the width of the second column width to the min width (this column always has a value
            'of fill)
            l_Column2.Width = l_Column2.MinWidth

        Else

            'Testing for a narrow window
            InfoPanelGridView.HorzScrollVisibility = ScrollVisibility.Auto

            'Apply best fit values to all columns
            DXGridUtil.ApplyBestFit(InfoPanelGridView, GridBestFitMode.Fast, -1, Nothing, 0, 300)

        End If

    End Sub

    Private Sub InfoPanel_ClearDataCache()
        m_InfoPanelCacheFirstRowIndex = -1
        m_InfoPanelDataCache = Nothing
    End Sub

    Private Sub InfoPanelGridView_CustomUnboundColumnData(ByVal sender As System.Object, ByVal e As DevExpress.XtraGrid.Views.Base.CustomColumnDataEventArgs) Handles InfoPanelGridView.CustomUnboundColumnData
        Dim l_Grid As GridView = CType(sender, GridView)
        Try
            'Use the data cache if the view supports cache filling
            If m_SupportsCacheFilling Then

                'Bail immediately if the data cache is null
                If m_InfoPanelDataCache Is Nothing Then Exit Sub

                'Variables to hold cache filling parameters
                Dim l_FirstRowIndex As Integer = -1

                'Show the row number in the first column
                If e.Column.AbsoluteIndex = 0 Then
                    ' Cache-filling views show a 1-based row number in column 0 rather than a row
                    ' header, so row 0 displays as "1".
                    e.Value = CStr(e.ListSourceRowIndex + 1)

                Else

                    'If we are outside the range of the current cache then repopulate it
                    If m_InfoPanelCacheFirstRowIndex < 0 OrElse _
                       e.ListSourceRowIndex < m_InfoPanelCacheFirstRowIndex OrElse _
                       e.ListSourceRowIndex > m_InfoPanelCacheFirstRowIndex + INFO_PANEL_DATA_CACHE_SIZE - 1 Then

                        'Get the new cache row index to start with
                        l_FirstRowIndex = e.ListSourceRowIndex - 50
                        ' The cache window starts 50 rows above the requested row and is clamped
                        ' to the grid. For example, a request for row 5000 in a 5200-row grid
                        ' gives 4950, but 4950 + 999 passes 5200, so the window moves to
                        ' 4200..5199. With fewer rows than the cache size, the window starts at 0.
                        If l_FirstRowIndex < 0 Then l_FirstRowIndex = 0
                        If l_FirstRowIndex + INFO_PANEL_DATA_CACHE_SIZE - 1 >= l_Grid.DataRowCount Then
                            If INFO_PANEL_DATA_CACHE_SIZE > l_Grid.DataRowCount Then
                                l_FirstRowIndex = 0
                            Else
                                l_FirstRowIndex = l_Grid.DataRowCount - INFO_PANEL_DATA_CACHE_SIZE
                            End If
                        End If

                        'Get the selected rows results from the next cache and update the table 

                        m_Graph.Legend.InfoPanelActiveViewObject.FillDataCache(m_InfoPanelDataCache,
                                                                               l_FirstRowIndex,
                                                                               INFO_PANEL_DATA_CACHE_SIZE)


                        'Assign the new first cache row index
                        m_InfoPanelCacheFirstRowIndex = l_FirstRowIndex

                    End If

                    'Report back the value in the cache
                    e.Value = m_InfoPanelDataCache(e.ListSourceRowIndex - m_InfoPanelCacheFirstRowIndex, e.Column.AbsoluteIndex - 1)

                End If

            Else

                ' Without row headers the interior data is not read either, so every cell stays
                ' empty until the view supplies headers.
                If m_InfoPanelRowHeaders Is Nothing Then Exit Sub
                If e.Column.AbsoluteIndex = 0 Then
                    Dim l_RowHeader As String = m_InfoPanelRowHeaders(e.ListSourceRowIndex)
                    ' A leading bar marks a row header that needs a separator line under it. The
                    ' bar is stripped for display here, and InfoPanelGrid_Paint reads the same
                    ' markers from m_InfoPanelRowHeaders.
                    If l_RowHeader.StartsWith("|") Then e.Value = l_RowHeader.Substring(1) Else e.Value = l_RowHeader
                Else
                    e.Value = m_InfoPanelInteriorData(e.ListSourceRowIndex, e.Column.AbsoluteIndex - 1)
                End If
            End If
        Catch ex As Exception

        End Try

    End Sub

    Private Sub InfoPanelGridView_CustomDrawEmptyForeground(ByVal sender As System.Object, ByVal e As DevExpress.XtraGrid.Views.Base.CustomDrawEventArgs) Handles InfoPanelGridView.CustomDrawEmptyForeground
        Try
            e.DefaultDraw()
            Dim l_Text As String = PalTable.Message(m_Graph.WinFormsProductContext, PalTableMessage.Info_AccurateEstimate)
            Dim l_TextSize As Drawing.Size = e.Appearance.CalcTextSize(e.Cache, l_Text, e.Bounds.Width).ToSize()
            ' The empty-grid message is centred by integer halves; for example, 120-pixel-wide
            ' text in a 200-pixel area starts at x = 40.
            Dim l_CenterX As Integer = e.Bounds.X + (e.Bounds.Width - l_TextSize.Width) \ 2
            Dim l_CenterY As Integer = e.Bounds.Y + (e.Bounds.Height - l_TextSize.Height) \ 2
            Dim l_TextRectangle As System.Drawing.Rectangle = New System.Drawing.Rectangle(New Drawing.Point(l_CenterX, l_CenterY), l_TextSize)
            e.Appearance.DrawString(e.Cache, l_Text, l_TextRectangle)
        Catch ex As Exception

        End Try

    End Sub

    Private Sub InfoPanelGridView_CustomColumnSort(ByVal sender As System.Object, ByVal e As DevExpress.XtraGrid.Views.Base.CustomColumnSortEventArgs) Handles InfoPanelGridView.CustomColumnSort
        Dim l_InfoPanelView As InfoPanelView = m_Graph.Legend.InfoPanelActiveViewObject
        If l_InfoPanelView Is Nothing Then Exit Sub
        ' Sorting compares list source row indices through the active view, so the grid never
        ' compares the displayed strings itself.
        e.Result = l_InfoPanelView.SortComparer(e.Column.AbsoluteIndex, e.ListSourceRowIndex1, e.ListSourceRowIndex2, e.SortOrder)
        e.Handled = True
    End Sub

    Private Sub InfoPanelGridView_EndSorting(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles InfoPanelGridView.EndSorting
        ' Moving to the top is posted with BeginInvoke so it runs after the grid has finished
        ' applying the new sort.
        BeginInvoke(New MethodInvoker(Sub() InfoPanelGridView.TopRowIndex = 0))
    End Sub

    Private Sub InfoPanelGridView_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles InfoPanelGridView.DoubleClick
        Dim l_InfoPanelView As InfoPanelView = m_Graph.Legend.InfoPanelActiveViewObject
        If l_InfoPanelView Is Nothing Then Exit Sub
        If l_InfoPanelView.SupportsColumnSorting = False Then Exit Sub
        Dim l_GridView As GridView = CType(sender, GridView)
        Dim l_GridHitInfo As GridHitInfo = (l_GridView.CalcHitInfo(l_GridView.GridControl.PointToClient(Windows.Forms.Control.MousePosition)))
        If Not l_GridHitInfo.InColumn Then Exit Sub
        ' A double click on a column header sorts by that column alone, toggling between ascending
        ' and descending. ClearSorting removes every other column's sort first.
        If l_GridHitInfo.Column.SortOrder = ColumnSortOrder.Ascending Then
            l_GridView.ClearSorting()
            l_GridHitInfo.Column.SortOrder = ColumnSortOrder.Descending
        Else
            l_GridView.ClearSorting()
            l_GridHitInfo.Column.SortOrder = ColumnSortOrder.Ascending
        End If
    End Sub

    Private Sub InfoPanelGridView_PopupMenuShowing(sender As Object, e As DevExpress.XtraGrid.Views.Grid.PopupMenuShowingEventArgs) Handles InfoPanelGridView.PopupMenuShowing
        If e.MenuType = GridMenuType.Row OrElse e.MenuType = GridMenuType.Column Then
            ' Select Column needs multi-selection to be on. The copy items need at least one
            ' selected row.
            Dim l_AllowMultiSelection As Boolean = InfoPanelGridView.OptionsSelection.MultiSelect
            Dim l_HasSelection = (InfoPanelGridView.SelectedRowsCount > 0)
            DXPopupMenuUtil.AddMenuItem(e.Menu, Me.Graph.GetString("MenuText_InfoPanelGridView_SelectColumn"), AddressOf InfoPanelGridView_PopupMenu_SelectColumn, l_AllowMultiSelection, False, e.HitInfo.Column, Nothing)
            DXPopupMenuUtil.AddMenuItem(e.Menu, Me.Graph.GetString("MenuText_InfoPanelGridView_CopyAll"), AddressOf InfoPanelGridView_PopupMenu_CopyAll, l_HasSelection, True, Nothing, Nothing)
            DXPopupMenuUtil.AddMenuItem(e.Menu, Me.Graph.GetString("MenuText_InfoPanelGridView_CopySelection"), AddressOf InfoPanelGridView_PopupMenu_CopySelection, l_HasSelection, False, Nothing, Nothing)
            DXPopupMenuUtil.AddMenuItem(e.Menu, Me.Graph.GetString("MenuText_InfoPanelGridView_CopyWithHeaders"), AddressOf InfoPanelGridView_PopupMenu_CopySelectionWithHeaders, l_HasSelection, False, Nothing, Nothing)
        End If
    End Sub

    Private Sub InfoPanelGridView_PopupMenu_SelectAll(ByVal sender As Object, ByVal e As EventArgs)
        InfoPanelGridView.SelectAll()
    End Sub

    Private Sub InfoPanelGridView_PopupMenu_SelectColumn(ByVal sender As Object, ByVal e As EventArgs)
        Dim l_MenuItem As DevExpress.Utils.Menu.DXMenuItem = CType(sender, DevExpress.Utils.Menu.DXMenuItem)
        DXGridUtil.SelectAllInColumn(InfoPanelGridView, CType(l_MenuItem.Tag, DevExpress.XtraGrid.Columns.GridColumn), False, False)
    End Sub

    Private Sub InfoPanelGridView_PopupMenu_CopyAll(ByVal sender As Object, ByVal e As EventArgs)
        ' Copies stop at INFO_PANEL_MAX_NUM_ROWS_TO_COPY rows.
        DXGridUtil.CopyGridView(InfoPanelGridView, True, True, INFO_PANEL_MAX_NUM_ROWS_TO_COPY)
    End Sub

    Private Sub InfoPanelGridView_PopupMenu_CopySelection(ByVal sender As Object, ByVal e As EventArgs)
        DXGridUtil.CopyGridView(InfoPanelGridView, False, False, INFO_PANEL_MAX_NUM_ROWS_TO_COPY)
    End Sub

    Private Sub InfoPanelGridView_PopupMenu_CopySelectionWithHeaders(ByVal sender As Object, ByVal e As EventArgs)
        DXGridUtil.CopyGridView(InfoPanelGridView, True, False, INFO_PANEL_MAX_NUM_ROWS_TO_COPY)
    End Sub

    Private Sub InfoPanelGrid_Paint(sender As Object, e As PaintEventArgs) Handles InfoPanelGrid.Paint
        'If we supports cache filling then do nothing, row headers are all mangled together as a block
        If m_SupportsCacheFilling Then Exit Sub

        'If we do not support cache filling then draw a separator line under each row where the row header
        'starts wth a bar character
        Try
            DXGridUtil.DrawRowSeparator(DirectCast(DirectCast(sender, GridControl).MainView, GridView), e.Graphics, m_InfoPanelRowHeaders, "|"c)
        Catch ex As Exception

        End Try
    End Sub
#End Region

#Region " Public Copy Graph and Grid Method "

    Public Sub CopyGraphAndInfoPanel()
        If m_HostInterface IsNot Nothing Then m_HostInterface.OnCopyGraphAndInfoPanel()
    End Sub

#End Region

#Region " Visible Changed Event Handler "
    Private Sub GraphControl_VisibleChanged(sender As Object, e As EventArgs) Handles Me.VisibleChanged
        ' Column sizing errors raised while the control is shown or hidden are ignored, so
        ' visibility changes never throw.
        On Error Resume Next
        UpdateInfoPanel_ConfigureColumnSizing()
        On Error GoTo 0
    End Sub
#End Region

#Region " Public WinForms Event Related to Native Code"

    Friend Sub OnChartInExcelRequest()
        RaiseEvent ChartInExcelRequest(Me, New EventArgs)
    End Sub

#End Region

End Class
