' Runs the time-series fitting setup dialog as a retry loop, either for one series or in batch
' mode. Display creates the view and this controller and then picks one of two loops. Each loop
' shows the dialog modally and reads back the setup, then runs the fit. The dialog reappears with
' the last setup until a run is accepted or the user cancels. In single-series mode,
' fitting-engine events drive an optional progress window that is shared through m_ProgressWindow.
' RefreshUI, BeginFitModel and EndFitModel are attached only while a fit runs.
Imports Galvator.DT.Core
Imports Galvator.DT.CoreUI
Imports Galvator.DT.Simulation
Imports Galvator.DT.TimeSeries
Imports Galvator.DT.XLUtil
Imports Galvator.Risk.Main
Imports Galvator.Risk.MainUI
Imports Galvator.Risk.ModelUI

Friend Partial Class TSFittingSetupDialogController
    Inherits DialogController

    ''' <summary>
    ''' Returns True once a fit or batch run has been accepted and False when the setup dialog is
    ''' dismissed without OK. The Using block disposes the view either way.
    ''' </summary>
    Public Shared Function Display(Optional p_Parent As System.Windows.Forms.Form = Nothing, Optional p_Mode As TSFittingSetup.FittingModeEnum = TSFittingSetup.FittingModeEnum.Normal) As Boolean
        Using View As New TSFittingSetupDialog(Globals.g_Context, p_Mode)
            Dim DialogController As New TSFittingSetupDialogController(View)
            If p_Mode = TSFittingSetup.FittingModeEnum.Normal Then
                Return DialogController.DisplayDialog(p_Parent)
            Else
                Return DialogController.DisplayDialogBatch(p_Parent)
            End If
        End Using
    End Function

    Private Sub New(p_Form As ModelUI.TSFittingSetupDialog)
        MyBase.New(p_Form)
        m_View = p_Form
    End Sub


    Private Function DisplayDialog(p_Parent As System.Windows.Forms.Form) As Boolean

        m_Mode = TSFittingSetup.FittingModeEnum.Normal

        Dim CurrentSelection = DT.XLUtil.XLApplication.SelectionRange(Globals.g_Context.ExcelApplication)

        Dim InitialSetupObject As TSFittingSetup = New TSFittingSetup(Globals.g_Context, TSFittingSetup.FittingModeEnum.Normal, "", CurrentSelection, False)
        ' Each pass reuses the last valid setup, so after a cancelled fit or a rejected result the
        ' dialog reopens with the user's previous choices.
        While True
            m_View.SetDialogState(InitialSetupObject, False)
            Dim DialogResult = Globals.g_Context.DisplayModalDialog(Me, p_Parent, Nothing)

            If Not (DialogResult = System.Windows.Forms.DialogResult.OK) Then
                Return False
            End If

            Dim outSetupObject As TSFittingSetup = Nothing
            m_View.GetDialogState(outSetupObject, False)

            ' A null setup means the view's state could not be read, and the dialog is shown again
            ' unchanged.
            If outSetupObject Is Nothing Then
                Continue While
            Else
                InitialSetupObject = outSetupObject
            End If

            Dim MyFit As DT.TimeSeries.FitDefinition
            Dim MyResult As DT.TimeSeries.FitResults

            Try
                ' A progress window is used only for inputs over 3000 cells. DoEvents lets it
                ' paint before the blocking fit starts.
                If InitialSetupObject.InputDataRange.Cells.Count > 3000 Then
                    m_ProgressWindow = Globals.g_Context.ShowSimpleProgressWindow(Localizer.MiscText("Fitting_Initialize", Nothing, Nothing, Nothing), Localizer.MiscText("Fitting_ProgressWindowTitle", Nothing, Nothing, Nothing), Nothing, Nothing, True)
                    System.Windows.Forms.Application.DoEvents()
                End If

                AddHandler UIRefresher.RefreshUIRequest, AddressOf RefreshUI
                Dim DataSets() As Double = Nothing
                ' Continue inside Try still runs the Finally block, so handlers are detached and
                ' any progress window is closed before the dialog reappears.
                If Not m_View.GetDataForSingleFitting(InitialSetupObject, DataSets) Then
                    Continue While
                End If
                MyFit = InitialSetupObject.GetFitDefinition(DataSets)

                If Not (m_ProgressWindow Is Nothing) Then
                    ' Each model fires one EndFitModel, which advances CurrentCount, so the window
                    ' fills when all models are done.
                    m_ProgressWindow.MaxCount = MyFit.Models.Count
                    AddHandler UIRefresher.FitModelBegin, AddressOf BeginFitModel
                    AddHandler UIRefresher.FitModelEnd, AddressOf EndFitModel
                End If

                MyResult = MyFit.Fit()
            Catch c As OperationCanceledException
                Continue While
            Finally
                RemoveHandler UIRefresher.RefreshUIRequest, AddressOf RefreshUI
                RemoveHandler UIRefresher.FitModelBegin, AddressOf BeginFitModel
                RemoveHandler UIRefresher.FitModelEnd, AddressOf EndFitModel

                If Not (m_ProgressWindow Is Nothing) Then
                    m_ProgressWindow.Close()
                    m_ProgressWindow = Nothing
                End If
            End Try

            ' False from the results dialog loops back to setup, and True ends the loop with
            ' success.
            If TSFittingResultsDialogController.Display(InitialSetupObject, MyFit.Input, MyResult, Nothing) Then
                Exit While
            End If
        End While
        Return True
    End Function

    Private Function DisplayDialogBatch(p_Parent As System.Windows.Forms.Form) As Boolean


        m_Mode = TSFittingSetup.FittingModeEnum.Batch

        Dim CurrentSelection = DT.XLUtil.XLApplication.SelectionRange(Globals.g_Context.ExcelApplication)

        Dim InitialSetupObject As New TSFittingSetup(Globals.g_Context, TSFittingSetup.FittingModeEnum.Batch, "", CurrentSelection, False)

        While True
            m_View.SetDialogState(InitialSetupObject, False)
            Dim DialogResult = Globals.g_Context.DisplayModalDialog(Me, p_Parent, Nothing)

            If Not (DialogResult = System.Windows.Forms.DialogResult.OK) Then
                Return False
            End If

            Dim outSetupObject As TSFittingSetup = Nothing
            m_View.GetDialogState(outSetupObject, False)

            ' A null setup, or a batch run that does not report success, shows the setup dialog
            ' again.
            If Not outSetupObject Is Nothing Then
                InitialSetupObject = outSetupObject
                Dim BatchFitExecutor As New TSBatchFit(Globals.g_Context, InitialSetupObject)

                If BatchFitExecutor.PerformBatchFitting() Then
                    Exit While
                End If
            End If
        End While
        Return True
    End Function

    Private WithEvents m_View As ITSFittingSetupDialog

    ''' <summary>
    ''' Non-null only while a large single-series fit is running, and the event handlers check for
    ''' that.
    ''' </summary>
    Private m_ProgressWindow As ISimpleProgressWindow
    ' Single series or batch fitting, set by the Display function that opened the dialog.
    Private m_Mode As TSFittingSetup.FittingModeEnum

    Private Sub RefreshUI(p_Status As String, p_Progress As Double)
        ' The static value persists across calls and starts at the minimum date, so the first call
        ' always pumps messages. After that, pumping happens at most once per 50 ms: a call at t
        ' pumps, and calls before t+50ms skip it.
        Static lastRefreshTime As Date = Nothing

        If (Now > lastRefreshTime) Then
            System.Windows.Forms.Application.DoEvents()
            lastRefreshTime = Now.AddMilliseconds(50)
        End If

        ' The cancel check runs on every call, not only on throttled ones, so cancellation is
        ' noticed at the next engine report.
        If Not (m_ProgressWindow Is Nothing) AndAlso (m_ProgressWindow.Canceled()) Then
            Throw New OperationCanceledException
        End If

    End Sub

    Private Sub BeginFitModel(p_Model As String, p_SeriesName As String)
        System.Windows.Forms.Application.DoEvents()

        If Not (m_ProgressWindow Is Nothing) Then
            m_ProgressWindow.ProgressText = Localizer.MiscText("Fitting_FitModel", p_Model, Nothing, Nothing)
        End If

    End Sub

    Private Sub EndFitModel(p_Model As String, p_SeriesName As String)
        System.Windows.Forms.Application.DoEvents()

        If Not (m_ProgressWindow Is Nothing) Then
            m_ProgressWindow.CurrentCount += 1
        End If
    End Sub

    Public Sub DisplayExcelRangeSelector(p_Args As ExcelRangeSelectorEventArgs) Handles m_View.DisplayExcelRangeSelector
        CloseTemporarilyToDisplayRangeSelector(p_Args)
    End Sub

    ''' <summary>
    ''' The view state is read with the flag set to True. Failures are reported to the user rather
    ''' than thrown.
    ''' </summary>
    Private Sub View_SetAsDefaults() Handles m_View.SetAsDefaults
        Try
            Dim data As TSFittingSetup = Nothing
            m_View.GetDialogState(data, True)
            data.SaveAsDefaults()
        Catch ex As Exception
            Globals.g_Context.DisplayAppException(ex, Localizer.Message("SetFittingDefaultsFailed", Nothing, Nothing, Nothing), False)
        End Try
    End Sub

    Private Sub m_View_ResetToDefaults() Handles m_View.ResetToDefaults
        Try
            ' Relies on m_Mode, set by the Display loop that opened the dialog, so the defaults
            ' match single or batch mode. The name and selection are passed as Nothing.
            Dim data As New TSFittingSetup(Globals.g_Context, m_Mode, Nothing, Nothing, False)
            m_View.SetDialogState(data, True)
        Catch ex As Exception
            Globals.g_Context.DisplayAppException(ex, Localizer.Message("ResetToFittingDefaultsFailed", Nothing, Nothing, Nothing), False)
        End Try
    End Sub
End Class
