Imports System.Windows.Forms
Imports Galvator.DT
Imports Galvator.DT.CoreUI
Imports Galvator.Risk
Imports Galvator.Risk.Main
Imports Galvator.DT.Core
Imports Galvator.DT.Graphing
Imports Galvator.Risk.Reporting
Imports Galvator.Risk.MainUI
Imports Galvator.Risk.ResultsUI

Friend Class ScatterGraphWindowController

    Inherits SimResultWindowController

    ' chart objects (local references)
    Private WithEvents m_View As IScatterGraphWindow
    Private WithEvents m_GraphControl As GraphControl
    Private m_GraphManager As ScatterGraphManager

    Private m_PrimarySimIndex As Integer

    Public Sub New(p_PrimaryCurveSource As TwoDSimulatedResultReference,
                   Optional p_HighlightOptions As ScatterGraphHighlightOptions = Nothing)

        MyBase.New(New Global.Galvator.Risk.ResultsUI.ScatterGraphWindow(Globals.g_Context), False)

        m_View = DirectCast(Me.Form, IScatterGraphWindow)  ' use the Form view here
        m_GraphControl = m_View.GraphControl

        ' create Graph Manager initialized with passed in curve source
        Dim curveSources As New List(Of TwoDSimulatedResultReference)
        curveSources.Add(p_PrimaryCurveSource)
        m_GraphManager = New ScatterGraphManager(Globals.g_Context, curveSources, True, False)

        ' set custom highlight options provided by calling controller
        m_GraphManager.HighlightOptions = p_HighlightOptions
        ' set primary simulation
        Me.m_PrimarySimIndex = p_PrimaryCurveSource.SimIndex
    End Sub

    Public Sub New(p_CurveSources As List(Of TwoDSimulatedResultReference))

        MyBase.New(New Global.Galvator.Risk.ResultsUI.ScatterGraphWindow(Globals.g_Context), False)

        m_View = DirectCast(Me.Form, IScatterGraphWindow)  ' use the Form view here
        m_GraphControl = m_View.GraphControl

        m_GraphManager = New ScatterGraphManager(Globals.g_Context, p_CurveSources, True, False)

        ' set primary simulation
        m_PrimarySimIndex = p_CurveSources(0).SimIndex

    End Sub


#Region "Form Events"

    Protected Overrides Sub OnFormLoad()
        MyBase.OnFormLoad()
        UpdateWindowInternal(True)
    End Sub

    Protected Overrides Sub OnFormClosed()
        MyBase.OnFormClosed()

        ' cleanup chart
        If m_GraphManager IsNot Nothing Then
            ' The manager is disposed on close and the fields are cleared, so no update may
            ' run on this window after it has closed.
            m_GraphManager.Dispose()
            m_GraphManager = Nothing
        End If

        m_GraphControl = Nothing
        m_View = Nothing

    End Sub

