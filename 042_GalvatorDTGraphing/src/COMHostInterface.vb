Imports System.Runtime.InteropServices
Imports System.Threading
Imports System.Windows.Forms
Imports System.Drawing

''' <summary>
''' Derives from Interface base class to give intermediate control host classes
''' the ability to call into Graph.dll
''' </summary>
<ClassInterface(ClassInterfaceType.AutoDual)> _
Public Class COMHostInterface
    Inherits GraphHostInterface


#Region "Private consts, variables"
    ''' <summary>
    ''' Standard HtmlHelp command values passed as uCommand.
    ''' </summary>
    Private Const HH_DISPLAY_TOC As Integer = 1      'HtmlHelp( HH_DISPLAY_TOC )
    Private Const HH_HELP_CONTEXT As Integer = 15    'HtmlHelp( HH_HELP_CONTEXT )

    Private m_WrapperCallbackObject As Object
    Private m_UseSeparateThreadForModalDialogs As Boolean
    Private m_Hwnd As Integer
#End Region

#Region "Construction / Destruction"
    ''' <summary>
    ''' The ANSI entry point, so strings are marshalled as ANSI. An hWndCaller of 0 opens help
    ''' with no owner window.
    ''' </summary>
    Private Declare Function HtmlHelp Lib "Hhctrl.ocx" Alias _
        "HtmlHelpA" (ByVal hWndCaller As Integer, _
        ByVal pszFile As String, _
        ByVal uCommand As Integer, _
        ByVal dwData As Integer) As Integer
    Public Sub Reserved()
    End Sub
    Public Sub New(ByVal p_Graph As Graph, ByVal p_Hwnd As Integer, ByVal p_UseSeparateThreadForModalDialogs As Boolean, ByVal p_WrapperCallbackObject As Object)
        MyBase.New(p_Graph)
        m_Hwnd = p_Hwnd
        m_UseSeparateThreadForModalDialogs = p_UseSeparateThreadForModalDialogs
        m_WrapperCallbackObject = p_WrapperCallbackObject
        ' Affects controls created after this call, including the options dialog opened later.
        Application.EnableVisualStyles()
    End Sub

    ''' <summary>
    ''' Dispose of stuff (important for ASP.NET)
    ''' </summary>
    Public Overrides Sub Dispose()
        ' Errors from the base Dispose are swallowed so the wrapper reference is still
        ' released.
        On Error Resume Next
        MyBase.Dispose()
        ' Every raiser checks for Nothing, so no callbacks reach the wrapper after disposal.
        m_WrapperCallbackObject = Nothing
        On Error GoTo 0
    End Sub
#End Region

