' Wraps a Graph for a COM host that owns a native window. The host calls UpdateControl to render
' into a temp file, or Draw to paint straight into the window. Both return flags that say what
' changed. MouseEventOccurred turns the host's numeric button state into a MouseEventArgs and
' passes it to the shared mouse handling in the base class. Going the other way, graph events,
' modal dialogs, help requests and copy/chart requests reach the host by late-bound calls on the
' callback object supplied at construction. If that object is Nothing, all of those notifications
' are silently skipped.
Option Explicit On
Option Strict On

Imports System.Diagnostics.CodeAnalysis
Imports System.Runtime.InteropServices
Imports System.Threading

''' <include file='XMLComments.xml' path='.//Class[@name="COMHostInterface"]/ClassRemarks/*'/>
<ClassInterface(ClassInterfaceType.AutoDual)> _
<SuppressMessage("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
Public Class COMHostInterface : Inherits GraphHostInterface

    ''' <summary>
    ''' These are command codes for the HtmlHelp call. DisplayContextHelp first tries a context-id
    ''' lookup and falls back to showing the table of contents.
    ''' </summary>
    Const HH_DISPLAY_TOC As Integer = 1
    Const HH_HELP_CONTEXT As Integer = 15

    ''' <summary>
    ''' Late-bound host object. Every notification goes through its single method
    ''' GraphHostInterfaceCallback, with the event name as the first argument and the payload after
    ''' it.
    ''' </summary>
    Private m_WrapperCallbackObject As Object
    ''' <summary>
    ''' When True, modal dialogs run on a new thread and the host is told to show a proxy while they
    ''' run. When False, they run synchronously on the caller's thread.
    ''' </summary>
    Private m_UseSeparateThreadForModalDialogs As Boolean

    ''' <summary>
    ''' Binds to the ANSI entry point. VBByRefStr marshals the path as a by-reference VB string, so
    ''' the declaration must keep ByRef.
    ''' </summary>
    Private Declare Function HtmlHelp Lib "Hhctrl.ocx" Alias "HtmlHelpA" ( _
        ByVal hWndCaller As Integer, _
        <MarshalAs(UnmanagedType.VBByRefStr)> ByRef pszFile As String, _
        ByVal uCommand As Integer, _
        ByVal dwData As Integer) As Integer

    ''' <include file='XMLComments.xml' path='.//Member[@name="COMHostInterface_Constructor"]/*'/>
    Public Sub New( _
        ByVal p_Graph As Graph, _
        ByVal p_Hwnd As Integer, _
        ByVal p_UseSeparateThreadForModalDialogs As Boolean, _
        ByVal p_WrapperCallbackObject As Object)

        ' The base constructor throws if the graph is Nothing or already has a host, and it
        ' registers this object as the graph's host.
        MyBase.New(p_Graph, p_Hwnd)

        m_UseSeparateThreadForModalDialogs = p_UseSeparateThreadForModalDialogs
        m_WrapperCallbackObject = p_WrapperCallbackObject

        ' Turns on themed rendering for the WinForms dialogs and menus the graph may show inside
        ' this host process.
        Application.EnableVisualStyles()

    End Sub

    '----------------------
    'Since we are doing Dipose(True) in our codeGen class we KNOW we got called
    'from the native ControlHost mechanism.
    'So do not call GC.SuppressFinalize(Me).
    '----------------------
    ''' <include file='XMLComments.xml' path='.//Member[@name="COMHostInterface_Dispose"]/*'/>
    Public Overrides Sub Dispose()
        ' Errors are swallowed so the callback reference is still dropped even if base disposal
        ' fails partway.
        On Error Resume Next
        MyBase.Dispose()

        m_WrapperCallbackObject = Nothing
        On Error GoTo 0

    End Sub

    ''' <include file='XMLComments.xml' path='.//Member[@name="COMHostInterface_UpdateControl"]/*'/>
    <SuppressMessage("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
    Public Function UpdateControl( _
                                ByVal p_TempFilePath As String, _
                                ByVal p_GraphWidth As Integer, _
                                ByVal p_GraphHeight As Integer, _
                                ByVal p_InfoPanelWidth As Integer, _
                                ByRef p_Cursor As ControlCursor) _
                                As UpdateFlags

        ' Starts with no flags set. Each section below ORs in the bits for what it changed.
        Dim retVal As UpdateFlags = CType(0, UpdateFlags)

        CheckIfDisposed()

        Dim p_NewSize As Rectangle = New Rectangle(0, 0, p_GraphWidth, p_GraphHeight)

        ' The graph is redrawn if it has any dirt or if the requested size differs from its last
        ' layout. For example, a clean graph last laid out at 400x300 and now asked for 500x300 is
        ' still redrawn.
        If m_Graph.HasDirt(DirtyState.All) OrElse Not m_Graph.LayoutRect.Equals(p_NewSize) Then
            ' The dirt must be captured before drawing, because drawing is expected to clear it.
            Dim redrawCausedByCalculationFlag As Boolean = _
                m_Graph.HasDirt(DirtyState.Calculation) Or _
                m_Graph.HasDirt(DirtyState.Layout)

            Dim graphChanged As Boolean = _
                m_Graph.DrawToHostControlTempFile(p_TempFilePath, p_NewSize)

            ' The host is told about an external change only when a calculation or layout change
            ' actually altered the image. A redraw caused purely by resizing sets only
            ' ImageChanged.
            If graphChanged And (redrawCausedByCalculationFlag) Then
                retVal = retVal Or UpdateFlags.RaiseExternalChangeEvent
            End If

            retVal = retVal Or UpdateFlags.ImageChanged
        End If


        ' When the graph shows an error, the info panel is not refreshed and the cursor falls back
        ' to the default.
        If Not m_Graph.ErrorText = "" Then
            retVal = retVal Or UpdateFlags.ErrorDisplayed

            p_Cursor = ControlCursor.DefaultCursor
        Else
            ' The info panel is updated only when a legend exists. InfoPanelChanged is reported
            ' only if the legend says its content changed at the given width.
            If Not m_Graph.Legend Is Nothing AndAlso _
                m_Graph.Legend.HostControlUpdate(p_InfoPanelWidth) Then

                retVal = retVal Or UpdateFlags.InfoPanelChanged
            End If

            ' Returns the cursor most recently set by mouse handling in the base class.
            p_Cursor = m_Cursor
        End If

        Return retVal

    End Function

    '
    ' Returns true if graph was changed
    '
    ''' <include file='XMLComments.xml' path='.//Member[@name="COMHostInterface_Draw"]/*'/>
    <SuppressMessage("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
    Public Function Draw( _
                                ByVal p_Left As Integer, _
                                ByVal p_Top As Integer, _
                                ByVal p_Width As Integer, _
                                ByVal p_Height As Integer, _
                                ByVal p_DrawOnlyIfChanged As Boolean) _
                                As Boolean

        CheckIfDisposed()

        Dim newSize As Rectangle = _
            New Rectangle(p_Left, p_Top, p_Width, p_Height)
        ' With p_DrawOnlyIfChanged set, a clean graph at an unchanged rectangle is not painted and
        ' False is returned. Unlike UpdateControl, the rectangle here includes the left/top
        ' offset.
        If p_DrawOnlyIfChanged AndAlso Not m_Graph.HasDirt(DirtyState.All) AndAlso m_Graph.LayoutRect.Equals(newSize) Then
            Return False
        End If

        ' Captured before drawing for the same reason as in UpdateControl.
        Dim redrawCausedByCalculationFlag As Boolean = _
            m_Graph.HasDirt(DirtyState.Calculation) Or _
            m_Graph.HasDirt(DirtyState.Layout)

        ' Paints directly into the host window through a Graphics created from its handle, and
        ' disposes that Graphics immediately after drawing.
        Dim g As Drawing.Graphics = Drawing.Graphics.FromHwnd(New IntPtr(m_Hwnd))
        Dim graphChanged As Boolean = m_Graph.DrawToHostControl(g, newSize)
        g.Dispose()

        ' True only when calculation or layout dirt led to a visible change, which matches the
        ' RaiseExternalChangeEvent rule in UpdateControl.
        Return redrawCausedByCalculationFlag And graphChanged

    End Function

    ''' <include file='XMLComments.xml' path='.//Member[@name="COMHostInterface_MouseEventOccurred"]/*'/>
    <SuppressMessage("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
    Public Sub MouseEventOccurred( _
        ByVal whichEvent As MouseEventType, _
        ByVal vb6ButtonState As Integer, _
        ByVal x As Single, _
        ByVal y As Single)

        Dim localHitRegion As Graphing.Layout.LayoutRegion = Nothing

        Dim mouseEventArgs As System.Windows.Forms.MouseEventArgs = _
            New System.Windows.Forms.MouseEventArgs( _
                ConvertVB6ButtonState(vb6ButtonState), _
                1, _
                CInt(x), _
                CInt(y), _
                0)

        HandleMouseEvent(whichEvent, mouseEventArgs)

    End Sub

    ''' <summary>
    ''' Maps the host's button codes: 0 is none, 1 is left, 2 is right. Any other value, such as a
    ''' combined or middle-button code, becomes None, so it is never treated as a right-click.
    ''' </summary>
    Private Function ConvertVB6ButtonState(ByVal vb6ButtonState As Object) As MouseButtons
        Select Case CInt(vb6ButtonState)
            Case 0
                Return MouseButtons.None
            Case 1
                Return MouseButtons.Left
            Case 2
                Return MouseButtons.Right
            Case Else
                ' Here we can deal with other mouse buttons or throw exceptions
                Return MouseButtons.None
        End Select
    End Function
    Friend Overrides Sub StartModalDialog(ByVal p_ExecutionFunctionPtr As Threading.ThreadStart)
        ' On the separate-thread path the dialog starts first, then the host is told to display
        ' its proxy. StopModalDialog must be called when the dialog ends so the proxy is removed.
        If m_UseSeparateThreadForModalDialogs Then
            Dim shell As New Thread(p_ExecutionFunctionPtr)
            shell.Start()
            RaiseDisplayProxyModalDialogEvent(True)
        Else
            p_ExecutionFunctionPtr.Invoke()
        End If
    End Sub

    ''' <summary>
    ''' Only the separate-thread path showed a proxy, so only that path needs to retract it.
    ''' </summary>
    Friend Overrides Sub StopModalDialog()
        If m_UseSeparateThreadForModalDialogs Then
            RaiseDisplayProxyModalDialogEvent(False)
        End If
    End Sub

    ''' <include file='XMLComments.xml' path='.//Member[@name="COMHostInterface_RaiseEditTextEvent"]/*'/>
    Friend Overrides Sub RaiseEditTextEvent(ByVal p_EditTextHostEvent As EditTextHostEvent)
        ' Each Raise and On method follows this same pattern. With no callback object the event is
        ' dropped, and any exception thrown by the late-bound call propagates to the caller.
        If Not m_WrapperCallbackObject Is Nothing Then
            CallByName(m_WrapperCallbackObject, _
                    "GraphHostInterfaceCallback", _
                    CallType.Method, _
                "EditTextEvent", p_EditTextHostEvent)
        End If
    End Sub

    ''' <include file='XMLComments.xml' path='.//Member[@name="COMHostInterface_RaiseContextMenuEvent"]/*'/>
    Friend Overrides Sub RaiseContextMenuEvent(ByVal p_ContextMenuHostEvent As ContextMenuHostEvent)
        If Not m_WrapperCallbackObject Is Nothing Then
            CallByName(m_WrapperCallbackObject, _
                        "GraphHostInterfaceCallback", _
                        CallType.Method, _
                        "ContextMenuEvent", p_ContextMenuHostEvent)
        End If
    End Sub

    ''' <include file='XMLComments.xml' path='.//Member[@name="COMHostInterface_RaiseCurveRemovedEvent"]/*'/>
    Friend Overrides Sub RaiseCurveRemovedEvent(ByVal p_CurveIndex As Integer)
        If Not m_WrapperCallbackObject Is Nothing Then
            CallByName(m_WrapperCallbackObject, _
                        "GraphHostInterfaceCallback", _
                        CallType.Method, _
                    "CurveRemovedEvent", p_CurveIndex)
        End If
    End Sub

    ''' <summary>
    ''' Private because only StartModalDialog and StopModalDialog drive the proxy. True means the
    ''' dialog is starting and False means it has finished.
    ''' </summary>
    Private Sub RaiseDisplayProxyModalDialogEvent(ByVal p_BeingShown As Boolean)
        If Not m_WrapperCallbackObject Is Nothing Then
            CallByName(m_WrapperCallbackObject, _
                        "GraphHostInterfaceCallback", _
                        CallType.Method, _
                    "DisplayProxyModalDialogEvent", p_BeingShown)
        End If
    End Sub

    ''' <include file='XMLComments.xml' path='.//Member[@name="COMHostInterface_RaiseScalingZoomEvent"]/*'/>
    Friend Overrides Sub RaiseScalingZoomEvent(ByVal p_Starting As Boolean)
        If Not m_WrapperCallbackObject Is Nothing Then
            CallByName(m_WrapperCallbackObject, _
                            "GraphHostInterfaceCallback", _
                            CallType.Method, _
                        "ScalingZoomEvent", p_Starting)
        End If
    End Sub

    ''' <include file='XMLComments.xml' path='.//Member[@name="COMHostInterface_OnCopyGraphAndInfoPanel"]/*'/>
    Friend Overrides Sub OnCopyGraphAndInfoPanel()
        If Not m_WrapperCallbackObject Is Nothing Then
            CallByName(m_WrapperCallbackObject, _
                            "GraphHostInterfaceCallback", _
                            CallType.Method, _
                        "CopyGraphAndInfoPanel")
        End If
    End Sub

    ''' <include file='XMLComments.xml' path='.//Member[@name="COMHostInterface_OnChartInExcelRequest"]/*'/>
    Friend Overrides Sub OnChartInExcelRequest()
        If Not m_WrapperCallbackObject Is Nothing Then
            CallByName(m_WrapperCallbackObject, _
                            "GraphHostInterfaceCallback", _
                            CallType.Method, _
                    "ChartInExcelRequest")
        End If
    End Sub

    ''' <include file='XMLComments.xml' path='.//Member[@name="COMHostInterface_DisplayContextHelp"]/*'/>
    <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1018:MarkAttributesWithAttributeUsage")> _
    Friend Overrides Sub DisplayContextHelp(ByVal p_HelpContextString As String)
        Dim helpContext As Integer = 0

        ' With no help file configured, the host is not asked for a context id at all.
        If m_HelpFilePath = "" Then Exit Sub

        ' The host maps the graph's string context to a numeric help id. A return of 0, or having
        ' no callback, means no specific topic is requested.
        If Not m_WrapperCallbackObject Is Nothing Then
            helpContext = CInt(CallByName(m_WrapperCallbackObject, _
                            "GraphHostInterfaceCallback", _
                            CallType.Method, _
                    "ContextHelpRequestEvent", p_HelpContextString))
        Else
            helpContext = 0
        End If

        ' Dir returns an empty string when the file is missing. In that case a localized message
        ' naming the path is shown and HtmlHelp is never called.
        If Dir(m_HelpFilePath) = "" Then
            StringUtilities.DisplayProgramMessage( _
                m_Graph.GetString("ExceptionMessage_HelpFileDoesNotExist", m_HelpFilePath))
            Exit Sub
        End If

        Dim result As Integer
        ' A specific topic is tried first. A nonzero result means the help window opened, so the
        ' table-of-contents fallback is skipped.
        If Not helpContext = 0 Then
            result = HtmlHelp(0, m_HelpFilePath, HH_HELP_CONTEXT, CInt(helpContext))
            If Not result = 0 Then Exit Sub
        End If

        ' Reached when there is no context id or the topic lookup failed, and opens the help file
        ' at its table of contents.
        result = HtmlHelp(0, m_HelpFilePath, HH_DISPLAY_TOC, 0)
    End Sub

End Class
