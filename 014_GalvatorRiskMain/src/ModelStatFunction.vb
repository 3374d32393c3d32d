' Describes one statistic function call in a worksheet cell, such as a theoretical mean or
' percentile of a model input. It turns that call into a display name, a numeric value, formatted
' text and replacement text for the cell. Derived classes supply the parsed function, its local
' formula text, its target cell or target name and its address text. The shared code here resolves
' that target to a ModelInput or ModelOutput through the context's ModelScan. FormattedValue calls
' Value, and both dispatch on the function name with its RISK or RISKTHEO prefix stripped. Value,
' FormattedValue and GetLocalizedName catch their own failures and return NaN, a localized error
' string or the bare function name instead of throwing.
Option Explicit On
Option Infer Off
Option Strict On

Imports Excel = Microsoft.Office.Interop.Excel

Imports Galvator.DT.Core
Imports Galvator.DT.ParseExcelFormula
Imports Galvator.DT.XLUtil

''' <summary>
''' Base for statistic function calls found during a model scan. Derived classes decide how the
''' target and the formula text are found, while the evaluation and naming rules below are shared.
''' </summary>
Public MustInherit Class ModelStatFunction

	''' <summary>
	''' Required at construction; every lookup below goes through its ModelScan, localization and
	''' resource strings.
	''' </summary>
	Private ReadOnly _Context As RiskContext
	''' <summary>
	''' Selects the evaluation path. Only StatFunctionCategory.Theoretical yields a number in Value
	''' and text in FormattedValue, and it also decides whether model outputs are searched in
	''' UseDateFormatting.
	''' </summary>
	Private ReadOnly _Category As StatFunctionCategory
	''' <summary>
	''' The cell holding the function. It is needed to resolve arguments that refer to other cells
	''' and to evaluate the local formula in ReplacementText.
	''' </summary>
	Private ReadOnly _Cell As Excel.Range

	Protected m_TargetName As String
	Protected m_TargetCell As Excel.Range
	''' <summary>
	''' Memo for Name and FunctionName, keyed by the getter's own method name, so each property has
	''' a separate entry. Nothing here removes entries, so each value is computed once per instance.
	''' </summary>
	Protected m_CachedData As New Dictionary(Of String, Object)

	''' <summary>
	''' Category is an enum and is stored unchecked; a missing context or cell fails at once instead
	''' of at first use.
	''' </summary>
	Public Sub New(ByVal p_Context As RiskContext, ByVal p_Category As StatFunctionCategory, ByVal p_Cell As Excel.Range)
		If p_Context Is Nothing Then Throw New ArgumentNullException(NameOf(Context))
		If p_Cell Is Nothing Then Throw New ArgumentNullException(NameOf(Cell))

		_Context = p_Context
		_Category = p_Category
		_Cell = p_Cell
	End Sub


	Public ReadOnly Property Context() As RiskContext
		Get
			Return _Context
		End Get
	End Property

	Public ReadOnly Property Category() As StatFunctionCategory
		Get
			Return _Category
		End Get
	End Property

	Public ReadOnly Property Cell() As Excel.Range
		Get
			Return _Cell
		End Get
	End Property


	''' <summary>
	''' The segment of the cell formula that this function call occupies, as supplied by the derived
	''' class.
	''' </summary>
	Public MustOverride ReadOnly Property FormulaSegment() As TextSegment

	''' <summary>
	''' The function call as formula text in the local Excel language. ToString shows it and
	''' ReplacementText evaluates it against Cell.
	''' </summary>
	Public MustOverride ReadOnly Property LocalFunction() As String

	''' <summary>
	''' Default indexed property, so an instance can be indexed directly with a qualification to get
	''' the address text of its own cell.
	''' </summary>
	Default Public MustOverride ReadOnly Property ExcelCellAddressDisplayText(ByVal p_Qualification As ExcelCellAddressQualification) As String

	''' <summary>
	''' Passing False leaves blank names unreplaced. The code below relies on this when it tests for
	''' Nothing to decide whether a name lookup is possible.
	''' </summary>
	Public MustOverride ReadOnly Property TargetName(Optional ByVal p_ReplaceBlankNamesWithCellAddress As Boolean = True) As String

	Public MustOverride ReadOnly Property TargetCell() As Excel.Range

	''' <summary>
	''' Localized label built from the function and its arguments. It is computed on the first read
	''' only, so later changes to referenced argument cells do not change it for this instance.
	''' </summary>
	Public ReadOnly Property Name() As String
		Get
			Dim m_Name As String
			' The method name comes from the getter at run time, which keeps the cache key
			' distinct from the one used in FunctionName.
			Dim m_CurrentMethod As String = System.Reflection.MethodInfo.GetCurrentMethod.Name
			If m_CachedData.ContainsKey(m_CurrentMethod) = True Then
				m_Name = CType(m_CachedData.Item(m_CurrentMethod), String)
			Else
				m_Name = GetLocalizedName(Context, RiskFunction, Cell)
				m_CachedData.Add(m_CurrentMethod, m_Name)
			End If
			Return m_Name
		End Get
	End Property

	''' <summary>
	''' The raw function name as parsed, prefix included, e.g. "RiskTheoMean". It is cached the same
	''' way as Name.
	''' </summary>
	Public ReadOnly Property FunctionName() As String
		Get
			Dim m_FunctionName As String
			Dim m_CurrentMethod As String = System.Reflection.MethodInfo.GetCurrentMethod.Name
			If m_CachedData.ContainsKey(m_CurrentMethod) = True Then
				m_FunctionName = CType(m_CachedData.Item(m_CurrentMethod), String)
			Else
				m_FunctionName = RiskFunction.Name
				m_CachedData.Add(m_CurrentMethod, m_FunctionName)
			End If
			Return m_FunctionName
		End Get
	End Property


	''' <summary>
	''' The parsed call. Arguments(1) onward carry the statistic parameters read by Value and
	''' GetLocalizedName.
	''' </summary>
	Protected MustOverride ReadOnly Property RiskFunction() As ParsedExcelFormula.RiskFunction

	''' <summary>
	''' Address text of the target rather than of the function's own cell. It depends on TargetCell,
	''' which may be Nothing when the target is given by name.
	''' </summary>
	Public ReadOnly Property TargetCellAddressDisplayText(ByVal p_Qualification As ExcelCellAddressQualification) As String
		Get
			Return ModelScan.ExcelCellAddressDisplayText(TargetCell, p_Qualification)
		End Get
	End Property

	''' <summary>
	''' Decides whether results should be shown as dates. A target cell is checked through its cell
	''' format. A named target of a non-theoretical function is looked up as a model output first,
	''' then as an input. A theoretical function only ever looks at inputs. If nothing matches, the
	''' result is False.
	''' </summary>
	Public ReadOnly Property UseDateFormatting() As Boolean
		Get
			If TargetCell IsNot Nothing Then
				Return Dtools.RiskCellIsFormattedAsDate(TargetCell)
			ElseIf TargetName(False) IsNot Nothing Then
				If Category <> StatFunctionCategory.Theoretical Then
					Dim m_ModelOutput As ModelOutput = Context.ModelScan.GetModelOutput(TargetName(False), False)
					If m_ModelOutput IsNot Nothing Then Return m_ModelOutput.UseDateFormatting
				End If
				Dim m_ModelInput As ModelInput = Context.ModelScan.GetModelInput(TargetName(False), False)
				If m_ModelInput IsNot Nothing Then Return m_ModelInput.UseDateFormatting
			End If
			Return False
		End Get
	End Property


	''' <summary>
	''' Computes the theoretical statistic of the target input from its distribution. Any other
	''' category gives NaN. Any failure also gives NaN, because every exception is caught below: no
	''' matching input, an unknown function name, or a bad argument.
	''' </summary>
	Public ReadOnly Property Value() As Double
		Get
			Try
				Dim m_ResultDouble As Double
				If Category = StatFunctionCategory.Theoretical Then
					Dim m_TargetInput As ModelInput = Nothing
					If TargetCell IsNot Nothing Then
						' A cell can hold several input functions, for example one nested inside
						' another. A single match is used directly.
						Dim m_TargetIndexEnumerable As IEnumerable(Of Integer) = Context.ModelScan.GetModelIndicesByCell(TargetCell, RiskFunctionType.Input, 0)
						If m_TargetIndexEnumerable.Count = 1 Then
							m_TargetInput = Context.ModelScan.GetModelInput(m_TargetIndexEnumerable.First())
						ElseIf m_TargetIndexEnumerable.Count > 1 Then
							' With several matches, embedded items are dropped first and the last
							' remaining index is taken as the target.
							m_TargetIndexEnumerable = Context.ModelScan.RemoveEmbeddedItems(m_TargetIndexEnumerable, RiskFunctionType.Input)

							m_TargetInput = Context.ModelScan.GetModelInput(m_TargetIndexEnumerable.Last())
						End If
					ElseIf TargetName(False) IsNot Nothing Then
						' Without a cell the input is looked up by name. If no index matches at
						' all, the input stays Nothing and the throw below becomes NaN.
						m_TargetInput = Context.ModelScan.GetModelInput(TargetName(False), False)
					End If
					If m_TargetInput IsNot Nothing Then
						' "RiskTheoMean" and "RiskMean" both reduce to "Mean", so theoretical and
						' plain spellings share the cases below.
						Dim m_FunctionName As String = GetFunctionNameWithoutPrefix(FunctionName)
						' Reads Arguments(1) as the percentile or target value only when a case
						' invokes it, so functions without that argument never touch it. A
						' non-numeric argument yields NaN instead of an error.
						Dim m_Percentile As Func(Of Double) = Function()
							Dim m_Percentile_Local As Double = Double.NaN
							Dim m_FlexibleValue As FlexibleValue = FlexibleValue.ConvertFromRiskFunctionArgument(Context, RiskFunction.Arguments(1), Cell, True)
							If m_FlexibleValue.Type = BasicValueType.Double Then
								m_Percentile_Local = m_FlexibleValue.ValueAsDouble
							End If
							Return m_Percentile_Local
						End Function
						Select Case m_FunctionName.ToUpperInvariant()
							Case "MIN"
								m_ResultDouble = m_TargetInput.Statistic(DistributionStatistic.Minimum, Double.NaN)

							Case "MAX"
								m_ResultDouble = m_TargetInput.Statistic(DistributionStatistic.Maximum, Double.NaN)

							Case "MEAN"
								m_ResultDouble = m_TargetInput.Statistic(DistributionStatistic.Mean, Double.NaN)

							Case "MODE"
								m_ResultDouble = m_TargetInput.Statistic(DistributionStatistic.Mode, Double.NaN)

							Case "MEDIAN"
								m_ResultDouble = m_TargetInput.Statistic(DistributionStatistic.Median, Double.NaN)

							Case "STDDEV"
								m_ResultDouble = m_TargetInput.Statistic(DistributionStatistic.StdDeviation, Double.NaN)

							Case "VARIANCE"
								m_ResultDouble = m_TargetInput.Statistic(DistributionStatistic.Variance, Double.NaN)

							Case "SKEWNESS"
								m_ResultDouble = m_TargetInput.Statistic(DistributionStatistic.Skewness, Double.NaN)

							Case "KURTOSIS"
								m_ResultDouble = m_TargetInput.Statistic(DistributionStatistic.Kurtosis, Double.NaN)

							' RANGE is answered by the ScalingFactor statistic of the input.
							Case "RANGE"
								m_ResultDouble = m_TargetInput.Statistic(DistributionStatistic.ScalingFactor, Double.NaN)

							Case "PERCENTILE", "PTOX" ' The Excel v4 functions RiskPercentile and RiskPtoX are deprecated but we may still need to update formatting for them.
								m_ResultDouble = m_TargetInput.Statistic(DistributionStatistic.Percentile, m_Percentile.Invoke())

							Case "PERCENTILED", "QTOX" ' The Excel v4 functions RiskPercentileD and RiskQtoX are deprecated but we may still need to update formatting for them.
								' The D and Q forms count from the top of the distribution. An
								' argument of 0.1 asks for the 0.9 percentile.
								m_ResultDouble = m_TargetInput.Statistic(DistributionStatistic.Percentile, 1.0 - m_Percentile.Invoke())

							Case "TARGET", "XTOP" ' The Excel v4 function RiskXtoP is deprecated but we may still need to update formatting for it.
								' Here the argument is an x value and the result is its cumulative
								' probability from XtoP.
								m_ResultDouble = m_TargetInput.XtoP(m_Percentile.Invoke())

							Case "TARGETD", "XTOQ"
								' This is the complement of XtoP. If XtoP returns 0.3 for the
								' given x, the result is 0.7.
								m_ResultDouble = 1.0 - m_TargetInput.XtoP(m_Percentile.Invoke())

							Case "XTOY"
								m_ResultDouble = m_TargetInput.XtoY(m_Percentile.Invoke())

							Case Else
								Throw New ArgumentOutOfRangeException(NameOf(FunctionName))
						End Select
					Else
						' Caught just below, so a missing target input surfaces as NaN.
						Throw New ArgumentNullException("TargetInput")
					End If
				Else
					Return Double.NaN
				End If
				Return m_ResultDouble
			Catch ex As Exception
				Return Double.NaN
			End Try
		End Get
	End Property

	''' <summary>
	''' Formats the statistic with the target input's NumberFormatter, so the text follows that
	''' input's number style. The target is resolved exactly as in Value, and Value is recomputed
	''' for each call. Any failure, a non-theoretical category, or empty text from a formatter
	''' becomes the localized error text.
	''' </summary>
	Public ReadOnly Property FormattedValue() As String
		Get
			Try
				Dim m_ResultString As String
				If Category = StatFunctionCategory.Theoretical Then
					Dim m_TargetInput As ModelInput = Nothing
					If TargetCell IsNot Nothing Then
						Dim m_TargetIndexEnumerable As IEnumerable(Of Integer) = Context.ModelScan.GetModelIndicesByCell(TargetCell, RiskFunctionType.Input, 0)
						' As in Value, embedded items are removed before the last index is
						' taken, so the formatter comes from the same input as the
						' statistic.
						If m_TargetIndexEnumerable.Count = 1 Then
							m_TargetInput = Context.ModelScan.GetModelInput(m_TargetIndexEnumerable.First())
						ElseIf m_TargetIndexEnumerable.Count > 1 Then
							m_TargetIndexEnumerable = Context.ModelScan.RemoveEmbeddedItems(m_TargetIndexEnumerable, RiskFunctionType.Input)
							m_TargetInput = Context.ModelScan.GetModelInput(m_TargetIndexEnumerable.Last())
						End If
					ElseIf TargetName(False) IsNot Nothing Then
						m_TargetInput = Context.ModelScan.GetModelInput(TargetName(False), False)
					End If
					If m_TargetInput IsNot Nothing Then
						' The cases mirror those in Value, and any name not handled there throws
						' in the same way.
						Select Case GetFunctionNameWithoutPrefix(FunctionName).ToUpperInvariant()
							Case "MIN"
								m_ResultString = m_TargetInput.NumberFormatter.FormatStatistic(Value, DistributionStatistic.Minimum, True)

							Case "MAX"
								m_ResultString = m_TargetInput.NumberFormatter.FormatStatistic(Value, DistributionStatistic.Maximum, True)

							Case "MEAN"
								m_ResultString = m_TargetInput.NumberFormatter.FormatStatistic(Value, DistributionStatistic.Mean, True)

							Case "MODE"
								m_ResultString = m_TargetInput.NumberFormatter.FormatStatistic(Value, DistributionStatistic.Mode, True)

							Case "MEDIAN"
								m_ResultString = m_TargetInput.NumberFormatter.FormatStatistic(Value, DistributionStatistic.Median, True)

							Case "STDDEV"
								m_ResultString = m_TargetInput.NumberFormatter.FormatStatistic(Value, DistributionStatistic.StdDeviation, True)

							Case "VARIANCE"
								m_ResultString = m_TargetInput.NumberFormatter.FormatStatistic(Value, DistributionStatistic.Variance, True)

							Case "SKEWNESS"
								m_ResultString = m_TargetInput.NumberFormatter.FormatStatistic(Value, DistributionStatistic.Skewness, True)

							Case "KURTOSIS"
								m_ResultString = m_TargetInput.NumberFormatter.FormatStatistic(Value, DistributionStatistic.Kurtosis, True)

							Case "RANGE"
								m_ResultString = m_TargetInput.NumberFormatter.FormatStatistic(Value, DistributionStatistic.ScalingFactor, True)

							Case "PERCENTILE", "PTOX", "PERCENTILED", "QTOX" ' The Excel v4 functions RiskPtoX and RiskQtoX are deprecated but we may still need to update formatting for them.
								' All four percentile forms format as the Percentile statistic,
								' because the result is a value of the input, not a probability.
								m_ResultString = m_TargetInput.NumberFormatter.FormatStatistic(Value, DistributionStatistic.Percentile, True)

							Case "TARGET", "XTOP", "TARGETD", "XTOQ" ' We ignore trial-by-trial formatting here because whether we should match what is in the cell has not been purposefully decided yet.
								' These results are probabilities, so they are shown as percentile
								' labels, not in the input's number style.
								m_ResultString = FormatUtil.FormatPercentileLabel(Value, False)

							Case "XTOY"
								' XtoY is shown as a plain number with four decimals in the
								' context's language.
								m_ResultString = FormatUtil.FormatSimpleValue(Value, False, Context.Language, "N4", False, False)

							Case Else
								Throw New ArgumentOutOfRangeException(NameOf(FunctionName))
						End Select
					Else
						Throw New ArgumentNullException("TargetInput")
					End If
				Else
					' Left as Nothing on purpose, so the check below throws and non-theoretical
					' functions fall through to the error text.
					m_ResultString = Nothing
				End If
				If String.IsNullOrEmpty(m_ResultString) Then Throw New InvalidOperationException()
				Return m_ResultString
			Catch ex As Exception
				Return Context.CommonString(CommonString.AttainmentViewValue_Error, Nothing, Nothing, Nothing)
			End Try
		End Get
	End Property


	''' <summary>
	''' Produces the function's cell address, then ": ", then the local formula text. It is meant
	''' for diagnostics and lists.
	''' </summary>
	Public Overrides Function ToString() As String
		Return ExcelCellAddressDisplayText(ExcelCellAddressQualification.AutoWorkbook) & ": " & LocalFunction
	End Function

	''' <summary>
	''' Text that can stand in for the function call inside a formula. The function is evaluated in
	''' its cell and the result is kept when it is usable. If evaluation gives Nothing or the
	''' localized value-error text, the static value of the argument is used instead. If that also
	''' fails, the text is today's date when date formatting applies, otherwise "0".
	''' </summary>
	Public Function ReplacementText() As String
		Dim m_UseDateFormatting As Boolean = UseDateFormatting
		Dim m_Formula As String = ModelScan.EvaluateFormula(Context, Cell, LocalFunction, True)
		Dim m_ReplacementText As String
		If (m_Formula Is Nothing) OrElse (m_Formula = Context.ExcelLocalization.ValueErrorText) Then
			Try
				' Only static text or a static number is accepted as the argument value. Anything
				' else throws and reaches the fallback below.
				m_ReplacementText = FlexibleValue.CreateFromExcelLocalFunctionArgument(Context, Cell, LocalFunction, (FlexibleValueAllowedType.StaticText Or FlexibleValueAllowedType.StaticNumber)).Resolve(True).ExcelLocalArgument(Cell, True)
			Catch ex As Exception
				If m_UseDateFormatting Then
					m_ReplacementText = New FlexibleValue(Context, Today, Nothing).ExcelLocalArgument(Cell, True)
				Else
					m_ReplacementText = "0"
				End If
			End Try
		Else
			' A numeric result in a date-formatted context is an OLE Automation date serial, so it
			' is turned back into a date argument instead of left as a bare number.
			If IsNumeric(m_Formula) AndAlso (m_UseDateFormatting = True) Then
				m_ReplacementText = New FlexibleValue(Context, Date.FromOADate(CDbl(m_Formula)), Nothing).ExcelLocalArgument(Cell, True)
			Else
				m_ReplacementText = m_Formula
			End If
		End If
		Return m_ReplacementText
	End Function


	''' <summary>
	''' Strips "RISKTHEO" when the name starts with it in any case, otherwise the first four
	''' characters. "RiskTheoMean" gives "Mean" and "RiskXtoP" gives "XtoP". A name shorter than
	''' four characters makes Substring throw. Casing is kept, so callers compare with
	''' ToUpperInvariant.
	''' </summary>
	Friend Shared Function GetFunctionNameWithoutPrefix(ByVal p_FunctionName As String) As String
		Dim m_Prefix As String
		If p_FunctionName.ToUpperInvariant().StartsWith("RISKTHEO") = True Then
			m_Prefix = "RISKTHEO"
		Else
			m_Prefix = "RISK"
		End If
		Return p_FunctionName.Substring(m_Prefix.Length)
	End Function

	''' <summary>
	''' Every key is looked up under the ModelDocumentInsights category with a "ModelStatFunction_"
	''' prefix, so "PtoX" reads the entry "ModelStatFunction_PtoX". Up to four substitution
	''' arguments are passed through.
	''' </summary>
	Protected Shared Function GetResourceString(ByVal p_Context As RiskContext, ByVal p_PartialResourceKey As String, Optional ByVal p_SubstitutionArg0 As String = Nothing, Optional ByVal p_SubstitutionArg1 As String = Nothing, Optional ByVal p_SubstitutionArg2 As String = Nothing, Optional ByVal p_SubstitutionArg3 As String = Nothing) As String
		Return p_Context.ResourceString(LocalizedStringCategory.ModelDocumentInsights, "ModelStatFunction_" & p_PartialResourceKey, p_SubstitutionArg0, p_SubstitutionArg1, p_SubstitutionArg2, p_SubstitutionArg3)
	End Function

	''' <summary>
	''' Builds the localized display label for a risk function from its name and the argument values
	''' resolved against p_Cell. Argument indices are fixed per function, starting at 1. A missing
	''' or unconvertible argument, or an unknown type code, throws. That is caught at the end, and
	''' the label falls back to the function name without its prefix.
	''' </summary>
	Friend Shared Function GetLocalizedName(ByVal p_Context As RiskContext, ByVal p_RiskFunction As ParsedExcelFormula.RiskFunction, ByVal p_Cell As Excel.Range) As String
		Dim m_Arguments() As ParsedExcelFormula.[Function].Argument = p_RiskFunction.Arguments
		Dim m_FunctionNameWithoutPrefix As String = GetFunctionNameWithoutPrefix(p_RiskFunction.Name)

		Try
			Select Case m_FunctionNameWithoutPrefix.ToUpperInvariant()
				Case "CIMEAN"
					' Format "P2" renders the confidence level as a percentage with two decimals,
					' e.g. 0.95 as 95.00 followed by the culture's percent sign.
					Dim m_ConfidenceInterval As String = Format(FlexibleValue.ConvertFromRiskFunctionArgument(p_Context, m_Arguments(1), p_Cell, True).ValueAsDouble, "P2")
					' A call with no third argument counts as the lower bound. Otherwise the third
					' argument's boolean value decides.
					Dim m_LowerFlag As Boolean = m_Arguments.Length <= 2 OrElse FlexibleValue.ConvertFromRiskFunctionArgument(p_Context, m_Arguments(2), p_Cell, True).ValueAsBoolean()
					If m_LowerFlag = True Then
						Return GetResourceString(p_Context, "CIMean_Lower", m_ConfidenceInterval)
					Else
						Return GetResourceString(p_Context, "CIMean_Upper", m_ConfidenceInterval)
					End If

				Case "CORREL"
					Dim m_RiskModelObject As String = FlexibleValue.ConvertFromRiskFunctionArgument(p_Context, m_Arguments(1), p_Cell, False).DefiningText
					' Correlation type codes: 1 selects the Pearson label and 2 the Spearman
					' label. Any other code throws and ends in the fallback name.
					Dim m_CorrelationType As Integer = CInt((FlexibleValue.ConvertFromRiskFunctionArgument(p_Context, m_Arguments(2), p_Cell, True)).ValueAsInteger)
					Select Case m_CorrelationType
						Case 1
							' Pearson
							Return GetResourceString(p_Context, "Correl_Pearson", m_RiskModelObject)

						Case 2
							' Spearman
							Return GetResourceString(p_Context, "Correl_Spearman", m_RiskModelObject)

						Case Else
							Throw New ArgumentOutOfRangeException("CorrelationType")
					End Select

				Case "DATA"
					Dim m_DataRank As Integer = CInt(FlexibleValue.ConvertFromRiskFunctionArgument(p_Context, m_Arguments(1), p_Cell, True).ValueAsInteger())
					' For a function entered in an array block, the rank argument is offset by the
					' cell's position reported by XLRange.CellPositionInRange. Each cell of the
					' block therefore gets its own rank in the label.
					If (p_Cell IsNot Nothing) AndAlso CBool(p_Cell.HasArray) Then
						m_DataRank += XLRange.CellPositionInRange(p_Cell.CurrentArray, p_Cell)
					End If
					Return GetResourceString(p_Context, "Data", m_DataRank.ToString("N0"))

				Case "PERCENTILE", "PTOX"
					Dim m_Percentile As String = FormatUtil.FormatPercentileLabel(FlexibleValue.ConvertFromRiskFunctionArgument(p_Context, m_Arguments(1), p_Cell, True).ValueAsDouble, False)
					Return GetResourceString(p_Context, "PtoX", m_Percentile)

				Case "PERCENTILED", "QTOX"
					Dim m_Percentile As String = FormatUtil.FormatPercentileLabel(FlexibleValue.ConvertFromRiskFunctionArgument(p_Context, m_Arguments(1), p_Cell, True).ValueAsDouble, False)
					Return GetResourceString(p_Context, "QtoX", m_Percentile)

				Case "TARGET", "XTOP"
					' Target and XtoY values use plain Double.ToString in the current culture,
					' without percentile formatting, because they are x values, not probabilities.
					Dim m_RiskTargetValue As String = FlexibleValue.ConvertFromRiskFunctionArgument(p_Context, m_Arguments(1), p_Cell, True).ValueAsDouble().ToString()
					Return GetResourceString(p_Context, "XtoP", m_RiskTargetValue)

				Case "TARGETD", "XTOQ"
					Dim m_RiskTargetValue As String = FlexibleValue.ConvertFromRiskFunctionArgument(p_Context, m_Arguments(1), p_Cell, True).ValueAsDouble().ToString()
					Return GetResourceString(p_Context, "XtoQ", m_RiskTargetValue)

				Case "XTOY"
					Dim m_XtoYValue As String = FlexibleValue.ConvertFromRiskFunctionArgument(p_Context, m_Arguments(1), p_Cell, True).ValueAsDouble().ToString()
					Return GetResourceString(p_Context, "XtoY", m_XtoYValue)

				Case "SENSITIVITY"
					' Argument layout here: 1 is the number of points, 2 the sensitivity type code
					' (1 to 4), 3 the return code (1 to 7). Codes outside those ranges throw.
					Dim m_NumberOfPoints As Integer = CInt(FlexibleValue.ConvertFromRiskFunctionArgument(p_Context, m_Arguments(1), p_Cell, True).ValueAsInteger())
					Dim m_SensitivityPoints As String = m_NumberOfPoints.ToString("N0")
					Dim m_SensitivityType As Integer = CInt(FlexibleValue.ConvertFromRiskFunctionArgument(p_Context, m_Arguments(2), p_Cell, True).ValueAsInteger())
					Dim m_SensitivityReturn As Integer = CInt(FlexibleValue.ConvertFromRiskFunctionArgument(p_Context, m_Arguments(3), p_Cell, True).ValueAsInteger())
					Dim m_SensitivityTypeString As String
					' Type codes map to tornado display formats: 1 regression coefficients, 2
					' regression mapped values, 3 correlation coefficients, 4 contribution to
					' variance.
					Select Case m_SensitivityType
						Case 1
							m_SensitivityTypeString = EnumText.SensitivityTornadoFormat(p_Context, SensitivityTornadoFormat.RegressionCoefficients, False)

						Case 2
							m_SensitivityTypeString = EnumText.SensitivityTornadoFormat(p_Context, SensitivityTornadoFormat.RegressionMappedValues, False)

						Case 3
							m_SensitivityTypeString = EnumText.SensitivityTornadoFormat(p_Context, SensitivityTornadoFormat.CorrelationCoefficients, False)

						Case 4
							m_SensitivityTypeString = EnumText.SensitivityTornadoFormat(p_Context, SensitivityTornadoFormat.ContributionToVariance, False)

						Case Else
							Throw New ArgumentOutOfRangeException("SensitivityType")
					End Select

					Select Case m_SensitivityReturn
						Case 1
							' InputName
							Return GetResourceString(p_Context, "Sensitivity_InputName", m_SensitivityPoints, m_SensitivityTypeString)

						Case 2
							' Coefficient
							Return GetResourceString(p_Context, "Sensitivity_Coefficient", m_SensitivityPoints, m_SensitivityTypeString)

						Case 3
							' EquationCoefficient
							Return GetResourceString(p_Context, "Sensitivity_EquationCoefficient", m_SensitivityPoints, m_SensitivityTypeString)

						Case 4
							' EquationConstant
							Return GetResourceString(p_Context, "Sensitivity_EquationConstant", m_SensitivityPoints, m_SensitivityTypeString)

						Case 5
							' RSquared
							Return GetResourceString(p_Context, "Sensitivity_RSquared", m_SensitivityPoints, m_SensitivityTypeString)

						Case 6
							' SCVF
							Return GetResourceString(p_Context, "Sensitivity_SCVF", m_SensitivityPoints, m_SensitivityTypeString)

						Case 7
							' SCVO
							Return GetResourceString(p_Context, "Sensitivity_SCVO", m_SensitivityPoints, m_SensitivityTypeString)

						Case Else
							Throw New ArgumentOutOfRangeException("SensitivityReturnType")
					End Select

				Case "SENSITIVITYDA"
					' Only the type code at argument 2 is read. The label has no point count or
					' return code.
					Dim m_SensitivityType As Integer = CInt(FlexibleValue.ConvertFromRiskFunctionArgument(p_Context, m_Arguments(2), p_Cell, True).ValueAsInteger())
					Dim m_SensitivityTypeString As String
					Select Case m_SensitivityType
						Case 1
							m_SensitivityTypeString = EnumText.SensitivityTornadoFormat(p_Context, SensitivityTornadoFormat.RegressionCoefficients, False)

						Case 2
							m_SensitivityTypeString = EnumText.SensitivityTornadoFormat(p_Context, SensitivityTornadoFormat.RegressionMappedValues, False)

						Case 3
							m_SensitivityTypeString = EnumText.SensitivityTornadoFormat(p_Context, SensitivityTornadoFormat.CorrelationCoefficients, False)

						Case 4
							m_SensitivityTypeString = EnumText.SensitivityTornadoFormat(p_Context, SensitivityTornadoFormat.ContributionToVariance, False)

						Case Else
							Throw New ArgumentOutOfRangeException("SensitivityType")
					End Select
					Return GetResourceString(p_Context, "SensitivityDA", m_SensitivityTypeString)

				Case "SENSITIVITYSTATCHANGE"
					' Argument layout here: 2 is the number of points, 4 the statistic code, 5 the
					' percentile, 6 the return code (1 to 3). Argument 5 is converted even when
					' the statistic is not a percentile, so it must still be convertible to a
					' number.
					Dim m_NumberOfPoints As Integer = CInt(FlexibleValue.ConvertFromRiskFunctionArgument(p_Context, m_Arguments(2), p_Cell, True).ValueAsInteger())
					Dim m_SensitivityPoints As String = m_NumberOfPoints.ToString("N0")
					Dim m_SensitivityType As Integer = CInt(FlexibleValue.ConvertFromRiskFunctionArgument(p_Context, m_Arguments(4), p_Cell, True).ValueAsInteger())
					Dim m_Percentile As String = FormatUtil.FormatPercentileLabel(FlexibleValue.ConvertFromRiskFunctionArgument(p_Context, m_Arguments(5), p_Cell, True).ValueAsDouble, False)
					Dim m_SensitivityReturn As Integer = CInt(FlexibleValue.ConvertFromRiskFunctionArgument(p_Context, m_Arguments(6), p_Cell, True).ValueAsInteger())
					Dim m_StatisticString As String
					' Only statistic codes 1 (mean), 9 (mode) and 10 (percentile) are recognized.
					' The percentile form appends the formatted percentile in parentheses.
					Select Case m_SensitivityType
						Case 1
							m_StatisticString = EnumText.DistributionStatistic(p_Context, DistributionStatistic.Mean, False)

						Case 9
							m_StatisticString = EnumText.DistributionStatistic(p_Context, DistributionStatistic.Mode, False)

						Case 10
							m_StatisticString = EnumText.DistributionStatistic(p_Context, DistributionStatistic.Percentile, False) & " (" & m_Percentile & ")"

						Case Else
							Throw New ArgumentOutOfRangeException("SensitivityType")
					End Select
					Select Case m_SensitivityReturn
						Case 1
							' InputName
							Return GetResourceString(p_Context, "SensitivityStatChange_InputName", m_SensitivityPoints, m_StatisticString)

						Case 2
							' Minimum
							Return GetResourceString(p_Context, "SensitivityStatChange_Minimum", m_SensitivityPoints, m_StatisticString)

						Case 3
							' Maximum
							Return GetResourceString(p_Context, "SensitivityStatChange_Maximum", m_SensitivityPoints, m_StatisticString)

						Case Else
							Throw New ArgumentOutOfRangeException("SensitivityReturnType")
					End Select

				Case "SENSITIVITYSTATCHANGEDA"
					' In this form the statistic code sits at argument 3 and the percentile at
					' argument 4, one position earlier than in SensitivityStatChange.
					Dim m_SensitivityType As Integer = CInt(FlexibleValue.ConvertFromRiskFunctionArgument(p_Context, m_Arguments(3), p_Cell, True).ValueAsInteger())
					Dim m_Percentile As String = FormatUtil.FormatPercentileLabel(FlexibleValue.ConvertFromRiskFunctionArgument(p_Context, m_Arguments(4), p_Cell, True).ValueAsDouble, False)
					Dim m_StatisticString As String
					Select Case m_SensitivityType
						Case 1
							m_StatisticString = EnumText.DistributionStatistic(p_Context, DistributionStatistic.Mean, False)

						Case 9
							m_StatisticString = EnumText.DistributionStatistic(p_Context, DistributionStatistic.Mode, False)

						Case 10
							m_StatisticString = EnumText.DistributionStatistic(p_Context, DistributionStatistic.Percentile, False) & " (" & m_Percentile & ")"

						Case Else
							Throw New ArgumentOutOfRangeException("SensitivityType")
					End Select
					Return GetResourceString(p_Context, "SensitivityStatChangeDA", m_StatisticString)

				Case "KURTOSIS"
					Return EnumText.DistributionStatistic(p_Context, DistributionStatistic.Kurtosis, False)

				Case "MAX"
					Return EnumText.DistributionStatistic(p_Context, DistributionStatistic.Maximum, False)

				Case "MEAN"
					Return EnumText.DistributionStatistic(p_Context, DistributionStatistic.Mean, False)

				Case "MIN"
					Return EnumText.DistributionStatistic(p_Context, DistributionStatistic.Minimum, False)

				Case "MODE"
					Return EnumText.DistributionStatistic(p_Context, DistributionStatistic.Mode, False)

				Case "SKEWNESS"
					Return EnumText.DistributionStatistic(p_Context, DistributionStatistic.Skewness, False)

				Case "STDDEV"
					Return EnumText.DistributionStatistic(p_Context, DistributionStatistic.StdDeviation, False)

				Case "VARIANCE"
					Return EnumText.DistributionStatistic(p_Context, DistributionStatistic.Variance, False)

				Case "RANGE"
					' RANGE is labelled with the ScalingFactor statistic text, matching how Value
					' computes it.
					Return EnumText.DistributionStatistic(p_Context, DistributionStatistic.ScalingFactor, False)

				Case Else
					' Any other name is looked up directly as a resource key, e.g. a stripped name
					' "Foo" reads "ModelStatFunction_Foo".
					Return GetResourceString(p_Context, m_FunctionNameWithoutPrefix)

			End Select
		Catch ex As Exception
			' Keeps the original casing, so a failing "RiskTheoMean" call is labelled "TheoMean"
			' only if it lacked the RISKTHEO prefix; with the prefix it becomes "Mean".
			Return m_FunctionNameWithoutPrefix
		End Try
	End Function


	''' <summary>
	''' Reads Arguments(1) as a Double and gives NaN when the resolved value is not numeric, the
	''' same rule as the lambda in Value.
	''' </summary>
	Private ReadOnly Property Percentile() As Double
		Get
			Dim m_Percentile As Double = Double.NaN
			Dim m_FlexibleValue As FlexibleValue = FlexibleValue.ConvertFromRiskFunctionArgument(Context, RiskFunction.Arguments(1), Cell, True)
			If m_FlexibleValue.Type = BasicValueType.Double Then
				m_Percentile = m_FlexibleValue.ValueAsDouble
			End If
			Return m_Percentile
		End Get
	End Property

	''' <summary>
	''' Supplied by derived classes to report whether the function refers to more than one target.
	''' </summary>
	Public MustOverride ReadOnly Property TargetIsMultiple() As Boolean

End Class