#End Region

    ''' <summary>
    ''' Handles the simulation state changes
    ''' </summary>
    ''' <param name="p_State">A SimulationStateChange</param>
    ''' <returns>Boolean</returns>
    Public Overrides Function SimulationUpdate(p_State As SimulationStateChange) As Boolean
        ' Static locals in an instance method are kept per window, so this window's curves
        ' saved at OldResultsDying are still here when SimulationStarted and
        ' SimulatedCompleted arrive in later calls.
        Static s_SavedOldDynamicCurveSources As List(Of DynamicModelReference)
        Static s_SavedOldDynamicCurveSources2 As List(Of DynamicModelReference)
        Static s_OldSimIndex As Integer
        Dim returnValue As Boolean

        Select Case p_State

            Case SimulationStateChange.OldResultsDying

                '   store the dynamic model references (we have to re-populate these to bind to the new sim results)
                '   empty list is fine, but uninitialized is an array-bounds error if we reference old curvesources
                '   to just ignore the old sources and not pass them along
                '   set bookkeeping index for old sim, need to be updated in later state updates
                Dim oldSources As New List(Of SimulatedResultReference)
                Dim oldSources2 As New List(Of SimulatedResultReference)

                For Each Source In m_GraphManager.CurveSources
                    oldSources.Add(Source.X)
                    oldSources2.Add(Source.Y)
                Next

                ' X and Y are saved as two parallel lists, one entry per curve in the same
                ' order; a failed conversion returns False and leaves nothing half-saved for
                ' the second list.
                s_SavedOldDynamicCurveSources = DynamicModelReference.CreateFromSimResultReference(oldSources, Globals.g_Context.SimulationResults)
                If (s_SavedOldDynamicCurveSources Is Nothing) Then Return False

                s_SavedOldDynamicCurveSources2 = DynamicModelReference.CreateFromSimResultReference(oldSources2, Globals.g_Context.SimulationResults)
                If (s_SavedOldDynamicCurveSources2 Is Nothing) Then Return False

                s_OldSimIndex = m_PrimarySimIndex

                returnValue = True

            Case SimulationStateChange.SimulationStarted

                ' convert simref object to dynamicmodelreference for binding to new sim
                Dim xsources As List(Of SimulatedResultReference) = DynamicModelReference.CreateSimResultReferenceList(s_SavedOldDynamicCurveSources, Globals.g_Context.SimulationResults)
                Dim ysources As List(Of SimulatedResultReference) = DynamicModelReference.CreateSimResultReferenceList(s_SavedOldDynamicCurveSources2, Globals.g_Context.SimulationResults)
                s_SavedOldDynamicCurveSources = Nothing
                s_SavedOldDynamicCurveSources2 = Nothing

                ' if bind failed, try again
                If (xsources Is Nothing) Or (ysources Is Nothing) Then
                    returnValue = False
                    Exit Select
                End If

                ' bind succeeded, convert xsources to twodmodelreference
                Dim twoDrefoutput As New List(Of TwoDSimulatedResultReference)
                ' Pairs X and Y by position, so both rebound lists must keep the curve count
                ' and order they were saved with.
                For x As Integer = 0 To xsources.Count - 1
                    twoDrefoutput.Add(New TwoDSimulatedResultReference(Globals.g_Context, xsources(x), ysources(x)))
                Next
                ' assign to curvesources and update sim indexes
                m_GraphManager.CurveSources = twoDrefoutput


                ' A new run starts with its first simulation shown.
                m_PrimarySimIndex = 0

                UpdateWindowInternal(True)
                returnValue = True

            Case SimulationStateChange.LiveUpdateRequest

                ' Shows the newest completed simulation, e.g. 3 completed gives index 2.
                m_PrimarySimIndex = Globals.g_Context.SimulationResults.NumCompletedSimulations - 1

                UpdateWindowInternal(True)

                returnValue = True

            Case SimulationStateChange.SimulatedCompleted

                ' Restores the simulation shown before the run if it still exists, e.g. old
                ' index 4 with 3 completed simulations falls back to 0, while old index 1 is
                ' kept.
                m_PrimarySimIndex = If((s_OldSimIndex < Globals.g_Context.SimulationResults.NumCompletedSimulations), s_OldSimIndex, 0)

                UpdateWindowInternal(True)

                returnValue = True

            Case Else

                ' Any other state is not expected here and throws.
                Throw New ArgumentOutOfRangeException("State")

        End Select

        Return returnValue
    End Function

    Public Overrides Sub UpdateWindow()
        MyBase.UpdateWindow()

        UpdateWindowInternal(True)
    End Sub

    Private Sub UpdateWindowInternal(p_ExplicitlyMarkGraphDirty As Boolean)

        ' prevent other updates while resetting frequency
        m_View.GraphControl.Redraw = False

        ' False keeps the current chart and only refreshes the window state, as used for graph
        ' changes and simulation switches.
        If p_ExplicitlyMarkGraphDirty Then m_GraphManager.MarkGraphDirty()

        ' set primary and update
        m_GraphManager.PrimarySimIndex = m_PrimarySimIndex
        m_GraphManager.Update()

        m_GraphControl.Graph = m_GraphManager.Graph

        m_GraphControl.ChartInExcelEnabled = True

        Dim theCurves As List(Of TwoDSimulatedResultReference) = m_GraphManager.CurveSources


        ' An index of -1 means all simulations are shown, as in GetSimResultReferenceList;
        ' then the first simulation's result is read for the caption and filter state,
        ' otherwise -1 is passed through.
        Dim source0X As SimulatedResult = Globals.g_Context.SimulationResults.SimulatedResult(theCurves(0).X, If(m_PrimarySimIndex = -1, 0, -1))

        Dim source0Y As SimulatedResult = Globals.g_Context.SimulationResults.SimulatedResult(theCurves(0).Y, If(m_PrimarySimIndex = -1, 0, -1))

        Dim highlightingOptions As ScatterGraphHighlightOptions = m_GraphManager.HighlightOptions

        If (theCurves.Count = 1) Then
            ' The caption names Y before X and is only specific when a single curve is shown.
            Me.Form.Text = Me.Localizer.WindowCaption("ScatterComparison", source0Y.Description(SimResultDescriptionStyle.GraphTitle, False), source0X.Description(SimResultDescriptionStyle.GraphTitle, False), Nothing)
        Else
            Me.Form.Text = Me.Localizer.WindowCaption("ScatterPlot", Nothing, Nothing, Nothing)
        End If


        Dim config As ScatterGraphWindowConfiguration = m_View.WindowConfiguration
        ' The simulation picker is only enabled once more than one simulation has completed.
        config.MultipleSimsEnabled = Globals.g_Context.SimulationResults.NumCompletedSimulations > 1
        config.MultipleSimsAllOptionAvailable = True
        config.MultipleSimsSelectedIndex = m_PrimarySimIndex
        config.FilterEnabled = True
        config.FilterActive = (source0X.Statistics.NumFilteredValues > 0) Or (source0Y.Statistics.NumFilteredValues > 0)

        ' set the scenario highlight options based on the highlight options in the graph manager

        config.HighlightScenarioMode = highlightingOptions.HighlightMode

        ' Scenario highlighting requires a single selected simulation and a single curve.
        config.HighlightScenarioEnabled = (m_PrimarySimIndex >= 0) AndAlso (theCurves.Count = 1)

        config.HighlightScenarioChecked = (m_PrimarySimIndex >= 0) And highlightingOptions.Enabled

        config.OverlayButtonVisible = True
        config.OverlayButtonEnabled = m_PrimarySimIndex >= 0

        ' Adding is offered only while the curve count is below the graph's maximum.
        config.AddOverlayEnabled = (m_PrimarySimIndex >= 0) And (theCurves.Count < m_GraphManager.Graph.Curves.MaximumAllowed)

        config.ClearOverlaysEnabled = (m_PrimarySimIndex >= 0) And (theCurves.Count > 1)

        config.OverlayManagerEnabled = (m_PrimarySimIndex >= 0)

        m_View.UpdateWindowState()
        m_View.GraphControl.Redraw = True

        Me.Form.Refresh()

    End Sub


#Region "Control Events"

    ''' <summary>
    ''' Event handler invoked by graph upon update.  Sets the selected frequency
    ''' number to match the frequency index checked on the graph
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub Graph_GraphChanged(sender As Object, e As EventArgs) Handles m_GraphControl.GraphChange
        ' Guards against re-entry while the window is rebuilding itself in response to a graph
        ' change; the flag is per window and is reset even if the update throws.
        Static s_UpdatingGraph As Boolean = False
        If (s_UpdatingGraph) Then Return

        Try
            s_UpdatingGraph = True
            ' update graph window, but do not rebuild chart
            UpdateWindowInternal(False)
        Finally
            s_UpdatingGraph = False
        End Try
    End Sub

    Private Sub GraphDragStart(p_Sender As Object, e As GraphStartDragEventArgs) Handles m_GraphControl.StartDrag

        ' the drag source must have non-null sim index
        If (m_PrimarySimIndex = -1) Then
            e.DragOccurred = False
            Return
        End If

        Dim dragdata As New DataObject()
        ' The controller itself is the drag payload; drop targets read it back under the same
        ' format key in GetScatterWindowDragSource.
        dragdata.SetData("ScatterWindowDrag", Me)

        ' DoDragDrop blocks until the drop finishes or is cancelled, so DragOccurred is set
        ' only afterwards.
        m_GraphControl.DoDragDrop(dragdata, DragDropEffects.Copy)

        e.DragOccurred = True
    End Sub

    ''' <summary>
    ''' Handle drag cursor changes based on the drop target response
    ''' to the drag/drop
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub GraphControl_GiveFeedback(sender As Object, e As GiveFeedbackEventArgs) Handles m_GraphControl.GiveFeedback

        ' feedback for copy 
        e.UseDefaultCursors = False
        Cursor.Current = If(e.Effect = DragDropEffects.Copy, CustomCursors.GetCustomCursor(CustomCursor.ScatterOverlay), CustomCursors.GetCustomCursor(CustomCursor.NoDrop))

    End Sub

    Private Sub GraphControl_DragEnter(sender As Object, e As DragEventArgs) Handles m_GraphControl.DragEnter

        ' add allows if the data is of our custom type and not
        ' the source of the drag
        If GetScatterWindowDragSource(e.Data) IsNot Nothing AndAlso GetScatterWindowDragSource(e.Data) IsNot Me Then
            ' Copy is offered only when the data comes from another scatter window and this
            ' window shows a single simulation; otherwise the effect is left unchanged and the
            ' drop is refused.
            If (m_PrimarySimIndex <> -1) Then e.Effect = DragDropEffects.Copy
        End If

    End Sub

    Private Sub GraphControl_DragDrop(sender As Object, e As DragEventArgs) Handles m_GraphControl.DragDrop

        ' This is the window the curves were dragged from, not this window.
        Dim dropTarget As ScatterGraphWindowController = GetScatterWindowDragSource(e.Data)
        If dropTarget Is Nothing Then Return
        If dropTarget Is Me Then Return

        Dim existingCurves As List(Of TwoDSimulatedResultReference) = m_GraphManager.CurveSources
        Dim numAdditionalAllowed As Integer = m_GraphManager.Graph.Curves.MaximumAllowed -
                                              existingCurves.Count

        ' A full graph ignores the drop without changing anything.
        If numAdditionalAllowed <= 0 Then Return

        Dim DraggedCurves As List(Of TwoDSimulatedResultReference) = dropTarget.m_GraphManager.CurveSources
        Dim uniqueRefsToAdd As New List(Of TwoDSimulatedResultReference)

        For Each potentialCurve As TwoDSimulatedResultReference In DraggedCurves

            Dim potReference As TwoDSimulatedResultReference = potentialCurve

            ' If it has static reference, replace with the one the target graph is using
            If potentialCurve.X.Type = SimulatedResultReferenceType.StaticModelReference Then
                Dim newRefone As SimulatedResultReference = existingCurves(0).X
                potReference = New TwoDSimulatedResultReference(Globals.g_Context, newRefone, potReference.Y)
            End If
            If potentialCurve.Y.Type = SimulatedResultReferenceType.StaticModelReference Then
                Dim newReftwo As SimulatedResultReference = existingCurves(0).Y
                potReference = New TwoDSimulatedResultReference(Globals.g_Context, potReference.X, newReftwo)
            End If

            ' If we've added our limit then we stop (no need to record them all if we couldn't add it anyway)
            If uniqueRefsToAdd.Count >= numAdditionalAllowed Then Exit For

            ' Look for any duplicates
            If Not existingCurves.Any(Function(p) (p.X.ReferenceToSameInputOrOutput(potReference.X)) AndAlso (p.Y.ReferenceToSameInputOrOutput(potReference.Y))) Then

                ' It is not in the list so OK to add
                uniqueRefsToAdd.Add(potReference)
            End If
        Next

        ' If every dragged curve is already present, nothing is redrawn and highlighting stays
        ' as it was.
        If uniqueRefsToAdd.Count = 0 Then Return

        For Each two As TwoDSimulatedResultReference In uniqueRefsToAdd
            existingCurves.Add(two)
        Next


        m_GraphManager.CurveSources = existingCurves


        ' Highlighting is switched off once overlays are added; it is only offered again with
        ' a single curve.
        m_GraphManager.HighlightOptions.Enabled = False

        UpdateWindowInternal(True)

    End Sub

    Private Function GetScatterWindowDragSource(p_DragData As IDataObject) As ScatterGraphWindowController
        Dim source As Object = p_DragData.GetData("ScatterWindowDrag")
        If (source Is Nothing) Then Return Nothing

        Return TryCast(source, ScatterGraphWindowController)
    End Function


    ''' <summary>
    ''' Update the window and graph according to the current active simulation
    ''' </summary>
    ''' <param name="p_SimIndex"></param>
    Private Sub ActiveSimulationChanged(p_SimIndex As Integer) Handles m_View.ActiveSimulationChanged
        m_PrimarySimIndex = p_SimIndex
        UpdateWindowInternal(False)
    End Sub

    Private Sub DisplayFilterDialog() Handles m_View.DisplayFilterDialog
        Dim showreports As Boolean = AllFiltersDialogController.Display(Me.Form)
        ' The chart is rebuilt only when the filter dialog reports a change.
        UpdateWindowInternal(showreports)
    End Sub

    Private Sub DisplayGraphFormattingOptions() Handles m_View.DisplayGraphFormattingOptions
        Try
            m_GraphManager.Graph.ShowOptionsDialog()
        Catch ex As Exception
            Globals.g_Context.DisplayAppException(ex, "Unable to change graph formatting options", False)
        End Try
    End Sub

    Private Sub DisplayScenarioOverlayChanged(p_Value As Boolean) Handles m_View.DisplayScenarioOverlayChanged
        m_GraphManager.HighlightOptions.Enabled = p_Value
        UpdateWindowInternal(True)
    End Sub

    Private Sub AddOverlay() Handles m_View.AddOverlay
        ' get the current number of curves (scenarios) and compare this to the maximum allowed
        ' of course, that depends on what kinds of scenarios these are, too
        ' need to be sure that we are not, ideally, only allowing the same kind of scenarios

        Dim existingCurves As List(Of TwoDSimulatedResultReference) = m_GraphManager.CurveSources
        Dim numAdditionalAllowed As Integer = m_GraphManager.Graph.Curves.MaximumAllowed -
                                              existingCurves.Count

        If numAdditionalAllowed <= 0 Then Return

        ' launch tri-state model selection dlg, and pass the references along as
        ' new scenarios into the graph manager
        Dim instruction As String = Localizer.Message("ChoseResultsToOverlay", Nothing, Nothing, Nothing)
        Dim newModelRefs As List(Of SimulatedResultReference) = ModelSelection.QueryUserForModelReferences(SimulatedResultReferenceType.Auto, instruction, "", 1, 100, -1, False)
        ' Nothing means no results were chosen; the window is left as it was.
        If newModelRefs Is Nothing Then Return

        Dim uniqueRefsToAdd As New List(Of SimulatedResultReference)
        For Each potentialCurve As SimulatedResultReference In newModelRefs

            ' If we've added our limit then we stop (no need to record them all if we couldn't add it anyway)
            If uniqueRefsToAdd.Count >= numAdditionalAllowed Then Exit For

            ' Look for any duplicates
            Dim result As TwoDSimulatedResultReference = Nothing
            ' Duplicates are judged on the X axis only, by reference type and item index.
            result = existingCurves.Find(Function(p) (p.X.Type = potentialCurve.Type) AndAlso (p.X.ItemIndex = potentialCurve.ItemIndex))
            If result Is Nothing Then

                ' It is not in the list so OK to add
                uniqueRefsToAdd.Add(potentialCurve)
            End If
        Next

        If uniqueRefsToAdd.Count = 0 Then Return

        ' add new results to current scenario set
        For Each newref As SimulatedResultReference In uniqueRefsToAdd
            ' Each chosen result becomes the X of a new overlay, paired with the first curve's
            ' Y and -1 as the second argument, so all overlays share the primary Y.
            Dim newsource As SimulatedResultReference = New SimulatedResultReference(existingCurves(0).Y, -1)
            Dim two As TwoDSimulatedResultReference = New TwoDSimulatedResultReference(Globals.g_Context, newref, newsource)
            existingCurves.Add(two)
        Next

        ' update graph
        m_GraphManager.CurveSources = existingCurves
        m_GraphManager.HighlightOptions.Enabled = False
        UpdateWindowInternal(True)
    End Sub

    Private Sub ClearOverlays() Handles m_View.ClearOverlays
        ' get existing scenarios, remove all but first one, add to graph
        Dim OldSources As List(Of TwoDSimulatedResultReference) = m_GraphManager.CurveSources

        If OldSources.Count > 1 Then
            ' Keeps only the primary curve at index 0, e.g. 4 curves remove 3 starting at
            ' index 1.
            OldSources.RemoveRange(1, OldSources.Count - 1)
            ' pass remainder back to control to redisplay
            m_GraphManager.CurveSources = OldSources
            UpdateWindowInternal(True)
        End If
    End Sub

    Private Sub DisplayOverlayManager() Handles m_View.DisplayOverlayManager
        Dim overlayException As New NotImplementedException("Scatter Plot Overylay Manager is not yet implemented.")
        CType(Globals.g_Context, WinFormsProductContext).DisplayAppException(overlayException, CType(Globals.g_Context, ProductContext).CommonString(CommonString.OverlayManager, "Overlay Manager", Nothing, Nothing), False)
    End Sub

    Private Sub ResetSettingsToDefaults() Handles m_View.ResetSettingsToDefaults
        ' reset graphmanager for primary curve to defaults
        Dim existingCurves As List(Of TwoDSimulatedResultReference) = New List(Of TwoDSimulatedResultReference)
        ' Only the primary curve is kept; all overlays and graph formatting are dropped.
        existingCurves.Add(m_GraphManager.CurveSources(0))
        Dim newGraphManager As ScatterGraphManager = New ScatterGraphManager(Globals.g_Context, existingCurves, True, False)

        ' set custom highlight options provided by calling controller
        newGraphManager.HighlightOptions = m_GraphManager.HighlightOptions
        newGraphManager.HighlightOptions.Enabled = True

        ' delete old graphmanager, replace with new one
        m_GraphManager.Dispose()
        m_GraphManager = Nothing
        m_GraphManager = newGraphManager

        ' update with new graph manager
        UpdateWindowInternal(True)
    End Sub

    Private Sub GraphControl_ChartInExcelRequest(sender As Object, e As System.EventArgs) Handles m_GraphControl.ChartInExcelRequest

        ' Chart the graph in Excel
        Try
            m_GraphControl.Graph.ChartInExcelInteractive(Me.Form)
        Catch ex As Exception
            CType(Globals.g_Context, WinFormsProductContext).DisplayAppException(ex, "Chart in Excel failed.", False)
            Return
        End Try
    End Sub


#End Region

    ''' <summary>
    ''' With one simulation selected this returns every curve's X plus the first curve's Y, e.g.
    ''' 3 curves give 4 references; with all simulations it returns only the first curve's X and
    ''' Y for up to 10 simulations, e.g. 15 completed give 20 references.
    ''' </summary>
    Private Function GetSimResultReferenceList() As IEnumerable(Of SimulatedResultReference)
        ' cheat here, the models are unique and there is one for x and y
        Dim modelRefList As List(Of TwoDSimulatedResultReference) = m_GraphManager.CurveSources()
        Dim simResultRefs As List(Of SimulatedResultReference) = New List(Of SimulatedResultReference)

        If (m_PrimarySimIndex >= 0) Then
            ' Just selected simulation
            For Each Model In modelRefList
                simResultRefs.Add(New SimulatedResultReference(Model.X, m_PrimarySimIndex))
            Next
            simResultRefs.Add(New SimulatedResultReference(modelRefList(0).Y, m_PrimarySimIndex))
        Else
            ' All simulations, limited to 10
            For simindex As Integer = 0 To Math.Min(Globals.g_Context.SimulationResults.NumCompletedSimulations, 10) - 1
                simResultRefs.Add(New SimulatedResultReference(modelRefList(0).X, simindex))
                simResultRefs.Add(New SimulatedResultReference(modelRefList(0).Y, simindex))
            Next
        End If

        Return simResultRefs
    End Function

    Private Sub CopyDataToClipboard() Handles m_View.CopyDataToClipboard

        ' prepare the data for the selected simindex to copy them
        Dim simResultRefs As IEnumerable(Of SimulatedResultReference) = GetSimResultReferenceList()
        ' Telemetry is recorded only when the copy succeeded.
        If ResultCommands.CopyDataToClipboard(Me.Form, simResultRefs, False, False, False) Then
            Globals.g_Context.Telemetry.RecordEvent_ScatterWindow_CopyData()
        End If

    End Sub

    Public Sub ExportDataToExcel() Handles m_View.ExportDataToExcel
        Dim simResultRefs As IEnumerable(Of SimulatedResultReference) = GetSimResultReferenceList()

        Dim exportReport As Global.Galvator.DT.Reporting.Report = Nothing
        ' exportReport is only read after a successful export has filled it.
        If ResultCommands.ExportDataToExcel(Me.Form, simResultRefs, False, exportReport) = False Then
            Return
        Else
            Globals.g_Context.Telemetry.RecordEvent_ScatterWindow_ExportData(exportReport.DevExReport.ReportWhichExcelWorkbook.ToString)
        End If
    End Sub

End Class
