Imports Galvator.DT.Core

''' <summary>
''' Holds a collection of data that's intended to be used to depict 
''' summary-level statistics for a multi-output variable/function
''' tracked for a model.
''' </summary>
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)>
Public Class SummaryDataSource
  Inherits DataSource

  Friend Event DataSourceChanged(p_LayoutOnly As Boolean)

#Region " Fields "
  Public Const MAX_NUM_SIMULATIONS As Integer = 10
  Public Const MAX_NUM_OUTPUTS As Integer = 500
  Private m_NumSimulations As Integer
  Private m_NumOutputs As Integer
  Private m_OutputLabels() As String
  Private m_TrendOverlayLabels As Dictionary(Of Integer, String)
  Private m_SimulationLabels() As String
  Private m_Data(,) As SummaryStatistics
  Private m_DataAdditional(,) As AdditionalStatistics
#End Region

#Region " Public/External Methods and Properties "

  ''' <summary>
  ''' Creates a Summary Statistics Data Source to use on a Graph object
  ''' </summary>
  '''
  ''' <param name="p_NumSimulations">The number of simulation runs (traces) held by this object; it 
  ''' must be at between 1 and 10 inclusive.</param>
  ''' <param name="p_NumOutputs">The # of output bars that will be drawn for each simulation; the # of 
  ''' samples taken for each simulation; it must be at between 1 and 500 inclusive.</param>
  Public Sub New(ByVal p_NumSimulations As Integer, ByVal p_NumOutputs As Integer)
    MyBase.New()
    ' Do parameter validation
    If p_NumSimulations < 1 Or p_NumSimulations > MAX_NUM_SIMULATIONS Then
      Throw New ArgumentOutOfRangeException("NumSimulations")
    End If
    If p_NumOutputs < 1 Or p_NumOutputs > MAX_NUM_OUTPUTS Then
      Throw New ArgumentOutOfRangeException("NumOutputs")
    End If
    m_NumSimulations = p_NumSimulations
    m_NumOutputs = p_NumOutputs
  End Sub

  Friend Overrides Sub CheckValidity(ByVal p_Graph As Galvator.DT.Graphing.Graph)
    ' Doesn't have anything to check.
  End Sub

  ''' <summary>
  ''' This always reports valid; the constructor's range checks are the only validation this
  ''' source performs.
  ''' </summary>
  Friend Overrides Function IsValid() As Boolean
    Return True
  End Function

  Friend Overrides Function ErrorText(ByVal p_Graph As Galvator.DT.Graphing.Graph) As String
    Return ""
  End Function

  Public ReadOnly Property NumSimulations As Integer
    Get
      Return m_NumSimulations
    End Get
  End Property

  Public ReadOnly Property NumOutputs As Integer
    Get
      Return m_NumOutputs
    End Get
  End Property

  Friend Overrides ReadOnly Property RangeScaleX() As Double
    Get
      Return Double.NaN
    End Get
  End Property

  ''' <summary>
  ''' Gets the trend overlay labels, keyed by the index of the output bar they apply to (index starts at 0).
  ''' </summary>
  Friend ReadOnly Property TrendOverlayLabels As Dictionary(Of Integer, String)
    Get
      Return m_TrendOverlayLabels
    End Get
  End Property

  Public Sub SetTrendOverlayLabels(ByRef p_TrendOverlayLabels As Dictionary(Of Integer, String))
    ' The dictionary is stored as given, with no check of its keys against NumOutputs. As a
    ' Dictionary is a reference type, later changes by the caller are seen here.
    m_TrendOverlayLabels = p_TrendOverlayLabels
  End Sub

  ''' <summary>
  ''' This is True only until labels are set or OutputLabels is first read, because reading fills
  ''' in default labels.
  ''' </summary>
  Public ReadOnly Property AutomaticOutputLabels() As Boolean
    Get
      Return (m_OutputLabels Is Nothing)
    End Get
  End Property

  Public Sub SetOutputLabels(ByRef p_OutputLabels() As String)
    If Not p_OutputLabels Is Nothing Then
      If p_OutputLabels.GetLowerBound(0) <> 0 Then Throw New ArgumentException("OutputLabels")
      If p_OutputLabels.Length <> m_NumOutputs Then Throw New ArgumentException("OutputLabels")
    End If
    ' Nothing restores automatic labels. A non-null array must be zero-based with exactly
    ' NumOutputs entries, and it is stored without copying.
    m_OutputLabels = p_OutputLabels
  End Sub

  ''' <summary>
  ''' These are the output labels, or if not set, output labels of "1", "2", "3", ... 
  ''' </summary>
  Friend ReadOnly Property OutputLabels() As String()
    Get
      ' Defaults are generated once and cached. Labels are 1-based while indices start at 0, so
      ' output 0 is labelled "1".
      If m_OutputLabels Is Nothing Then
        ReDim m_OutputLabels(m_NumOutputs - 1)
        For ridx As Integer = 0 To m_NumOutputs - 1
          m_OutputLabels(ridx) = CStr(ridx + 1)
        Next ridx
      End If
      Return m_OutputLabels
    End Get
  End Property

  Public Sub SetSimulationLabels(ByRef p_SimulationLabels() As String)
    If Not p_SimulationLabels Is Nothing Then
      If p_SimulationLabels.GetLowerBound(0) <> 0 Then Throw New ArgumentException("SimulationLabels")
      If p_SimulationLabels.Length <> m_NumSimulations Then Throw New ArgumentException("SimulationLabels")
    End If
    ' The same rules apply as for output labels, but with exactly NumSimulations entries.
    m_SimulationLabels = p_SimulationLabels
  End Sub

  Friend ReadOnly Property SimulationLabels() As String()
    Get
      If m_SimulationLabels Is Nothing Then
        ReDim m_SimulationLabels(m_NumSimulations - 1)
        For sIdx As Integer = 0 To m_NumSimulations - 1
          m_SimulationLabels(sIdx) = "Simulation #" & CStr(sIdx + 1)
        Next
      End If
      Return m_SimulationLabels
    End Get
  End Property

  ''' <summary>
  ''' Sets the summary statistics, indexed by simulation number, then output period.
  ''' </summary>
  ''' <param name="p_Data">Array of SummaryStatistics objects, iterated by simulation number, then output period.  
  ''' The array should be number of simulations by number of outputs.</param>
  Public Sub SetData(ByRef p_Data(,) As SummaryStatistics)
    ' A Nothing array fails here with a NullReferenceException rather than an ArgumentException.
    If p_Data.GetLength(0) <> m_NumSimulations Then Throw New ArgumentException("Data")
    If p_Data.GetLength(1) <> m_NumOutputs Then Throw New ArgumentException("Data")
    ' The caller's array is kept, not copied, and the loop below converts its values in place,
    ' so the caller sees converted values afterwards. Structure elements are updated directly
    ' through the array index.
    m_Data = p_Data
    For ridx As Integer = 0 To m_NumSimulations - 1
      For rdx1 As Integer = 0 To m_NumOutputs - 1
        m_Data(ridx, rdx1).Mean = FitLib.TranslateFromFitLibDouble(m_Data(ridx, rdx1).Mean)
        m_Data(ridx, rdx1).Mode = FitLib.TranslateFromFitLibDouble(m_Data(ridx, rdx1).Mode)
        m_Data(ridx, rdx1).Minimum = FitLib.TranslateFromFitLibDouble(m_Data(ridx, rdx1).Minimum)
        m_Data(ridx, rdx1).Maximum = FitLib.TranslateFromFitLibDouble(m_Data(ridx, rdx1).Maximum)
        m_Data(ridx, rdx1).StdDeviation = FitLib.TranslateFromFitLibDouble(m_Data(ridx, rdx1).StdDeviation)
        m_Data(ridx, rdx1).P1 = FitLib.TranslateFromFitLibDouble(m_Data(ridx, rdx1).P1)
        m_Data(ridx, rdx1).P5 = FitLib.TranslateFromFitLibDouble(m_Data(ridx, rdx1).P5)
        m_Data(ridx, rdx1).P10 = FitLib.TranslateFromFitLibDouble(m_Data(ridx, rdx1).P10)
        m_Data(ridx, rdx1).P25 = FitLib.TranslateFromFitLibDouble(m_Data(ridx, rdx1).P25)
        m_Data(ridx, rdx1).P50 = FitLib.TranslateFromFitLibDouble(m_Data(ridx, rdx1).P50)
        m_Data(ridx, rdx1).P75 = FitLib.TranslateFromFitLibDouble(m_Data(ridx, rdx1).P75)
        m_Data(ridx, rdx1).P90 = FitLib.TranslateFromFitLibDouble(m_Data(ridx, rdx1).P90)
        m_Data(ridx, rdx1).P95 = FitLib.TranslateFromFitLibDouble(m_Data(ridx, rdx1).P95)
        m_Data(ridx, rdx1).P99 = FitLib.TranslateFromFitLibDouble(m_Data(ridx, rdx1).P99)
      Next rdx1
    Next ridx
  End Sub

  ''' <summary>
  ''' This overload is hidden from COM, so COM clients see only the single-array SetData.
  ''' </summary>
  <System.Runtime.InteropServices.ComVisible(False)>
  Public Sub SetData(ByRef p_Data(,) As SummaryStatistics, ByRef p_Additional(,) As AdditionalStatistics)
    ' The main data is stored and converted before the additional array is checked. A wrongly
    ' shaped p_Additional therefore throws after p_Data has already been taken.
    SetData(p_Data)
    If p_Additional.GetLength(0) <> m_NumSimulations Then Throw New ArgumentException("Additional")
    If p_Additional.GetLength(1) <> m_NumOutputs Then Throw New ArgumentException("Additional")
    m_DataAdditional = p_Additional
  End Sub

  Friend ReadOnly Property Data As SummaryStatistics(,)
    Get
      Return m_Data
    End Get
  End Property

  Friend ReadOnly Property DataAdditional As AdditionalStatistics(,)
    Get
      Return m_DataAdditional
    End Get
  End Property

#End Region

  ''' <summary>
  ''' Returns the largest outlier count over all simulations and outputs. It is 0 when no
  ''' additional statistics are set, and outputs with no outlier list are skipped.
  ''' </summary>
  Friend Function GetMaxNumOutliers() As Integer
    Dim maxOutliers As Integer = 0
    If Me.SupportAdditionalStatistics Then
      For I = 0 To m_NumSimulations - 1
        For J = 0 To m_NumOutputs - 1
          Dim outliers = m_DataAdditional(I, J).ValidOutliers
          If outliers IsNot Nothing Then
            maxOutliers = Math.Max(maxOutliers, outliers.Count)
          End If
        Next
      Next
    End If
    Return maxOutliers
  End Function


  Friend ReadOnly Property SupportAdditionalStatistics As Boolean
    Get
      ' This is also False for an empty array, although SetData's shape checks only accept
      ' arrays of at least 1 by 1.
      Return m_DataAdditional IsNot Nothing AndAlso m_DataAdditional.LongLength > 0
    End Get
  End Property
End Class
