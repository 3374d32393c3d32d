Option Strict On
Option Explicit On

Imports System.Collections.Generic
Imports System.Drawing
Imports Galvator.DT.Core
Imports Galvator.DT.Core.FitLib
Imports Galvator.DT.CoreUI
Imports Galvator.DT.Simulation
Imports Galvator.DT.XLUtil

Partial Public Class FitResult
	Private m_Context As RiskContext

	''' <summary>Internal constructor</summary>
	''' <remarks><see cref="FitResult"/> objects must be created by calling
	''' <see cref="RiskContext.CreateFitResult(FitInput, FitResultCollection, ByVal String, ByVal String)"/>
	''' on the <see cref="RiskContext"/> object.</remarks>
	Friend Sub New(p_Context As RiskContext, ByVal p_ParentCollection As FitResultCollection,
		       ByVal p_FitName As String, p_FitResultPtr As IntPtr,
					 ByVal p_FitInput As FitInput, ByVal p_FitRC As Short)
		p_Context.DebugLog.WriteText("FitResult Constructor", False)
		m_Context = p_Context
		m_ParentCollection = p_ParentCollection
		m_FitName = p_FitName
		m_FitInput = p_FitInput
		m_ValuesAreDates = m_FitInput.ValuesAreDates
		m_FitRC = p_FitRC
		m_FitResultPtr = p_FitResultPtr

		' AndAlso skips the native validity check when the return code is already nonzero.
		' Everything read below depends on this flag, so it must be final before those reads.
		m_ValidFit = (m_FitRC = 0 AndAlso FitLib.ResultIsValid(m_FitResultPtr))
		' A date fit whose 5%/95% fractiles or shift factor fall outside valid date serials is
		' demoted to invalid. Because m_FitRC becomes -3017, InvalidFitDescription, PToX and XToP
		' also treat it as failed.
		If m_ValuesAreDates AndAlso m_ValidFit AndAlso IsBadDateFit() Then
			m_FitRC = -3017 'bad date fit
			m_ValidFit = False
		End If
		' The type and the estimated parameter count are read even for invalid fits. RunBootstrap
		' relies on the count being zero to report NoEstimatedParameters.
		m_FittedDistributionType = DistGetID(p_FitResultPtr)
		m_EstimationMethod = If(m_ValidFit, ResultGetEstimationMethod(m_FitResultPtr),
														FitEstimationMethod.Unknown)
		m_NumEstimatedParameters = ResultGetNumEstimatedParameters(p_FitResultPtr)
		m_Statistics = If(m_ValidFit, ResultGetStatistics(m_FitResultPtr), StatisticCollection.Invalid)
		' Stored at one hundredth of the native value, so a native 1000 becomes 10. It is NaN for
		' invalid fits, and the formatters built from it use that value unchanged.
		m_RoundingScale = If(m_ValidFit, DistGetRoundingScale(p_FitResultPtr) / 100, Double.NaN)
		' Invalid fits keep an empty list, and later an empty test-statistic dictionary, so
		' enumerations return nothing rather than failing.
		m_Parameters = New List(Of FitParameter)()
		If m_ValidFit Then
			Dim mask As IntPtr = ResultGetFitMask(m_FitResultPtr)
			For i As Integer = 0 To PDFGetArgCount(m_FittedDistributionType) - 1
				m_Parameters.Add(New FitParameter(Me, m_FittedDistributionType, i,
					m_RoundingScale, m_ValuesAreDates,
					DistGetArg(p_FitResultPtr, i), Double.IsNaN(DistGetArg(mask, i))))
			Next
			' The shift factor is added after the PDF arguments with index -1, so when present it
			' is always the last entry in Parameters.
			If PDFShiftFactorCanBeFit(m_FittedDistributionType) Then
				m_Parameters.Add(New FitParameter(Me, m_FittedDistributionType, -1,
					m_RoundingScale, m_ValuesAreDates,
					DistGetShiftFactor(p_FitResultPtr), Double.IsNaN(DistGetShiftFactor(mask))))
			End If
		End If
		m_TestStatistics = New Dictionary(Of FitStatistic, FitTestStatistic)()
		If m_ValidFit Then
			' Only statistics the parent collection deems relevant are stored. A missing one makes
			' TestStatistic return Nothing and TestStatisticRank return 0.
			Dim l_AddTestStatistic = Sub(p_FitStatistic As FitStatistic)
										 If p_ParentCollection.FitStatisticIsRelevant(p_FitStatistic) Then _
											m_TestStatistics.Add(p_FitStatistic, New FitTestStatistic(Me, p_FitStatistic, p_FitResultPtr))
									 End Sub
			l_AddTestStatistic(FitStatistic.AIC)
			l_AddTestStatistic(FitStatistic.BIC)
			l_AddTestStatistic(FitStatistic.AvLogL)
			l_AddTestStatistic(FitStatistic.ChiSq)
			l_AddTestStatistic(FitStatistic.KolmogorovSmirnov)
			l_AddTestStatistic(FitStatistic.AndersonDarling)
			l_AddTestStatistic(FitStatistic.RMSError)
		End If
		' A failure iteration of -1 means no bootstrap attempt has failed. The confidence level
		' stays NaN until RunBootstrap is called on a fit with estimated parameters.
		m_BootstrapStatus = FitBootstrapStatus.NotRun
		m_BootstrapTime = 0
		m_BootstrapFailureIteration = -1
		m_BootstrapConfidenceLevel = Double.NaN
	End Sub

	''' <summary>Tests whether a date-valued fit results in 'bad' dates, i.e. those with year &lt; 1900 or &gt; 2057.</summary>
	''' <remarks>To avoid invalid dates being returned, check the 5% and 95% fractiles of the distribution,
	''' and the shift factor (if nonzero), to see whether they are outside the date range.
	''' We do not test the whole function, which would be problematic for some complex, long-tailed distributions like Log-Logistic.</remarks>
	Private Function IsBadDateFit() As Boolean
		If Not DateUtil.IsValidDateSerial(DistPToX(m_FitResultPtr, 0.05, True)) Then Return True
		If Not DateUtil.IsValidDateSerial(DistPToX(m_FitResultPtr, 0.95, True)) Then Return True
		Dim l_ShiftFactor As Double = DistGetShiftFactor(m_FitResultPtr)
		' A zero shift factor is not checked, so an unshifted fit is judged by its fractiles
		' alone.
		If l_ShiftFactor <> 0 AndAlso Not DateUtil.IsValidDateSerial(l_ShiftFactor) Then Return True
		Return False
	End Function

	''' <summary>The <see cref="RiskContext"/> object that this object belongs to.</summary>
	Public ReadOnly Property Context As RiskContext
		Get
			Return m_Context
		End Get
	End Property

	''' <summary>The <see cref="FitResultCollection"/> object that this object belongs to.</summary>
	Public ReadOnly Property ParentCollection As FitResultCollection
		Get
			Return m_ParentCollection
		End Get
	End Property
	Private m_ParentCollection As FitResultCollection

	''' <summary>The name of the fit input range, if applicable, or of a variable whose values were fit.</summary>
	''' <remarks>The <see cref="FitInput"/> and <see cref="FitName"/> uniquely specify a fit.
	''' If the fit was created from a selected input range in the worksheet, the <see cref="FitName"/>
	''' is the name of that range.
	''' </remarks>
	Public ReadOnly Property FitName As String
		Get
			Return m_FitName
		End Get
	End Property
	Private m_FitName As String

	''' <summary>The <see cref="FitInput"/> from which this fit was computed.</summary>
	''' <remarks>The <see cref="FitInput"/> and <see cref="FitName"/> uniquely specify a fit.
	''' <para/>
	''' If <see cref="FitInput.ImplementationType"/> is <see cref="FitAlgorithmImplementationType.Quick"/>, this reference is cleared after the fit is complete.</remarks>
	Public ReadOnly Property FitInput As FitInput
		Get
			Return m_FitInput
		End Get
	End Property
	Private m_FitInput As FitInput

	''' <summary>
	''' Are the values subjected to the fit considered dates?
	''' <para>
	''' This is determined by the <see cref="FitInput.ValuesAreDates" /> value on the <see cref="FitInput" /> objected from which this fit was
	''' created.
	''' </para>
	''' </summary>
	Public ReadOnly Property ValuesAsDates As Boolean
		Get
			Return m_ValuesAreDates
		End Get
	End Property
	Private m_ValuesAreDates As Boolean

	''' <summary>The return code that was returned by <c>FitAlgorithm.runModel()</c>.</summary>
	''' <remarks>This is typically a negative number.
	''' If the value is <c>0</c>, the fit is valid.
	''' Invalid fits may have a return code of <see cref="Res.Fit_RC_Inconsistent_Inputs"/> because of invalid input data.</remarks>
	Private m_FitRC As Short

	''' <summary>Handle to the underlying algorithm object</summary>
	Private m_FitResultPtr As IntPtr

	''' <summary>Handle to the underlying algorithm object, obtained when the <see cref="FitResult"/> is created.  Set to <see cref="IntPtr.Zero"/> when <see cref="FitResult"/> is disposed.  Returns undefined value when <see cref="FitResult"/> is "invalid".</summary>
	Public ReadOnly Property FitResultPtr As IntPtr
		Get
			Return m_FitResultPtr
		End Get
	End Property

	''' <summary>
	''' [Valid <see cref="ValidFit">fits</see> only]
	''' The type of the distribution that was fit.
	''' </summary>
	''' <remarks>This value may be distinct from the <see cref="FitInput.RequestedDistributionType">requested type</see>. Note in the following list:
	'''<list type="bullet">
	'''<item><remarks>When fitting to the <b>Gamma</b> or <b>Scaled Beta</b> distributions, if the "limitRanges" profile variable is <c>1</c> then
	''' the <see cref="FittedDistributionType">fitted type</see> is changed to <see cref="DistributionType.Uniform"/>
	''' when the fit is computed.  If the "limitRanges" profile variable is <c>0</c> then the
	''' <see cref="FittedDistributionType">fitted type</see> may be changed to <see cref="DistributionType.Gamma2"/> or
	''' <see cref="DistributionType.ScaledBeta2"/>.
	'''</remarks></item>
	'''<item><remarks>When fitting to <see cref="DistributionType.BetaGeneral">Beta General</see> with the "limitRanges" profile variable is
	''' set to <c>1</c> then the GoF statistics use the Scaled Beta PDF rather the the Beta General PDF because internally
	''' Beta General is computed as Scaled Beta for improved performance; however the <see cref="FittedDistributionType">fitted type</see>
	''' will still be Beta General.
	'''</remarks></item>
	'''<item><remarks>When fitting data to the  <see cref="DistributionType.Error1">Error 1</see> or
	''' <see cref="DistributionType.Error2">Error 2</see> distribution, the PDF parameters are changed to correspond to the
	''' <see cref="DistributionType.Normal">Normal</see> PDF, however the <see cref="FittedDistributionType">fitted type</see> remains
	''' Error 1 or 2.
	'''</remarks></item>
	'''</list>
	''' </remarks>
	Public ReadOnly Property FittedDistributionType As DistributionType
		Get
			Return m_FittedDistributionType
		End Get
	End Property
	Private m_FittedDistributionType As DistributionType

	''' <summary>
	''' Whether the fit succeeded.  Most other values of the fit are only meaningful for valid fits.
	''' </summary>
	Public ReadOnly Property ValidFit As Boolean
		Get
			Return m_ValidFit
		End Get
	End Property
	Private m_ValidFit As Boolean

	''' <summary>
	''' [Valid <see cref="ValidFit">fits</see> only]
	''' The method by which the parameters of this fit were estimated.
	''' </summary>
	Public ReadOnly Property EstimationMethod As FitEstimationMethod
		Get
			Return m_EstimationMethod
		End Get
	End Property
	Private m_EstimationMethod As FitEstimationMethod

	''' <summary>
	''' The number of parameters estimated.  Usually this equals the number of arguments to the PDF function, although some fits have one or
	''' more arguments whose values are fixed.
	''' </summary>
	''' <remarks>This is 'k' in the formulas for Akaike and Bayesian Information Criteria</remarks>
	Private m_NumEstimatedParameters As Integer

	''' <summary>
	''' Description of failure, for fits that are not <see cref="ValidFit">valid</see>.
	''' </summary>
	''' <remarks>When <see cref="ValidFit"/> is False, this returns the error message that explains why the fit failed.  Use the
	''' <i>Risk  - Fit - Diagnostic Results</i> dialog to determine why the fit is not statistically feasible.</remarks>
	Public ReadOnly Property InvalidFitDescription As String
		Get
			' The return code is tested rather than m_ValidFit, so a date fit rejected with -3017
			' still reports a message.
			If m_FitRC = 0 Then Return Nothing

			Return ExceptionText(CInt(m_FitRC), m_Context.Language)
		End Get
	End Property

	''' <summary>
	'''   [Valid <see cref="ValidFit">fits</see> only]
	'''   Enumerates the parameters of the fit.
	''' </summary>
	Public ReadOnly Property Parameters As IEnumerable(Of FitParameter)
		Get
			Return m_Parameters
		End Get
	End Property
	''' <summary>The parameters of the fit.  May be a subset of the parameters of the fitted distribution.</summary>
	Private m_Parameters As List(Of FitParameter)

	''' <summary>
	'''   [Valid <see cref="ValidFit">fits</see> only]
	'''   Returns the function as it would be entered onto a sheet with leading = and commas as argument separators, as it would appear in the ParVals string,
	'''   regardless of the locale.
	''' </summary>
	Public ReadOnly Property PDF As String
		Get
			If Not m_ValidFit Then Return Nothing

			Return DistGetRiskFunction(m_FitResultPtr)
		End Get
	End Property

	''' <summary>
	'''   [Valid <see cref="ValidFit">fits</see> only]
	'''   Returns the function as it would be entered onto a sheet with leading = and locale-aware argument separators.
	''' </summary>
	''' <param name="p_LocalFormat">If <c>False</c> (default) then PDF formula in Excel US format will be returned, otherwise formula in Excel localized format will be returned.</param>
	Public ReadOnly Property DistributionFunction(Optional p_LocalFormat As Boolean = False) As String
		Get
			If Not m_ValidFit Then Return Nothing

			Dim l_Function As String
			If m_ValuesAreDates Then
				'the RiskNormal etc. functions give different answers after the date changes.
				'so replace dates with "magic numbers" and, after doing the RiskNormal etc. replacement, 
				'replace them with a text representation of the date.
				l_Function = GetUSFunctionWithDatesReplacedWithSpecialValues()
				' The 0 to 9 range and the Standard date usage test must match
				' GetUSFunctionWithDatesReplacedWithSpecialValues. An argument without a
				' placeholder stays numeric, and an argument given a placeholder but not replaced
				' here would leave the placeholder in the formula.
				For i As Integer = 0 To 9
					'shift factor replaced with a different magic number
					If PDFGetArgDateUsage(m_FittedDistributionType, i) = ArgumentDateUsage.DateValue Then _
					 l_Function = Replace(l_Function, CStr(SPECIAL_DATE_ESCAPE_VALUE + i),
					 GetUSDateTimeFunctionText(DistGetArg(m_FitResultPtr, i)))
				Next
				Dim l_ShiftFactor As Double = DistGetShiftFactor(m_FitResultPtr)
				If l_ShiftFactor <> 0 Then _
				 l_Function = Replace(l_Function, CStr(975312467.0),
				 GetUSDateTimeFunctionText(l_ShiftFactor))
				' The formula's last ")" is swapped for ",RiskIsDate(TRUE))", so the date flag
				' becomes the final argument inside the outer call.
				l_Function = StringUtil.RemoveTrailingString(l_Function, ")") & ",RiskIsDate(TRUE))"
			Else
				l_Function = DistGetRiskFunction(m_FitResultPtr)
			End If
			' Translation runs after the DATE and TIME text is inserted, so those function names
			' are localized along with the rest of the formula.
			If p_LocalFormat Then l_Function = m_Context.ExcelLocalization.TranslateFormula(l_Function, TranslateFormulaMode.USToLocal)
			Return l_Function
		End Get
	End Property

	''' <summary>
	'''   [Valid <see cref="ValidFit">fits</see> only]
	'''   Returns the function as it would be displayed for the user.  If <see cref="ValuesAsDates" /> is <c>True</c> then the
	'''   Arguments are displayed as dates.
	''' </summary>
	Public ReadOnly Property DisplayFunction As String
		Get
			If Not m_ValidFit Then Return Nothing

			If m_ValuesAreDates Then
				Dim l_Function As String = GetUSFunctionWithDatesReplacedWithSpecialValues()
				' Here the formula is translated before the date text goes in. The
				' culture-formatted dates added below are display text and are never passed
				' through the formula translator.
				l_Function = m_Context.ExcelLocalization.TranslateSimpleFormula(l_Function, TranslateFormulaMode.USToLocal)
				For i As Integer = 0 To 9
					'shift factor replaced with a different magic number
					If PDFGetArgDateUsage(m_FittedDistributionType, i) = ArgumentDateUsage.DateValue Then _
						l_Function = Replace(l_Function, CStr(SPECIAL_DATE_ESCAPE_VALUE + i),
						GetLocalDateFriendlyDisplayText(DistGetArg(m_FitResultPtr, i)))
				Next
				Dim l_ShiftFactor As Double = DistGetShiftFactor(m_FitResultPtr)
				If l_ShiftFactor <> 0 Then _
					l_Function = Replace(l_Function, CStr(975312467.0),
					GetLocalDateFriendlyDisplayText(l_ShiftFactor))
				Return l_Function
			Else
				' Non-date results show the localized form of the formula.
				Return DistributionFunction(True)
			End If
		End Get
	End Property


	''' <summary>Uses reserved "magic numbers" to approximate the dates following the transition date.</summary>
	Private Function GetUSFunctionWithDatesReplacedWithSpecialValues() As String
		' Placeholders are written into a copy so the fit's own arguments and shift factor keep
		' their real values. The copy is freed in Finally even when formatting throws.
		Dim l_FitResultCopyPtr As IntPtr = DistNew()
		Try
			DistCopy(l_FitResultCopyPtr, m_FitResultPtr)
			For i As Integer = 0 To 9
				'shift factor replaced with a different magic number
				If PDFGetArgDateUsage(m_FittedDistributionType, i) = ArgumentDateUsage.DateValue Then _
					DistSetArg(l_FitResultCopyPtr, i, SPECIAL_DATE_ESCAPE_VALUE + i)
			Next
			If DistGetShiftFactor(l_FitResultCopyPtr) <> 0 Then _
				DistSetShiftFactor(l_FitResultCopyPtr, 975312467.0)
			GetUSFunctionWithDatesReplacedWithSpecialValues = DistGetRiskFunction(l_FitResultCopyPtr)
		Finally
			If l_FitResultCopyPtr <> IntPtr.Zero Then
				DistFree(l_FitResultCopyPtr)
				l_FitResultCopyPtr = IntPtr.Zero
			End If
		End Try
	End Function
	''' <summary>
	''' Placeholder values for date formatting: argument i (0 to 9) uses 975312468 + i, so 975312468
	''' to 975312477, and the shift factor uses 975312467, one below the first. The slots never
	''' coincide, so each Replace in DistributionFunction and DisplayFunction only rewrites its own
	''' slot.
	''' </summary>
	Private Const SPECIAL_DATE_ESCAPE_VALUE As Double = 975312468.0 'date escape values to allow conversion to date after PDF is formed

	''' <summary>Converts a value in Excel serial format to a Risk function text (DATE followed by TIME if applicable)</summary>
	''' <param name="p_ArgValue">An argument (fractile, or shift factor) that represents a date value</param>
	''' <returns>Represents the date in US format (unlocalized) without a leading equal sign.</returns>
	Private Function GetUSDateTimeFunctionText(ByVal p_ArgValue As Double) As String
		Try
			Dim l_DateTime = DateTime.FromOADate(p_ArgValue)
			Dim l_OutString = "DATE(" & DateAndTime.Year(l_DateTime) & "," &
												DateAndTime.Month(l_DateTime) & "," &
												DateAndTime.Day(l_DateTime) & ")"
			' TIME is appended only when the serial has a fractional part; for example, a .5
			' fraction adds TIME(12,0,0). Fractions of a second are dropped.
			If p_ArgValue <> Fix(p_ArgValue) Then l_OutString &= "+TIME(" & DateAndTime.Hour(l_DateTime) & "," &
																							DateAndTime.Minute(l_DateTime) & "," &
																							DateAndTime.Second(l_DateTime) & ")"
			Return l_OutString
		Catch e As Exception
			' DateTime.FromOADate throws for serials outside its range. The value is then written
			' as invariant number text so the formula stays parseable.
			Return StringUtil.DoubleToInvariantText(p_ArgValue)
		End Try
	End Function

	''' <summary>Converts a value in OAData format to a user-friendly mm/dd/yyyy string</summary>
	''' <param name="p_ArgValue">The value to be converted.</param>
	''' <returns>A string using the current culture's date and time formatting</returns>
	Private Function GetLocalDateFriendlyDisplayText(ByVal p_ArgValue As Double) As String
		Try
			' CStr of a Date uses the current culture and omits the time when it is midnight.
			Return CStr(DateTime.FromOADate(p_ArgValue))
		Catch e As Exception
			' Out-of-range serials fall back to the plain number.
			Return CStr(p_ArgValue)
		End Try
	End Function

