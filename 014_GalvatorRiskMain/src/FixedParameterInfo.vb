' Maps each supported fixed fit parameter to the distribution it belongs to and its index among
' that distribution's arguments, setting both once in the constructor so the three read-only
' properties never change.
Imports Galvator.DT.Core.FitLib


Public Class FixedParameterInfo

    Private m_FixedParameter As FixedFitParameter
    Private m_DistType As DistributionType
    Private m_ArgIndex As Integer
    Public Sub New(p_FixedParameter As FixedFitParameter)
        m_FixedParameter = p_FixedParameter

        ' Any value not listed throws, so an existing instance always has a distribution and
        ' index; for example, NormalStdDev gives Normal with index 1, and WeibullShape also takes
        ' index 1 rather than 0.
        Select Case m_FixedParameter
            Case FixedFitParameter.BinomialN
                Initialize(DistributionType.Binomial, 0)
            Case FixedFitParameter.BinomialP
                Initialize(DistributionType.Binomial, 1)
            Case FixedFitParameter.GammaShape
                Initialize(DistributionType.Gamma, 0)
            Case FixedFitParameter.HypergeoN
                Initialize(DistributionType.Hypergeo, 0)
            Case FixedFitParameter.NegBinS
                Initialize(DistributionType.Negbin, 0)
            Case FixedFitParameter.NormalMean
                Initialize(DistributionType.Normal, 0)
            Case FixedFitParameter.NormalStdDev
                Initialize(DistributionType.Normal, 1)
            Case FixedFitParameter.WeibullShape
                Initialize(DistributionType.Weibull, 1)
            Case Else
                Throw New ArgumentOutOfRangeException("FixedParameter")
        End Select
    End Sub

    ''' <summary>
    ''' Called only from the constructor, setting both fields together so type and index always come
    ''' from the same case.
    ''' </summary>
    Private Sub Initialize(p_DistType As DistributionType, p_ArgIndex As Integer)
        m_DistType = p_DistType
        m_ArgIndex = p_ArgIndex
    End Sub

    Public ReadOnly Property FixedParameter() As FixedFitParameter
        Get
            Return m_FixedParameter
        End Get
    End Property

    Public ReadOnly Property DistType() As DistributionType
        Get
            Return m_DistType
        End Get
    End Property

    Public ReadOnly Property ArgIndex() As Integer
        Get
            Return m_ArgIndex
        End Get
    End Property

End Class
