' Important:  Make sure you change the partial class name space to match the rest of the classes and properties in the class!
Partial Public Class OptProgressChecker

    '  This class allows a client to determine if an Optimizer has made "insufficient progress, and should stop NOW"
    '  It is configured by setting a minimum required trial count, and a maximum allowed change in the best value attained (ProgressMaxChange)
    '  in that number of trials.
    '  This class internally maintains a circular buffer of best values in which the slot count is equal to the ProgressTrialCount + 1.
    '  Each time a new best value is set it is overwritten in the slots in the buffer,
    '  and a check is performed to see if a non-increasing best value has been attained in the last ProgressTrialCount trials.
    Private m_GoalType As OptimizerGoalType
    Private m_TargetValue As Double
    ''' <summary>
    ''' Held as a Double but used through CInt as an array bound, so a non-integral count is rounded
    ''' by CInt to a whole slot count.
    ''' </summary>
    Private m_ProgressTrialCount As Double
    Private m_ProgressMaxChange As Double
    Private m_ProgressMaxChangeIsPercent As Boolean
    '  values used when in "Required Trial Count Mode"
    Private m_BestValues As Double()
    Private m_ArrayPointer As Integer

    ''' <summary>
    ''' With a trial count N the buffer has N + 1 slots, so each value is compared with the one
    ''' passed N calls earlier. For example, with N = 2 the third call is compared with the first,
    ''' and the first two calls give no verdict.
    ''' </summary>
    Public Sub New(ByVal p_Context As EvolverContext,
                   ByVal p_GoalType As OptimizerGoalType,
                   ByVal p_TargetValue As Double,
                   ByVal p_ProgressTrialCount As Double,
                   ByVal p_ProgressMaxChange As Double,
                   ByVal p_ProgressMaxChangeIsPercent As Boolean)
        m_Context = p_Context
        m_GoalType = p_GoalType
        m_TargetValue = p_TargetValue
        m_ProgressTrialCount = p_ProgressTrialCount
        m_ProgressMaxChange = p_ProgressMaxChange
        m_ProgressMaxChangeIsPercent = p_ProgressMaxChangeIsPercent
        '  allocate an array with slots for the ProgressTrialCount of values:
        '  (Since array indices are 0 - ProgressTrialCount, there are ProgressTrialCount + 1 slots)
        m_BestValues = New Double(CInt(m_ProgressTrialCount)) {}
        '  initialize all slots to Nan:
        For i As Integer = 0 To CInt(p_ProgressTrialCount) Step 1
            m_BestValues(i) = Double.NaN
        Next
        m_ArrayPointer = 0
    End Sub

    ''' <summary>
    ''' After this, any further call to PassCurrentBestValueAndTellIfInsufficientProgressMade fails
    ''' on the missing buffer and is caught there, returning False.
    ''' </summary>
    Public Sub Dispose()
        '  dispose of arrays and other objects here:
        m_BestValues = Nothing

    End Sub


    Public Function PassCurrentBestValueAndTellIfInsufficientProgressMade(ByVal p_CurrentBestValue As Double) As Boolean
        On Error GoTo Catch_Exception
        ' An efficient frontier step that has no best value yet after more than the trial count of
        ' trials is treated as insufficient progress.
        If m_Context.OptRunInfo.CurrentOptModel.AnalysisType = OptimizerAnalysisType.EfficientFrontier _
           AndAlso Double.IsNaN(p_CurrentBestValue) _
           AndAlso m_Context.OptRunInfo.CurrentOptModel.Results.NumTrials > m_ProgressTrialCount Then
            Return True
        End If
        '  make sure that when we are looking for 'closest to target value' we are keeping track of
        '  the absolute value difference between the value and the target value, as in that case
        '  we don't care what side of the target value we are on or how far away by the max change parameter -
        '  we just want to stop the run when two successive best values are (approximately) equal
        Dim ValueToLook As Double
        If m_GoalType = OptimizerGoalType.TargetValue Then
            ValueToLook = Math.Abs(p_CurrentBestValue - CDbl(m_TargetValue))
        Else
            ValueToLook = p_CurrentBestValue
        End If
        '  store the new Best value in the location of the oldest best value in the array:
        '  Note that value at the pointer is, initially at least, the value at index 0, which represents
        '  the oldest value in the array, because as we always put the new value in the slot pointed to
        '  by m_ArrayPointer, then increment the pointer, so if our trial count equals the size of the array,
        '  the oldest value is always in the next slot for the coming trial.  (although if the client
        '  happens to pass us the same best value repeatedly then we will not notice the abscence of
        '  enough progress, so the old value and the new values will be the same)
        m_BestValues(m_ArrayPointer) = ValueToLook
        '  now increment the pointer and handle wrap:
        m_ArrayPointer += 1
        ' The pointer stays in 0 to N, so after wrapping it points at the oldest stored value.
        If m_ArrayPointer > m_ProgressTrialCount Then
            m_ArrayPointer = 0
        End If
        '  now the oldest best value is at [m_ArrayPointer]
        Dim OldBestValue As Double = m_BestValues(m_ArrayPointer)
        '  compute the change:
        '  if either the new value or the old value is Nan, we can't draw any conclusions yet, 
        '  because at least one slot in the array still contains Nan:
        If Not Double.IsNaN(ValueToLook) And Not Double.IsNaN(OldBestValue) Then
            Dim Delta As Double = Math.Abs(ValueToLook - OldBestValue)
            If m_ProgressMaxChangeIsPercent Then
                '  use a relative change value if it is less than a certain percentage
                Dim PctOldVal As Double = Math.Abs(OldBestValue)
                ' The relative test divides by the old value. When that value is zero, only an
                ' exact repeat counts as insufficient progress.
                If PctOldVal = 0D Then
                    '  avoid divide by zero - return true if the delta is also zero
                    Return (Delta = 0D)
                Else
                    ' ProgressMaxChange is compared with this fraction directly. For example, old
                    ' 200 and new 190 give 10 / 200 = 0.05, which stops the run only if the max
                    ' change is above 0.05.
                    Dim PctChange As Double = Delta / PctOldVal
                    ' Strict less-than: a change exactly equal to the max change lets the run
                    ' continue.
                    Return (PctChange < m_ProgressMaxChange)
                End If
            Else
                '  use an absolute change value if it is less than MaxChange
                Return (Delta < m_ProgressMaxChange)
            End If
        End If

        ' Reached while the value or the oldest slot is NaN, so the default False is returned.
        Exit Function
Catch_Exception:
        ' Any runtime error is logged when logging is on and returns False, so an error never
        ' stops the run.
        If m_Context.DebugLog.Enabled Then
            m_Context.DebugLog.WriteText("Error in PassCurrentBestValueAndTellIfInsufficientProgressMade: " & Err.Description, False)
        End If
        Return False
    End Function

End Class
