''' <summary>
''' A distribution held by the fitting library, made from a risk function text such as
''' "RiskStudent(10)".
''' </summary>
Public Class Distribution
    Private m_Handle As IntPtr

    ''' <summary>
    ''' Creates the native distribution and then sets its risk function. A nonzero status at either
    ''' step throws.
    ''' </summary>
    Public Sub New(ByVal p_RiskFunction As String)
        m_Handle = FitLib.DistNew()
        FitLib.DistSetRiskFunction(m_Handle, p_RiskFunction)
    End Sub

    Public ReadOnly Property Handle() As IntPtr
        Get
            Return m_Handle
        End Get
    End Property

    ''' <summary>The value at cumulative probability p.</summary>
    Public Function PToX(ByVal p As Double) As Double
        Return FitLib.DistPToX(m_Handle, p)
    End Function

End Class
