''' <summary>
''' Wraps a native distribution created from a risk function string; its Handle can go to other
''' native calls, and PToX maps a probability p to a value.
''' </summary>
Public Class Distribution
    Private m_Handle As IntPtr

    Public Sub New(ByVal p_RiskFunction As String)
        Dim l_Result As Integer = FitLib.DistNew(m_Handle)
        ' A nonzero status from each step goes to HandleException before the next step runs.
        If l_Result <> 0 Then FitLib.HandleException(l_Result, PalLanguageID.English, "")
        l_Result = FitLib.DistSetRiskFunction(m_Handle, p_RiskFunction)
        If l_Result <> 0 Then FitLib.HandleException(l_Result, PalLanguageID.English, "")
    End Sub

    Public ReadOnly Property Handle() As IntPtr
        Get
            Return m_Handle
        End Get
    End Property

    Public Function PToX(ByVal p As Double) As Double
        Return FitLib.DistPToX(m_Handle, p)
    End Function

End Class
