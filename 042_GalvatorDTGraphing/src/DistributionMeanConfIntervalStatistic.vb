Option Strict On

Imports Galvator.DT.Core

''' <summary>
''' The value is the half-width of the confidence interval for the mean. The point estimate is
''' used only when formatting that width.
''' </summary>
Friend Class DistributionMeanConfIntervalStatistic

    Inherits Statistic

    Private m_ConfidenceLevel As Double

    ' The mean confidence interval for the data, around m_PointEstimate
    Private m_PointEstimate As Double
    Private m_IntervalHalfWidth As Double

    ' Constructor for use in situations where we need to specify a Mean CI statistic, but 
    ' do not have a value,point estimate curve or ConfidenceLevel. 
    Public Sub New(ByVal p_ConfidenceLevel As Double)
        ' This form has no value. Value and ValueText go through CheckIfDefinitionOnly, and
        ' only instances with Redefinable true accept a new level.
        MyBase.New(True)
        m_ConfidenceLevel = p_ConfidenceLevel
    End Sub

    ' Another ctor for a valued statistic
    Public Sub New(ByVal p_ConfidenceLevel As Double, ByVal p_IntervalHalfWidth As Double, ByVal p_PointEstimate As Double)
        MyBase.New(False)
        m_ConfidenceLevel = p_ConfidenceLevel
        m_IntervalHalfWidth = p_IntervalHalfWidth
        m_PointEstimate = p_PointEstimate
    End Sub

    Default Public Overrides ReadOnly Property LabelText(ByVal p_GraphContext As Graph) As String
        Get
            ' For example, a level of 0.9 gives "Mean 90% CI".
            Return "Mean " & CStr(100.0 * m_ConfidenceLevel) & "% CI"
        End Get
    End Property

    ' The string which says that this is a Mean CI statistic and which defines its confidence level
    Public Overrides ReadOnly Property DefinitionString() As String
        Get
            ' Rounding to 5 decimals and writing invariant text let Redefine read the string
            ' back under any culture. For example, 0.9 is written as the percentage 90.
            Return "MeanCI(" & StringUtil.DoubleToInvariantText(100.0 * Math.Round(m_ConfidenceLevel, 5)) & ")"
        End Get
    End Property

    Friend Overrides ReadOnly Property Redefinable() As Boolean
        Get
            Return DefinitionOnly
        End Get
    End Property

    ' The confidence level for the confidence intervals
    Public Property ConfidenceLevel() As Double
        Get
            Return m_ConfidenceLevel
        End Get
        Set(ByVal p_Val As Double)
            If Not Redefinable Then Throw New InvalidOperationException("Statistic is not redefineable")
            ' The valid range is open, so 0 and 1 are both rejected.
            If p_Val <= 0 Or p_Val >= 1 Then
                Throw New ArgumentOutOfRangeException("PValue")
            End If
            m_ConfidenceLevel = p_Val
        End Set
    End Property

    ' Set the definition of this statistic, if it is a definitive statistic
    Friend Overrides Sub Redefine(ByVal p_DefinitionString As String)
        If Not Redefinable Then Throw New InvalidOperationException("Statistic is not redefineable")

        If Not p_DefinitionString.StartsWith("MeanCI(") Then Throw New ArgumentException("DefinitionString")
        If Not p_DefinitionString.EndsWith(")") Then Throw New ArgumentException("DefinitionString")
        ' Reverses DefinitionString: the percentage between "MeanCI(" and ")" is divided by
        ' 100. Every trailing ")" is trimmed.
        p_DefinitionString = p_DefinitionString.Remove(0, "MeanCI(".Length)
        p_DefinitionString = p_DefinitionString.TrimEnd(New Char() {")"c})
        m_ConfidenceLevel = StringUtil.InvariantTextToDouble(p_DefinitionString) / 100.0
    End Sub

    ' Alter the definition of this statistic if it needs a parameter
    Friend Overrides Function RedefineInteractively(ByVal p_GraphContext As Graph, ByVal p_ParentForm As System.Windows.Forms.Form) As Boolean
        If Not Redefinable Then Throw New InvalidOperationException("Statistic is not redefineable")
        If p_GraphContext Is Nothing Then Throw New ArgumentNullException("GraphContext")

        ' The prompt is pre-filled with the current level as a percentage, for example "90%".
        Dim l_UsersResponse As String = 100 * m_ConfidenceLevel & "%"
        Dim l_NewConfLevel As Double

        Do
            l_UsersResponse = CType(p_GraphContext.AppContext, Galvator.DT.CoreUI.WinFormsProductContext).DisplayFormInputBox(p_ParentForm, _
                 p_GraphContext.GetString("Statistic_ConfInterval_RedefinitionCaption"), _
                 l_UsersResponse, p_GraphContext.GetString("Statistic_ConfInterval_RedefinitionCaption"))
            ' An empty response is treated as cancel, and the level stays unchanged.
            If l_UsersResponse = "" Then
                Return False
            Else
                ' strip off any % sign at the end of the response:
                If l_UsersResponse.EndsWith("%") Then l_UsersResponse = l_UsersResponse.Remove(l_UsersResponse.Length - 1)
                ' test if value entered makes sense:
                If IsNumeric(l_UsersResponse) Then
                    l_NewConfLevel = CDbl(l_UsersResponse) / 100.0
                    ' The prompt repeats until the entry is strictly between 0 and 100
                    ' percent, or the user cancels.
                    If 0 < l_NewConfLevel And l_NewConfLevel < 1 Then
                        Exit Do ' <-- User has entered a good value: accept it.
                    End If
                End If
            End If
        Loop
        ' If we haven't exited, then user has entered valid data:
        m_ConfidenceLevel = l_NewConfLevel
        Return True
    End Function

    ' Check whether a given DefinitionString is one that this Statistic can live with.
    Friend Overrides Function IsCompatibleDefinition(ByVal p_DefinitionString As String) As Boolean
        ' Only the "MeanCI(...)" wrapper is checked. The number inside is not parsed here.
        If Not p_DefinitionString.StartsWith("MeanCI(") Then Return False
        If Not p_DefinitionString.EndsWith(")") Then Return False
        Return True
    End Function

    Public Overrides ReadOnly Property Value() As Double
        Get
            CheckIfDefinitionOnly()
            ' Returns the half-width, not the mean.
            Return m_IntervalHalfWidth
        End Get
    End Property

    Public Overrides ReadOnly Property ValueIsEstimated() As Boolean
        Get
            CheckIfDefinitionOnly()
            Return False ' not sure how to estimate a confidence interval yet
        End Get
    End Property

    Public Overrides ReadOnly Property ValueText(ByVal p_GraphContext As Graph, Optional ByVal p_SuppressModifiers As Boolean = False) As String
        Get
            CheckIfDefinitionOnly()
            ' Shown as "± " plus the half-width, formatted with the point estimate passed to
            ' the formatter.
            Return "± " & p_GraphContext.NumberFormatter(NumberFormatUsage.StatisticXDimensioned).FormatValue(m_IntervalHalfWidth, m_PointEstimate, "")
        End Get
    End Property

End Class
