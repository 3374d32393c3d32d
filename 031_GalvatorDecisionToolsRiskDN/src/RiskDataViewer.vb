' Runs the data viewer command: an options dialog picks an Excel range, the range becomes a data
' set, and the data set's size decides the display. If no variable is unsuppressed, only a message
' is shown. A single variable gets a simple graph window with the DataViewer graph defaults.
' Several variables open the full viewer window with settings built from the range and the saved
' viewer defaults.
Imports Galvator.DecisionTools.Core
Imports Galvator.DecisionTools.Graphing

''' -----------------------------------------------------------------------------
''' Project	 : RiskDN
''' Class	 : RiskDataViewer
''' 
''' -----------------------------------------------------------------------------
''' <summary>
'''     Data Viewer commands
''' </summary>
''' <remarks>
''' </remarks>
''' -----------------------------------------------------------------------------
Friend Class RiskDataViewer

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' UserCommand_ShowDataViewer
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Friend Shared Sub UserCommand_ShowDataViewer()
        Dim l_DataViewerOptions As New DataViewerOptions()
        ' If the dialog returns False, the command ends without building a data set.
        If l_DataViewerOptions.ShowDialog Then
            Dim l_DataSet As ExcelDataSet = l_DataViewerOptions.MakeDataSet()
            ' This tests unsuppressed variables, not Count, so a range whose variables are all
            ' suppressed stops here too.
            If l_DataSet.NumUnsuppressedVariables = 0 Then
                General.DisplayProgramMessage(GetResourceString("RiskDataViewer_Message_DataRangeContainsNoValues"))
                Return
            End If
            'Create a graph and display it.
            'copied from v5 Action_DataViewer code
            If l_DataSet.Count = 1 Then
                ' With Count = 1 and at least one unsuppressed variable, index 0 must be that
                ' unsuppressed variable.
                Dim l_Graph As DistributionGraph = DataViewerWindow.MakeSingleVariableGraph(l_DataSet(0), Root.AppContext)
                Root.ApplyDefaultSettingsToGraph(l_Graph, "DataViewer")
                Dim l_SimpleGraphWindow As New RiskSimpleGraphWindow(l_Graph, True, _
                    GetResourceString("RiskDataViewer_UnivariateMode_WindowCaption"), HelpContext.DataViewerWindow)
                l_SimpleGraphWindow.ShowWindow(ExcelUtil.ApplicationWin32Window(Root.ExcelApplication), Nothing, True)
            Else
                'create the settings
                Dim l_DataViewerSettings As _
                    New DataViewerSettings(l_DataSet, l_DataViewerOptions.ExcelRange, "X", Root.Risk.ApplicationSettings.DataViewerDefaults)

                'create and show the window
                Dim l_DataViewerWindow As New RiskDataViewerWindow()
                ' The window is owned by Excel's main window.
                l_DataViewerWindow.ShowWindow(l_DataSet, ExcelUtil.ApplicationWin32Window(Root.ExcelApplication), Root.AppContext, Nothing, l_DataViewerSettings)
            End If
        End If
    End Sub
End Class
