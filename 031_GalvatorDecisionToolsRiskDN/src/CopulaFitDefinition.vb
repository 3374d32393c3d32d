' Collects the settings for fitting copulas to an Excel range (the selected cells, whether the
' first row holds names, the estimation method and which copula types to fit) and then runs the
' fit. PerformFitInteractively shows the fit dialog. It then either shows saved results or starts
' a worker thread that fits each selected copula in turn while a progress dialog polls the status
' and can request a cancel. The status value and text are shared between the worker and the
' dialog. Results collect in a list that the worker sets to Nothing on cancel or failure. Dispose
' releases the COM range once the run is over, as UserCommand_FitCopula does.
Imports Galvator.DecisionTools.Core

Friend Class CopulaFitDefinition
  Implements IDisposable

  Public ExcelRange As Microsoft.Office.Interop.Excel.Range
  Public VariableNamesInFirstRow As Boolean
  Public DataAlreadyDemarginalized As Boolean
  Public FittingMethod As EstimationMethod
  Public AllowArchimedeanRotations As Boolean

  Public Sub New()
    ExcelRange = ExcelUtil.ApplicationModifiedSelection(Root.ExcelApplication, False, True, True, True)
    DataAlreadyDemarginalized = False
    VariableNamesInFirstRow = True
    FittingMethod = EstimationMethod.RankCorrelation
    AllowArchimedeanRotations = True
    ' Passing False selects every copula, because each flag is set to Not p_Clear.
    SetAllCopulaSelections(False)
    Dim v As Object = CType(ExcelRange.Cells(1), Microsoft.Office.Interop.Excel.Range).Value
    ' Replaces the True default. Names are assumed only when the first cell's value is a String,
    ' so a numeric first cell gives False.
    VariableNamesInFirstRow = (TypeOf v Is String)
  End Sub

  Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
    ' The COM range is released at most once, and the Nothing check skips a range that was never
    ' obtained.
    If Not (Me.disposedValue) AndAlso (Not (ExcelRange Is Nothing)) Then
      Runtime.InteropServices.Marshal.ReleaseComObject(ExcelRange)
      ExcelRange = Nothing
    End If
    Me.disposedValue = True
  End Sub
#Region " IDisposable Support "
  Private disposedValue As Boolean ' To detect redundant calls

  Overloads Sub Dispose() Implements IDisposable.Dispose
    Dispose(True)
    GC.SuppressFinalize(Me)
  End Sub
#End Region

