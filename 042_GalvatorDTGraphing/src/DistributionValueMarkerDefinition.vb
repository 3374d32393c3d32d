' Places a marker at one fixed X value with a user-defined label, repeated on every valid curve.
' The label and value are kept as three pairs of fields. The live pair is what gets drawn. The
' default pair is set at construction and restored by RevertToDefaultParameterization. The dialog
' buffer pair is filled from the live pair by ResetDialogParameterizationBuffer and copied back by
' ApplyDialogParameterizationBuffer. The live value can be set through Redefine or from saved text
' through ParameterDefinitionString; RedefineParametersInteractively hands either pair to
' DistributionValueMarkerDefinitionDialog.
Imports Galvator.DT.Graphing.Dialog
Imports System.Windows.Forms

''' <summary>
''' A NaN value gives a label with no position: it requests no axis range, produces no display
''' items, and its text leaves out the " = value" part.
''' </summary>
Friend Class DistributionValueMarkerDefinition
    Inherits DistributionMarkerDefinition

    Private m_MarkerLabel As String
    Private m_MarkerValue As Double
    Private m_DefaultMarkerLabel As String
    Private m_DefaultMarkerValue As Double
    Private m_DialogBuffer_MarkerLabel As String
    Private m_DialogBuffer_MarkerValue As Double

    Friend Sub New(ByVal p_Graph As Graph, ByVal p_InternalName As String, ByVal p_EnabledByDefault As Boolean, ByVal p_DefaultMarkerLabel As String, ByVal p_DefaultMarkerValue As Double)
        MyBase.New(p_Graph, p_InternalName, p_EnabledByDefault)

        ' The default label is trimmed and must not be blank, so reverting restores a non-blank
        ' label.
        p_DefaultMarkerLabel = Trim(p_DefaultMarkerLabel)
        If p_DefaultMarkerLabel = "" Then Throw New ArgumentException("Label is blank")

        m_DefaultMarkerLabel = p_DefaultMarkerLabel
        m_DefaultMarkerValue = p_DefaultMarkerValue

        m_MarkerLabel = p_DefaultMarkerLabel
        m_MarkerValue = p_DefaultMarkerValue
    End Sub

    Public Overrides ReadOnly Property DialogDisplayText As String
        Get
            ' Builds the same text as LabelText but from the buffer fields, so the dialog reflects
            ' edits not yet applied; a buffered "Target" with value 5 reads "Target = " followed
            ' by 5 in the graph's number format.
            Dim l_Result As String = m_DialogBuffer_MarkerLabel
            If Double.IsNaN(m_DialogBuffer_MarkerValue) = False Then
                If Me.Graph.XAxis.DateScaling Then
                    l_Result = l_Result & " = " & Me.Graph.NumberFormatter(NumberFormatUsage.StatisticDate).FormatValue(m_DialogBuffer_MarkerValue, -1, "")
                Else
                    l_Result = l_Result & " = " & Me.Graph.NumberFormatter(NumberFormatUsage.StatisticXDimensioned).FormatValue(m_DialogBuffer_MarkerValue, -1, "")
                End If
            End If
            Return l_Result
        End Get
    End Property

    Private ReadOnly Property LabelText As String
        Get
            Dim l_Result As String = m_MarkerLabel
            If Double.IsNaN(m_MarkerValue) = False Then
                If Me.Graph.XAxis.DateScaling Then
                    l_Result = l_Result & " = " & Me.Graph.NumberFormatter(NumberFormatUsage.StatisticDate).FormatValue(m_MarkerValue, -1, "")
                Else
                    l_Result = l_Result & " = " & Me.Graph.NumberFormatter(NumberFormatUsage.StatisticXDimensioned).FormatValue(m_MarkerValue, -1, "")
                End If
            End If
            Return l_Result
        End Get
    End Property

    Friend Overrides Function Precalculate(ByVal p_MaximumNumMarkedCurves As Integer, ByVal p_DomainLogScale As Boolean) As AxisRequest
        ' Requests a zero-width range at the marker value alone, whatever the curves or the cap. A
        ' NaN value, or a value of 0 or less on a log domain, requests nothing.
        If Double.IsNaN(m_MarkerValue) = True Or (p_DomainLogScale = True And m_MarkerValue <= 0.0#) Then Return Nothing
        Return New AxisRequest(m_MarkerValue, m_MarkerValue, True, True)
    End Function

    ''' <summary>
    ''' Adds the same X value and label for each valid curve up to the cap, so three valid curves
    ''' with a cap of 2 give two items. An infinite or NaN value gives none.
    ''' </summary>
    Friend Overrides Sub ConstructDisplayItems(ByVal p_DisplayItems As System.Collections.Generic.List(Of MarkerDisplayItem), ByVal p_MaximumNumMarkedCurves As Integer, ByVal p_TextOrientation As Layout.TextOrientation, ByVal p_OnCurve As Boolean)
        Dim l_NumMarkedCurves As Integer
        Dim l_GraphCurve As GraphCurve
        For Each l_GraphCurve In Me.Graph.Curves
            If (l_GraphCurve.DataSource IsNot Nothing) AndAlso l_GraphCurve.DataSource.IsValid Then
                l_NumMarkedCurves = l_NumMarkedCurves + 1
                If Core.DoubleUtil.IsFinite(m_MarkerValue) Then
                    If p_OnCurve Then
                        Dim l_YAnchor As Double = MyBase.CalculateYAnchor(l_GraphCurve, m_MarkerValue)
                        p_DisplayItems.Add(New XYAxisMarkerDisplayItem(Me.Graph, l_GraphCurve, m_MarkerValue, l_YAnchor, Me.LabelText, p_TextOrientation))
                    Else
                        p_DisplayItems.Add(New XAxisMarkerDisplayItem(Me.Graph, l_GraphCurve, m_MarkerValue, Me.LabelText, p_TextOrientation))
                    End If
                End If
                If l_NumMarkedCurves = p_MaximumNumMarkedCurves Then Exit For
            End If
        Next l_GraphCurve
    End Sub

    Public Overrides ReadOnly Property Parameterized As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' An empty text falls back to InternalName, not to the default label. The value is stored as
    ''' given, NaN included.
    ''' </summary>
    Public Overrides Sub Redefine(p_Value As Double, p_Text As String)
        m_MarkerValue = p_Value
        If p_Text = "" Then p_Text = Me.InternalName
        m_MarkerLabel = p_Text
    End Sub

    ''' <summary>
    ''' Saved as the label, a tab, then the invariant value, so "Target" and 5 give "Target", tab,
    ''' "5". The setter splits at the first tab, with InStr counting from 1. Text with no tab leaves
    ''' both fields unchanged.
    ''' </summary>
    Friend Overrides Property ParameterDefinitionString As String
        Get
            Return m_MarkerLabel & ControlChars.Tab & Core.StringUtil.DoubleToInvariantText(m_MarkerValue)
        End Get
        Set(value As String)
            Dim l_TabIndex As Integer
            l_TabIndex = InStr(value, ControlChars.Tab)
            If l_TabIndex > 0 Then
                m_MarkerLabel = Left(value, l_TabIndex - 1)
                m_MarkerValue = Core.StringUtil.InvariantTextToDouble(Mid(value, l_TabIndex + 1))
            End If
        End Set
    End Property

    ''' <summary>
    ''' Passes the dialog either the buffer fields or the live fields and returns its result.
    ''' </summary>
    Friend Overrides Function RedefineParametersInteractively(ByVal p_UsingDialogBuffer As Boolean, ByVal p_Form As Form) As Boolean
        Dim l_Dialog As New DistributionValueMarkerDefinitionDialog(Me.Graph.WinFormsProductContext)
        If p_UsingDialogBuffer Then
            Return l_Dialog.DisplayDialog(Me.Graph, m_DialogBuffer_MarkerLabel, m_DialogBuffer_MarkerValue)
        Else
            Return l_Dialog.DisplayDialog(Me.Graph, m_MarkerLabel, m_MarkerValue)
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
            ' NaN never equals NaN, so two NaN values are matched explicitly.
            Return m_MarkerLabel = m_DefaultMarkerLabel And (m_MarkerValue = m_DefaultMarkerValue OrElse (Double.IsNaN(m_MarkerValue) And Double.IsNaN(m_DefaultMarkerValue)))
        End Get
    End Property

End Class
