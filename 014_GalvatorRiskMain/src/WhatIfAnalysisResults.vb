' Gives a what-if view over a SimulationResults object. The constructor captures, once, the base
' value of each output and of each input with saved samples. It also sorts the input indices into
' one-way, multi-way and AutoVary lists and reads the one-way and multi-way recalc counts. Later
' calls read these caches, so they keep the values taken at construction, while the run counts are
' read live from the parent. Recalc counts are clamped per simulation against the parent's
' completed iterations. GetDataIndices lays out, for each allowed input and step, the shared
' iteration index at which each simulation's data sits.
Imports Galvator.DT.Core
Imports Galvator.DT.XLUtil

''' <summary>
''' Provides access to the results of a what-if analysis, with cached base values and input indices.
''' </summary>

Public Class WhatIfAnalysisResults

    Public Sub New(p_Parent As SimulationResults)
        ' The parent must be stored first, because every helper called below reads it.
        m_Parent = p_Parent
        m_CachedOutputBaseValues = GetOutputBaseValues()
        m_CachedInputBaseValues = GetInputBaseValues()
        GetInputIndices(m_CachedOneWayInputIndices, m_CachedMultiWayInputIndices, m_CachedAutoVaryInputIndices)
        ' The two recalc fields are passed to Dtools.RiskVaryCount with Dtools.Channel.ModelScan.
        ' As fields they start at zero, so if the call leaves them unchanged the analysis reports
        ' no recalcs.
        Dtools.RiskVaryCount(Dtools.Channel.ModelScan, m_NumOneWayRecalcs, m_NumMultiWayRecalcs)
    End Sub

#Region "Completed Run Stats"

    Public ReadOnly Property NumCompletedRuns As Integer
        Get
            Return m_Parent.NumCompletedSimulations
        End Get
    End Property

    Public ReadOnly Property NumCompletedRecalcs(p_SimulationIndex As Integer) As Integer
        Get
            Return m_Parent.NumCompletedIterations(p_SimulationIndex)
        End Get
    End Property

    Public ReadOnly Property NumOneWayRecalcs(p_SimulationIndex As Integer) As Integer
        Get
            ' One-way recalcs are counted as coming first in the iterations, so their count is
            ' capped by the iterations completed so far: 10 one-way recalcs with 4 completed
            ' iterations gives 4.
            Return Math.Min(m_Parent.NumCompletedIterations(p_SimulationIndex), m_NumOneWayRecalcs)
        End Get
    End Property

    Public ReadOnly Property NumMultiWayRecalcs(p_SimulationIndex As Integer) As Integer
        Get
            ' Multi-way recalcs fill the iterations left after the one-way ones, capped by the
            ' multi-way total. With 10 one-way, 6 multi-way and 13 completed iterations, 13 - 10 =
            ' 3 is returned. With 4 completed iterations, the one-way count is 4 and nothing
            ' remains, so the result stays at 0 rather than going negative.
            Return Math.Min(m_Parent.NumCompletedIterations(p_SimulationIndex) - NumOneWayRecalcs(p_SimulationIndex), m_NumMultiWayRecalcs)
        End Get
    End Property

    Public ReadOnly Property HasMultiWayRecalcs(Optional p_SimulationIndex As Integer = 0) As Boolean
        Get
            Return NumMultiWayRecalcs(p_SimulationIndex) > 0
        End Get
    End Property

    ''' <summary>
    ''' True when the what-if analysis ran recalcs (one-way or multi-way) in the given simulation.
    ''' </summary>
    Public ReadOnly Property IsActive(p_SimulationIndex As Integer) As Boolean
        Get
            ' With zero completed iterations both counts are zero, so a simulation that has not
            ' started reports inactive.
            Return NumOneWayRecalcs(p_SimulationIndex) + NumMultiWayRecalcs(p_SimulationIndex) > 0
        End Get
    End Property

    Public ReadOnly Property NumOutputs As Integer
        Get
            Return m_Parent.NumOutputs
        End Get
    End Property

