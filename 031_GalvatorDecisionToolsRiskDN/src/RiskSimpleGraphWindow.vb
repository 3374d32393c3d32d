Imports Galvator.DecisionTools.Core
Imports Galvator.DecisionTools.Graphing

''' -----------------------------------------------------------------------------
''' Project	 : RiskDN
''' Class	 : RiskSimpleGraphWindow
''' 
''' -----------------------------------------------------------------------------
''' <summary>
''' A simple window that displays a single graph.
''' </summary>
''' <remarks>
''' </remarks>
''' -----------------------------------------------------------------------------
#Region "Class RiskSimpleGraphWindow"
Partial Friend Class RiskSimpleGraphWindow
    Inherits Galvator.DecisionTools.Graphing.SimpleGraphWindow

    ''' <summary>
    ''' WithEvents: the settings handler runs only while this field refers to a Root.
    ''' </summary>
    Private WithEvents m_Root As Root

    ''' <summary>
    ''' Used by both the Help button and F1, so both open the same topic.
    ''' </summary>
    Private m_HelpContext As HelpContext

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Window is closing - reset the m_Root
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Private Sub RiskSimpleGraphWindow_FormClosed(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosedEventArgs)
        ' Clearing the field unhooks AppSettingsChanged, so Root no longer references this
        ' window.
        m_Root = Nothing
    End Sub

#Region " Handle Form Events "
    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Handle a click on the HELP button.
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Private Sub ButtonHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CommandHelp.Click
        Call Root.DisplayHelp(Me.m_HelpContext)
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
        ' GraphCtrl may hold no graph; then there is nothing to refresh.
        Dim l_Graph As Graph = Me.GraphCtrl.Graph
        If l_Graph IsNot Nothing Then
            ' ApplyDefaultSettingsToGraph restores defaults first, so user changes to this
            ' graph are replaced by the current settings.
            Root.ApplyDefaultSettingsToGraph(l_Graph, "DataViewer")
        End If
    End Sub

    ''' <summary>
    ''' Produces help when F1 is pressed.
    ''' </summary>
    ''' <param name="sender">Object that called this function.</param>
    ''' <param name="e">Handles F1 keypress</param>
    ''' <remarks></remarks>
    Private Sub Form_KeyDown(ByVal sender As System.Object, _
             ByVal e As System.Windows.Forms.KeyEventArgs)
        If (e.KeyCode = System.Windows.Forms.Keys.F1) Then
            ' Handled stops F1 from reaching the focused control.
            e.Handled = True
            Root.DisplayHelp(m_HelpContext)
        End If
    End Sub

#End Region
End Class
#End Region