#Region "Graphing"
    ''' <summary>
    ''' Updates all COMControl info.  It does this in one call for efficiency,
    ''' to cut down on COM/interop calls.
    ''' </summary>
    ''' <param name="p_TempFilePath">COMControl's unique temp file name for writing the image to.</param>
    ''' <param name="p_GraphWidth">Draw width.</param>
    ''' <param name="p_GraphHeight">Draw height.</param>
    ''' <param name="p_InfoPanelWidth">Used to calculate/cache width needed for the info panel.</param>
    ''' <param name="p_Cursor">Cursor to be eventually displayed.</param>
    ''' <returns>Various bool flags indicating COMControl actions to take in its MainDispatchThread().</returns>
    ''' <remarks>This stuff wouldn't be here except that we've already crossed the managed/unmanaged boundary
    ''' and have a live graph to deal with.  It could be argued that this should move to the COMControl Draw
    ''' routine, but again that still requires at least one crossing, so it may as well be here.</remarks>
    Public Function UpdateControl(ByVal p_TempFilePath As String, ByVal p_GraphWidth As Integer, ByVal p_GraphHeight As Integer, ByVal p_InfoPanelWidth As Integer, ByRef p_Cursor As ControlCursor) As UpdateFlags
        Dim rVal As UpdateFlags = CType(0, UpdateFlags)
        Dim rect As Rectangle
        Dim CalcHasDirt As Boolean

        CheckIfDisposed()

        ' A change in host size alone differs from LayoutRect and forces a redraw, even with
        ' no dirt.
        rect = New Rectangle(0, 0, p_GraphWidth, p_GraphHeight)     'Relative to top-left of host control

        'Redraw image only if necessary
        If m_Graph.HasDirt(DirtyState.All) OrElse Not Equals(m_Graph.LayoutRect, rect) Then
            ' Read before drawing, so the flag reflects the dirt present when this update
            ' started.
            CalcHasDirt = m_Graph.HasDirt(DirtyState.Calculation) Or m_Graph.HasDirt(DirtyState.Layout)
            ' And, not AndAlso, so the temp file is always written even when there is no
            ' calculation or layout dirt. The external change event needs both a successful
            ' draw and that dirt.
            If m_Graph.DrawToHostControlTempFile(p_TempFilePath, rect) And CalcHasDirt Then
                'Essentially, there are 2 new MSG codes created here specifically for use w/COMControl.
                'Those codes are only returned & handled well inside COMControl's MainDispatchThread()
                rVal = rVal Or UpdateFlags.RaiseExternalChangeEvent
            End If
            ' Set whenever the redraw branch runs, whether or not the draw succeeded.
            rVal = rVal Or UpdateFlags.ImageChanged
        End If

        ' With error text present, the cursor is forced to default and the legend is not
        ' updated. ImageChanged may still be set alongside ErrorDisplayed.
        If m_Graph.ErrorText <> "" Then
            rVal = rVal Or UpdateFlags.ErrorDisplayed
            p_Cursor = ControlCursor.DefaultCursor
        Else
            'Only draw if there are no errors
            If m_Graph.Legend IsNot Nothing Then
                If m_Graph.Legend.HostControlUpdate(p_InfoPanelWidth) Then
                    rVal = rVal Or UpdateFlags.InfoPanelChanged
                End If
            End If
            p_Cursor = m_Cursor
        End If

        Return rVal
    End Function

    ''' <summary>
    ''' Draws the graph into the COM control's design area, and possibly the info panel
    ''' </summary>
    ''' <param name="p_Left">Draw starting point.</param>
    ''' <param name="p_Top">Draw starting point.</param>
    ''' <param name="p_DrawOnlyIfChanged">Draw only if the area being drawn (p_Left, p_Top, p_Width, p_Height)
    ''' changed or if some graph content is dirty.</param>
    ''' <returns>True if the graph content was dirty and the drawing succeeded.</returns>
    Public Function Draw(ByVal p_Left As Integer, _
                         ByVal p_Top As Integer, _
                         ByVal p_Width As Integer, _
                         ByVal p_Height As Integer, _
                         ByVal p_DrawOnlyIfChanged As Boolean) As Boolean
        Dim rect As Rectangle
        Dim CalcHasDirt As Boolean
        Dim DrawResult As Boolean
        Dim rVal As Boolean

        CheckIfDisposed()
        rect = New Rectangle(p_Left, p_Top, p_Width, p_Height)
        'Only draw if necessary
        If p_DrawOnlyIfChanged = True AndAlso _
            Not m_Graph.HasDirt(DirtyState.All) AndAlso Equals(m_Graph.LayoutRect, rect) Then
            'Don't need to redraw anything
            rVal = False
        Else
            'Something about the graph is dirty or the area changed... update it
            CalcHasDirt = m_Graph.HasDirt(DirtyState.Calculation) Or m_Graph.HasDirt(DirtyState.Layout)
            ' A Graphics is taken from the host window for each draw and disposed at once, so
            ' no device context is held between calls.
            Using g As Graphics = Graphics.FromHwnd(CType(m_Hwnd, IntPtr))
                DrawResult = m_Graph.DrawToHostControl(g, rect)
            End Using
            ' True only for calculation or layout dirt plus a successful draw. A redraw caused
            ' only by a moved or resized area returns False.
            rVal = CalcHasDirt And DrawResult
        End If
        Return rVal
    End Function
#End Region

#Region "Event handlers"
    ''' <summary>
    ''' Returns the hwnd of the host control that the graph is draw into
    ''' </summary>
    Public Overrides ReadOnly Property Hwnd() As Integer
        Get
            Return m_Hwnd
        End Get
    End Property

    ''' <summary>
    ''' Called by COMControl when a mouse event occurs
    ''' </summary>
    ''' <param name="whichEvent">the kind of event</param>
    ''' <param name="vb6ButtonState">state of the mouse button (Integer that must be converted)</param>
    ''' <param name="x">Location relative to the top-left corner of Picture1 (upper-left of design area)</param>
    ''' <param name="y">Location relative to the top-left corner of Picture1 (upper-left of design area)</param>
    Public Sub MouseEventOccurred(ByVal whichEvent As MouseEventType, ByVal vb6ButtonState As Integer, ByVal x As Single, ByVal y As Single)
        Dim args As MouseEventArgs

        ' Click count is fixed at 1 and wheel delta at 0. CInt rounds to even on halves, e.g.
        ' 10.5 gives 10 and 11.5 gives 12.
        args = New MouseEventArgs(ConvertVB6ButtonState(vb6ButtonState), 1, _
            CInt(x), CInt(y), 0)

        HandleMouseEvent(whichEvent, args)
    End Sub

    Private Function ConvertVB6ButtonState(ByVal vb6ButtonState As Object) As MouseButtons
        Dim rVal As MouseButtons

        ' VB6 button state is a bit mask, but only exact values are mapped. For example,
        ' middle (4) or left plus right (3) both become None.
        Select Case CInt(vb6ButtonState)
            Case 0 'None
                rVal = MouseButtons.None
            Case 1 'Left
                rVal = MouseButtons.Left
            Case 2 ' Right
                rVal = MouseButtons.Right
            Case Else
                rVal = MouseButtons.None
        End Select

        Return rVal
    End Function
#End Region

#Region "Overridable events into the COMControl"
    ''' <summary>
    ''' Only used if m_UseSeparateThreadForModalDialogs is set to True, and only called by
    ''' GraphHostOCX.  This raises an event into COMControl's MainDispatchThread() and sends
    ''' flags regarding the modal dialog. 
    ''' </summary>
    ''' <param name="p_BeingShown">True if the modal dialog has been activated</param>
    ''' <remarks>GraphHostWindow is written so that the modal dialogs are always
    ''' generated on the main thread</remarks>
    Private Sub RaiseDisplayProxyModalDialogEvent(ByVal p_BeingShown As Boolean)
        If m_WrapperCallbackObject IsNot Nothing Then
            ' All wrapper callbacks go through one late-bound method,
            ' GraphHostInterfaceCallback, with the event name as its first argument. A wrapper
            ' without that method fails at run time, not at compile time.
            CallByName(m_WrapperCallbackObject, "GraphHostInterfaceCallback", CallType.Method, _
                "DisplayProxyModalDialogEvent", p_BeingShown)
        End If
    End Sub

    ''' <summary>
    ''' Raises an EditTextEvent which is then processed by the callbackfunction that is passed in
    ''' the GraphHostControl constructor.  In COMControl.vb, this causes an instance of COMControl
    ''' to display its edittext control.
    ''' </summary>
    ''' <remarks>The reason this is handled differently is because there is only 1 COMControl object
    ''' supporting all text editing so edittext doesn't go into the same message queue on the 
    ''' event raised.  Normally text edit requests go into the same Windows message queues
    ''' as other Windows raised events.</remarks>
    Friend Overrides Sub RaiseEditTextEvent(ByVal p_EditTextHostEvent As EditTextHostEvent)
        If m_WrapperCallbackObject IsNot Nothing Then
            CallByName(m_WrapperCallbackObject, "GraphHostInterfaceCallback", CallType.Method, _
                "EditTextEvent", p_EditTextHostEvent)
        End If
    End Sub

    Friend Overrides Sub RaiseMultiEditTextEvent(ByVal p_EditTextHostEvent As MultiEditTextHostEvent)
        If m_WrapperCallbackObject IsNot Nothing Then
            ' Same event name as RaiseEditTextEvent, so the wrapper receives a
            ' MultiEditTextHostEvent under "EditTextEvent" and must handle both types.
            CallByName(m_WrapperCallbackObject, "GraphHostInterfaceCallback", CallType.Method, _
                "EditTextEvent", p_EditTextHostEvent)
        End If
    End Sub

    ''' <summary>
    ''' Raises a ContextMenuEvent that is processed by the callback function
    ''' that is passed in the GraphHostControl constructor.  In COMControl.vb,
    ''' this causes an instance of COMControl to display a right-click (context)
    ''' menu.
    ''' </summary>
    Friend Overrides Sub RaiseContextMenuEvent(ByVal p_ContextMenuHostEvent As ContextMenuHostEvent)
        If m_WrapperCallbackObject IsNot Nothing Then
            CallByName(m_WrapperCallbackObject, "GraphHostInterfaceCallback", CallType.Method, _
                "ContextMenuEvent", p_ContextMenuHostEvent)
        End If
    End Sub

    ''' <summary>
    ''' Raises an event into the wrapper to tell the wrapper that a curve has been
    ''' removed from the graph
    ''' </summary>
    ''' <param name="p_CurveIndex">The original index of the removed curve</param>
    Friend Overrides Sub RaiseCurveRemovedEvent(ByVal p_CurveIndex As Integer)
        If m_WrapperCallbackObject IsNot Nothing Then
            CallByName(m_WrapperCallbackObject, "GraphHostInterfaceCallback", CallType.Method, _
                "CurveRemovedEvent", p_CurveIndex)
        End If
    End Sub

    ''' <summary>
    ''' Scaling/Zooming starting and closing events
    ''' </summary>
    Friend Overrides Sub RaiseScalingZoomEvent(ByVal p_Starting As Boolean)
        If m_WrapperCallbackObject IsNot Nothing Then
            CallByName(m_WrapperCallbackObject, "GraphHostInterfaceCallback", CallType.Method, _
                "ScalingZoomEvent", p_Starting)
        End If
    End Sub

    ''' <summary>
    ''' Called after a ctrl+c in the image to tell COMControl to copy the current graph
    ''' to the clipboard.  It's done this way because using MainDispatchThread() is the
    ''' only place in COMControl.dll where the GraphHostOCX is guaranteed to be alive.
    ''' </summary>
    Friend Overrides Sub OnCopyGraphAndInfoPanel()
        If m_WrapperCallbackObject IsNot Nothing Then
            CallByName(m_WrapperCallbackObject, "GraphHostInterfaceCallback", CallType.Method, _
                "CopyGraphAndInfoPanel")
        End If
    End Sub

    ''' <summary>
    ''' Similar to others, this routine tells the wrapper to launch chart in Excel
    ''' </summary>
    Friend Overrides Sub OnChartInExcelRequest()
        If m_WrapperCallbackObject IsNot Nothing Then
            CallByName(m_WrapperCallbackObject, "GraphHostInterfaceCallback", CallType.Method, _
                "ChartInExcelRequest")
        End If
    End Sub

    ''' <summary>
    ''' Always called just before the options dialog is about to be displayed.
    ''' </summary>
    Friend Overrides Sub RaiseGraphOptionsDialogDisplayedEvent(ByRef p_Cancel As Boolean)
        'Do nothing for OCX
    End Sub

    ''' <summary>
    ''' Always called just after the options dialog has been closed
    ''' </summary>
    Friend Overrides Sub RaiseGraphOptionsDialogClosedEvent(ByVal p_Result As DialogResult)
        'Do nothing for OCX
    End Sub

    ''' <summary>
    ''' Calls HtmlHelp
    ''' </summary>
    Friend Overrides Sub DisplayGraphOptionsHelp()
        Const GraphOptionsDialog_Generic As String = "GraphOptionsDialog_Generic"

        If String.IsNullOrEmpty(m_HelpFilePath) = False Then
            Dim HelpContext As Integer

            If m_WrapperCallbackObject IsNot Nothing Then
                ' The wrapper maps the generic topic name to a numeric context; 0 means no
                ' specific topic.
                HelpContext = CInt(CallByName(m_WrapperCallbackObject, _
                    "GraphHostInterfaceCallback", CallType.Method, "ContextHelpRequestEvent", _
                    GraphOptionsDialog_Generic))
            Else
                HelpContext = 0
            End If

            ' Dir returns an empty string when the file does not exist, so the user gets a
            ' message instead of a silent HtmlHelp failure.
            If Dir(m_HelpFilePath) = "" Then
                Me.Graph.WinFormsProductContext.DisplayAppMessage(m_Graph.GetString("ExceptionMessage_HelpFileDoesNotExist", m_HelpFilePath), False, Nothing)
                Return
            End If

            ' OrElse skips the context lookup when the wrapper gave 0. HtmlHelp returns 0 on
            ' failure, so an unknown context also falls back to the table of contents.
            If HelpContext = 0 OrElse HtmlHelp(0, m_HelpFilePath, HH_HELP_CONTEXT, HelpContext) = 0 Then
                HtmlHelp(0, m_HelpFilePath, HH_DISPLAY_TOC, 0)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns true if help is enabled (depends on if a vb6 app passes in a help file path
    ''' </summary>
    Friend Overrides ReadOnly Property GraphOptionsHelpEnabled() As Boolean
        Get
            ' Only checks that a path was given. Whether the file exists is checked when help
            ' is shown.
            Return String.IsNullOrEmpty(m_HelpFilePath) = False
        End Get
    End Property

    ''' <summary>
    ''' Starts a new thread that can later safely display a modal GraphOptions
    ''' dialog and do other modal things.  Required for ASP.NET scenario.
    ''' Currently only called by OptionsDialogLauncher.DisplayDialog()
    ''' </summary>
    Friend Overrides Sub StartModalDialog(ByVal p_ExecutionFunctionPtr As ThreadStart)
        If m_UseSeparateThreadForModalDialogs Then
            ' The thread is started and left running. The host is told through the proxy event
            ' that a modal dialog is up. The matching False event comes from StopModalDialog
            ' in ShowOptionsDialog's Finally block on that same thread.
            Dim execThread As Thread = New Thread(p_ExecutionFunctionPtr)
            execThread.Start()
            RaiseDisplayProxyModalDialogEvent(True)
        Else
            p_ExecutionFunctionPtr.Invoke()
        End If
    End Sub

    ''' <summary>
    ''' Ends the separate thread that can safely display modal windows - required for ASP.NET
    ''' </summary>
    Friend Overrides Sub StopModalDialog()
        ' Raises False only on the separate-thread path, pairing with the True raised in
        ' StartModalDialog.
        If m_UseSeparateThreadForModalDialogs Then
            RaiseDisplayProxyModalDialogEvent(False)
        End If
    End Sub
