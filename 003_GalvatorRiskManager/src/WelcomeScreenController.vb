' Three controllers connect views to the shared g_Context for preferences, telemetry, simulation
' results and dialog display. WelcomeScreenController fills a modal welcome dialog with recently
' run workbook paths and three localized help links, saves the show-at-startup choice, and opens
' whichever workbook or help resource is clicked. FitCopulaResultWindowController passes either
' saved fit information or freshly computed fit results to its window and handles graph drags,
' spreadsheet writes, Excel charting and returning to the fit dialog.
' WhatIfAnalysisDataMultiWindowController sets up a grid of multi-way recalculation results, caps
' its size, and rebuilds it when the chosen simulation or output changes.
Imports Galvator.DT
Imports Galvator.DT.XLUtil
Imports Galvator.DT.CoreUI
Imports Galvator.DT.Core
Imports Galvator.Risk.Main
Imports Galvator.Risk.MainUI
Imports Galvator.Risk.ModelUI
Imports Galvator.Risk.ResultsUI

Friend Class WelcomeScreenController
    Inherits DialogController

    Private WithEvents m_View As IWelcomeScreen
    Private m_FilePaths As List(Of String)
    Private m_HelpResources As List(Of String)

    ''' <summary>
    ''' The form is created in a Using block, so it is disposed once the modal dialog returns; the
    ''' constructor has already filled the view by the time DisplayDialog runs.
    ''' </summary>
    Public Shared Sub Display()
        Using l_Form As New WelcomeScreen(g_Context)
            Dim l_Controller As New WelcomeScreenController(l_Form)
            l_Controller.DisplayDialog()
        End Using
    End Sub

    Public Sub New(ByVal p_Form As WelcomeScreen)
        MyBase.New(p_Form)
        ' m_View must be assigned before UpdateDialog, because UpdateDialog writes the title and
        ' lists into the view.
        m_View = p_Form
        UpdateDialog()
    End Sub

    Private Sub DisplayDialog(Optional ByVal p_Position As FormPosition = Nothing)
        g_Context.Telemetry.RecordEvent_WelcomeScreen_Display()

        g_Context.DisplayModalDialog(Me, Nothing, p_Position)
    End Sub

    ''' <summary>
    ''' Both lists are rebuilt from scratch on each call. The recent-workbook copy is what
    ''' SelectedLinkClick later tests link text against, so it always matches what the view was last
    ''' given.
    ''' </summary>
    Public Sub UpdateDialog()
        m_FilePaths = New List(Of String)
        For Each l_String As String In g_Context.RecentlyRunWorkbooks.List
            m_FilePaths.Add(l_String)
        Next

        ' The order matters: SelectedLinkClick matches positions 0, 1 and 2 to help, the getting
        ' started guide and support.
        m_HelpResources = New List(Of String) From
        {
            Localizer.MiscText("HelpReference"),
            Localizer.MiscText("GettingStartedGuide"),
            Localizer.MiscText("TechnicalSupport")
        }

        With m_View
            .RecentFilesTitle = Localizer.MiscText("RecentlySimulatedGuide")
            .UpdateDialogState(m_FilePaths, m_HelpResources, g_Context.Preferences.ShowWelcomeScreenAtStartup)
        End With
    End Sub

    Private Sub ShowAtStartupChecked(ByVal p_ShowAtStartup As Boolean) Handles m_View.ShowAtStartupChecked
        ' The preference is written and the dialog refreshed only when the value really changes,
        ' which also stops repeated refreshes if UpdateDialogState raising this event again sets
        ' the checkbox.
        If (g_Context.Preferences.ShowWelcomeScreenAtStartup <> p_ShowAtStartup) Then
            g_Context.Preferences.ShowWelcomeScreenAtStartup = p_ShowAtStartup
            UpdateDialog()
        End If
    End Sub

    ''' <summary>
    ''' Link text is checked against the recent file list first, so text matching both a file path
    ''' and a help caption is treated as a file. Any exception, including one from a help launch, is
    ''' reported with the file-not-found message built from the link text.
    ''' </summary>
    Private Sub SelectedLinkClick(ByVal p_SelectedLink As String) Handles m_View.SelectedLinkClick
        Try
            If m_FilePaths.Contains(p_SelectedLink) Then 'A File
                ' The link is accepted if it is an existing local file or WebUtil reports it
                ' reachable within the 30000 limit; otherwise the thrown FileNotFoundException
                ' goes to the Catch below.
                If Not (IO.File.Exists(p_SelectedLink) OrElse WebUtil.IsReachableWebHost(p_SelectedLink, 30000)) Then
                    Throw New IO.FileNotFoundException(Nothing, p_SelectedLink)
                End If
                'This is a .xlsx file
                CloseTemporarily(Sub()
                                     ' Setting DialogResult to OK on the modal form ends the
                                     ' welcome dialog after the workbook opens; if Open throws
                                     ' first, the result stays unset and the Catch reports the
                                     ' error.
                                     g_Context.ExcelApplication.Workbooks.Open(p_SelectedLink)
                                     Form.DialogResult = DialogResult.OK
                                 End Sub)
            Else 'A Help Resource
                Select Case p_SelectedLink
                    Case m_HelpResources(0)
                        ResourcesMenuCommands.DisplayHelp()
                    Case m_HelpResources(1)
                        ResourcesMenuCommands.DisplayGettingStartedGuide()
                    Case m_HelpResources(2)
                        Process.Start(WebUtil.GetHTTP(GalvatorHTTP.Support,
                                                      g_Context.Language, False))
                    Case Else
                        ' Any other link text is passed straight to Process.Start.
                        Process.Start(p_SelectedLink)
                End Select
            End If
        Catch ex As Exception
            Dim l_Exc As String = g_Context.CommonString(CommonString.FileNotFound, p_SelectedLink)

            g_Context.DisplayAppException(ex, l_Exc)
        End Try
    End Sub
