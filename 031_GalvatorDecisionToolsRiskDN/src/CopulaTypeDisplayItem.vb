Imports Galvator.DecisionTools.Core

''' <summary>
''' A thin wrapper around <see cref="CopulaType"></see> enumeration values to display them properly in UI objects.
''' </summary>
Public Class CopulaTypeDisplayItem

    Private m_CopulaType As CopulaType
    Private m_IncludeDescriptionsOfReflections As Boolean

    Public Sub New(ByVal p_CopulaType As CopulaType, ByVal p_IncludeDescriptionsOfReflections As Boolean)
        m_CopulaType = p_CopulaType
        m_IncludeDescriptionsOfReflections = p_IncludeDescriptionsOfReflections
    End Sub

    ''' <summary>
    ''' This is the text list and combo controls show for the item. With the flag set, the
    ''' separator is added before the type is matched, so a type in none of the cases below ends
    ''' in a bare " - ".
    ''' </summary>
    Public Overrides Function ToString() As String
        Dim l_RVal As String
        l_RVal = CopulaUtil.CopulaName(m_CopulaType)

        If (m_IncludeDescriptionsOfReflections = True) Then
            l_RVal &= " - "

            Select Case (m_CopulaType)
                Case CopulaType.Clayton, CopulaType.Frank, CopulaType.Gumbel
                    l_RVal &= General.GetResourceString("CopulaDescription_ArchimedeanCopula")

                Case CopulaType.Normal, CopulaType.Student_t
                    l_RVal &= General.GetResourceString("CopulaDescription_EllipticalCopula")

                ' Reflected types pass the type itself to the resource lookup, unlike the
                ' family descriptions above.
                Case CopulaType.Clayton_AllReflected, CopulaType.Gumbel_AllReflected
                    l_RVal &= General.GetResourceString("CopulaDescription_ReversedAll", m_CopulaType)

                Case CopulaType.Clayton_ReflectedX, CopulaType.ClaytonR90, CopulaType.Gumbel_ReflectedX
                    l_RVal &= General.GetResourceString("CopulaDescription_ReversedX", m_CopulaType)

                Case CopulaType.Clayton_ReflectedY, CopulaType.ClaytonR270
                    l_RVal &= General.GetResourceString("CopulaDescription_ReversedY", m_CopulaType)

                Case CopulaType.EmpiricalData
                    l_RVal &= General.GetResourceString("CopulaDescription_EmpiricalData")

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
