' Holds a user-defined marker, made of a label and an X value, and draws it as a single vertical
' line on the X axis that is not tied to any curve. Three pairs of fields hold the state: the live
' values that are drawn, the defaults given at construction, and a dialog buffer.
' ResetDialogParameterizationBuffer copies the live values into the buffer,
' RedefineParametersInteractively(True) edits the buffer, and ApplyDialogParameterizationBuffer
' copies it back. A NaN value means the marker has a label but no position, so nothing is drawn.
#Region " Imports "

Imports Galvator.DecisionTools.Core

#End Region

Friend Class DistributionValueMarkerDefinition
    Inherits MarkerDefinition

#Region " Code - Simple Construction "

    Friend Sub New(ByVal p_Graph As Graph, ByVal p_InternalName As String, ByVal p_EnabledByDefault As Boolean, ByVal p_DefaultMarkerLabel As String, ByVal p_DefaultMarkerValue As Double)
        MyBase.New(p_Graph, p_InternalName, p_EnabledByDefault)
        ' The label is trimmed before the blank check, so a label made only of spaces is rejected
        ' too.
        p_DefaultMarkerLabel = Trim(p_DefaultMarkerLabel)
        If p_DefaultMarkerLabel = "" Then Throw New ArgumentException("Label is blank")
        m_DefaultMarkerLabel = p_DefaultMarkerLabel
        m_DefaultMarkerValue = p_DefaultMarkerValue

        m_MarkerLabel = p_DefaultMarkerLabel
        m_MarkerValue = p_DefaultMarkerValue
    End Sub

#End Region

    Private m_MarkerLabel As String
    Private m_MarkerValue As Double

    Private m_DefaultMarkerLabel As String
    Private m_DefaultMarkerValue As Double

    Private m_DialogBuffer_MarkerLabel As String
    Private m_DialogBuffer_MarkerValue As Double

#Region " Code - Marker / Parameterization / Dialogs "

#Region " Code - Marker / Parameterization / Dialogs - Shared "

    Public Overrides ReadOnly Property DialogDisplayText As String
        Get
            ' Reads the buffer rather than the live fields, so the dialog list shows pending
            ' edits; under percent formatting, 0.25 reads as the label followed by = 25%.
            Dim DDT As String = m_DialogBuffer_MarkerLabel
            If Not Double.IsNaN(m_DialogBuffer_MarkerValue) Then
                If Graph.XAxis.DateScaling Then
                    DDT &= " = " & DateTime.FromOADate(m_DialogBuffer_MarkerValue).ToString("G")
                ElseIf Graph.NumberFormatter(NumberFormatUsage.StatisticXDimensioned).Category = NumberFormatCategory.Percent Then
                    DDT &= " = " & CStr(m_DialogBuffer_MarkerValue * 100) & "%"
                Else
                    DDT &= " = " & CStr(m_DialogBuffer_MarkerValue)
                End If
            End If
            Return DDT
        End Get
    End Property

    Private ReadOnly Property LabelText As String
        Get
            Dim LT As String = m_MarkerLabel
            If Not Double.IsNaN(m_MarkerValue) Then
                If Graph.XAxis.DateScaling Then
                    LT &= " = " & DateTime.FromOADate(m_MarkerValue).ToString("G")
                ElseIf Graph.NumberFormatter(NumberFormatUsage.StatisticXDimensioned).Category = NumberFormatCategory.Percent Then
                    LT &= " = " & CStr(m_MarkerValue * 100) & "%"
                Else
                    LT &= " = " & CStr(m_MarkerValue)
                End If
            End If
            Return LT
        End Get
    End Property

    Friend Overloads Overrides Function Precalculate(ByVal p_MaximumNumMarkedCurves As Integer, ByVal p_DomainLogScale As Boolean) As AxisRequest
        ' The request spans a single point, from the value to itself; a NaN value, or a zero or
        ' negative one on a log-scaled domain, requests nothing.
        If Double.IsNaN(m_MarkerValue) Or (p_DomainLogScale And m_MarkerValue <= 0.0) Then Return Nothing
        Return New AxisRequest(m_MarkerValue, m_MarkerValue, True, True)
    End Function

    Friend Overloads Overrides Sub ConstructDisplayItems(ByVal p_DisplayItems As Collection, ByVal p_MaximumNumMarkedCurves As Integer)
        ' Nothing is passed for the curve because this marker belongs to no curve, so one line is
        ' drawn whatever the maximum count.
        If Not Double.IsNaN(m_MarkerValue) Then p_DisplayItems.Add(New XAxisMarkerDisplayItem(Graph, Nothing, m_MarkerValue, Me.LabelText, Layout.TextOrientation.VerticalUp))
    End Sub

