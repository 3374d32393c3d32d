''' <summary>
''' Internal representation of user definition of distinct Delta pattern in a Graph.
''' </summary>
''' <remarks>
''' The definition of the distinct pattern of an Delta marker specifies the number of standard deviations around the mean.
''' </remarks>
Friend Class DistributionMeanDeltaMarkerDefinition
    Inherits MarkerDefinition

    ''' <summary>
    ''' Current number of standard deviations, always within (0, 10]. It is only assigned through
    ''' ChangeParameter, which also rebuilds the two statistic definitions below.
    ''' </summary>
    Private m_NumStdDeviations As Double
    Private m_DefaultNumStdDeviations As Double

    '' NumStandardDeviations value for dialog interaction.
    Private m_DialogBuffer_NumStdDeviations As Double

    '' Precalculated data
    Private m_LeftStatisticDefinition As DistributionMeanOffsetStatistic
    ''' <summary>
    ''' The left and right definitions are built with -m_NumStdDeviations and +m_NumStdDeviations.
    ''' ChangeParameter rebuilds them together, so they never lag the parameter. Precalculate and
    ''' ConstructDisplayItems pass them to each curve's GetStatistic.
    ''' </summary>
    Private m_RightStatisticDefinition As DistributionMeanOffsetStatistic

    Friend Sub New( _
        ByVal p_Graph As Graph, _
        ByVal p_InternalName As String, _
        ByVal p_EnabledByDefault As Boolean, _
        ByVal p_DefaultNumStdDeviations As Double _
                                )
        MyBase.New( _
            p_Graph, _
            p_InternalName, _
            p_EnabledByDefault)

        m_DefaultNumStdDeviations = p_DefaultNumStdDeviations

        ' Validates the default through ChangeParameter. A default outside (0, 10] throws
        ' ArgumentOutOfRangeException here. The dialog buffer is not set and stays 0 until
        ' ResetDialogParameterizationBuffer copies the current value into it.
        ChangeParameter(p_DefaultNumStdDeviations)
    End Sub

    Public Overrides ReadOnly Property DialogDisplayText() As String
        Get
            ' Reads the dialog buffer rather than the applied value, so a dialog shows the pending
            ' edit before it is applied.
            Return Me.Graph.GetString("Marker_MeanDelta_DialogDisplayText", m_DialogBuffer_NumStdDeviations)
        End Get
    End Property

    ''' <summary>
    ''' Returns the span of both offset values over the first p_MaximumNumMarkedCurves curves with a
    ''' valid data source. For example, left and right values of 7 and 13 on one curve and 4 and 9
    ''' on another give a request from 4 to 13. It returns Nothing when no value qualifies.
    ''' </summary>
    Friend Overrides Function Precalculate(ByVal p_MaximumNumMarkedCurves As Integer, ByVal p_DomainLogScale As Boolean) As AxisRequest
        Dim l_MinValue As Double
        Dim l_MaxValue As Double
        Dim l_Curve As GraphCurve
        Dim l_CurrentNumCurves As Integer
        Dim l_Value As Double

        l_MinValue = Double.PositiveInfinity
        l_MaxValue = Double.NegativeInfinity

        For Each l_Curve In Me.Graph.Curves
            If Not l_Curve.DataSource Is Nothing _
                AndAlso l_Curve.DataSource.IsValid Then

                ' Only curves with a valid data source are counted, so skipped curves use no slot.
                ' Because the count is at least 1 when compared, a limit of 0 or less never
                ' matches and every curve is scanned.
                l_CurrentNumCurves = l_CurrentNumCurves + 1

                l_Value = l_Curve.DataSource.GetStatistic(m_LeftStatisticDefinition).Value
                ' Drops infinite or NaN values, and on a logarithmic domain also drops values at
                ' or below zero. For example, a left value of -1 is ignored when p_DomainLogScale
                ' is True.
                If Core.DoubleUtil.IsFinite(l_Value) _
                    And Not (p_DomainLogScale And l_Value <= 0) Then

                    l_MinValue = System.Math.Min(l_MinValue, l_Value)
                    l_MaxValue = System.Math.Max(l_MaxValue, l_Value)
                End If

                l_Value = l_Curve.DataSource.GetStatistic(m_RightStatisticDefinition).Value
                If Core.DoubleUtil.IsFinite(l_Value) _
                    And Not (p_DomainLogScale And l_Value <= 0) Then

                    l_MinValue = System.Math.Min(l_MinValue, l_Value)
                    l_MaxValue = System.Math.Max(l_MaxValue, l_Value)
                End If

                If l_CurrentNumCurves = p_MaximumNumMarkedCurves Then
                    Exit For
                End If
            End If
        Next

        ' If no value qualified, the sentinels remain +Infinity and -Infinity, so max is less than
        ' min.
        If l_MaxValue < l_MinValue Then
            Return Nothing
        End If

        Return New AxisRequest(l_MinValue, l_MaxValue, True, True)
    End Function

    ''' <summary>
    ''' Adds up to two vertical X-axis markers per counted curve, left then right, using the same
    ''' curve limit as Precalculate. Only finiteness is checked here, not the log-scale rule.
    ''' </summary>
    Friend Overrides Sub ConstructDisplayItems( _
        ByVal p_DisplayItems As Collection, _
        ByVal p_MaximumNumMarkedCurves As Integer)
        Dim l_Curve As GraphCurve
        Dim l_CurrentNumCurves As Integer
        Dim l_Statistic As Statistic
        Dim l_Value As Double

        For Each l_Curve In Me.Graph.Curves
            If Not l_Curve.DataSource Is Nothing _
                AndAlso l_Curve.DataSource.IsValid Then

                l_CurrentNumCurves = l_CurrentNumCurves + 1

                l_Statistic = l_Curve.DataSource.GetStatistic(m_LeftStatisticDefinition)
                l_Value = l_Statistic.Value
                If Core.DoubleUtil.IsFinite(l_Value) Then
                    p_DisplayItems.Add( _
                        New XAxisMarkerDisplayItem( _
                            Me.Graph, _
                            l_Curve, _
                            l_Value, _
                            l_Statistic.EquationText(Me.Graph), _
                            Layout.TextOrientation.VerticalUp))
                End If

                l_Statistic = l_Curve.DataSource.GetStatistic(m_RightStatisticDefinition)
                l_Value = l_Statistic.Value
                If Core.DoubleUtil.IsFinite(l_Value) Then
                    p_DisplayItems.Add( _
                        New XAxisMarkerDisplayItem( _
                            Me.Graph, _
                            l_Curve, _
                            l_Value, _
                            l_Statistic.EquationText(Me.Graph), _
                            Layout.TextOrientation.VerticalUp))
                End If

                If l_CurrentNumCurves = p_MaximumNumMarkedCurves Then
                    Exit For
                End If
            End If
        Next
    End Sub

    Public Overrides ReadOnly Property Parameterized() As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' p_Text is ignored. The range check matches ChangeParameter, so 10 is accepted and 0 is
    ''' rejected.
    ''' </summary>
    Public Overrides Sub Redefine(ByVal p_Value As Double, ByVal p_Text As String)
        If p_Value <= 0 Or p_Value > 10 Then
            Throw New ArgumentOutOfRangeException("Value")
        End If

        ChangeParameter(p_Value)
    End Sub

    ''' <summary>
    ''' Str always uses "." as the decimal separator and pads positive numbers with a leading space,
    ''' which Trim removes. Val reads the leading number, so "2.5" becomes 2.5. Text with no number
    ''' gives 0, which ChangeParameter rejects with an exception.
    ''' </summary>
    Friend Overrides Property ParameterDefinitionString() As String
        Get
            Return Trim(Str(m_NumStdDeviations))
        End Get
        Set(ByVal value As String)
            ChangeParameter(Val(value))
        End Set
    End Property

    ''' <summary>
    ''' Prompts until the user enters a number in (0, 10] or clears the box. An empty reply returns
    ''' False and changes nothing. Non-numeric or out-of-range text re-prompts with that text as the
    ''' default. IsNumeric and CDbl follow the current culture.
    ''' </summary>
    Friend Overrides Function RedefineParametersInteractively(ByVal p_UsingDialogBuffer As Boolean) As Boolean
        Dim l_UserInput As String

        If p_UsingDialogBuffer Then
            l_UserInput = CStr(m_DialogBuffer_NumStdDeviations)
        Else
            l_UserInput = CStr(m_NumStdDeviations)
        End If

        While True
            l_UserInput = Trim( _
                              StringUtilities.DisplayProgramInputBox( _
                                    Me.Graph, _
                                    Me.Graph.GetString("Marker_MeanDelta_RedefinitionCaption"), _
                                    Me.Graph.GetString("Marker_MeanDelta_RedefinitionPrompt"), _
                                    l_UserInput))

            If l_UserInput = "" Then Return False

            If IsNumeric(l_UserInput) Then
                Dim l_Value As Double
                l_Value = CDbl(l_UserInput)

                If l_Value > 0 And l_Value <= 10 Then
                    If p_UsingDialogBuffer Then
                        m_DialogBuffer_NumStdDeviations = l_Value
                    ElseIf Not p_UsingDialogBuffer Then
                        ChangeParameter(l_Value)
                    End If

                    Return True
                End If
            End If
        End While
    End Function

    ''' <summary>
    ''' Starts a dialog session by copying the applied value into the buffer. Edits made with
    ''' p_UsingDialogBuffer True change only the buffer until ApplyDialogParameterizationBuffer
    ''' commits it.
    ''' </summary>
    Friend Overrides Sub ResetDialogParameterizationBuffer()
        m_DialogBuffer_NumStdDeviations = m_NumStdDeviations
    End Sub

    Friend Overrides Sub ApplyDialogParameterizationBuffer()
        ChangeParameter(m_DialogBuffer_NumStdDeviations)
    End Sub

    Friend Overrides Sub RevertToDefaultParameterization()
        ChangeParameter(m_DefaultNumStdDeviations)
    End Sub

    ''' <summary>
    ''' Exact floating-point comparison. A value that arrives by a different route, such as parsing,
    ''' counts as default only if it is bit-for-bit equal.
    ''' </summary>
    Friend Overrides ReadOnly Property UsingDefaultParameterization() As Boolean
        Get
            Return m_NumStdDeviations = m_DefaultNumStdDeviations
        End Get
    End Property

    ''' <summary>
    ''' The single place where the parameter and both offset statistics change together. An
    ''' out-of-range value throws before any field is touched, so a failed call leaves the previous
    ''' state intact.
    ''' </summary>
    Private Sub ChangeParameter( _
        ByVal p_NumStdDeviations As Double)
        If p_NumStdDeviations <= 0 Or p_NumStdDeviations > 10 Then
            Throw New ArgumentOutOfRangeException("NumStdDeviations")
        End If

        m_NumStdDeviations = p_NumStdDeviations

        m_LeftStatisticDefinition = New DistributionMeanOffsetStatistic(-m_NumStdDeviations)
        m_RightStatisticDefinition = New DistributionMeanOffsetStatistic(m_NumStdDeviations)
    End Sub