#End Region

#Region "Input properties"

    Public ReadOnly Property NumOneWayInputs As Integer
        Get
            ' Every input that allows what-if analysis is counted as one-way, so the multi-way and
            ' AutoVary lists are always subsets of this one.
            Return m_CachedOneWayInputIndices.Count
        End Get
    End Property

    Public ReadOnly Property NumMultiWayInputs As Integer
        Get
            Return m_CachedMultiWayInputIndices.Count
        End Get
    End Property

    Public ReadOnly Property NumAutoVaryInputs As Integer
        Get
            Return m_CachedAutoVaryInputIndices.Count
        End Get
    End Property

#End Region

    Public Function GetNumStepsPerInput() As IEnumerable(Of Short)

        ' One slot per input with saved samples. The array is passed to RSK4_GetVaryCountList with
        ' the context's HVars and returned as the step count per input, in input order.
        Dim _numStepsPerInput As Short() = New Short(m_Parent.NumInputsWithSavedSamples - 1) {}
        RskLib.RSK4_GetVaryCountList(m_Parent.Context.HVars, _numStepsPerInput)
        Return _numStepsPerInput
    End Function

    Public Function GetDataIndices(Optional p_SimIndex As Integer = -1) As IEnumerable(Of WhatIfAnalysisDataIndex)

        ' -1 means all completed simulations; any other value restricts the layout to that single
        ' simulation.
        Dim _numSims As Integer = If(p_SimIndex = -1, m_Parent.NumCompletedSimulations, 1)
        Dim _minSimIndex As Integer = If(p_SimIndex = -1, 0, p_SimIndex)
        Dim _maxSimIndex As Integer = If(p_SimIndex = -1, _numSims - 1, p_SimIndex)

        Dim _numStepsPerInput = GetNumStepsPerInput()
        Dim _numIterationsToCopy = _numStepsPerInput.Sum(Function(x) x) * _numSims
        Dim _numInputs = _numStepsPerInput.Count

        ' The iteration index advances once per step, not per simulation, so all simulations'
        ' entries for a step share one index, and inputs without what-if analysis still use up
        ' their steps. Example: steps {3, 2, 2} with input 1 not allowed and two simulations give
        ' input 0 indices 0, 1 and 2 (each twice), skip 3 and 4, and give input 2 indices 5 and 6.
        Dim _cumulativeIterationIndex As Integer = 0
        Dim _result As New List(Of WhatIfAnalysisDataIndex)()

        For _inputIndex As Integer = 0 To _numInputs - 1
            Dim _numSteps As Short = _numStepsPerInput(_inputIndex)
            ' Eligibility is read from simulation 0 only and applied to every simulation in the
            ' range.
            Dim _simulatedInput As SimulatedInput = m_Parent.SimulatedInputResult(_inputIndex, 0)
            If _simulatedInput.IsWhatIfAnalysisAllowed Then
                For _stepIndex As Integer = 0 To _numSteps - 1
                    For _simIndex As Integer = _minSimIndex To _maxSimIndex
                        Dim _index As New WhatIfAnalysisDataIndex With {
                            .IterationIndex = _cumulativeIterationIndex,
                            .InputIndex = _inputIndex,
                            .SimIndex = _simIndex,
                            .StepIndex = _stepIndex
                        }
                        _result.Add(_index)
                    Next
                    _cumulativeIterationIndex += 1
                Next
            Else
                _cumulativeIterationIndex += _numSteps
            End If
        Next

        Return _result
    End Function

    Public Function GetOutputBaseValue(p_Index As Integer) As Double
        ' The index is an output index; the value is the one cached at construction from
        ' simulation 0.
        Return m_CachedOutputBaseValues(p_Index)
    End Function

    Public Function GetInputBaseValue(p_Index As Integer) As Double
        Return m_CachedInputBaseValues(p_Index)
    End Function

    Public Function GetOneWayInput(p_Index As Integer, Optional p_SimulationIndex As Integer = 0) As SimulatedInput
        ' p_Index is a position in the one-way list, not an input index: with allowed inputs 0, 2
        ' and 5, GetOneWayInput(1) returns input 2 of the chosen simulation.
        Dim _index As Integer = m_CachedOneWayInputIndices(p_Index)
        Return m_Parent.SimulatedInputResult(_index, p_SimulationIndex)
    End Function

    Public Function GetMultiWayInput(p_Index As Integer, Optional p_SimulationIndex As Integer = 0) As SimulatedInput
        ' Maps through the multi-way list in the same way, so position 0 is the first multi-way
        ' input, whatever its input index.
        Dim _index As Integer = m_CachedMultiWayInputIndices(p_Index)
        Return m_Parent.SimulatedInputResult(_index, p_SimulationIndex)
    End Function

    Private Function GetOutputBaseValues() As IEnumerable(Of Double)
        ' Each output's base value is taken from simulation 0.
        Dim _results(m_Parent.NumOutputs - 1) As Double
        For _outputIndex As Integer = 0 To m_Parent.NumOutputs - 1
            Dim _output As SimulatedOutput = m_Parent.SimulatedOutputResult(_outputIndex, 0)
            _results(_outputIndex) = _output.GetBaseValue()
        Next
        Return _results
    End Function

    Private Function GetInputBaseValues() As IEnumerable(Of Double)
        Dim _results(m_Parent.NumInputsWithSavedSamples - 1) As Double
        For _inputIndex As Integer = 0 To m_Parent.NumInputsWithSavedSamples - 1
            Dim _input As SimulatedInput = m_Parent.SimulatedInputResult(_inputIndex, 0)
            _results(_inputIndex) = _input.GetBaseValue()
        Next
        Return _results
    End Function

    Private Sub GetInputIndices(ByRef p_OneWayIndices As IEnumerable(Of Integer), ByRef p_MultiWayIndices As IEnumerable(Of Integer), ByRef p_AutoVaryIndices As IEnumerable(Of Integer))
        Dim _oneWayIndices As New List(Of Integer)()
        Dim _multiWayIndices As New List(Of Integer)()
        Dim _autoVaryIndices As New List(Of Integer)()
        For _inputIndex As Integer = 0 To m_Parent.NumInputsWithSavedSamples - 1
            Dim _simulatedInput As SimulatedInput = m_Parent.SimulatedInputResult(_inputIndex, 0)
            If _simulatedInput.IsWhatIfAnalysisAllowed Then
                _oneWayIndices.Add(_inputIndex)
                If _simulatedInput.IsMultiWay Then
                    _multiWayIndices.Add(_inputIndex)
                End If
                ' AutoVary inputs are matched by function name, ignoring case under invariant
                ' culture rules.
                If _simulatedInput.FunctionName.Equals("AutoVary", StringComparison.InvariantCultureIgnoreCase) Then
                    _autoVaryIndices.Add(_inputIndex)
                End If
            End If
        Next
        ' The lists are returned through ByRef parameters, so one pass over the inputs fills all
        ' three caches.
        p_OneWayIndices = _oneWayIndices
        p_MultiWayIndices = _multiWayIndices
        p_AutoVaryIndices = _autoVaryIndices
    End Sub

#Region "Construction and Termination"

    ''' <summary>
    ''' Every field below is assigned only by the constructor, directly or through the helpers it
    ''' calls.
    ''' </summary>
    Private m_Parent As SimulationResults
    Private m_CachedOutputBaseValues As IEnumerable(Of Double)
    Private m_CachedInputBaseValues As IEnumerable(Of Double)
    Private m_CachedOneWayInputIndices As IEnumerable(Of Integer)
    Private m_CachedMultiWayInputIndices As IEnumerable(Of Integer)
    Private m_CachedAutoVaryInputIndices As IEnumerable(Of Integer)

    Private m_NumOneWayRecalcs As Integer
    Private m_NumMultiWayRecalcs As Integer

#End Region

End Class
