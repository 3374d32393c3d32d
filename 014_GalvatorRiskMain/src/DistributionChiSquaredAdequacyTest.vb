Imports Galvator.DT.Core
Imports Galvator.DT.Native

''' <summary>
''' This class provides information about fitted parameters.
''' </summary>
Partial Public Class FitParameter
    Private m_Context As RiskContext
    ''' <summary>
    ''' Back-pointer to the FitResult containing this FitParameter
    ''' </summary>
    Private m_FitResult As FitResult

    ''' <summary>
    ''' For a scale or shape parameter, the argument index of this parameter, starting from 0.
    ''' For location and shift factor parameters, -1.
    ''' </summary>
    Private m_ArgIndex As Integer

    ''' <summary>
    ''' Name of the parameter.
    ''' </summary>
    Private m_Name As String

    ''' <summary>
    ''' True if the parameter must be an integer.
    ''' </summary>
    Private m_IsDiscrete As Boolean

    ''' <summary>
    ''' True if the parameter is a date.
    ''' </summary>
    Private m_IsDate As Boolean

    ''' <summary>
    ''' Fitted value of parameter.
    ''' </summary>
    Private m_FitValue As Double

    ''' <summary>
    ''' True if the value was estimated, false if the value was specified.
    ''' </summary>
    Private m_FitValueIsEstimated As Boolean

    ''' <summary>
    ''' The recommended formatting string for displaying the value.
    ''' </summary>
    Private m_RecommendedFormatString As String

    ''' <summary>
    ''' Snapshot of bootstrapped values of the same parameter, if bootstrapping was performed.
    ''' </summary>
    Private m_BootstrapDataSnapshot As DataSnapshot

    ''' <summary>
    ''' The computed confidence level associated with lower and upper limits; this will be set
    ''' to a resonable default value by the caller even if bootstrapping is not used.
    ''' </summary>
    Private m_ConfidenceLevel As Double

    ''' <summary>
    ''' Confidence lower limit; NaN if confidence level was effectively zero.
    ''' </summary>
    Private m_ConfidenceLowerLimit As Double

    ''' <summary>
    ''' Confidence upper limit; NaN if confidence level was effectively one.
    ''' </summary>
    Private m_ConfidenceUpperLimit As Double

    ''' <summary>
    ''' Width of the confidence interval (upper limit minus lower limit).
    ''' </summary>
    Private m_ConfidenceIntervalWidth As Double

    ''' <summary>
    ''' Temp buffer used to hold bootstrap parameter values.
    ''' </summary>
    Private m_BootstrapTempData As Double()

    ''' <summary>
    ''' Create a FitParameter instance, setting not-bootstrap-related members.
    ''' </summary>
    ''' <param name="p_FitResult">Pointer to FitResult instance containing this FitParameter.</param>
    ''' <param name="p_DistType">Type of the distribution whose parameters this class describes.</param>
    ''' <param name="p_Index">For a scale or shape parameter, the argument index of this parameter, starting from 0.
    ''' For location and shift factor parameters, -1.</param>
    ''' <param name="p_RoundingScale">Pass 1.0 to round x-values to an integer; pass NaN to perform fractional rounding.</param>
    ''' <param name="p_DistHasDateDomain">Pass true to if the x-values for the distribution are in a date domain.</param>
    ''' <param name="p_FitValue">Value of the fit parameter.</param>
    ''' <param name="p_FitValueIsEstimated">Pass true if the value was estimated, false if the value was specified.</param>
    Friend Sub New(p_FitResult As FitResult, p_DistType As DT.Core.FitLib.DistributionType, p_Index As Integer, p_RoundingScale As Double, p_DistHasDateDomain As Boolean, p_FitValue As Double, p_FitValueIsEstimated As Boolean)
        ' The context must be set before the name lookups below, which read it.
        m_Context = p_FitResult.Context
        m_FitResult = p_FitResult
        m_ArgIndex = p_Index
        Dim rounding As DT.Core.FitLib.ArgumentRoundingMode
        If p_Index < 0 Then
            ' The shift factor takes its name from a localized resource and is never treated
            ' as an integer.
            m_Name = CType(m_Context, ProductContext).ResourceString(LocalizedStringCategory.GeneralContext, "FitParameter_ShiftFactor", Nothing, Nothing, Nothing, Nothing)
            m_IsDiscrete = False
            m_IsDate = p_DistHasDateDomain
            rounding = FitLib.ArgumentRoundingMode.Standard
        Else
            m_Name = DT.Core.FitLib.PDFGetArgName(p_DistType, p_Index, False, CType(m_Context, ProductContext).Language)
            m_IsDiscrete = DT.Core.FitLib.PDFGetArgIsInteger(p_DistType, m_ArgIndex)
            ' A shape or scale argument is a date only when the distribution has a date domain
            ' and the argument itself is marked as a date argument.
            m_IsDate = p_DistHasDateDomain AndAlso DT.Core.FitLib.PDFGetArgDateUsage(p_DistType, p_Index) = FitLib.ArgumentDateUsage.DateValue
            rounding = DT.Core.FitLib.PDFGetArgRoundingMode(p_DistType, p_Index)
        End If
        m_FitValue = p_FitValue
        m_FitValueIsEstimated = p_FitValueIsEstimated
        ' This must follow the assignments of m_IsDate and m_FitValue, because the format
        ' choice reads both.
        m_RecommendedFormatString = DetermineRecommendedFormatString(rounding, p_RoundingScale)

        ' All confidence values stay NaN until Bootstrap_Complete runs for an estimated
        ' parameter.
        m_ConfidenceLevel = Double.NaN
        m_ConfidenceLowerLimit = Double.NaN
        m_ConfidenceUpperLimit = Double.NaN
        m_ConfidenceIntervalWidth = Double.NaN
    End Sub

    ''' <summary>
    ''' Determine a reasonable string for formatting the fitted value.
    ''' </summary>
    ''' <param name="p_RoundingStyle">Rounding style for the parameter.</param>
    ''' <param name="p_RoundingScale">Pass 1.0 to round x-values to an integer; pass NaN to perform fractional rounding.</param>
    Private Function DetermineRecommendedFormatString(p_RoundingStyle As FitLib.ArgumentRoundingMode, p_RoundingScale As Double) As String

        ' Dates are tested first, so a date parameter never receives a numeric format.
        If m_IsDate Then

            DetermineRecommendedFormatString = "G"

        ElseIf Not DoubleUtil.IsFinite(m_FitValue) Then

            ' Infinite or NaN values cannot be sized by magnitude, so they get a fixed format.
            DetermineRecommendedFormatString = "N0"

        ElseIf Not m_FitValue = 0.0 And (Math.Abs(m_FitValue) > 1.0E+09 Or Math.Abs(m_FitValue) < 0.0001) Then

            DetermineRecommendedFormatString = "E5"

        Else
            Select Case p_RoundingStyle
                Case FitLib.ArgumentRoundingMode.IntegerValues

                    DetermineRecommendedFormatString = "N0"

                Case FitLib.ArgumentRoundingMode.Scaled
                    ''If rounding is relative, say 0.0001, then we have to use the most
                    ''significant digit in the fit range.

                    'MAGNITUDE of fit range. How many digits can we remove and have significan digits left?
                    Dim digits As Integer = -DoubleUtil.OrderOfMagnitude(m_FitValue) + 4

                    ' Large values would give zero or negative digits, so at least one decimal
                    ' is always kept. For example, a magnitude of 5 gives -1, which is raised
                    ' to 1.
                    If digits < 1 Then
                        digits = 1
                    End If

                    DetermineRecommendedFormatString = "N" & digits

                Case FitLib.ArgumentRoundingMode.Standard

                    ' Here the rounding scale passed to the constructor decides the decimals.
                    DetermineRecommendedFormatString = FormatUtil.DistributedRangeFormatString(m_FitValue, p_RoundingScale, DT.Core.NumberFormatCategory.ValueFormat, True)

                Case Else
                    ' Any other rounding mode falls back to four decimals.
                    DetermineRecommendedFormatString = "N4"
            End Select
        End If


    End Function

    ''' <summary>
    ''' Initialize for bootstrap processing.
    ''' </summary>
    ''' <param name="p_NumResamples">Total number of resampling iterations.</param>
    Friend Sub Bootstrap_Initialize(p_NumResamples As Integer)
        If m_FitValueIsEstimated Then
            ' The upper bound is p_NumResamples - 1, so the array holds exactly p_NumResamples
            ' values. Only estimated parameters get a buffer.
            ReDim m_BootstrapTempData(p_NumResamples - 1)
        End If
    End Sub

    ''' <summary>
    ''' Set the bootstrap data value for one iteration.
    ''' </summary>
    ''' <param name="p_IterationIndex">Index of iteration within range from 0 to p_NumResamples-1.</param>
    ''' <param name="p_FitResultPtr">Native pointer to fit result.</param>
    Friend Sub Bootstrap_SetDataValue(p_IterationIndex As Integer, p_FitResultPtr As IntPtr)

        ' This must match the check in Bootstrap_Initialize, because for specified values the
        ' buffer was never allocated.
        If m_FitValueIsEstimated Then
            ' An index of -1 marks the shift factor, which is read separately from the indexed
            ' distribution arguments.
            If m_ArgIndex = -1 Then
                'Estimating shift factor
                m_BootstrapTempData(p_IterationIndex) = FitLib.DistGetShiftFactor(p_FitResultPtr)
            Else
                'Estimating some argument
                m_BootstrapTempData(p_IterationIndex) = FitLib.DistGetArg(p_FitResultPtr, m_ArgIndex)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Complete the bootstrap processing.
    ''' </summary>
    ''' <param name="p_ConfidenceLevel">The overall confidence level factor choice.</param>
    Friend Sub Bootstrap_Complete(p_ConfidenceLevel As Double)
        ' Specified parameters get no confidence values, and their level, limits and width
        ' stay NaN.
        If m_FitValueIsEstimated Then
            ' The snapshot is built from every resampled value, so each index from 0 to
            ' p_NumResamples - 1 must have been set first. The integer and date flags are
            ' carried over so the quantiles follow this parameter's domain.
            m_BootstrapDataSnapshot = New DataSnapshot(m_Context.NativeContext, m_BootstrapTempData, If(m_IsDiscrete, TriBool.yes, TriBool.no), m_IsDate)
            ' The buffer is released once the snapshot holds the values, so
            ' Bootstrap_Initialize must run again before another bootstrap round.
            m_BootstrapTempData = Nothing
            m_ConfidenceLevel = p_ConfidenceLevel
            ' The lower limit is the (1 - level) / 2 quantile of the bootstrapped values. For
            ' example, a level of 0.95 reads the 0.025 quantile here and the 0.975 quantile on
            ' the next line, leaving equal tails outside the interval.
            m_ConfidenceLowerLimit = m_BootstrapDataSnapshot.PtoX((1.0 - p_ConfidenceLevel) / 2.0)
            m_ConfidenceUpperLimit = m_BootstrapDataSnapshot.PtoX((1.0 + p_ConfidenceLevel) / 2.0)
            ' For example, limits of 2.5 and 7.5 give a width of 5.0. If either limit is NaN,
            ' the width is NaN too.
            m_ConfidenceIntervalWidth = m_ConfidenceUpperLimit - m_ConfidenceLowerLimit
        End If
    End Sub

    ''' <summary>
    ''' Back-pointer to the FitResult containing this FitParameter
    ''' </summary>
    Public ReadOnly Property FitResult As FitResult
        Get
            Return m_FitResult
        End Get
    End Property

    ''' <summary>
    ''' For a scale or shape parameter, the argument index of this parameter, starting from 0.
    ''' For location and shift factor parameters, -1.
    ''' </summary>
    Public ReadOnly Property Index As Integer
        Get
            Return m_ArgIndex
        End Get
    End Property

    ''' <summary>
    ''' Name of the parameter.
    ''' </summary>
    Public ReadOnly Property Name() As String
        Get
            Return m_Name
        End Get
    End Property

    ''' <summary>
    ''' True if the parameter is a date.
    ''' </summary>
    Public ReadOnly Property IsDate() As Boolean
        Get
            Return m_IsDate
        End Get
    End Property

    ''' <summary>
    ''' True if the parameter must be an integer.
    ''' </summary>
    Public ReadOnly Property IsDiscrete() As Boolean
        Get
            Return m_IsDiscrete
        End Get
    End Property

    ''' <summary>
    ''' Fitted value of parameter.
    ''' </summary>
    Public ReadOnly Property FitValue() As Double
        Get
            Return m_FitValue
        End Get
    End Property

    ''' <summary>
    ''' True if the value was estimated, false if the value was specified.
    ''' </summary>
    Public ReadOnly Property FitValueIsEstimated() As Boolean
        Get
            Return m_FitValueIsEstimated
        End Get
    End Property

    ''' <summary>
    ''' The computed confidence level associated with lower and upper limits; this will be set
    ''' to a reasonable default value by the caller even if bootstrapping is not used.
    ''' </summary>
    Public ReadOnly Property ConfidenceLevel() As Double
        Get
            Return m_ConfidenceLevel
        End Get
    End Property

    ''' <summary>
    ''' Confidence lower limit; will be NaN if confidence level was effectively zero.
    ''' </summary>
    Public ReadOnly Property ConfidenceLowerLimit() As Double
        Get
            Return m_ConfidenceLowerLimit
        End Get
    End Property

    ''' <summary>
    ''' Confidence upper limit; will be NaN if confidence level was effectively one.
    ''' </summary>
    Public ReadOnly Property ConfidenceUpperLimit() As Double
        Get
            Return m_ConfidenceUpperLimit
        End Get
    End Property

    ''' <summary>
    ''' Width of the confidence interval (upper limit minus lower limit).
    ''' </summary>
    Public ReadOnly Property ConfidenceIntervalWidth() As Double
        Get
            Return m_ConfidenceIntervalWidth
        End Get
    End Property

    ''' <summary>
    ''' Snapshot of bootstrapped values of the same parameter, if bootstrapping was performed.
    ''' </summary>
    Public ReadOnly Property BootstrapDataSnapshot As DataSnapshot
        Get
            Return m_BootstrapDataSnapshot
        End Get
    End Property

    ''' <summary>
    ''' The recommended formatting string for displaying the value.
    ''' </summary>
    Public ReadOnly Property RecommendedFormatString As String
        Get
            Return m_RecommendedFormatString
        End Get
    End Property

    ''' <summary>
    ''' The value returned according to the formatting style
    ''' </summary>
    ''' <returns> The formatted value</returns>
    Public ReadOnly Property FormattedValue() As String

        Get
            ' The same recommended format is used here, so the displayed value matches the
            ' style chosen at construction.
            Return DT.Core.FormatUtil.FormatSimpleValue(m_FitValue, m_IsDate, CType(m_Context, ProductContext).Language, m_RecommendedFormatString, False, False)
        End Get

    End Property

End Class

Public Structure ChiSqBinInformation
    Public Property BinMinimum As Double
    Public Property BinMaximum As Double
    Public Property FitOccupation As Double
    Public Property InputOccupation As Double
    Public Overrides Function ToString() As String
        ' For example, a bin from 0 to 10 with 4 observed and 3.5 fitted reads "0 --> 10 Input
        ' = 4 Fit = 3.5".
        Return BinMinimum.ToString & " --> " & BinMaximum.ToString & " Input = " & InputOccupation.ToString & " Fit = " & FitOccupation.ToString
    End Function
End Structure
