Imports Galvator.DecisionTools.Core
Imports Galvator.DecisionTools.Graphing

''' -----------------------------------------------------------------------------
''' Project	 : RiskDN
''' Class	 : RiskDataViewerWindow
''' 
''' -----------------------------------------------------------------------------
''' <summary>
'''     Standard @RISK DataViewer window
''' </summary>
''' <remarks>
''' </remarks>
''' -----------------------------------------------------------------------------
Partial Friend Class RiskDataViewerWindow
    Inherits Galvator.DecisionTools.Graphing.DataViewerWindow

    ''' <summary>
    ''' m_Root takes whatever SelfRef holds now; if Root has been disposed it is Nothing and
    ''' this window never gets AppSettingsChanged.
    ''' </summary>
    Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        m_Root = Root.SelfRef
    End Sub

    ''' <summary>
    ''' WithEvents: assigning this field hooks m_Root_AppSettingsChanged, and setting it to
    ''' Nothing unhooks it.
    ''' </summary>
    Private WithEvents m_Root As Root

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Window is closing - reset the m_Root
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Private Sub RiskDataViewerWindow_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Unhooking here means a closed window is no longer refreshed on settings changes and
        ' Root's event no longer references it.
        m_Root = Nothing
    End Sub

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    '''     The graph has been dragged out of the control window.  If appropriate for
    '''     your application, bring up a new window and place the graph in it.  The 
    '''     default implementation here does just that, and should work for most
    '''     applications.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    ''' -----------------------------------------------------------------------------
    Private Sub RiskDataViewerWindow_GraphDragEvent(ByVal sender As Object, ByVal e As Galvator.DecisionTools.Graphing.DataViewerWindow.DataViewDragDropEventArgs) Handles MyBase.GraphDragEvent
        'copied from Action_DataViewer in v5.
        Dim l_SimpleGraphWindow As New RiskSimpleGraphWindow(e.Graph, True, _
            GetResourceString("RiskDataViewer_UnivariateMode_WindowCaption"), HelpContext.DataViewerWindow)
        ' The new window opens where the graph was dropped and is owned by Excel's main
        ' window.
        l_SimpleGraphWindow.ShowWindow(ExcelUtil.ApplicationWin32Window(Root.ExcelApplication), e.Location, True)
    End Sub

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' App setting changed
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Private Sub m_Root_AppSettingsChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_Root.AppSettingsChanged
        ' A settings change rebuilds the whole viewer, not just the current graph.
        UpdateWindow(True)
    End Sub

    Protected Overrides Sub ApplyDefaultGraphSettings(ByVal p_Graph As Galvator.DecisionTools.Graphing.Graph)
        ' Every graph the viewer creates goes through the same "DataViewer" defaults as the
        ' single-variable window.
        Root.ApplyDefaultSettingsToGraph(p_Graph, "DataViewer")
    End Sub

    'this one is implemented in RiskDN
    Protected Overrides Function CumulativeDescendingPercentilesQuery() As Boolean
        Return Root.Risk.ApplicationSettings.CumulativeDescendingPercentiles
    End Function

    Private Sub ButtonHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CommandHelp.Click
        Call Root.DisplayHelp(HelpContext.DataViewerWindow)
    End Sub

    ''' <summary>
    ''' Storing the blob here is what lets the next viewer, built in UserCommand_ShowDataViewer,
    ''' read it back as DataViewerDefaults.
    ''' </summary>
    Private Sub RiskDataViewerWindow_ApplicationDefaultsChanged(ByVal sender As System.Object, ByVal e As Galvator.DecisionTools.Graphing.DataViewerWindow.DataViewerApplicationDefaultsChangedEventArgs) Handles MyBase.ApplicationDefaultsChanged
        'save in AppSettings
        Root.Risk.ApplicationSettings.DataViewerDefaults = e.SerializationBlob
    End Sub

    Private Sub Form_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' KeyPreview is True in the designer, so the form sees F1 before the focused control;
        ' Handled stops it going further.
        If (e.KeyCode = System.Windows.Forms.Keys.F1) Then
            e.Handled = True
            Root.DisplayHelp(HelpContext.DataViewerWindow)
        End If
    End Sub
End Class
