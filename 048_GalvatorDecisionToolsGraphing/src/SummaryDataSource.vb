Imports System.Runtime.InteropServices
Imports Galvator.DecisionTools.Core

''' <summary>
''' A data source used for collecting data specificaly for summary trend graphs.
''' This type of data source should be used only with the this type of graph 
''' (summary trend graph)
''' </summary>
<ClassInterface(ClassInterfaceType.AutoDual)> _
Public Class SummaryDataSource
    Inherits DataSource

    'Note that these are not nec limited by screen resolution but by dataset restrains
    Public Const MAX_NUM_SIMULATIONS As Integer = 10
    'Can't have more than 500 without increasing the horizontal caption-spacing altering size of midslit screen.
    Public Const MAX_NUM_OUTPUTS As Integer = 500


    ''' <summary>
    ''' Both counts are fixed at construction and always lie in 1..MAX_NUM_SIMULATIONS and
    ''' 1..MAX_NUM_OUTPUTS; every label and data dimension check compares against them.
    ''' </summary>
    Private m_NumSimulations As Integer
    Private m_NumOutputs As Integer

    ''' <summary>
    ''' Nothing until a caller sets labels or the matching property first builds the defaults.
    ''' </summary>
    Private m_OutputLabels As String()
    Private m_SimulationLabels As String()

    ''' <summary>
    ''' Indexed (simulation, output). Nothing until SetData is called.
    ''' </summary>
    Private m_Data As SummaryStatistics(,)

    ''' <summary>
    ''' See DataSource.DataSourceChanged.
    ''' </summary>
    ''' <param name="p_LayoutOnly">If true then just the graph's layout is dirty
    ''' (ie labels) otherwise the actual data for the graph has changed.</param>
    Friend Event DataSourceChanged(ByVal p_LayoutOnly As Boolean)




    ''' <summary>
    ''' Constructor. Make sure n iterations and outputs are in permissible range.
    ''' </summary>
    Public Sub New(ByVal p_NumSimulations As Integer, ByVal p_NumOutputs As Integer)
        ' Or evaluates both sides, so this rejects zero, negative and over-limit counts in one
        ' test.
        If (p_NumSimulations < 1) Or (p_NumSimulations > MAX_NUM_SIMULATIONS) Then _
          Throw New ArgumentOutOfRangeException("NumSimulations")
        If (p_NumOutputs < 1) Or (p_NumOutputs > MAX_NUM_OUTPUTS) Then _
          Throw New ArgumentOutOfRangeException("NumOutputs")

        m_NumSimulations = p_NumSimulations
        m_NumOutputs = p_NumOutputs
    End Sub


    Friend Overrides Sub CheckValidity(ByVal p_Graph As Graph)
        'nothing to do here at the moment.
    End Sub

    ''' <summary>
    ''' Always True, so a graph treats this source as drawable even before SetData, while Data
    ''' is still Nothing.
    ''' </summary>
    Friend Overrides Function IsValid() As Boolean
        Return True
    End Function

    Friend Overrides Function ErrorText(ByVal p_Graph As Graph) As String
        Return ""
    End Function

    ''' <summary>
    ''' The number of simulations (rows) of data held in this DataSource
    ''' </summary>
    ''' <value>A count of the simulations</value>
    Public ReadOnly Property NumSimulations() As Integer
        Get
            NumSimulations = m_NumSimulations
        End Get
    End Property


    ''' <summary>
    ''' The number of outputs (columns) per simulation that exist in this 
    ''' DataSource
    ''' </summary>
    ''' <value>A count of the outputs</value>
    Public ReadOnly Property NumOutputs() As Integer
        Get
            NumOutputs = m_NumOutputs
        End Get
    End Property

    ''' <summary>
    ''' Not currently applicable to SummaryTrendGraphs, but there to satisfy
    ''' the abstract inheritance relationship.
    ''' </summary>
    Friend Overrides ReadOnly Property RangeScaleX() As Double
        Get
            'These types of graphs do not allow range scaling of the x axis.
            RangeScaleX = Double.NaN
        End Get
    End Property

    ''' <summary>
    ''' Allows a user to set a custom set of labels for the outputs.
    ''' </summary>
    ''' <param name="p_OutputLabels">An array of x strings where x is the number
    ''' of outputs allocated to this SummaryDataSource.</param>
    Public Sub SetOutputLabels(ByRef p_OutputLabels As String())
        ' Nothing is accepted and clears the custom labels, so the next OutputLabels read
        ' rebuilds the "#n" defaults.
        If p_OutputLabels IsNot Nothing Then
            ' Arrays made with a non-zero lower bound are rejected because readers index them
            ' from 0 to NumOutputs - 1.
            If p_OutputLabels.GetLowerBound(0) <> 0 Then Throw New ArgumentException("OutputLabels")
            If p_OutputLabels.Length <> m_NumOutputs Then Throw New ArgumentException("OutputLabels")
        End If
        ' The caller's array reference is kept, not a copy, so later edits to that array
        ' change the labels shown.
        m_OutputLabels = p_OutputLabels
        RaiseEvent DataSourceChanged(True)
    End Sub

    ''' <summary>
    ''' Allows a user to set a custom set of labels for the outputs ... or
    ''' makes a new set as there are none.
    ''' </summary>
    ''' <value>An array of x strings, where x is the number
    ''' of outputs allocated to this SummaryDataSource.</value>
    Friend ReadOnly Property OutputLabels() As String()
        Get
            ' Defaults are built once and cached, for example "#1", "#2", "#3" for three
            ' outputs; the counts never change, so the cache stays the right length.
            If m_OutputLabels Is Nothing Then
                m_OutputLabels = New String(m_NumOutputs - 1) {}
                For iOutput As Integer = 0 To m_NumOutputs - 1
                    m_OutputLabels(iOutput) = "#" & (iOutput + 1)
                Next iOutput
            End If
            ' Returns the internal array itself; writing into it changes the labels.
            OutputLabels = m_OutputLabels
        End Get
    End Property

    ''' <summary>
    ''' Allows a user to set a custom set of labels for the simulations.
    ''' <para>
    ''' The valid length of the array returned will be Y based on the
    ''' value of of <see cref="NumSimulations"></see> used to create it. 
    ''' </para>
    ''' </summary>
    ''' <param name="p_SimulationLabels">An array of X strings, where X is 
    ''' the number of simulations.</param>
    Public Sub SetSimulationLabels(ByRef p_SimulationLabels As String())
        ' Same rules as SetOutputLabels: Nothing restores the defaults, and a custom array
        ' must be zero-based with NumSimulations entries.
        If p_SimulationLabels IsNot Nothing Then
            If p_SimulationLabels.GetLowerBound(0) <> 0 Then Throw New ArgumentException("SimulationLabels")
            If p_SimulationLabels.Length <> m_NumSimulations Then Throw New ArgumentException("SimulationLabels")
        End If
        m_SimulationLabels = p_SimulationLabels
        RaiseEvent DataSourceChanged(True)
    End Sub

    ''' <summary>
    ''' Allows a user to get a reference to the custom set of labels for the 
    ''' simulations ... or makes a new set if there are none (and returns them).
    ''' <para>
    ''' The length of the array returned will be the valid number of 
    ''' simulations, Y based on the value of of 
    ''' <see cref="NumSimulations"></see> that were used to create it. 
    ''' </para>
    ''' </summary>
    ''' <value>Gets a reference to the array of X strings, where X is the 
    ''' number of simulations and also indexed from 0 .. X-1.
    ''' </value>
    Friend ReadOnly Property SimulationLabels() As String()
        Get
            ' Built once on first read, for example "Simulation #1" and "Simulation #2" for
            ' two simulations.
            If m_SimulationLabels Is Nothing Then
                m_SimulationLabels = New String(m_NumSimulations - 1) {}
                For iSimulation As Integer = 0 To m_NumSimulations - 1
                    m_SimulationLabels(iSimulation) = _
                      "Simulation #" & (iSimulation + 1)
                Next iSimulation
            End If
            SimulationLabels = m_SimulationLabels
        End Get
    End Property

    ''' <summary>
    ''' Allow the correct array of data summary statistics to be loaded into
    ''' this data source and converts the values from fitlib values into  
    ''' decimal machine readable values.
    ''' </summary>
    ''' <param name="p_Data">The array of data. The appropriate dimension sizes 
    ''' must match <see cref="NumSimulations"></see> and <see cref="NumOutputs"></see></param>
    Public Sub SetData(ByRef p_Data As SummaryStatistics(,))
        ' Hi-jack these args to check for correct dimensions:
        If p_Data.GetLength(0) <> m_NumSimulations Then Throw New ArgumentException("Data")
        ' A Nothing array fails before this check, on the GetLength call.
        If p_Data.GetLength(1) <> m_NumOutputs Then Throw New ArgumentException("Data")
        ' The array is kept by reference and converted in place below, so the caller's array
        ' holds the translated values afterwards.
        m_Data = p_Data

        ' Every statistic of every cell goes through the same translation, so no field keeps
        ' the FitLib form.
        For iSimulation As Integer = 0 To m_NumSimulations - 1
            For iOutput As Integer = 0 To m_NumOutputs - 1
                m_Data(iSimulation, iOutput).Mean = _
                  Core.FitLib.TranslateFromFitLibDouble(m_Data(iSimulation, iOutput).Mean)
                m_Data(iSimulation, iOutput).Mode = _
                  Core.FitLib.TranslateFromFitLibDouble(m_Data(iSimulation, iOutput).Mode)
                m_Data(iSimulation, iOutput).Minimum = _
                  Core.FitLib.TranslateFromFitLibDouble(m_Data(iSimulation, iOutput).Minimum)
                m_Data(iSimulation, iOutput).Maximum = _
                  Core.FitLib.TranslateFromFitLibDouble(m_Data(iSimulation, iOutput).Maximum)
                m_Data(iSimulation, iOutput).StdDeviation = _
                  Core.FitLib.TranslateFromFitLibDouble(m_Data(iSimulation, iOutput).StdDeviation)
                m_Data(iSimulation, iOutput).P1 = _
                  Core.FitLib.TranslateFromFitLibDouble(m_Data(iSimulation, iOutput).P1)
                m_Data(iSimulation, iOutput).P5 = _
                  Core.FitLib.TranslateFromFitLibDouble(m_Data(iSimulation, iOutput).P5)
                m_Data(iSimulation, iOutput).P10 = _
                  Core.FitLib.TranslateFromFitLibDouble(m_Data(iSimulation, iOutput).P10)
                m_Data(iSimulation, iOutput).P25 = _
                  Core.FitLib.TranslateFromFitLibDouble(m_Data(iSimulation, iOutput).P25)
                m_Data(iSimulation, iOutput).P50 = _
                  Core.FitLib.TranslateFromFitLibDouble(m_Data(iSimulation, iOutput).P50)
                m_Data(iSimulation, iOutput).P75 = _
                  Core.FitLib.TranslateFromFitLibDouble(m_Data(iSimulation, iOutput).P75)
                m_Data(iSimulation, iOutput).P90 = _
                  Core.FitLib.TranslateFromFitLibDouble(m_Data(iSimulation, iOutput).P90)
                m_Data(iSimulation, iOutput).P95 = _
                  Core.FitLib.TranslateFromFitLibDouble(m_Data(iSimulation, iOutput).P95)
                m_Data(iSimulation, iOutput).P99 = _
                  Core.FitLib.TranslateFromFitLibDouble(m_Data(iSimulation, iOutput).P99)
            Next iOutput
        Next iSimulation
        RaiseEvent DataSourceChanged(False)
    End Sub


    ''' <summary>
    ''' Allows a graph to get a reference to the internal summary data.
    ''' </summary>
    ''' <value>A reference to the array of summary data.</value>
    Friend ReadOnly Property Data() As SummaryStatistics(,)
        Get
            ' The stored array itself, or Nothing if SetData has not been called.
            Data = m_Data
        End Get
    End Property
End Class
