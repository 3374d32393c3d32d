' Wraps one fit result for display, pairing it with a selection flag and the statistic column
' currently shown. StatisticValue reads that statistic's value from the fit result and gives NaN
' when the result has none. CreateTooltip builds a DevExpress tooltip that lists seven statistics
' through FitStatisticCellTipText for a valid fit, or shows the name and invalid-fit description
' otherwise. The localizer passed to the constructor supplies the localized tooltip texts.
Imports ND = Galvator.DT.Core
Imports ND8 = Galvator.DT.Core
Imports D8 = Galvator.DT.CoreUI
Imports R8 = Galvator.Risk.Main
Imports DevExpress.Utils

'''-----------------------------------------------------------------------------
''' Class       : FitResultSelectorDisplayItem
'''
''' <summary>
''' This represents one fit result, as it is displayed. It contains the fit
''' results static data, as well as dynamic data like the whether this item
''' is selected, and which column is current displayed (the statistic) column.
''' </summary>
'''-----------------------------------------------------------------------------
Friend Class FitResultSelectorDisplayItem
    Private m_Localizer As D8.FormLocalizer
    Private _FitResult As R8.FitResult
    Private _Selected As Boolean
    Private _DisplayStatistic As R8.FitStatistic

    Public ReadOnly Property FitResult() As R8.FitResult
        Get
            Return _FitResult
        End Get
    End Property

    Public Property Selected() As Boolean
        Get
            Return _Selected
        End Get
        Set(ByVal Value As Boolean)
            _Selected = Value
        End Set
    End Property

    Public Property DisplayStatistic() As R8.FitStatistic
        Get
            Return _DisplayStatistic
        End Get
        Set(ByVal Value As R8.FitStatistic)
            _DisplayStatistic = Value
        End Set
    End Property

    '''-----------------------------------------------------------------------------
    ''' <summary>
    ''' Class constructor
    ''' </summary>
    ''' <param name="p_Localizer">Localizer for the texts of this display item</param>
    ''' <param name="p_FitResult">Fit result presented by this display item</param>
    '''-----------------------------------------------------------------------------
    Public Sub New(ByVal p_Localizer As D8.FormLocalizer, ByVal p_FitResult As R8.FitResult)
        m_Localizer = p_Localizer
        _FitResult = p_FitResult
        ' Starts as -1 cast to FitStatistic, so until a caller sets a statistic, StatisticValue
        ' asks TestStatistic for -1 and gives NaN if that lookup returns Nothing.
        DisplayStatistic = CType(-1, R8.FitStatistic)
        Selected = False
    End Sub

    '''-----------------------------------------------------------------------------
    ''' <summary>
    ''' Fit result name (not including the worksheet name)
    ''' </summary>
    '''-----------------------------------------------------------------------------
    Public ReadOnly Property Name() As String
        Get
            Return FitResult.FitName
        End Get
    End Property

    '''-----------------------------------------------------------------------------
    ''' <summary>
    ''' The value of the currently selected test statistic
    ''' </summary>
    '''-----------------------------------------------------------------------------
    Public ReadOnly Property StatisticValue() As Double
        Get
            Dim _Statistic As R8.FitTestStatistic
            _Statistic = FitResult.TestStatistic(_DisplayStatistic)
            ' A statistic the fit result does not have becomes NaN instead of raising an error on
            ' TestValue.
            If _Statistic Is Nothing Then
                Return Double.NaN
            Else
                Return _Statistic.TestValue
            End If
        End Get
    End Property


    '''-----------------------------------------------------------------------------
    ''' <summary>
    ''' Create the tooltip for this display item
    ''' </summary>
    '''-----------------------------------------------------------------------------
    Public Function CreateTooltip() As ToolTipControlInfo
        Dim _InfoText As New ToolTipControlInfo

        ' The tooltip object key is built from the fit name alone, so two items with the same
        ' FitName produce equal keys.
        _InfoText.Object = "GridTip:" + FitResult.FitName
        ' Plain text, so characters in fit names or function texts are never read as markup.
        _InfoText.AllowHtmlText = False

        If FitResult.ValidFit Then
            _InfoText.Title = FitResult.DisplayFunction
            _InfoText.Text = m_Localizer.MiscText("TooltipFitMethod", R8.EnumText.FitEstimationMethod(FitResult.Context, FitResult.EstimationMethod)) + vbCrLf
            ' Shared with the lambda below through its closure, so it becomes True when any listed
            ' statistic is infinite and the footnote is added only once, after all lines.
            Dim _InfiniteStatistic As Boolean
            _InfiniteStatistic = False
            ' Adds one line per statistic, skipping statistics the fit result does not provide,
            ' and raises the shared flag from the ByRef result.
            Dim _AddStatistic = Sub(p_FitStatistic As R8.FitStatistic)
                                    Dim _IsInfinite As Boolean = False
                                    Dim _ThisStatistic As String = FitStatisticCellTipText(p_FitStatistic, _IsInfinite)
                                    If Not _ThisStatistic Is Nothing Then
                                        _InfoText.Text += _ThisStatistic + vbCrLf
                                        If _IsInfinite Then
                                            _InfiniteStatistic = True
                                        End If
                                    End If
                                End Sub
            ' The tooltip lines appear in the order of these calls, not in rank order.
            _AddStatistic(R8.FitStatistic.AndersonDarling)
            _AddStatistic(R8.FitStatistic.ChiSq)
            _AddStatistic(R8.FitStatistic.KolmogorovSmirnov)
            _AddStatistic(R8.FitStatistic.Kuiper)
            _AddStatistic(R8.FitStatistic.PKolmogorov)
            _AddStatistic(R8.FitStatistic.PValue)
            _AddStatistic(R8.FitStatistic.Shapiro)
            If _InfiniteStatistic Then
                ' The footnote starts with "* " to match the "*" that FitStatisticCellTipText
                ' shows in place of an infinite value.
                _InfoText.Text += vbCrLf + vbCrLf + "* " + m_Localizer.MiscText("TooltipDivergentStatistic")
            End If
        Else
            ' Invalid fits have no statistics to list, so only the name and the reason for the
            ' failure are shown.
            _InfoText.Title = FitResult.FitName
            _InfoText.Text = FitResult.InvalidFitDescription
        End If
        Return _InfoText
    End Function

    '''-----------------------------------------------------------------------------
    ''' <summary>
    ''' Return the text, if any, to appear for this test statistic in the cell tooltip.
    ''' </summary>
    ''' <param name="p_FitStatistic">The statistic for which text is wanted</param>
    ''' <param name="p_HasInfiniteStatistic">set to True if this is an infinite statistic, False otherwise</param>
    '''-----------------------------------------------------------------------------
    Private Function FitStatisticCellTipText(ByVal p_FitStatistic As R8.FitStatistic, ByRef p_HasInfiniteStatistic As Boolean) As String
        Dim _Statistic As R8.FitTestStatistic
        _Statistic = FitResult.TestStatistic(p_FitStatistic)
        ' Returning Nothing tells the caller to add no line for this statistic.
        If _Statistic Is Nothing Then
            Return Nothing
        End If

        Dim _TestValue As Double = _Statistic.TestValue
        Dim _Displaystring As String
        ' NaN shows the context's NA text, infinity shows "*", and any finite value is formatted
        ' with "N4" in the context language.
        If Double.IsNaN(_TestValue) Then
            _Displaystring = FitResult.Context.CommonString(ND.CommonString.NA)
            ' The ByRef flag is assigned on every path, so the caller's variable reflects only
            ' this statistic and never an earlier one.
            p_HasInfiniteStatistic = False
        ElseIf Double.IsInfinity(_TestValue) Then
            _Displaystring = "*"
            p_HasInfiniteStatistic = True
        Else
            _Displaystring = ND.FormatUtil.FormatSimpleValue(_Statistic.TestValue,
              False, FitResult.Context.Language,
              "N4", False)
            p_HasInfiniteStatistic = False
        End If

        Dim _IsTie As Boolean = False
        ' _IsTie is filled ByRef by TestStatisticRank and only read when the rank is positive.
        Dim _Rank As Integer = FitResult.TestStatisticRank(p_FitStatistic, _IsTie)
        Dim _RankStr As String = ""
        ' A rank of 0 or less adds no suffix. For example, rank 2 with a tie gives " #2" followed
        ' by a space and the localized tie text.
        If _Rank > 0 Then
            _RankStr = " #" & _Rank
            If _IsTie Then
                _RankStr &= " " & m_Localizer.MiscText("TooltipRankTie")
            End If
        End If

        ' The line reads "abbreviation = value" plus any rank suffix, e.g. an infinite statistic
        ' ranked 1 ends in "= * #1".
        Return R8.EnumText.FitStatistic(FitResult.Context, p_FitStatistic,
         R8.FitStatisticDescriptionFormat.Abbreviation) & " = " & _Displaystring & _RankStr
    End Function
End Class