End Class

''' <summary>
''' Two constructors fill the same window type: one from saved fit information, one from a fresh fit
''' run with its input, results and a flag for a long run. m_FitDefinition is kept so the user can
''' return to the fit dialog with the same settings.
''' </summary>
Friend Class FitCopulaResultWindowController
    Inherits WindowController
    Private WithEvents m_View As IFitCopulaResultWindow
    Private m_FitDefinition As CopulaFitDefinition

    Public Sub New(p_FitDefinition As CopulaFitDefinition, fitInfo As SavedCopulaFitInformation)
        MyBase.New(New FitCopulaResultWindow(g_Context), True)
        m_FitDefinition = p_FitDefinition
        m_View = Form
        m_View.PassSavedFitInfo(fitInfo)
    End Sub

    Public Sub New(p_FitDefinition As CopulaFitDefinition, p_FitInput As CopulaFitInput, p_FitResults As List(Of CopulaFitResult), p_FitTookLongTime As Boolean)
        MyBase.New(New FitCopulaResultWindow(g_Context), True)
        m_FitDefinition = p_FitDefinition
        m_View = Form
        m_View.PassFitInput(p_FitInput, p_FitResults, p_FitTookLongTime)
    End Sub
    Protected Overrides Sub OnFormClosed()
        MyBase.OnFormClosed()
        ' Clearing m_View also detaches its WithEvents handlers, so the closed form raises no
        ' further events here.
        m_View = Nothing
    End Sub

    Private Shadows Sub GraphDragOccurred(p_Graph As Graphing.Graph, p_FormCaption As String,
                                          p_Location As System.Drawing.Point) Handles m_View.GraphDragOccurred
        ' A graph dragged out of the results becomes its own single-graph window at the drop
        ' point, captioned with the text the view supplies.
        Dim l_Controller As New DataViewerSingleGraphWindowController(p_Graph)
        Dim l_FormPos = New FormPosition(p_Location, False, 1.0)
        l_Controller.Form.Text = p_FormCaption
        l_Controller.Display(l_FormPos)
    End Sub

    Private Shadows Sub WriteToSpreadsheet(p_Copula As Copula) Handles m_View.WriteToSpreadsheet
        ' Telemetry is recorded only when the write dialog returns True. A telemetry failure goes
        ' to the debug log and is never shown to the user, so it cannot undo or interrupt the
        ' write.
        If WriteToSpreadsheetDialogController.Display(p_Copula) Then
            Try
                g_Context.Telemetry.RecordEvent_FitCopulaResults_WriteFunction(p_Copula.CopulaType.ToString)
            Catch ex As Exception
                g_Context.DebugLog.WriteText("Error writing telemetry: " & ex.Message)
            End Try
        End If
    End Sub

    Private Shadows Sub ChartInExcel(p_Graph As Graphing.Graph) Handles m_View.ChartInExcel
        Try
            ' Charting errors are shown to the user instead of escaping the event handler.
            p_Graph.ChartInExcelInteractive(Form)
        Catch ex As Exception
            g_Context.DisplayAppException(ex, "Chart in Excel failed.")
        End Try
    End Sub

    Private Sub m_View_GoBackToFitCopulaDialog() Handles m_View.GoBackToFitCopulaDialog
        ' The window is closed before the fit dialog is reopened with the stored definition.
        CloseWindow()
        'reopen Fit Copula dialog, with same FitDefinition
        Manager.CorrelationCommands.DisplayFitCopulaDialog(m_FitDefinition)
    End Sub

End Class

''' <summary>
''' Shows multi-way what-if recalculations as a grid: a fixed rank column, fixed output columns,
''' then one column per input, with rows and columns capped and a note added when a cap is hit.
''' </summary>
Friend Class WhatIfAnalysisDataMultiWindowController
    Inherits SimResultWindowController

    Private WithEvents m_View As MainUI.IWhatIfAnalysisDataMultiWindow

    Public Sub New()
        MyBase.New(New WhatIfAnalysisDataMultiWindow(g_Context), True)
        m_View = Form

        ' The filter, explore, overlay and settings buttons are hidden. The simulation selector is
        ' enabled only for more than one completed simulation, and with no "all" option the index
        ' always names a single simulation. The first selected output is SimulatedOutputResult(0),
        ' so at least one simulated output must exist.
        With m_View
            With .WindowConfiguration
                .FilterButtonVisible = False
                .ExploreButtonVisible = False
                .OverlayButtonVisible = False
                .SettingsButtonVisible = False
                .MultipleSimsEnabled = (g_Context.SimulationResults.NumCompletedSimulations > 1)
                .MultipleSimsSelectedIndex = 0
                .MultipleSimsAllOptionAvailable = False

                .GeneralFields = New Main.RiskFieldInfoCollection("General", "General")
                .GeneralFields.Add(New Main.RiskFieldInfo(g_Context, RiskFieldCommonType.Rank) With {.IsFixed = True, .CellBackColor = Color.Beige})
                .OutputFields = New Main.RiskFieldInfoCollection("Output", Localizer.GridColumnHeader("DXGridMulti", "Output"))
                With .OutputFields
                    ' Output Value and PercentChange columns are fixed and right-aligned; the
                    ' matching input columns cannot be shown or hidden by the user.
                    .Add(New Main.RiskFieldInfo("Value", Localizer.GridColumnHeader("DXGridMulti", "Value")) With
                         {.IsFixed = True, .Width = 100, .HeaderHorzAlignment = Galvator.DT.CoreUI.PalFieldHorzAlignment.Far, .CellHorzAlignment = Galvator.DT.CoreUI.PalFieldHorzAlignment.Far})
                    .Add(New Main.RiskFieldInfo("PercentChange", Localizer.GridColumnHeader("DXGridMulti", "PercentChange")) With
                         {.IsFixed = True, .Width = 100, .HeaderHorzAlignment = Galvator.DT.CoreUI.PalFieldHorzAlignment.Far, .CellHorzAlignment = Galvator.DT.CoreUI.PalFieldHorzAlignment.Far})
                End With
                .InputFields = New Main.RiskFieldInfoCollection("Input", Localizer.GridColumnHeader("DXGridMulti", "Input"))
                With .InputFields
                    .Add(New Main.RiskFieldInfo("Value", Localizer.GridColumnHeader("DXGridMulti", "Value")) With {.AllowShowHide = False, .Width = 100})
                    .Add(New Main.RiskFieldInfo("PercentChange", Localizer.GridColumnHeader("DXGridMulti", "PercentChange")) With {.AllowShowHide = False, .Width = 100})
                End With
            End With

            ' Initialize to a display 
            .SelectedOutput = g_Context.SimulationResults.SimulatedOutputResult(0)
        End With
    End Sub

#Region "Form Updates"
    Protected Overrides Sub OnFormLoad()
        MyBase.OnFormLoad()

        UpdateWindowInternal()
    End Sub

    Protected Overrides Sub OnFormClosed()
        MyBase.OnFormClosed()

        m_View = Nothing
    End Sub

    Public Overrides Sub UpdateWindow()
        MyBase.UpdateWindow()

        UpdateWindowInternal()
    End Sub

    ''' <summary>
    ''' The selected output is fetched again for the selected simulation, keeping its item index;
    ''' the grid size is capped and the state pushed to the view. Only a True flag forces an
    ''' immediate repaint, and no caller here passes it.
    ''' </summary>
    Private Sub UpdateWindowInternal(Optional p_IsLiveUpdateRequest As Boolean = False)
        Dim l_NumCompletedSimulations = g_Context.SimulationResults.NumCompletedSimulations

        With m_View
            With .WindowConfiguration
                .FilterActive = g_Context.SimulationResults.HasActiveFilter
                .MultipleSimsEnabled = l_NumCompletedSimulations > 1
                ' With one simulation the index goes back to 0, so the output lookup and the
                ' recalculation count both refer to it.
                If Not .MultipleSimsEnabled Then .MultipleSimsSelectedIndex = 0

                If (.MultipleSimsSelectedIndex >= 0) Then
                    m_View.SelectedOutput = g_Context.SimulationResults.SimulatedOutputResult(m_View.SelectedOutput.ItemIndex,
                                                                                              .MultipleSimsSelectedIndex)
                End If

                ' Example: 2,500,000 recalcs give 1,000,000 rows and a warning citing "1,000,000"
                ' plus a newline; 20,000 inputs give 16,000 columns and a second warning. Both
                ' warnings are joined into GeneralFields.Note, which stays empty when neither cap
                ' is exceeded.
                Dim l_NumRecalcMax = 1000000
                Dim l_NumColMax = 16000
                Dim l_NumRecalc = g_Context.SimulationResults.WhatIfAnalysis.NumMultiWayRecalcs(.MultipleSimsSelectedIndex)
                Dim l_NumInputs = g_Context.SimulationResults.WhatIfAnalysis.NumMultiWayInputs
                Dim numRecalcNote = If(l_NumRecalc > l_NumRecalcMax,
                                       PalTable.Message(g_Context, PalTableMessage.Results_NumRecalcsWarning, l_NumRecalcMax.ToString("N0")) & Environment.NewLine, "")
                Dim numInputsNote = If(l_NumInputs > l_NumColMax,
                                       PalTable.Message(g_Context, PalTableMessage.Results_NumInputsWarning, l_NumColMax.ToString("N0")), "")

                ' With the fields set in the constructor this is 1 + 2 = 3 (rank, then output
                ' Value and PercentChange); input columns come after these.
                .NumPredefinedGridColumns = .GeneralFields.Count + .OutputFields.Count
                .NumGridRows = Math.Min(l_NumRecalc, l_NumRecalcMax)
                .NumGridColumns = Math.Min(l_NumInputs, l_NumColMax)
                .GeneralFields.Note = numRecalcNote & numInputsNote

                '"rank" by default is hidden in windowconfig.xml. We wish to show it in this window however,
                'so we will change it's caption so it show "Rank"
                .GeneralFields(Main.RiskFieldCommonType.Rank).Caption = Localizer.GridColumnHeader("DXGridMulti", "Rank")

            End With

            .UpdateWindowState()

            If p_IsLiveUpdateRequest Then
                Form.Refresh()
            End If
        End With
    End Sub

    Public Overrides Function SimulationUpdate(ByVal p_State As SimulationStateChange) As Boolean
        Return False
    End Function