#End Region

End Class

Friend Class OptionsDialogLauncher
    Private m_Graph As Graph
    Private m_Owner As IWin32Window
    Private m_ContextObject As Object
    Private m_ReturnCode As DialogResult
    Public Sub New(ByVal p_Graph As Graph, ByVal p_Owner As IWin32Window, ByVal p_ContextObject As Object)
        m_Graph = p_Graph
        m_Owner = p_Owner
        m_ContextObject = p_ContextObject
        ' And evaluates both sides, so m_Graph must not be Nothing here. The host's owner
        ' window is used only when no owner was passed.
        If (m_Owner Is Nothing) And (m_Graph.ControlHost IsNot Nothing) Then
            m_Owner = m_Graph.ControlHost.OwnerWindow
        End If
    End Sub
    Public Function DisplayDialog() As DialogResult
        Dim p_Cancel As Boolean
        p_Cancel = False
        ' ByRef lets a host veto the dialog. COMHostInterface never sets it, so for this host
        ' the dialog always proceeds.
        m_Graph.ControlHost.RaiseGraphOptionsDialogDisplayedEvent(p_Cancel)
        If p_Cancel Then
            Return DialogResult.Cancel
        End If
        ' Without a separate thread, ShowOptionsDialog runs to completion here and
        ' m_ReturnCode is set before the closed event. With one, this returns as soon as the
        ' thread has started.
        m_Graph.ControlHost.StartModalDialog(AddressOf ShowOptionsDialog)
        m_Graph.ControlHost.RaiseGraphOptionsDialogClosedEvent(m_ReturnCode)
        Return m_ReturnCode
    End Function
    Friend Sub ShowOptionsDialog()
        Try
            Using oo As New Dialog.OptionsDialog(m_Graph.WinFormsProductContext)
                m_ReturnCode = oo.DisplayDialog(m_Graph, m_Owner, m_ContextObject)
            End Using
        Catch ex As Exception
            ' Any failure building or showing the dialog is reported to the caller as Abort
            ' rather than propagated.
            m_ReturnCode = DialogResult.Abort
        Finally
            ' Runs in Finally so that on the separate-thread path the host always gets the
            ' closing proxy event, even when the dialog throws.
            m_Graph.ControlHost.StopModalDialog()
        End Try
    End Sub
End Class