#Region "Fit statistics"
	''' <summary>
	'''   [Valid <see cref="ValidFit">fits</see> only]
	'''   The minimum value of the fit.
	''' </summary>
	''' <remarks>Can return <c>NaN</c> for distributions that can return infinities (e.g. Levy) that do not have a single min or max
	'''   ("limit" <c>0</c> mode).  Otherwise can also return <c>NaN</c> for bad fits.</remarks>
	Public ReadOnly Property Minimum As Double
		Get
			Return m_Statistics.Min.StdValue
		End Get
	End Property

	''' <summary>
	'''   [Valid <see cref="ValidFit">fits</see> only]
	'''   The maximum value of the fit.
	''' </summary>
	''' <remarks>Can return <c>NaN</c> for distributions that can return infinities (e.g. Levy) that do not have a single min or max
	'''   ("limit" <c>0</c> mode).  Otherwise can also return <c>NaN</c> for bad fits.</remarks>
	Public ReadOnly Property Maximum As Double
		Get
			Return m_Statistics.Max.StdValue
		End Get
	End Property

	''' <summary>
	'''   [Valid <see cref="ValidFit">fits</see> only]
	'''   The mean of the fit.
	''' </summary>
	''' <remarks>Can return <c>NaN</c> for some distributions.</remarks>
	Public ReadOnly Property Mean As Double
		Get
			Return m_Statistics.Mean.StdValue
		End Get
	End Property

	''' <summary>
	'''   [Valid <see cref="ValidFit">fits</see> only]
	'''   The mode of the fit.
	''' </summary>
	''' <remarks>Can return <c>NaN</c> for some distributions.</remarks>
	Public ReadOnly Property Mode As Double
		Get
			Return m_Statistics.Mode.StdValue
		End Get
	End Property

	''' <summary>
	'''   [Valid <see cref="ValidFit">fits</see> only]
	'''   The standard deviation of the fit.
	''' </summary>
	'''<remarks>Can return <c>NaN</c> for some, but not for Average Kurtosis (a common setting) Fits.
	''' For this reason, the <see cref="StdDeviation"/> is also reported for Invalid Fits.</remarks>
	Public ReadOnly Property StdDeviation As Double
		Get
			'we always want Std Deviation reported, because it's important for invalid fits, which can happen even
			'when the standard deviation is OK (bad coupling of parameters).
			Return m_Statistics.StandardDeviation.StdValue
		End Get
	End Property

	''' <summary>
	'''   [Valid <see cref="ValidFit">fits</see> only]
	'''   The skewness of the fit.
	''' </summary>
	Public ReadOnly Property Skewness As Double
		Get
			Return m_Statistics.Skewness.StdValue
		End Get
	End Property

	''' <summary>
	'''   [Valid <see cref="ValidFit">fits</see> only]
	'''   The excess kurtosis of the fit. "Excess kurtosis" is kurtosis&#160;-&#160;3, as compared to other functions such as <i>RiskKurtosis</i>.
	''' </summary>
	Public ReadOnly Property Kurtosis As Double
		Get
			Return m_Statistics.Kurtosis.StdValue
		End Get
	End Property

	''' <summary>
	''' Returns a <see cref="Statistic"/> object indicating the value of the requested statistic and its 'status' flag.
	''' <para>
	''' This is an alternate formulation for for the individual statistics (<see cref="Minimum"/>, etc.)
	''' </para>
	''' <exception cref="ArgumentOutOfRangeException"><paramref name="p_WhichStatistic"/> is passed a variable that is out of range.</exception>
	''' </summary>
	Public ReadOnly Property Statistic(ByVal p_WhichStatistic As DistributionStatistic) As Statistic
		Get
			Select Case p_WhichStatistic
				Case DistributionStatistic.Mean : Return Me.m_Statistics.Mean
				Case DistributionStatistic.Variance : Return Me.m_Statistics.Variance
				Case DistributionStatistic.Skewness : Return Me.m_Statistics.Skewness
				Case DistributionStatistic.Kurtosis : Return Me.m_Statistics.Kurtosis
				Case DistributionStatistic.Mode : Return Me.m_Statistics.Mode
				Case DistributionStatistic.Median : Return Me.m_Statistics.Median
				Case DistributionStatistic.StdDeviation : Return Me.m_Statistics.StandardDeviation
				Case DistributionStatistic.Minimum : Return Me.m_Statistics.Min
				Case DistributionStatistic.Maximum : Return Me.m_Statistics.Max
				Case Else
					Throw New InvalidOperationException("Statistic not available.")
			End Select
		End Get
	End Property
	''' <summary>The statistics for the fit.</summary>
	Private m_Statistics As StatisticCollection
	''' <summary>
	'''   [<see cref="ValidFit">fits</see> only]
	'''   Given a Probability value (0 to 1) on the CDF of the result, find a value for X with that probability (X-value).
	''' </summary>
	''' <exception cref="ArgumentOutOfRangeException"><paramref name="p_PValue"/> is less than 0 or greater than 1.</exception>
	Public ReadOnly Property PToX(ByVal p_PValue As Double) As Double
		Get
			' The range is checked before validity, so an out-of-range probability throws even on
			' a failed fit.
			If p_PValue < 0 Or p_PValue > 1 Then Throw New ArgumentOutOfRangeException("PValue")
			If m_FitRC <> 0 Then Return Double.NaN
			Return DistPToX(m_FitResultPtr, p_PValue, True)
		End Get
	End Property
	''' <summary>
	'''   [<see cref="ValidFit">fits</see> only]
	'''   Given an X value, find its Probability value (0 to 1) on the CDF of the result (P-value).
	''' </summary>
	Public ReadOnly Property XToP(ByVal p_XValue As Double) As Double
		Get
			If m_FitRC <> 0 Then Return Double.NaN
			Return DistXToP(m_FitResultPtr, p_XValue, True)
		End Get
	End Property

	''' <summary>Returns a <see cref="DistributionNumberFormatter"/> appropriate to this fit result.</summary>
	Public ReadOnly Property NumberFormatter As DistributionNumberFormatter
		Get
			If Not m_ValidFit Then Return Nothing

			' A Static local in an instance member is kept per instance, so each fit builds its
			' formatter once. The rounding scale and date flag it uses do not change after
			' construction.
			Static s_NumberFormatter As DistributionNumberFormatter
			Dim l_RoundingScale As Double = m_RoundingScale
			If s_NumberFormatter IsNot Nothing Then Return s_NumberFormatter
			s_NumberFormatter = New DistributionNumberFormatter(Me.Context, l_RoundingScale, If(Me.m_ValuesAreDates, NumberFormatCategory.DateValue, NumberFormatCategory.None), "", False)
			Return s_NumberFormatter
		End Get
	End Property

	''' <summary>The rounding scale, if shown, rounds values to the specified power of 10 (1000 would round to the nearest hundred)</summary>
	Private m_RoundingScale As Double

	''' <summary>Returns the display text of a statistic of the fit, marked when the value is an estimate.</summary>
	''' <param name="p_WhichStatistic">The statistic to be returned</param>
	Friend ReadOnly Property DistributionStatisticDisplayString(ByVal p_WhichStatistic As DistributionStatistic) As String
		Get
			Dim l_Statistic As Statistic = m_Statistics(p_WhichStatistic)
			' A new formatter is built on each call. The estimate suffix is appended after
			' formatting, so it never goes through the number formatter.
			Dim l_StatisticDisplayString As String = (New DistributionNumberFormatter(m_Context, m_RoundingScale, If(Me.m_ValuesAreDates, NumberFormatCategory.DateValue, NumberFormatCategory.None), "", False)).FormatStatistic(l_Statistic.Value, p_WhichStatistic, True)

			'In some cases (mode, kurtosis for fits, also average parameters) we can't compute an answer, so we will 
			'compute an estimate.  In these cases note that to the user;
			If (l_Statistic.Flags And StatisticFlags.Estimated) = StatisticFlags.Estimated Then
				l_StatisticDisplayString = l_StatisticDisplayString & " " & m_Context.ResourceString(LocalizedStringCategory.Dialogs, "FitResult_EstimationSuffix", Nothing, Nothing, Nothing, Nothing)
			End If
			Return l_StatisticDisplayString
		End Get
	End Property
#End Region

#Region "Test statistics"
	''' <summary>
	'''   [Valid <see cref="ValidFit">fits</see> only]
	'''   Enumerates the <see cref="FitTestStatistic">test statistics</see> available for this fit.
	''' </summary>
	Public ReadOnly Property TestStatisticList As IEnumerable(Of Galvator.Risk.Main.FitTestStatistic)
		Get
			Return m_TestStatistics.Values
		End Get
	End Property

	''' <summary>
	''' [Valid <see cref="ValidFit">fits</see> only]
	''' Returns the <see cref="FitTestStatistic"/> object for a specified test statistic.
	''' </summary>
	''' <param name="p_FitStatistic">The statistic for which the value is requested.</param>
	Public ReadOnly Property TestStatistic(ByVal p_FitStatistic As FitStatistic) As FitTestStatistic
		Get
			' Absent statistics return Nothing rather than throwing. This covers every statistic
			' on an invalid fit.
			Dim l_FitTestStatistic As FitTestStatistic = Nothing
			If Not m_TestStatistics.TryGetValue(p_FitStatistic, l_FitTestStatistic) Then
				Return Nothing
			Else
				Return l_FitTestStatistic
			End If
		End Get
	End Property

	''' <summary>Dictionary of test statistics</summary>
	Private m_TestStatistics As Dictionary(Of FitStatistic, FitTestStatistic)

	''' <summary>
	''' Returns the rank of the test statistic for this result, relative to all the other results in this column.
	''' </summary>
	''' <param name="p_FitStatistic">The <see cref="FitStatistic">test statistic</see> to check for the rank, for example <see cref="FitStatistic.AndersonDarling"/>.</param>
	''' <param name="p_Tie"><c>True</c> if the rank is the 2nd or higher occurrence of that rank value.</param>
	''' <returns>A value 1 (best fit) or higher, indicating how good this fit is for this statistic, relative to the other fits in the column.
	''' Returns 0 (no assigned rank) for 'non-rankable' statistics, like <see cref="FitStatistic.RMSError"/>.</returns>
	''' <seealso cref="FitStatisticIsRankOrder"/>
	''' <example>Suppose the value of <see cref="FitStatistic.AVCMeanDifference"/> on a fit in a collection result in the collection also
	''' having a value 1.437.  If the fit's value of the Mean Difference is the lowest of all the fits, then the
	''' value 1 is returned.  If another fit also has the <see cref="FitStatistic.AVCMeanDifference"/> value of 1.437,
	''' then the <paramref name="p_Tie"/> is set to <c>True</c> and 1 is returned; other fits (with higher Mean Difference
	''' values) will have a rank that is higher still (3 if, say, there are 3 rank values of 2).</example>
	''' <remarks>Fits for a given <see cref="FitInput"/> are unique on the <see cref="FitName">variable name(s)</see> and the <see cref="FitResult.FittedDistributionType"/>.</remarks>
	Public Function TestStatisticRank(ByVal p_FitStatistic As FitStatistic, ByRef p_Tie As Boolean) As Integer
		p_Tie = False
		Dim l_Statistic As FitTestStatistic = Me.TestStatistic(p_FitStatistic)
		If l_Statistic Is Nothing Then Return 0

		Dim l_TestValue As Double = l_Statistic.TestValue
		' A non-finite value on this fit gives rank 0. Non-finite values on other fits are
		' skipped, so they neither outrank nor tie.
		If Not DoubleUtil.IsFinite(l_TestValue) Then Return 0 'N/A statistic

		'Rank (for all test statistics) is 1 for best fit, 2 for second best, etc. and is, itself a "lower is better" statistic
		Dim l_ArgsHigherAreBetter As Boolean = p_FitStatistic = FitStatistic.AvLogL
		' Only other fits with a strictly better finite value raise the rank, so equal values
		' share a rank. For lower-is-better values 3, 2, 2 and 5, each fit with 2 gets rank 1 with
		' a tie, 3 gets rank 3 and 5 gets rank 4.
		Dim l_Rank As Integer = 1 'the rank will always be 1 or higher.
		For Each l_OtherResult In m_ParentCollection
			If l_OtherResult Is Me Then Continue For
			Dim l_OtherStatistic As FitTestStatistic = l_OtherResult.TestStatistic(p_FitStatistic)
			If l_OtherStatistic Is Nothing Then Continue For
			Dim l_OtherTestValue As Double = l_OtherStatistic.TestValue
			If Not DoubleUtil.IsFinite(l_OtherTestValue) Then Continue For
			If l_ArgsHigherAreBetter AndAlso l_OtherTestValue > l_TestValue OrElse
				 Not l_ArgsHigherAreBetter AndAlso l_OtherTestValue < l_TestValue Then _
				l_Rank += 1
			' The tie flag is set whenever any other fit has the same value, whichever of the tied
			' fits this is.
			If l_OtherTestValue = l_TestValue Then p_Tie = True
		Next
		Return l_Rank
	End Function
#End Region

#Region "Chi-square details"
	''' <summary>
	'''   [Valid <see cref="ValidFit">fits</see> only]
	'''   The number of bins used in computing the Chi-Square test statistic.
	''' </summary>
	Public ReadOnly Property ChiSqNumBins As Integer
		Get
			If Not m_ValidFit Then Return 0
			Return ResultGetChiSqNumBins(m_FitResultPtr)
		End Get
	End Property

	''' <summary>
	'''   [Valid <see cref="ValidFit">fits</see> only]
	'''   Returns the information about a particular Chi-Square information bin
	'''   (<paramref name="p_BinIndex" />).
	''' </summary>
	''' <param name="p_BinIndex">The bin index. Valid range: 0 to <see cref="FitResult.ChiSqNumBins" />-1.</param>
	Public Function ChiSqBinInformation(ByVal p_BinIndex As Integer) As ChiSqBinInformation
		If Not m_ValidFit Then Throw New InvalidOperationException()

		Dim l_Retval As ChiSqBinInformation = Nothing
		' The bin index is passed through unchecked. The four outputs are filled by reference.
		ResultGetChiSqBinInfo(Me.FitResultPtr, p_BinIndex, l_Retval.BinMinimum, l_Retval.BinMaximum, l_Retval.InputOccupation, l_Retval.FitOccupation)
		Return l_Retval
	End Function

	''' <summary>
	'''   [Valid <see cref="ValidFit">fits</see> only]
	'''   Returns the PP graph data as a two-rank array, ordered by the Value and the Probability.
	''' </summary>
	Public Function GetPPGraphData() As Double(,)
		' Requires m_FitInput to still be held, since its native handle is passed along with this
		' fit's.
		Return InputGetPPData(Me.m_FitInput.FitInputPtr, Me.FitResultPtr)
	End Function

	''' <summary>
	'''   [Valid <see cref="ValidFit">fits</see> only]
	'''   Returns the QQ graph data as a two-rank array, ordered by the Value and the Probability.
	''' </summary>
	Public Function GetQQGraphData() As Double(,)
		' Same requirement as GetPPGraphData: m_FitInput must still be set.
		Return InputGetQQData(Me.m_FitInput.FitInputPtr, Me.FitResultPtr)
	End Function
#End Region

#Region "Bootstrap"
	''' <summary>
	'''   Status of <see cref="FitResult">fit</see> bootstrap.
	'''   If <see cref="FitBootstrapStatus.Available" />, then simulation statistics (<see cref="FitTestStatistic.GetStatistic">distribution of test
	'''   statistics</see> as well as distribution of <see cref="FitParameter">parameters</see>) are available.
	''' </summary>
	Public ReadOnly Property BootstrapStatus As FitBootstrapStatus
		Get
			Return m_BootstrapStatus
		End Get
	End Property
	Private m_BootstrapStatus As FitBootstrapStatus

	''' <summary>
	''' The iteration on which the most recent attempt to bootstrap this fit failed.
	''' </summary>
	''' <remarks><seealso cref="BootstrapFailureIteration"/>
	''' </remarks>
	Public ReadOnly Property BootstrapFailureIteration As Integer
		Get
			Return m_BootstrapFailureIteration
		End Get
	End Property
	Private m_BootstrapFailureIteration As Integer

	''' <summary>
	''' The elapsed time, in <c>Environment.TickCount</c> units, from the start of the bootstrap computation
	''' until the bootstrap data has been obtained.
	''' </summary>
	Public ReadOnly Property BootstrapTime As Integer
		Get
			Return m_BootstrapTime
		End Get
	End Property
	Private m_BootstrapTime As Integer

	''' <summary>
	''' The <b>bias corrected and accelerated</b> confidence level, as specified to the bootstrap computation, such as 90% or 95%.
	''' </summary>
	Public ReadOnly Property BootstrapConfidenceLevel As Double
		Get
			Return m_BootstrapConfidenceLevel
		End Get
	End Property
	Private m_BootstrapConfidenceLevel As Double


	''' <summary>Runs the bootstrap</summary>
	''' <param name="p_NumResamples">The number of resample values to generate.</param>
	''' <param name="p_ConfidenceLevel">A value from 0.5 up to less than 1.0, for example 0.9 or 0.95</param>
	''' <param name="p_ProgressWindow">If not <c>Nothing</c> then the <see cref="ISimpleProgressWindow"/> object must
	'''   have its <see cref="ISimpleProgressWindow.MinCount"/>, <see cref="ISimpleProgressWindow.MinCount"/>,
	'''   <see cref="ISimpleProgressWindow.CurrentCount"/>,
	'''   and <see cref="ISimpleProgressWindow.ProgressText"/> properties set before this routine is called.</param>
	Friend Sub RunBootstrap(p_NumResamples As Integer, p_ConfidenceLevel As Double, Optional p_ProgressWindow As ISimpleProgressWindow = Nothing)
		' An invalid fit returns with the status unchanged, normally NotRun.
		If Not Me.ValidFit Then Return
		If m_NumEstimatedParameters = 0 Then
			m_BootstrapStatus = FitBootstrapStatus.NoEstimatedParameters
			Return
		End If
		' The confidence level is recorded before resampling starts, so it is set even if the
		' bootstrap later fails.
		m_BootstrapConfidenceLevel = p_ConfidenceLevel
		For Each l_Parameter In m_Parameters
			' Every parameter and statistic is sized for p_NumResamples before any iteration
			' writes into it by index.
			l_Parameter.Bootstrap_Initialize(p_NumResamples)
		Next
		For Each l_Statistic In m_TestStatistics.Values
			l_Statistic.Bootstrap_Initialize(p_NumResamples)
		Next
		' The progress end point is the count at entry plus the resample count; for example, 200
		' plus 500 resamples gives 700. CurrentCount is set to it on both failure and success, so
		' the bar always ends at the full span for this fit.
		Dim l_ProgressBarStart As Integer = If(p_ProgressWindow Is Nothing, 0, p_ProgressWindow.CurrentCount + p_NumResamples)
		Dim l_BootstrapStartTime As Integer = Environment.TickCount
		Dim l_ProgressMessageInterval As Integer = 1
		For l_Iteration As Integer = 0 To p_NumResamples - 1
			Dim l_BootstrapResultPtr As IntPtr = IntPtr.Zero
			Try
				' The native side receives iteration numbers 1 to p_NumResamples. The managed
				' arrays are indexed 0 to p_NumResamples - 1.
				FitBootstrap(m_FitInput.FitInputPtr, m_FitResultPtr, l_Iteration + 1, True, l_BootstrapResultPtr)
				For Each l_Parameter In m_Parameters
					l_Parameter.Bootstrap_SetDataValue(l_Iteration, l_BootstrapResultPtr)
				Next
				For Each l_Statistic In m_TestStatistics.Values
					l_Statistic.Bootstrap_SetDataValue(l_Iteration, l_BootstrapResultPtr)
				Next
			Catch e As Exception
				' The failed iteration is 0-based. Bootstrap_Complete is never called after a
				' failure, so partially filled data is not summarized. m_BootstrapTime keeps its
				' prior value.
				m_BootstrapFailureIteration = l_Iteration
				If p_ProgressWindow IsNot Nothing Then p_ProgressWindow.CurrentCount = l_ProgressBarStart
				m_BootstrapStatus = FitBootstrapStatus.Failed
				Return
			Finally
				' The native bootstrap result is freed on every path, including failures inside
				' the value setters.
				If l_BootstrapResultPtr <> IntPtr.Zero Then
					ResultFree(l_BootstrapResultPtr)
					l_BootstrapResultPtr = IntPtr.Zero
				End If
			End Try

			If p_ProgressWindow IsNot Nothing Then
				' Only the first iteration's elapsed time sets the reporting interval: over 100
				' ticks reports every iteration, 11 to 100 every 10, and 10 or fewer every 100.
				' Cancellation is checked only at those reporting points.
				If l_Iteration = 0 Then
					Dim l_Elapsed As Integer = Environment.TickCount - l_BootstrapStartTime
					If l_Elapsed > 100 Then
						l_ProgressMessageInterval = 1
					ElseIf l_Elapsed > 10 Then
						l_ProgressMessageInterval = 10
					Else
						l_ProgressMessageInterval = 100
					End If
				End If
				If (l_Iteration + 1) Mod l_ProgressMessageInterval = 0 Then
					' The count advances one whole interval at a time. The final CurrentCount
					' assignment after the loop brings the bar to its end point.
					p_ProgressWindow.CurrentCount += l_ProgressMessageInterval
					p_ProgressWindow.ProgressText = m_Context.ResourceString(LocalizedStringCategory.Dialogs, "FitResult_BootstrapProgressMessage", m_FitName, CStr(l_Iteration + 1), CStr(p_NumResamples), Nothing)
					If p_ProgressWindow.Canceled Then
						' Thrown outside the Try, so it reaches the caller. Bootstrap_Complete is
						' skipped, and the status and progress count are left as they were at the
						' last report.
						Throw New OperationCanceledException
					End If
				End If
			End If
		Next
		' Measured only when every resample succeeds.
		m_BootstrapTime = Environment.TickCount - l_BootstrapStartTime
		For Each l_Parameter In m_Parameters
			l_Parameter.Bootstrap_Complete(p_ConfidenceLevel)
		Next
		For Each l_Statistic In m_TestStatistics.Values
			l_Statistic.Bootstrap_Complete()
		Next
		m_BootstrapStatus = FitBootstrapStatus.Available
		If p_ProgressWindow IsNot Nothing Then p_ProgressWindow.CurrentCount = l_ProgressBarStart
	End Sub

#End Region


	''' <summary>
	''' The string representation of the fit is its PDF or the explanation for why the fit is invalid.
	''' </summary>
	Public Overrides Function ToString() As String
		' Invalid fits show the failure text instead of a formula.
		If Not m_ValidFit Then Return InvalidFitDescription
		Return Me.PDF
	End Function

	''' <summary>
	''' The standard thumbnail image: its size, background, colors, shown elements, etc.
	''' (These are the same for all <see cref="FitResult"/> thumbnails.)
	''' </summary>
	''' <remarks>This is different than the thumbnail image provided by <see cref="IConcreteContextItem.GetThumbnailImage"/>,
	''' which is based on the actual graph control that is hooked up to the object.</remarks>
	Public ReadOnly Property StandardThumbnail(Optional p_Size As Size = Nothing) As Bitmap
		Get
			Try
				' Size defaults to Size.Empty, which becomes 100 by 65.
				If p_Size.IsEmpty Then p_Size = New Size(100, 65)
				Static l_Bitmap As Bitmap = Nothing
				Static l_PreviousSize As New Size
				' The cached bitmap is reused only when the requested size equals the size it was
				' built at. Any other size rebuilds it and replaces the cache.
				If l_Bitmap IsNot Nothing AndAlso p_Size = l_PreviousSize Then
					Return l_Bitmap
				End If
				' The graph is disposed once the bitmap is built. Only the bitmap is kept.
				Using l_Graph = Graphs.FitComparisonGraph(m_Context, m_FitInput, {Me}, True)
					l_Bitmap = l_Graph.ConstructBitmap(p_Size, True)
					l_PreviousSize = p_Size
				End Using
				Return l_Bitmap
			Catch e As Exception
				' On any failure a blank bitmap of the requested size is returned and is not
				' cached, so the next call tries again.
				Return New Drawing.Bitmap(p_Size.Width, p_Size.Height)
			End Try
		End Get
	End Property

End Class