#End Region

#Region "Event Handlers"
    Private Sub ActiveSimulationChanged(p_SimIndex As Integer) Handles m_View.ActiveSimulationChanged
        ' The window is rebuilt only when the chosen simulation actually changes.
        If (m_View.WindowConfiguration.MultipleSimsSelectedIndex <> p_SimIndex) Then
            m_View.WindowConfiguration.MultipleSimsSelectedIndex = p_SimIndex
            UpdateWindowInternal()
        End If
    End Sub

    Private Sub SelectedOutputChanged(p_SimResult As Main.SimulatedOutput) Handles m_View.SelectedOutputChanged
        ' An output counts as changed if either its item index or its simulation index differs;
        ' otherwise no rebuild happens.
        If (m_View.SelectedOutput.ItemIndex <> p_SimResult.ItemIndex) Or (m_View.SelectedOutput.SimulationIndex <> p_SimResult.SimulationIndex) Then
            m_View.SelectedOutput = p_SimResult
            UpdateWindowInternal()
        End If
    End Sub

    Public Shadows Sub GenerateReportRequested(p_ReportType As DT.Reporting.ReportDestinationType) Handles m_View.GenerateReportRequested
        ' The report is named after the window caption and exports values. For an Excel
        ' destination the user first picks the workbook and colour scheme; cancelling leaves
        ' without building a report, and results browsing stops before the grid is written.
        Dim l_Report = New DT.Reporting.Report(New DT.Reporting.DXReportObject)
        With l_Report
            .DevExReport.ReportOutput = p_ReportType
            .DevExReport.ReportName = Form.Text
            .DevExReport.ExportAsValue = True

            If (.DevExReport.ReportOutput = DT.Reporting.ReportDestinationType.Excel) Then
                If Not DT.Reporting.ExcelReportDestinationQueryDialog.QueryUser(g_Context, Form, .DevExReport.ColorScheme, .DevExReport.ReportWhichExcelWorkbook, True) Then
                    Exit Sub
                End If
                g_ExcelInterface.StopBrowsingResults()
            End If
        End With

        m_View.GenerateReport(l_Report)
    End Sub

#End Region

End Class
