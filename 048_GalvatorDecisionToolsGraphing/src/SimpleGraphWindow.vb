Option Compare Binary
Option Explicit On
Option Strict On

Imports Galvator.DecisionTools.Core

''' <summary>Class that allows the graph to be shown in a window.</summary>
''' <remarks>
''' <para>By default, this window is resizable, minimizeable and
''' maximizeable.</para>
''' </remarks>
Public Class SimpleGraphWindow

    Private m_StringServer As StringServer
    Private m_ReportMenu As ContextMenuStrip

#Region "Construction"
    ''' <summary>Construction default constructor required for design surface support.</summary>
    Public Sub New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    ''' <summary>Construction to use for instances of this object.</summary>
    Public Sub New(ByVal p_AppContext As DecisionToolsContext, ByVal p_Graph As Galvator.DecisionTools.Graphing.Graph, _
                   ByVal p_InfoPanelEnabled As Boolean, ByVal p_WindowCaption As String)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        ' LocalizeForm reads Language and DefaultWindowCaption from m_AppContext, so the context
        ' must be stored before it runs. With the designer constructor it stays Nothing, and
        ' LocalizeForm is never called.
        m_AppContext = p_AppContext

        '/////////////////////////
        'Graph Tab
        '/////////////////////////
        Me.GraphCtrl.Graph = p_Graph
        Me.GraphCtrl.InfoPanelEnabled = p_InfoPanelEnabled

        'Set window text
        LocalizeForm()
        WinFormUtil.ScaleControlsForHighDPI(Me)
        ' This is set after LocalizeForm because LocalizeForm overwrites Text with the default
        ' caption. The caller's caption must be assigned last to take effect.
        Me.Text = p_WindowCaption
    End Sub
#End Region

#Region "Common Utility Functions"

    ''' <summary>Show the window at the specified location and non-modally.</summary>
    Public Sub ShowWindow(ByVal p_ParentWindow As IWin32Window, Optional ByVal p_StartLocation As Point = Nothing, Optional ByVal p_StartLocationIsCenterOfWindow As Boolean = True)
        ' An omitted Point is Point.Empty, so a requested location of exactly (0,0) is treated as
        ' none and the default start position is kept.
        If (Not p_StartLocation.IsEmpty) Then
            Dim x As Point = p_StartLocation
            If (p_StartLocationIsCenterOfWindow) Then
                ' This uses integer halving of the outer size. For example, a 700x500 window
                ' centred at (400,300) gets its top-left corner at (50,50).
                x.Offset(-Me.Size.Width \ 2, -Me.Size.Height \ 2)
                ' Only the left and top edges are clamped; the window can still extend past the
                ' right or bottom of the screen.
                If (x.X < 0) Then
                    x.X = 0
                End If
                If (x.Y < 0) Then
                    x.Y = 0
                End If
            End If
            MyBase.StartPosition = FormStartPosition.Manual
            Me.Location = x
        End If
        ' Show is bracketed by these two message-filter calls; keep them paired and in this order.
        Dtools.RestoreExcelCOMMessageFilter()
        Me.Show(p_ParentWindow)
        Dtools.UndoRestoreExcelCOMMessageFilter()
    End Sub

    ''' <summary>
    ''' This call and the one in FormClosed are paired notifications to the context. Both are
    ''' skipped when m_AppContext is Nothing.
    ''' </summary>
    Private Sub SimpleGraphWindow_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Shown
        ' Pass enabled status to Excel (disable toolbar but not menu item)
        If (m_AppContext IsNot Nothing) Then m_AppContext.ModelessFormShown(CType(Me, Form))
    End Sub

    Private Sub SimpleGraphWindow_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
        ' Pass enabled status to Excel (re-enable toolbar but not menu item)
        If (m_AppContext IsNot Nothing) Then m_AppContext.ModelessFormClosed(CType(Me, Form))
        If (m_ReportMenu IsNot Nothing) Then
            m_ReportMenu.Dispose()
            m_ReportMenu = Nothing
        End If
    End Sub

#End Region

#Region "Localization"

    ''' <summary>
    ''' Localize all strings on the form
    ''' </summary>
    Private Sub LocalizeForm()

        m_StringServer = Localization.CreateStringServer( _
            "Galvator.DecisionTools.Graphing.StringResources", _
            m_AppContext.Language, _
            GetType(DataViewerWindow).Assembly, _
            "SimpleGraphWindow_")

        ' Set window title bar text 
        Me.Text = m_AppContext.DefaultWindowCaption

        ' Set tooltips and button text
        ToolTips.SetToolTip(CommandHelp, m_StringServer.GetCommonString(CommonString.Help, Nothing, Nothing, Nothing))
        ToolTips.SetToolTip(CommandGraphOptions, m_StringServer.GetCommonString(CommonString.GraphOptions, Nothing, Nothing, Nothing))
        ToolTips.SetToolTip(CommandReportMenu, m_StringServer.GetCommonString(CommonString.NewReport, Nothing, Nothing, Nothing))
        CommandClose.Text = m_StringServer.GetCommonString(CommonString.Close, Nothing, Nothing, Nothing)

        ' Set fonts for all controls that do not say otherwise
        m_AppContext.ApplyRecommendedFontToFormControls(Me)

    End Sub

#End Region

#Region "Mouse Click"

    ''' <summary>Show graph options dialog</summary>
    Private Sub CommandGraphOptions_Click(ByVal sender As System.Object, _
                ByVal e As System.EventArgs) Handles CommandGraphOptions.Click

        If Not GraphCtrl.Graph Is Nothing Then
            GraphCtrl.Graph.ShowOptionsDialog()
        End If
    End Sub

    ''' <summary>Show report menu.</summary>
    Private Sub CommandReportMenu_Click(ByVal sender As System.Object, _
                    ByVal e As System.EventArgs) Handles CommandReportMenu.Click
        Dim theCommand As Control = CType(sender, Control)

        If GraphCtrl.Graph Is Nothing Then
            Return
        End If

        ' A new menu is built on every click, so it always reflects the graph's current state.
        Dim theContextMenu As ContextMenuStrip = GraphCtrl.Graph.CreateContextMenu(Nothing, True).ConvertToNETNativeContextMenu()
        If (m_ReportMenu IsNot Nothing) Then m_ReportMenu.Dispose()
        m_ReportMenu = theContextMenu

        System.Windows.Forms.SendKeys.SendWait("%")

        ' The menu opens 5 pixels inside the clicked button's top-left corner.
        theContextMenu.Show(theCommand, New Point(5, 5))
    End Sub

    ''' <summary>Close the dialog.</summary>
    Private Sub CommandClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CommandClose.Click
        Close()
    End Sub

#End Region 'Mouse Click

    Private Sub GraphCtrl_ChartInExcelRequest(ByVal sender As System.Object, _
                    ByVal r As System.EventArgs) Handles GraphCtrl.ChartInExcelRequest
        m_AppContext.ChartInExcel(GraphCtrl.Graph)
    End Sub

End Class
