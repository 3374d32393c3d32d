' Wraps a CopulaType value so that code showing an item through ToString gets the copula's name,
' optionally followed by a localized description of its family or of how it is reflected, taken
' from the supplied StringServer.
Imports Galvator.DT.Core

''' <summary>
''' A thin wrapper around <see cref="CopulaType"></see> enumeration values to display them properly in UI objects.
''' </summary>
Public Class CopulaTypeDisplayItem

    Private m_CopulaType As CopulaType
    Private m_IncludeDescriptionsOfReflections As Boolean
    Private m_CorrelationStringServer As StringServer

    ''' <summary>
    ''' When p_IncludeDescriptionsOfReflections is False, ToString never reads the string server.
    ''' </summary>
    Public Sub New(ByVal p_CopulaType As CopulaType, ByVal p_IncludeDescriptionsOfReflections As Boolean, ByVal p_Server As StringServer)
        m_CorrelationStringServer = p_Server
        m_CopulaType = p_CopulaType
        m_IncludeDescriptionsOfReflections = p_IncludeDescriptionsOfReflections
    End Sub

    Public Overrides Function ToString() As String
        Dim l_RVal As String
        l_RVal = CopulaCoreUtil.CopulaName(m_CopulaType)

        If (m_IncludeDescriptionsOfReflections = True) Then
            l_RVal &= " - "

            ' A type matched by no Case keeps only the name and the trailing " - ". Reflected
            ' types pass their own enum name, such as ClaytonRX, as an argument to the resource
            ' string.
            Select Case (m_CopulaType)
                Case CopulaType.Clayton, CopulaType.Frank, CopulaType.Gumbel
                    l_RVal &= m_CorrelationStringServer.ResourceString("CopulaDescription_ArchimedeanCopula")

                Case CopulaType.Gaussian, CopulaType.t
                    l_RVal &= m_CorrelationStringServer.ResourceString("CopulaDescription_EllipticalCopula")

                Case CopulaType.ClaytonR, CopulaType.GumbelR
                    l_RVal &= m_CorrelationStringServer.ResourceString("CopulaDescription_ReversedAll", m_CopulaType.ToString())

                Case CopulaType.ClaytonRX, CopulaType.FrankRX, CopulaType.GumbelRX
                    l_RVal &= m_CorrelationStringServer.ResourceString("CopulaDescription_ReversedX", m_CopulaType.ToString())

                Case CopulaType.ClaytonRY, CopulaType.GumbelRY
                    l_RVal &= m_CorrelationStringServer.ResourceString("CopulaDescription_ReversedY", m_CopulaType.ToString())

                Case CopulaType.Empirical
                    l_RVal &= m_CorrelationStringServer.ResourceString("CopulaDescription_EmpiricalData")

            End Select
        End If
        Return l_RVal
    End Function

    Public ReadOnly Property CopulaType As CopulaType
        Get
            Return Me.m_CopulaType
        End Get
    End Property
End Class