#End Region

#Region " Code - Parameterization Only "

    Public Overrides ReadOnly Property Parameterized As Boolean
        Get
            Return True
        End Get
    End Property

    Public Overrides Sub Redefine(ByVal p_Value As Double, ByVal p_Text As String)
        m_MarkerValue = p_Value
        ' An empty text falls back to the internal name rather than leaving the label blank.
        If p_Text = "" Then p_Text = InternalName
        m_MarkerLabel = p_Text
    End Sub

#End Region

#Region " Code - Parameterization and Dialogs "

#Region " Code - Parameterization and Dialogs - Shared "

    Friend Overrides Property ParameterDefinitionString As String
        Get
            ' Str writes the value with a period as the decimal point and a leading space for
            ' non-negative numbers, so label Target and value 2.5 give Target, a tab, then " 2.5".
            Return m_MarkerLabel & vbTab & Str(m_MarkerValue)
        End Get
        Set(ByVal Value As String)
            ' Splits at the first tab; text with no tab leaves both fields unchanged, and Val
            ' reads " 2.5" back as 2.5.
            Dim TabLoc As Integer = InStr(Value, vbTab)
            If TabLoc > 0 Then
                m_MarkerLabel = Left(Value, TabLoc - 1)
                Dim ValueText As String = Mid(Value, TabLoc + 1)
                ' Val reads the NaN text as 0, so it is matched against Str's own output.
                If Trim(ValueText) = Trim(Str(Double.NaN)) Then m_MarkerValue = Double.NaN Else m_MarkerValue = Val(ValueText)
            End If
        End Set
    End Property

    Friend Overrides Function RedefineParametersInteractively(ByVal p_UsingDialogBuffer As Boolean) As Boolean
        Dim dvmdd As New Dialog.DistributionValueMarkerDefinitionDialog
        ' With the buffer, the live marker stays as it was until ApplyDialogParameterizationBuffer
        ' runs; without it, confirming the dialog changes the live values at once.
        If p_UsingDialogBuffer Then
            Return dvmdd.DisplayDialog(Graph, m_DialogBuffer_MarkerLabel, m_DialogBuffer_MarkerValue)
        Else
            Return dvmdd.DisplayDialog(Graph, m_MarkerLabel, m_MarkerValue)
        End If
    End Function

    Friend Overrides Sub ApplyDialogParameterizationBuffer()
        m_MarkerLabel = m_DialogBuffer_MarkerLabel
        m_MarkerValue = m_DialogBuffer_MarkerValue
    End Sub

    Friend Overrides Sub ResetDialogParameterizationBuffer()
        m_DialogBuffer_MarkerLabel = m_MarkerLabel
        m_DialogBuffer_MarkerValue = m_MarkerValue
    End Sub

    Friend Overrides Sub RevertToDefaultParameterization()
        m_MarkerLabel = m_DefaultMarkerLabel
        m_MarkerValue = m_DefaultMarkerValue
    End Sub

    Friend Overrides ReadOnly Property UsingDefaultParameterization As Boolean
        Get
            ' NaN never equals NaN, so a NaN default is matched by testing both values for NaN.
            Return m_MarkerLabel = m_DefaultMarkerLabel And (m_MarkerValue = m_DefaultMarkerValue Or (Double.IsNaN(m_MarkerValue) And Double.IsNaN(m_DefaultMarkerValue)))
        End Get
    End Property

#End Region

#End Region

#End Region

End Class
