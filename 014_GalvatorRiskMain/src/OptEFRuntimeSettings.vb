' Holds the efficient-frontier runtime stopping settings: a trial count per constraining value, a
' time span with its unit, and a progress test made of a trial count and a maximum change. Derived
' classes supply the storage behind each abstract property. The shared validators let a caller
' check a candidate value before storing it. CopyFrom moves every setting from another instance
' through these setters. EFTimeSpanInMilliseconds turns the stored span and unit into one number
' for timing each constraining value.
Option Explicit On
Option Strict On
Public MustInherit Class OptEFRuntimeSettings
    Private m_Model As OptModel

    Public MustOverride Property EFTrialCountStoppingConditionEnabled() As Boolean
    Public MustOverride Property EFTrialCountPerConstrainingValue() As Double
    Public MustOverride Property EFTimeSpanStoppingConditionEnabled() As Boolean
    Public MustOverride Property EFTimeSpan() As Double
    Public MustOverride Property EFTimeSpanUnit() As OptimizerTimeSpanUnit
    Public MustOverride Property EFProgressStoppingConditionEnabled() As Boolean
    Public MustOverride Property EFProgressMaxChange() As Double
    Public MustOverride Property EFProgressMaxChangeIsPercent() As Boolean
    Public MustOverride Property EFProgressTrialCount() As Double

    '''<summary>
    ''' Validator for the property EFTrialCountPerConstrainingValue
    '''</summary>
    Friend Shared Sub EFTrialCountPerConstrainingValue_Validate(p_Value As Double)
        ' Zero and negative counts are rejected first. A NaN passes both range tests but fails the
        ' integer test below, because NaN never equals itself.
        If p_Value < 1 Then
            Throw New ArgumentOutOfRangeException("p_Value", "EFTrialCountPerConstrainingValue must be positive")
        End If
        ' The upper bound keeps any accepted count within Integer range, although it is stored as
        ' a Double.
        If p_Value > Integer.MaxValue Then
            Throw New ArgumentOutOfRangeException("p_Value", "EFTrialCountPerConstrainingValue too big")
        End If
        ' Math.Round with zero digits must give back the same value. For example, 3.0 is accepted,
        ' while 2.5 rounds to 2 and is rejected.
        If p_Value <> Math.Round(p_Value, 0) Then
            Throw New ArgumentException("EFTrialCountPerConstrainingValue must be an integer", "p_Value")
        End If
    End Sub

    '''<summary>
    ''' Validator for the property EFTimeSpan
    '''</summary>
    Friend Shared Sub EFTimeSpan_Validate(p_Value As Double)
        ' A NaN in either form is accepted unchecked, so an unset span passes validation.
        If Double.IsNaN(p_Value) OrElse DT.Core.DoubleUtil.IsVB6NaN(p_Value) Then
            Exit Sub
        End If
        ' Zero is rejected as well as negatives, so an accepted span is always strictly positive.
        If p_Value <= 0 Then
            Throw New ArgumentOutOfRangeException("p_Value", "EFTimeSpan must be > 0")
        End If
        If p_Value > DT.Core.DoubleUtil.VB6PositiveInfinity Then
            Throw New ArgumentOutOfRangeException("p_Value", "EFTimeSpan too big")
        End If
    End Sub

    '''<summary>
    ''' Validator for the property EFProgressMaxChange
    '''</summary>
    Friend Shared Sub EFProgressMaxChange_Validate(p_Value As Double)
        ' Same rules as EFTimeSpan. There is no separate cap for percentages, although
        ' InitializeArrays in OptEFRunInfo divides this value by 100.
        If Double.IsNaN(p_Value) OrElse DT.Core.DoubleUtil.IsVB6NaN(p_Value) Then
            Exit Sub
        End If
        If p_Value <= 0 Then
            Throw New ArgumentOutOfRangeException("p_Value", "EFProgressMaxChange must be > 0")
        End If
        If p_Value > DT.Core.DoubleUtil.VB6PositiveInfinity Then
            Throw New ArgumentOutOfRangeException("p_Value", "EFProgressMaxChange too big")
        End If
    End Sub

    '''<summary>
    ''' Validator for the property EFProgressTrialCount
    '''</summary>
    Friend Shared Sub EFProgressTrialCount_Validate(p_Value As Double)
        ' Same integer rules as EFTrialCountPerConstrainingValue: at least 1, within Integer
        ' range, and whole.
        If p_Value < 1 Then
            Throw New ArgumentOutOfRangeException("p_Value", "EFProgressTrialCount must be positive")
        End If
        If p_Value > Integer.MaxValue Then
            Throw New ArgumentOutOfRangeException("p_Value", "EFProgressTrialCount is too big")
        End If
        If p_Value <> Math.Round(p_Value, 0) Then
            Throw New ArgumentException("EFProgressTrialCount must be an integer", "p_Value")
        End If
    End Sub

    ''' <summary>
    ''' Used for making a copy of these settings
    ''' </summary>
    Public Sub CopyFrom(p_Settings As OptEFRuntimeSettings)
        ' Each assignment goes through the target's own overridden setter, so whatever those
        ' setters do applies during the copy too.
        With p_Settings
            EFTrialCountStoppingConditionEnabled = .EFTrialCountStoppingConditionEnabled
            EFTrialCountPerConstrainingValue = .EFTrialCountPerConstrainingValue
            EFTimeSpanStoppingConditionEnabled = .EFTimeSpanStoppingConditionEnabled
            EFTimeSpan = .EFTimeSpan
            EFTimeSpanUnit = .EFTimeSpanUnit
            EFProgressStoppingConditionEnabled = .EFProgressStoppingConditionEnabled
            EFProgressTrialCount = .EFProgressTrialCount
            EFProgressMaxChange = .EFProgressMaxChange
            EFProgressMaxChangeIsPercent = .EFProgressMaxChangeIsPercent
        End With
    End Sub

    ''' <summary>Runtime EF: the time span in milliseconds per constraining value</summary>
    Public ReadOnly Property EFTimeSpanInMilliseconds() As Double
        Get
            ' For example, EFTimeSpan 2 in Minutes gives 2 * 60000 = 120000 ms. Any unit other
            ' than the three listed throws.
            Select Case EFTimeSpanUnit
                Case OptimizerTimeSpanUnit.Seconds : Return EFTimeSpan * 1000
                Case OptimizerTimeSpanUnit.Minutes : Return EFTimeSpan * 60000     '60*1000
                Case OptimizerTimeSpanUnit.Hours : Return EFTimeSpan * 3600000    '60*60*1000
                Case Else : Throw New DT.Core.PalException("EFTimeSpanInMilliseconds: unit not recognized.")
            End Select
        End Get
    End Property

    Protected Sub New(p_Model As OptModel)
        m_Model = p_Model
    End Sub

    Protected ReadOnly Property Model As OptModel
        Get
            Return m_Model
        End Get
    End Property
End Class
