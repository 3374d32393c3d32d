Option Strict On

Imports Microsoft.Office.Interop
Imports Galvator.DT.Core
Imports Galvator.DT.XLUtil

''' <summary>
''' Class with necessary information to carry out correlation fitting based on a given
''' range in Excel, possibly after interactively surveying the various fitting results obtained so far.
''' </summary>
Partial Public Class CopulaFitDefinition
  Private m_RiskContext As RiskContext
#Region "user-definable properties"

  ''' <summary>
  ''' Selected data range in Excel
  ''' </summary>
  Public Property ExcelRange As Excel.Range

  ''' <summary>
  ''' First row of data range in Excel contains variable names?
  ''' </summary>
  Public Property VariableNamesInFirstRow As Boolean

  ''' <summary>
  ''' Data already marginalized?
  ''' </summary>
  Public Property DataAlreadyDemarginalized As Boolean

  ''' <summary>
  ''' Fitting method
  ''' </summary>
  Public Property FittingMethod As EstimationMethod

  ''' <summary>
  ''' Allow Archimedean rotation?
  ''' </summary>
  Public Property AllowArchimedeanRotations As Boolean

#End Region

#Region "fitting result and status information"

  ''' <summary>
  ''' Fit input information (as completed during fitting)
  ''' </summary>
  Public Property FitInput As CopulaFitInput
    Get
      Return m_FitInput
    End Get
    Set(value As CopulaFitInput)
      m_FitInput = value
    End Set
  End Property
  Private m_FitInput As CopulaFitInput

  ''' <summary>
  ''' Fit results generated during (most recent) fitting process
  ''' </summary>
  Public ReadOnly Property FitResults As Generic.List(Of CopulaFitResult)
    Get
      Return m_FitResults
    End Get
  End Property
  Private m_FitResults As Generic.List(Of CopulaFitResult)

#End Region

#Region "constructor"

  ''' <summary>
  ''' Constructor
  ''' </summary>
  ''' <param name="p_Context">Product context</param>
  Public Sub New(ByVal p_Context As RiskContext)

    'initialize range selection
    Me.ExcelRange = XLApplication.SelectionModified(p_Context.ExcelApplication, False, True, True, True)

    'initialize context
    m_RiskContext = p_Context
    m_CorrelationStringServer = m_RiskContext.CreateStringServer(LocalizedStringCategory.Correlation, "Correlation")

    'initialize other values
    Me.DataAlreadyDemarginalized = False
    ' Default only. The end of the constructor replaces it by checking whether the first cell of
    ' the range holds text.
    Me.VariableNamesInFirstRow = True
    Me.FittingMethod = EstimationMethod.MLE
    Me.AllowArchimedeanRotations = True

    'process: all copulas are in the running, with table values
    Me.SetAllCopulaSelections(False)

    ' if first cell of selected range contains text then the first row holds variable names
    Me.VariableNamesInFirstRow = TypeOf (CType(Me.ExcelRange.Cells(1), Excel.Range).Value) Is String

  End Sub

#End Region

#Region "list of selected copulas that is under consideration"

  ''' <summary>
  ''' Flags indicating, for each copula type, whether it is included in the fitting process
  ''' </summary>
  Private m_SelectedCopulas(13) As Boolean

  ''' <summary>
  ''' Include or omit all copulas from the fitting process
  ''' </summary>
  Public Sub SetAllCopulaSelections(ByVal p_Clear As Boolean)
    ' Index 0 is never set. Copula types 1 through 13 index the 14-element array directly.
    For iCopula As Integer = 1 To 13
      m_SelectedCopulas(iCopula) = Not p_Clear
    Next iCopula
  End Sub

  Default Public Property CopulaIsSelected(p_CopulaType As CopulaType) As Boolean
    Get
      ' The enum value is the array index, so a CopulaType outside 0 to 13 raises an
      ' IndexOutOfRangeException.
      Return m_SelectedCopulas(p_CopulaType)
    End Get
    Set(value As Boolean)
      m_SelectedCopulas(p_CopulaType) = value
    End Set
  End Property

#End Region

#Region "fitting in background"

  ''' <summary>
  ''' Reporting/tracking object to convey progress of fitting process to other monitoring threads
  ''' </summary>
  Private m_ProgressMonitor As FitLibProgressMonitor

  ''' <summary>
  ''' Number of dimensions currently being fit
  ''' </summary>
  Private m_NumDimensions As Integer
  ''' <summary>
  ''' String server for localized status messages related to copulas
  ''' </summary>
  Private m_CorrelationStringServer As StringServer

  ''' <summary>
  ''' Interactive fitting, step 1: prepare everything and initialize status
  ''' </summary>
  Public Sub PerformFitInteractively_Init()
    ' One variable per column: a 500-row by 3-column selection gives 3 dimensions.
    Me.m_NumDimensions = Me.ExcelRange.Columns.Count
    ' initialize empty collection for results
    m_FitResults = New Generic.List(Of CopulaFitResult)
    ' The results list and monitor are recreated for each run, so results from an earlier run are
    ' dropped. Init must run before the worker, which adds to the new list, and before
    ' PerformFitInteractively_CanceledByUser, which calls the monitor.
    m_ProgressMonitor = New FitLibProgressMonitor
  End Sub

  ''' <summary>
  ''' Interactive fitting, step 2: perform fits in sequence, with communication by shared object.
  ''' </summary>
  ''' <remarks>See PerformFitInteractively_GetStatus, PerformFitInteractively_CanceledByUser.</remarks>
  Public Sub PerformFitInteractively_Worker()
    ' FitInput must be set before this runs, because each fit reads it. Any exception ends the
    ' whole run, including fits not yet started.
    Try
      'update status
      SyncLock (Me)
        ' Status and text are set together under the lock on this instance, which is the same lock
        ' the per-fit cancellation check takes.
        m_FittingStatus = FittingStatus.Initializing
        m_FittingStatusText = m_CorrelationStringServer.ResourceString("FitProgressStatusMessage_Initializing", Nothing, Nothing, Nothing)
      End SyncLock

      'do the fits, in sequence
      For iCopula As CopulaType = CType(1, CopulaType) To CType(13, CopulaType)
        ' Only copula types 1 to 13 with their flag set are fitted, in ascending enum order, and
        ' results are appended in that order.
        If m_SelectedCopulas(iCopula) Then
          PerformFitInteractively_Worker_DoOneFit(iCopula)
        End If
      Next

      SyncLock (Me)
        'update status: success
        m_FittingStatus = FittingStatus.Completed
        m_FittingStatusText = m_CorrelationStringServer.ResourceString("FitProgressStatusMessage_FittingComplete", Nothing, Nothing, Nothing)
      End SyncLock

    Catch ex As Exception
      'update status: failure or cancel
      If TypeOf (ex) Is System.OperationCanceledException Then
        ' The status text is left unchanged here. After a cancellation it keeps the message set by
        ' PerformFitInteractively_CanceledByUser.
        m_FittingStatus = FittingStatus.Canceled
      Else
        m_FittingStatus = FittingStatus.Failure
      End If
      'something went wrong -- clear the results collection
      'this causes all UI references to its contents to be lost -- hence this is done on a background thread.
      m_FitResults = Nothing
    End Try
  End Sub

  ''' <summary>
  ''' Written by the worker thread and read by the monitoring thread through
  ''' PerformFitInteractively_GetStatus.
  ''' </summary>
  Private m_FittingStatus As FittingStatus
  Private m_FittingStatusText As String

  ''' <summary>
  ''' Interactive fitting, step 2 part 2: do one fit, within a worker thread
  ''' </summary>
  ''' <param name="p_CopulaType">Type of copula for which fit is to be attempted</param>
  Private Sub PerformFitInteractively_Worker_DoOneFit(ByVal p_CopulaType As CopulaType)

    'check for cancellation requests and update status
    SyncLock (Me)
      ' A request is only seen here between fits, and it ends the run before the fit about to start.
      ' PerformFitInteractively_CanceledByUser also passes the request to the progress monitor for
      ' a fit already running.
      If m_FittingStatus = FittingStatus.CancelRequested Then
        m_FittingStatus = FittingStatus.Canceled
        Throw New System.OperationCanceledException()
      End If
      m_FittingStatus = FittingStatus.InProgress
      ' The copula name is passed as the first argument of the localized message.
      m_FittingStatusText = m_CorrelationStringServer.ResourceString("FitProgressStatusMessage_FittingX",
                                            CopulaCoreUtil.CopulaName(p_CopulaType), Nothing, Nothing)
    End SyncLock

    'perform fit
    Dim l_FitResult = m_FitInput.PerformFit(p_CopulaType, Me.FittingMethod, m_ProgressMonitor, m_RiskContext.Language)
    'record result
    m_FitResults.Add(l_FitResult)

  End Sub

  ''' <summary>
  ''' Interactive fitting, cancellation methods: record cancellation request
  ''' </summary>
  Public Sub PerformFitInteractively_CanceledByUser()
    ' Called from the monitoring thread. Requires PerformFitInteractively_Init to have run, since
    ' m_ProgressMonitor is created there.
    SyncLock (Me)
      m_FittingStatus = FittingStatus.CancelRequested
      ' Set here so the monitor shows the canceled message right away, before the worker reaches its
      ' next check.
      m_FittingStatusText = m_CorrelationStringServer.ResourceString("FitProgressStatusMessage_FittingCanceled", Nothing, Nothing, Nothing)
    End SyncLock

    'attempt to cancel task at a finer level, if possible
    m_ProgressMonitor.RequestCancel()
  End Sub

  ''' <summary>
  ''' Interactive fitting, monitoring thread: get current status of fitting
  ''' </summary>
  ''' <param name="p_StatusText">Returns user-readable description of the current status</param>
  ''' <param name="p_FractionCompleted">Returns fraction of total work that has been completed</param>
  ''' <returns>Enumeration expressing most important status of fitting process</returns>
  ''' <remarks>The fraction completed is only updated while fitting is in progress.</remarks>
  Public Function PerformFitInteractively_GetStatus(ByRef p_StatusText As String, ByRef p_FractionCompleted As Double) As FittingStatus
    'copy status message 
    p_StatusText = m_FittingStatusText
    'copy fraction completed
    If (m_FittingStatus = FittingStatus.InProgress) Then
      ' Outside InProgress, p_FractionCompleted is not assigned and keeps the caller's value.
      Dim fractionCompleted = m_ProgressMonitor.FractionCompleted()
      p_FractionCompleted = fractionCompleted
    End If

    Return m_FittingStatus
  End Function


#End Region

End Class