End Class

''' <summary>
''' User definition of distinct Percentile pattern in a Graph.
''' </summary>
Public Class DistributionPercentileMarkerDefinition
    Inherits MarkerDefinition

    ''' <summary>
    ''' Stored as a fraction in the ascending sense, whatever CumulativeDescendingPercentiles says.
    ''' Redefine and the interactive prompt keep it strictly inside (0, 1), but the constructor and
    ''' ParameterDefinitionString store values unchecked.
    ''' </summary>
    Private m_PValue As Double
    Private m_DefaultPValue As Double

    '' PValue for dialog interaction.
    Private m_DialogBuffer_PValue As Double

    ''' <summary>
    ''' Unlike the delta marker, the default is stored without validation, and the dialog buffer
    ''' starts at 0.
    ''' </summary>
    Public Sub New( _
        ByVal p_Graph As Graph, _
        ByVal p_InternalName As String, _
        ByVal p_EnabledByDefault As Boolean, _
        ByVal p_DefaultPValue As Double _
                                )
        MyBase.New( _
            p_Graph, _
            p_InternalName, _
            p_EnabledByDefault)

        m_DefaultPValue = p_DefaultPValue
        m_PValue = p_DefaultPValue
    End Sub

    Public Overrides ReadOnly Property DialogDisplayText() As String
        Get
            If Me.Graph.CumulativeDescendingPercentiles Then
                ' Descending mode shows the complement, so a buffer of 0.75 displays as "25%"
                ' instead of "75%".
                Return 100 * (1 - m_DialogBuffer_PValue) & "%"
            Else
                Return m_DialogBuffer_PValue * 100 & "%"
            End If
        End Get
    End Property

    ''' <summary>
    ''' Same scan and filtering as the delta marker, but with one value per curve. A new
    ''' DistributionPercentileStatistic is created from m_PValue on each call, so no precalculated
    ''' state needs rebuilding when m_PValue changes.
    ''' </summary>
    Friend Overrides Function Precalculate(ByVal p_MaximumNumMarkedCurves As Integer, ByVal p_DomainLogScale As Boolean) As AxisRequest
        Dim l_MinValue As Double
        Dim l_MaxValue As Double
        Dim l_Curve As GraphCurve
        Dim l_CurrentNumCurves As Integer
        Dim l_Value As Double

        l_MinValue = Double.PositiveInfinity
        l_MaxValue = Double.NegativeInfinity

        For Each l_Curve In Me.Graph.Curves
            If Not l_Curve.DataSource Is Nothing _
                AndAlso l_Curve.DataSource.IsValid Then

                l_CurrentNumCurves = l_CurrentNumCurves + 1

                l_Value = l_Curve.DataSource.GetStatistic(New DistributionPercentileStatistic(m_PValue)).Value
                If Core.DoubleUtil.IsFinite(l_Value) _
                    And Not (p_DomainLogScale And l_Value <= 0) Then

                    l_MinValue = System.Math.Min(l_MinValue, l_Value)
                    l_MaxValue = System.Math.Max(l_MaxValue, l_Value)
                End If

                If l_CurrentNumCurves = p_MaximumNumMarkedCurves Then
                    Exit For
                End If
            End If
        Next

        If l_MaxValue < l_MinValue Then
            Return Nothing
        End If

        Return New AxisRequest(l_MinValue, l_MaxValue, True, True)
    End Function

    ''' <summary>
    ''' Adds at most one vertical marker per counted curve, skipping non-finite percentile values.
    ''' </summary>
    Friend Overrides Sub ConstructDisplayItems( _
        ByVal p_DisplayItems As Collection, _
        ByVal p_MaximumNumMarkedCurves As Integer)
        Dim l_Curve As GraphCurve
        Dim l_CurrentNumCurves As Integer
        Dim l_Statistic As Statistic

        For Each l_Curve In Me.Graph.Curves
            If Not l_Curve.DataSource Is Nothing _
                AndAlso l_Curve.DataSource.IsValid Then

                l_CurrentNumCurves = l_CurrentNumCurves + 1

                l_Statistic = l_Curve.DataSource.GetStatistic(New DistributionPercentileStatistic(m_PValue))
                If Core.DoubleUtil.IsFinite(l_Statistic.Value) Then
                    p_DisplayItems.Add( _
                        New XAxisMarkerDisplayItem( _
                            Me.Graph, _
                            l_Curve, _
                            l_Statistic.Value, _
                            l_Statistic.EquationText(Me.Graph), _
                            Layout.TextOrientation.VerticalUp))
                End If

                If l_CurrentNumCurves = p_MaximumNumMarkedCurves Then
                    Exit For
                End If
            End If
        Next
    End Sub

    Public Overrides ReadOnly Property Parameterized() As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Both ends are excluded, so 0 and 1 are rejected. p_Text is ignored. Assigning the field is
    ''' enough because the statistic is built on demand.
    ''' </summary>
    Public Overrides Sub Redefine(ByVal p_Value As Double, ByVal p_Text As String)
        If p_Value <= 0 Or p_Value >= 1 Then
            Throw New ArgumentOutOfRangeException("Value")
        End If

        m_PValue = p_Value
    End Sub

    ''' <summary>
    ''' Stored as a percentage in the ascending sense: 0.05 is written as "5" and read back as 0.05,
    ''' independent of the descending setting.
    ''' </summary>
    Friend Overrides Property ParameterDefinitionString() As String
        Get
            Return Trim(Str(m_PValue * 100))
        End Get
        Set(ByVal value As String)
            m_PValue = Val(value) / 100
        End Set
    End Property

    ''' <summary>
    ''' Initial text is the buffer as displayed, or the applied value converted to the current
    ''' display sense, each with a trailing "%".
    ''' </summary>
    Friend Overrides Function RedefineParametersInteractively(ByVal p_UsingDialogBuffer As Boolean) As Boolean
        Dim l_UserInput As String

        If p_UsingDialogBuffer Then
            l_UserInput = Me.DialogDisplayText
        ElseIf Me.Graph.CumulativeDescendingPercentiles Then
            l_UserInput = 100 * (1 - m_PValue) & "%"
        Else
            l_UserInput = m_PValue * 100 & "%"
        End If

        While True
            l_UserInput = Trim( _
                              StringUtilities.DisplayProgramInputBox( _
                                    Me.Graph, _
                                    Me.Graph.GetString("Marker_Percentile_RedefinitionCaption"), _
                                    Me.Graph.GetString("Marker_Percentile_RedefinitionPrompt"), _
                                    l_UserInput))

            If l_UserInput = "" Then Return False

            ' Accepts input with or without a trailing percent sign, so "25%" and "25" are
            ' equivalent.
            If l_UserInput.EndsWith("%") Then
                l_UserInput = l_UserInput.Remove(l_UserInput.Length - 1)
            End If

            If IsNumeric(l_UserInput) Then
                Dim l_Value As Double
                ' The range check applies to the typed percentage before any descending flip. In
                ' descending mode, typing "90" gives 0.9 and stores 0.1.
                l_Value = CDbl(l_UserInput) / 100

                If l_Value > 0 And l_Value < 1 Then
                    If Me.Graph.CumulativeDescendingPercentiles Then
                        l_Value = 1 - l_Value
                    End If

                    If p_UsingDialogBuffer Then
                        m_DialogBuffer_PValue = l_Value
                    Else
                        m_PValue = l_Value
                    End If

                    Return True
                End If
            End If
        End While
    End Function

    ''' <summary>
    ''' Same buffer protocol as the delta marker, but here the buffer is applied by plain assignment
    ''' without a range check.
    ''' </summary>
    Friend Overrides Sub ResetDialogParameterizationBuffer()
        m_DialogBuffer_PValue = m_PValue
    End Sub

    Friend Overrides Sub ApplyDialogParameterizationBuffer()
        m_PValue = m_DialogBuffer_PValue
    End Sub

    Friend Overrides Sub RevertToDefaultParameterization()
        m_PValue = m_DefaultPValue
    End Sub

    ''' <summary>
    ''' Exact floating-point comparison against the constructor's default.
    ''' </summary>
    Friend Overrides ReadOnly Property UsingDefaultParameterization() As Boolean
        Get
            Return m_PValue = m_DefaultPValue
        End Get
    End Property
End Class