#Region "Handling of individual copula selections"
  ''' <summary>
  ''' Set or clear the selections for all of the copulas.
  ''' </summary>
  Sub SetAllCopulaSelections(ByVal p_Clear As Boolean)
    ' The array has elements 0 to 13, and this loop sets only 1 to 13, so element 0 is never set
    ' here.
    For lc As Integer = 1 To 13
      m_SelectedCopulas(lc) = Not p_Clear
    Next
  End Sub

  Private m_SelectedCopulas(13) As Boolean

  Default Property CopulaIsSelected(ByVal p_CopulaType As CopulaType) As Boolean
    Get
      ' The CopulaType value is used directly as the array index, so it must lie within 0 to 13.
      Return m_SelectedCopulas(p_CopulaType)
    End Get
    Set(ByVal value As Boolean)
      m_SelectedCopulas(p_CopulaType) = value
    End Set
  End Property
#End Region

#Region "Fits of copulas to a data set"
  Private m_ProgressMonitor As FitLibProgressMonitor
  Private m_FitInput As CopulaFitInput
  Private m_FitResults As List(Of CopulaFitResult)
  Private m_FittingStatus As FittingStatus
  Private m_FittingStatusText As String

  Private m_NumDimensions As Integer

  Sub PerformFitInteractively()
    Dim f As New FitCopulaDialog
    Dim savedResults As SavedCopulaFitInformation = Nothing
    m_FitInput = f.ShowWindow(Me, savedResults)
    ' Saved results from the dialog are displayed instead of running a fit. Otherwise a fit runs
    ' only when the dialog returned an input.
    If savedResults IsNot Nothing Then
      Dim f2 As New FitCopulaResultWindow
      f2.ShowWindow(savedResults)
    ElseIf m_FitInput IsNot Nothing Then
      Dim fitStartTime As Date = Now
      m_NumDimensions = ExcelRange.Columns.Count
      m_FitResults = New List(Of CopulaFitResult)
      Dim progressDialog As New FitCopulaProgressDialog()
      m_ProgressMonitor = New FitLibProgressMonitor
      ' The result list and progress monitor must exist before the thread starts, because the
      ' worker uses both at once.
      Dim thread As New Threading.Thread(AddressOf PerformFitInteractively_Worker)
      thread.Start()

      ' A False return from the progress dialog ends the command without showing any results.
      If Not progressDialog.ShowWindow(Me) Then Exit Sub
      progressDialog = Nothing
      Dim fitEndTime As Date = Now
      ' The run time is shown only when DateDiff reports at least one minute.
      Dim showDuration As Boolean = (DateDiff(DateInterval.Minute, fitStartTime, fitEndTime) >= 1)

      ' The list is Nothing here when the worker was canceled or failed.
      If m_FitResults IsNot Nothing Then
        Dim f2 As New FitCopulaResultWindow
        f2.ShowWindow(m_FitInput, m_FitResults, showDuration)
      End If
    End If
  End Sub

  Private Sub PerformFitInteractively_Worker()
    Try
      SyncLock Me
        m_FittingStatus = FittingStatus.Initializing
        m_FittingStatusText = General.GetResourceString("FitProgressStatusMessage_Initializing", Nothing, Nothing, Nothing)
      End SyncLock
      ' Only the selected types are fitted, one after another in enum order from Frank to T.
      For lc As CopulaType = CopulaType.Frank To CopulaType.T
        If m_SelectedCopulas(lc) Then PerformFitInteractively_Worker_DoOneFit(lc)
      Next
      SyncLock Me
        m_FittingStatus = FittingStatus.Completed
        m_FittingStatusText = General.GetResourceString("FitProgressStatusMessage_FittingComplete", Nothing, Nothing, Nothing)
      End SyncLock
    Catch ex As Exception
      ' A cancel thrown from DoOneFit and a real error lead to different final statuses, and both
      ' discard partial results.
      If TypeOf ex Is OperationCanceledException Then
        m_FittingStatus = FittingStatus.Canceled
      Else
        m_FittingStatus = FittingStatus.Failure
      End If
      m_FitResults = Nothing
    End Try
  End Sub

  Private Sub PerformFitInteractively_Worker_DoOneFit(ByVal p_CopulaType As CopulaType)
    SyncLock Me
      ' A cancel is seen here only between fits and ends the run; a fit already running is stopped
      ' through the progress monitor.
      If m_FittingStatus = FittingStatus.CancelRequested Then m_FittingStatus = FittingStatus.Canceled : Throw New OperationCanceledException()
      m_FittingStatus = FittingStatus.InProgress
      m_FittingStatusText = General.GetResourceString("FitProgressStatusMessage_FittingX", CopulaUtil.CopulaName(p_CopulaType), Nothing, Nothing)
    End SyncLock

    ' The fit runs outside the lock, so the dialog can still read the status during a long fit.
    Dim result As CopulaFitResult = m_FitInput.PerformFit(p_CopulaType, FittingMethod, m_ProgressMonitor, Root.Language)

    m_FitResults.Add(result)

  End Sub

  Friend Sub PerformFitInteractively_CanceledByUser()
    SyncLock Me
      m_FittingStatus = FittingStatus.CancelRequested
      m_FittingStatusText = General.GetResourceString("FitProgressStatusMessage_FittingCanceled", Nothing, Nothing, Nothing)
    End SyncLock
    ' The cancel request also reaches a fit that is already running, through the shared monitor.
    m_ProgressMonitor.RequestCancel()
  End Sub

  Friend Function PerformFitInteractively_GetStatus(ByRef p_StatusText As String) As FittingStatus
    p_StatusText = m_FittingStatusText
    If m_FittingStatus = FittingStatus.InProgress Then
      Dim fractionComplete As Double = m_ProgressMonitor.FractionCompleted()
      If fractionComplete > 0.0 Then
        ' For example, a fraction of 0.437 gives CInt(43.7) = 44, so " 44%" is appended. A
        ' fraction of zero adds nothing.
        p_StatusText &= " " & CStr(CInt(fractionComplete * 100)) & "%"
      End If
    End If

    Return m_FittingStatus
  End Function
#End Region

#Region "Menu command entry points"
  Friend Shared Sub UserCommand_FitCopula()
    Dim copulaFitDefinition As New CopulaFitDefinition
    copulaFitDefinition.PerformFitInteractively()
    ' Dispose runs after the interactive fit returns, releasing the range taken in New.
    copulaFitDefinition.Dispose()
  End Sub
#End Region

End Class
