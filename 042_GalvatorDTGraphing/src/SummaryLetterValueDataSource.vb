' Holds the letter-value statistics for every simulation and output, which the summary curve and
' domain axis read through the graph's global data source. The constructor fixes the grid size.
' SetData, SetOutputLabels and SetSimulationLabels accept only arrays of that size, so Data can be
' indexed (simulation, output) throughout. Labels left unset are generated on first read and
' cached. The two maximum scans walk the whole grid and need SetData to have been called first.
Option Strict On
Option Explicit On
Option Infer Off

''' -----------------------------------------------------------------------------
''' Project	 : Galvator.DT.Graphing
''' Class	 : SummaryLetterValueDataSource
''' 
''' -----------------------------------------------------------------------------
''' <summary>
''' Stores data for a set of summary letter value graph curve(s).
''' </summary>
''' -----------------------------------------------------------------------------
<System.Runtime.InteropServices.ComVisibleAttribute(False)> Public Class SummaryLetterValueDataSource
    Inherits DataSource

#Region "Class Constants"

    Public Const MAX_NUM_SIMULATIONS As Integer = 10
    Public Const MAX_NUM_OUTPUTS As Integer = 500
    Public Const LETTER_VALUE_BOXES_PERCENTAGE_OVERALL_SAMPLES As Double = 0.01  '1%
    Public Const LETTER_VALUE_BOXES_POINTWISE_CONFIDENCE As Double = 0.05  '5%

#End Region

#Region "Initializers"

    Public Sub New(p_NumSimulations As Integer, p_NumOutputs As Integer)
        ' Both counts must lie between 1 and their maximum inclusive; for example, 0 or 11
        ' simulations, or 501 outputs, throw.
        If p_NumSimulations < 1 Or p_NumSimulations > MAX_NUM_SIMULATIONS Then Throw New ArgumentOutOfRangeException("NumSimulation")
        If p_NumOutputs < 1 Or p_NumOutputs > MAX_NUM_OUTPUTS Then Throw New ArgumentOutOfRangeException("NumOutputs")
        m_NumberSimulations = p_NumSimulations
        m_NumberOutputs = p_NumOutputs
    End Sub

#End Region

#Region "Overrides"

    Friend Overrides Sub CheckValidity(p_Graph As Graph)
    End Sub


    ''' <summary>
    ''' This source always reports itself valid, so the IsValid guards in the curve and axis only
    ''' stop on a missing source.
    ''' </summary>
    Friend Overrides Function IsValid() As Boolean
        Return True
    End Function


    Friend Overrides Function ErrorText(p_Graph As Graph) As String
        Return ""
    End Function


    Friend Overrides ReadOnly Property RangeScaleX As Double
        Get
            Return Double.NaN
        End Get
    End Property


#End Region

#Region "Public Properties"

    Public ReadOnly Property NumSimulations As Integer
        Get
            Return m_NumberSimulations
        End Get
    End Property


    Public ReadOnly Property NumOutputs As Integer
        Get
            Return m_NumberOutputs
        End Get
    End Property


#End Region

#Region "Data Set Methods"

    Public Sub SetData(ByRef p_Data As SummaryLetterValueStatistics(,))
        ' The first dimension must equal the simulation count and the second the output count,
        ' which is the (simulation, output) order the curve and the scans index by.
        If p_Data.GetLength(0) <> m_NumberSimulations Then Throw New ArgumentException("The data array doesn't match with the initialized number of simulations.")
        If p_Data.GetLength(1) <> m_NumberOutputs Then Throw New ArgumentException("The data array doesn't match with the initialized number of outputs.")
        m_Data = p_Data
    End Sub


    Friend ReadOnly Property Data As SummaryLetterValueStatistics(,)
        Get
            Return m_Data
        End Get
    End Property


#End Region

#Region "Output Labels"

    Public Sub SetOutputLabels(ByRef p_OutputLabels As String())
        ' Passing Nothing skips both checks and clears any stored labels, so OutputLabels rebuilds
        ' the numbered defaults on its next read.
        If p_OutputLabels IsNot Nothing Then
            If p_OutputLabels.GetLowerBound(0) <> 0 Then Throw New ArgumentException("OutputLabels") 'if this exception is thrown then the caller didn't create an array with lower bound 0
            If p_OutputLabels.Length <> m_NumberOutputs Then Throw New ArgumentException("OutputLabels")
        End If
        m_OutputLabels = p_OutputLabels
    End Sub


    Friend ReadOnly Property OutputLabels As String()
        Get
            If m_OutputLabels Is Nothing Then
                'no labels are specified so create some in successive integers starting at 1
                ReDim m_OutputLabels(0 To m_NumberOutputs - 1)
                Dim iIndex As Integer
                For iIndex = 0 To m_NumberOutputs - 1
                    m_OutputLabels(iIndex) = CStr(iIndex + 1)
                Next iIndex
            End If
            Return m_OutputLabels
        End Get
    End Property


#End Region

#Region "OutlierPointIterator Methods"

    Public Sub SetSimulationLabels(ByRef p_SimulationLabels As String())
        ' As with output labels, Nothing clears stored names so the defaults are rebuilt on the
        ' next read.
        If p_SimulationLabels IsNot Nothing Then
            If p_SimulationLabels.GetLowerBound(0) <> 0 Then Throw New ArgumentException("SimulationLabels") 'if this exception is thrown then the caller didn't create an array with lower bound 0
            If p_SimulationLabels.Length <> m_NumberSimulations Then Throw New ArgumentException("SimulationLabels")
        End If
        m_SimulationLabels = p_SimulationLabels
    End Sub


    Public Function GetMaxNumOutliers() As Integer
        Dim iMaxNumOutliers As Integer = 0
        Dim iSimNumber As Integer
        For iSimNumber = 0 To m_NumberSimulations - 1
            Dim iOutputNumber As Integer
            For iOutputNumber = 0 To m_NumberOutputs - 1
                Dim outliers As IEnumerable(Of Double) = m_Data(iSimNumber, iOutputNumber).Outliers
                ' A cell with no outlier list counts as zero and cannot raise the maximum.
                If outliers IsNot Nothing Then
                    iMaxNumOutliers = Math.Max(iMaxNumOutliers, outliers.Count) 'maintain the max outliers
                End If
            Next iOutputNumber
        Next iSimNumber
        Return iMaxNumOutliers
    End Function


    Public Function GetMaxNumNumberOfBoxes() As Integer
        Dim iMaxNumOfBoxes As Integer = 0
        Dim i As Integer
        For i = 0 To m_NumberSimulations - 1
            Dim iOutputNumber As Integer
            For iOutputNumber = 0 To m_NumberOutputs - 1
                ' Only the number of boxes matters here; projecting the lower bounds into an array
                ' gives a sequence of the same length to count.
                Dim theBoxes As Double() = Aggregate x In m_Data(i, iOutputNumber).LetterBoxDefinitions Select x.LowerBound Into ToArray()
                If theBoxes IsNot Nothing Then
                    iMaxNumOfBoxes = Math.Max(iMaxNumOfBoxes, theBoxes.Count) 'maintain the max boxes
                End If
            Next iOutputNumber
        Next i
        Return iMaxNumOfBoxes
    End Function


#End Region

#Region "Private Properties"

    Friend ReadOnly Property SimulationLabels As String()
        Get
            If m_SimulationLabels Is Nothing Then
                'no labels are specified so create some in successive integers starting at 1
                ReDim m_SimulationLabels(0 To m_NumberSimulations - 1)
                Dim i As Integer
                For i = 0 To m_NumberSimulations - 1
                    ' Defaults read Simulation #1, Simulation #2 and so on, and are cached in the
                    ' field just like the output labels.
                    m_SimulationLabels(i) = "Simulation #" & (i + 1)
                Next i
            End If
            Return m_SimulationLabels
        End Get
    End Property

#End Region

#Region "Private Members"

    Private m_NumberSimulations As Integer
    Private m_NumberOutputs As Integer
    Private m_Data As SummaryLetterValueStatistics(,)
    Private m_OutputLabels As String()
    Private m_SimulationLabels As String()

#End Region

End Class
