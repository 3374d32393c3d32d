Imports Galvator.DT.Core
Imports Galvator.DT.Native
Imports Galvator.DT.XLUtil
Imports Galvator.DT.ParseExcelFormula
Imports Galvator.DT.Simulation.Excel
Imports Galvator.DT.Graphing
Imports Excel = Microsoft.Office.Interop.Excel
Imports System.Drawing
''' <summary>
''' Describes one model input.
''' </summary>
Public MustInherit Class ModelInput
   ''' <summary>
   ''' Entries are keyed by member name and can hold Nothing, so presence is tested with
   ''' ContainsKey or TryGetValue rather than a null check.
   ''' </summary>
   Protected m_CachedData As New Dictionary(Of String, Object)
	Protected m_StringServer As StringServer
	Public Const SAMPLE_SIZE As Integer = 1000
	''' <summary>Constructor.</summary>
	Public Sub New(p_Context As RiskContext)
		_Context = p_Context
		m_StringServer = p_Context.CreateStringServer(LocalizedStringCategory.InputsOrOutputs, "ModelInput")
	End Sub
	''' <summary>Context for creation.</summary>
	Public Overloads ReadOnly Property Context() As RiskContext
		Get
			Return _Context
		End Get
	End Property
	Private ReadOnly _Context As RiskContext
	''' <summary>Root function name.</summary>
	''' <remarks>
	''' In the case of nested functions, this is the outermost function.
	''' </remarks>
	Public ReadOnly Property FunctionName As String
		Get
			' This takes the text before the first "(", uppercases and trims it, and drops a
			' leading "RISK". For example "RiskNormal(10,2)" gives "NORMAL". The name lists
			' below are compared against this stripped form.
			Return StringUtil.RemoveLeadingString(LocalFunction.Split({"("c}, 2)(0).ToUpper.Trim, "RISK")
		End Get
	End Property
	''' <summary>Tests for "editable distribution".</summary>
	Public ReadOnly Property EditableInUI As Boolean
		Get
			Return Not RiskFunctions.List(Context, RiskFunctions.Category.DistributionsNonEditableInUI).Contains(FunctionName, StringComparer.CurrentCultureIgnoreCase)
		End Get
	End Property
	''' <summary>Tests whether function is correlatable.</summary>
	Public ReadOnly Property Correlatable() As Boolean
		Get
			Return Not RiskFunctions.List(Context, RiskFunctions.Category.DistributionsNonCorrelatable).Contains(FunctionName, StringComparer.CurrentCultureIgnoreCase)
		End Get
	End Property
	''' <summary>Distribution definition.</summary>
	Public ReadOnly Property PDFDistribution() As Distribution
		Get
			Try
				Dim pdfd As Distribution = Nothing
         ' Inside a getter this yields the accessor name ("get_PDFDistribution"), so the cache
         ' key changes if the property is renamed. Keys must stay unique across members.
         Dim methodName As String = System.Reflection.MethodInfo.GetCurrentMethod.Name
         If m_CachedData.ContainsKey(methodName) Then
           pdfd = DirectCast(m_CachedData.Item(methodName), Distribution)
         Else
           ' If construction throws, nothing is cached and Nothing is returned. The next call
           ' therefore tries again.
           pdfd = New Distribution(PDFFunction)
           m_CachedData.Add(methodName, pdfd)
         End If
         Return pdfd
			Catch ex As Exception
				'  If this fails then just return nothing.
				Return Nothing
			End Try
		End Get
	End Property
	Public ReadOnly Property Definition As RiskDistributionDefinition
		Get
			Try
				Dim distDef As RiskDistributionDefinition = Nothing
         Dim methodName As String = System.Reflection.MethodInfo.GetCurrentMethod.Name
         If m_CachedData.ContainsKey(methodName) Then
           distDef = DirectCast(m_CachedData.Item(methodName), RiskDistributionDefinition)
         Else
           distDef = New RiskDistributionDefinition(Context, Me.Cell, Me.LocalFunction, True, Nothing, False)
           m_CachedData.Add(methodName, distDef)
         End If
         Return distDef
			Catch ex As Exception
				Return Nothing
			End Try
		End Get
	End Property
	''' <summary>Time series definition.</summary>
	Public ReadOnly Property TSDefinition() As TSDefinition
		Get
			Try
				' Only the first period (index 0) parses and caches the definition. Every
				' later period defers to that input, so the whole series shares one
				' definition.
				If Me.TimeSeriesIndex = 0 Then
					Dim tsd As TSDefinition = Nothing

           Dim methodName As String = System.Reflection.MethodInfo.GetCurrentMethod.Name
					If m_CachedData.ContainsKey(methodName) Then
             tsd = DirectCast(m_CachedData.Item(methodName), TSDefinition)
           Else
             Using formulaParser As New ParsedExcelFormula(Context.NativeContext, True, Me.LocalFunction)
               ' This may be Nothing when no time-series function is found. It is passed on as
               ' is.
               Dim riskFunction As ParsedExcelFormula.RiskFunction = formulaParser.RiskFunctions.FirstOrDefault(Function(func) func.Token.Types.HasFlag(ParsedExcelFormula.Token.TokenTypes.RiskTimeSeriesFunction))
               tsd = TSDefinition.DefinitionFromFormula(Context, Me.Cell, riskFunction)
             End Using
             m_CachedData.Add(methodName, tsd)
           End If

           Return tsd
				Else
					Return Context.ModelScan.GetModelInput(Me.FirstInputInTimeSeries).TSDefinition
				End If
			Catch ex As Exception
				Return Nothing
			End Try
		End Get
	End Property
	''' <summary>Thumbnail graph.</summary>
	Public ReadOnly Property ThumbnailGraph(Optional p_Size As Size = Nothing) As Bitmap
		Get
			Try
				' An omitted Size arrives as Size.Empty (0 x 0), which maps to the 100 x 65
				' default.
				If p_Size.IsEmpty Then p_Size = New Size(100, 65)
				If IsTimeSeries Then
           If TimeSeriesIndex = 0 Then
             Dim methodName As String = System.Reflection.MethodInfo.GetCurrentMethod.Name
             ' The key holds the size and period count, for example "100_65_12". A request with
             ' another size replaces the cached bitmap rather than adding a second one.
             Dim keyname As String = $"{p_Size.Width.ToString}_{p_Size.Height.ToString}_{Me.NumTimePeriods}"
             Dim cachedThumbnail As Bitmap = GetParameterizedCacheItem(Of Bitmap)(methodName, keyname)
             If cachedThumbnail IsNot Nothing Then Return cachedThumbnail

             Using g As SummaryTrendGraph = Graphs.TheoreticalTimeSeriesGraph(Context, Me, Me.NumTimePeriods, False, True)
               cachedThumbnail = g.ConstructBitmap(p_Size, True)
             End Using
             AddParameterizedCacheItem(cachedThumbnail, methodName, keyname)
             Return cachedThumbnail
           Else
             Return Context.ModelScan.GetModelInput(Me.FirstInputInTimeSeries).ThumbnailGraph(p_Size)
           End If
				Else
					' This throw is caught below and drawn as an error thumbnail, so the
					' getter reports failures as a bitmap rather than an exception.
					If IsRiskMakeInput Then Throw New GraphCalculationException(Context, GraphCalculationStatus.UngraphableRiskMakeInput)

           Using g As DistributionGraph = Graphs.TheoreticalDistributionGraph(Context, {Me}, True)
             Return g.ConstructBitmap(p_Size, True)
           End Using
         End If
			Catch ex As Exception
         ' Any failure, including an ungraphable RiskMakeInput, becomes a blank graph that shows
         ' the exception message.
         Using g As New DistributionGraph(GraphUsage.Unspecified, Nothing, Context) With {.CustomErrorText = ex.Message}
           Return g.ConstructBitmap(p_Size, True)
         End Using
       End Try
     End Get
	End Property
	''' <summary>Distribution statistic.</summary>
	Public ReadOnly Property Statistic(p_WhichStatistic As DistributionStatistic, Optional p_Percentile As Double = Double.NaN) As Double
		Get
       Try
         If IsTimeSeries Then
           If TSDefinition Is Nothing Then Return Double.NaN

           Select Case p_WhichStatistic
             ' Statistics are computed for all periods and indexed by this input's period. Each
             ' case regenerates them, and MinMaxDiff does so twice.
             Case DistributionStatistic.Minimum : Return TSDefinition.GenerateStatistics(NumTimePeriods, Nothing, Nothing).Min(TimeSeriesIndex)
             Case DistributionStatistic.Maximum : Return TSDefinition.GenerateStatistics(NumTimePeriods, Nothing, Nothing).Max(TimeSeriesIndex)
             Case DistributionStatistic.Mean : Return TSDefinition.GenerateStatistics(NumTimePeriods, Nothing, Nothing).Mean(TimeSeriesIndex)
             Case DistributionStatistic.Mode : Return TSDefinition.GenerateStatistics(NumTimePeriods, Nothing, Nothing).Mode(TimeSeriesIndex)
             ' The median is the single requested 0.5 percentile, hence Values(0).
             Case DistributionStatistic.Median : Return TSDefinition.GenerateStatistics(NumTimePeriods, {0.5}, Nothing).Percentiles.Values(0)(TimeSeriesIndex)
             Case DistributionStatistic.Skewness : Return TSDefinition.GenerateStatistics(NumTimePeriods, Nothing, Nothing).Skewness(TimeSeriesIndex)
             Case DistributionStatistic.Kurtosis : Return TSDefinition.GenerateStatistics(NumTimePeriods, Nothing, Nothing).Kurtosis(TimeSeriesIndex)
             Case DistributionStatistic.StdDeviation : Return TSDefinition.GenerateStatistics(NumTimePeriods, Nothing, Nothing).StdDevs(TimeSeriesIndex)
             Case DistributionStatistic.Variance : Return Math.Pow(TSDefinition.GenerateStatistics(NumTimePeriods, Nothing, Nothing).StdDevs(TimeSeriesIndex), 2)
             Case DistributionStatistic.Percentile : Return TSDefinition.GenerateStatistics(NumTimePeriods, {p_Percentile}, Nothing).Percentiles.Values(0)(TimeSeriesIndex)
             Case DistributionStatistic.Range : Return TSDefinition.GenerateStatistics(NumTimePeriods, Nothing, Nothing).Max(TimeSeriesIndex) - TSDefinition.GenerateStatistics(NumTimePeriods, Nothing, Nothing).Min(TimeSeriesIndex)
             Case Else : Return Double.NaN
           End Select
         Else
           ' Without a distribution, only What-If functions still give Min and Max, read from
           ' their second argument. Every other statistic is NaN.
           If PDFDistribution Is Nothing Then
             If IsWhatIfAnalysisFunction Then
               Select Case p_WhichStatistic
                 Case DistributionStatistic.Minimum : Return GetMinValue()
                 Case DistributionStatistic.Maximum : Return GetMaxValue()
               End Select
             End If
             Return Double.NaN
           End If

           Select Case p_WhichStatistic
             Case DistributionStatistic.Minimum : Return PDFDistribution.Minimum.StdValue
             Case DistributionStatistic.Maximum : Return PDFDistribution.Maximum.StdValue
             Case DistributionStatistic.Mean : Return PDFDistribution.Mean.StdValue
             Case DistributionStatistic.Mode : Return PDFDistribution.Mode.StdValue
             Case DistributionStatistic.Median : Return PDFDistribution.PToX(0.5)
             Case DistributionStatistic.Skewness : Return PDFDistribution.Skewness.StdValue
             Case DistributionStatistic.Kurtosis : Return PDFDistribution.Kurtosis.StdValue
             Case DistributionStatistic.StdDeviation : Return PDFDistribution.StdDeviation.StdValue
             Case DistributionStatistic.Variance : Return PDFDistribution.Variance.StdValue
             Case DistributionStatistic.Percentile : Return PDFDistribution.PToX(p_Percentile)
             Case DistributionStatistic.Range : Return PDFDistribution.Maximum.StdValue - PDFDistribution.Minimum.StdValue
             Case Else : Return Double.NaN
					End Select
				End If
			Catch ex As Exception
				Return Double.NaN
			End Try
		End Get
	End Property
	Public Overrides Function ToString() As String
		Return Me.ExcelCellAddressDisplayText(ExcelCellAddressQualification.AutoWorkbook) & ": " & Me.LocalFunction
	End Function
	''' <summary>Gives the model input a chance to create a distribution definition from scratch that can be edited in the dialog.</summary>
	Public Function ConstructEditableDefinition() As RiskDistributionDefinition
		Return New RiskDistributionDefinition(Context, Me.Cell, Me.LocalFunction, False, Nothing, False)
	End Function
	Public Function XtoP(x As Double) As Double
		If Not IsTimeSeries Then
       If PDFDistribution Is Nothing Then Return Double.NaN
       Return PDFDistribution.XToP(x)
     End If

     ' This is the cumulative probability of x for this input's period, taken from the single
     ' requested target.
     If TSDefinition IsNot Nothing Then Return TSDefinition.GenerateStatistics(NumTimePeriods, Nothing, {x}).Targets.Values(0)(TimeSeriesIndex)
     Return Double.NaN
   End Function
	Public Function XtoY(x As Double) As Double
		If Not IsTimeSeries Then
       If PDFDistribution Is Nothing Then Return Double.NaN
       Return PDFDistribution.XToY(x)
     End If

     'Otherwise, we can't handle this
     Return 0
   End Function
	''' <summary>
	''' Produces distribution number formatter from context-free number format, with some special handling for dates.
	''' </summary>
	''' <param name="p_ExcelNumberFormat">Excel number format.</param>
	''' <returns>Distribution number formatter.</returns>
	Protected Function GetDistributionFormatter(p_ExcelNumberFormat As String) As DistributionNumberFormatter
     ' This is the spread from the 1st to the 99th percentile. For example, percentiles of 2 and
     ' 98 give 96. It is NaN when either statistic fails.
     Dim maxmin As Double = Statistic(DistributionStatistic.Percentile, 0.99) - Statistic(DistributionStatistic.Percentile, 0.01)
		If UseDateFormatting Then
			Return New DistributionNumberFormatter(Context, maxmin, NumberFormatCategory.DateValue)
		Else
			Dim nf As New ParsedExcelNumberFormat(p_ExcelNumberFormat)
			Return New DistributionNumberFormatter(Context, maxmin, nf.Category, nf.CurrencySymbol, nf.CurrencySymbolAfterText)
		End If
	End Function
	''' <summary>
	''' Returns Range object with correlation data. Returns null if it cannot figure out how to get the range (it will try to guess defaults if given local
	''' address that isn't defined as a name).  This may throw in security contexts (if there is no Excel app or it doesn't allow plugins).
	''' </summary>
	Public Function GetCorrelationRange() As Excel.Range
     Dim methodName As String = System.Reflection.MethodInfo.GetCurrentMethod.Name
     ' A cached Nothing is returned straight away, so a failed lookup is not retried for this
     ' instance.
     If m_CachedData.ContainsKey(methodName) Then
       Return DirectCast(m_CachedData.Item(methodName), Excel.Range)
     End If

     Dim name As String = CorrelationName
		If String.IsNullOrEmpty(name) Then
       ' Together with Exit Function, this returns Nothing after caching the miss.
       GetCorrelationRange = Nothing
       m_CachedData.Add(methodName, Nothing)
       Exit Function
     End If

		Dim sheet As Excel.Worksheet = Me.Cell.Worksheet
     ' Lookup order is address text, then a sheet-level defined name, then a workbook-level one.
     ' A sheet-level name therefore wins over a workbook name of the same text.
     Dim result As Excel.Range = XLRange.FromUSEnglishString(name, sheet)
     If result Is Nothing Then
       result = XLWorksheet.DefinedNameGetRange(sheet, name)
       If result Is Nothing Then
         result = XLWorkbook.DefinedNameGetRange(sheet.Parent, name)
       End If
     End If

     m_CachedData.Add(methodName, result)
     Return result
   End Function
	Public Function GetTimeSeriesRange() As Excel.Range
		'  Fail if we're not time series
		If Not IsTimeSeries Then Return Nothing

		'  Get range of actual time period values from model (this excel range includes a value cell for
		'  every time period in the time series
     Dim methodName As String = System.Reflection.MethodInfo.GetCurrentMethod.Name
     If m_CachedData.ContainsKey(methodName) Then
       Return DirectCast(m_CachedData.Item(methodName), Excel.Range)
     Else
       Dim first As Integer = Me.FirstInputInTimeSeries
       Dim firstmodelinput As ModelInput = If(Me.TimeSeriesIndex = 0, Me, Context.ModelScan.GetModelInput(first))
       ' This relies on the inputs of one series having consecutive indices in ModelScan. For
       ' example, first index 10 with 5 periods gives the last input at 14. The count comes from
       ' the first input, not from Me.
       Dim lastmodelinput As ModelInput = Context.ModelScan.GetModelInput(first + firstmodelinput.NumTimePeriods - 1)
       Dim result As Excel.Range = Context.ExcelApplication.Range(firstmodelinput.Cell, lastmodelinput.Cell)
       m_CachedData.Add(methodName, result)
       Return result
     End If
   End Function

	''' <summary>
	''' Produces string for swap-with-value functionality.  This is a string that incorporates a value from the inputs into a formula.
	''' </summary>
	''' <returns>String with value for this variable.  The value is based on the distribution in the client's case, and is the old
	''' sim value in the editing case (most pre-6.0 versions of DTools swap-with-value incorrectly swapped with the current sim value in sim view).
	''' The replacement value is returned as a string with the number formatted according to the formatting option selected.
	''' </returns>
	Public Function ReplacementText() As String
		If Me.Cell Is Nothing Then Throw New InvalidOperationException("Cell not defined")

		If IsTimeSeries Then
       ' This is the mean of this input's period, converted to text.
       Return Statistic(DistributionStatistic.Mean)
     ElseIf IsRiskMakeInput Then
       'Preferentially extract the initial argument to RiskMakeInput.
       Try
         Using formulaParser As New ParsedExcelFormula(Context.NativeContext, True, Me.LocalFunction)
           Dim func As ParsedExcelFormula.RiskFunction = formulaParser.RiskFunctions.FirstOrDefault(Function(f) f.Token.Types.HasFlag(ParsedExcelFormula.Token.TokenTypes.RiskMakeInputFunction))
           If func IsNot Nothing AndAlso func.Arguments.Length > 0 Then
             Return func.Arguments(0).Text
           End If
         End Using
       Catch ex As Exception
         '  Fail silently.
       End Try
     End If
     ' RiskMakeInput falls through to here when parsing failed or there was no first argument.
     If IsWhatIfAnalysisFunction Then Return GetBaseValue().ToString

		Try
       'Assume that this is a distribution function (true, modulo RiskMakeInput which we catch above).
       '  This puts the value which is logic-free.
       Dim def As RiskDistributionDefinition = Me.Definition
       ' A static value takes precedence over any computed central value.
       If def.StaticValue IsNot Nothing Then
         Dim staticvl As String = def.StaticValue.ExcelLocalArgument(Cell)
         If def.StaticValue.Source = FlexibleValueSource.Formula Then staticvl = $"({staticvl})"
         Return staticvl '     parenthesize static value formulas to avoid syntax errors
       ElseIf def.Parameterization.DistributionType = FitLib.DistributionType.Compound Then
         ' Parameters(0) is the frequency and Parameters(1) the severity. The text is their
         ' product, for example 3 * 200 = 600. If either is NaN it becomes 0.
         Dim freq As Double = def.Parameters(0).Value.Resolve.ValueAsDouble
         Dim sev As Double = def.Parameters(1).Value.Resolve.ValueAsDouble
         Dim mplt As Double = If(Double.IsNaN(freq) OrElse Double.IsNaN(sev), 0, freq * sev)
         ' In date mode the number is read as an OLE Automation date serial.
         If def.Parameterization.DateMode Then Return New FlexibleValue(Context, Date.FromOADate(mplt)).ExcelLocalArgument(Cell)
         Return mplt.ToString
       Else
         ' The fallback order is mean, then mode, then 0, so some value is always produced.
         Dim x As Double = def.PDF.Mean.StdValue
         If Double.IsNaN(x) Then x = def.PDF.Mode.StdValue
         If Double.IsNaN(x) Then x = 0
         If def.Parameterization.DateMode Then Return New FlexibleValue(Context, Date.FromOADate(x)).ExcelLocalArgument(Cell)
         Return x.ToString
       End If
     Catch
       'If that doesn't work, just use the existing output formula.
       Dim use_date_formatting As Boolean = UseDateFormatting
       Dim replace_text As String = ModelScan.EvaluateFormula(Context, Cell, LocalFunction, True)
       If replace_text IsNot Nothing Then       'One-way tests might return nothing.
         If IsNumeric(replace_text) AndAlso use_date_formatting Then
           Return New FlexibleValue(Context, Date.FromOADate(CDbl(replace_text))).ExcelLocalArgument(Cell)
         Else
           Return replace_text
         End If
       End If
       ' With no evaluated value, date inputs fall back to today's date and all others to "0".
       If use_date_formatting Then
         Return New FlexibleValue(Context, Today).ExcelLocalArgument(Cell)
       End If
       Return "0"
     End Try
	End Function
	''' <summary>
	''' Returns true if this is a What-If multi/table test.
	''' </summary>
	Public ReadOnly Property IsWhatIfAnalysisFunction() As Boolean
		Get
			Return RiskFunctions.List(Context, RiskFunctions.Category.WhatIfAnalysisFunctions).Contains(
         FunctionName, StringComparer.CurrentCultureIgnoreCase)
		End Get
	End Property
	''' <summary>
	''' Returns true if shrink wrap can be safely applied to this specific model input.
	''' </summary>
	Public ReadOnly Property IsWhatIfAnalysisAllowed() As Boolean
		Get
       ' Locked inputs are never allowed, whatever their function.
       If Not HasLock Then
         If IsWhatIfAnalysisFunction Then Return True

         ' A parsed definition is allowed unless it is Compound or MakeInput. The names are
         ' compared without the "Risk" prefix.
         If Definition IsNot Nothing Then
           If FunctionName.Equals("Compound", StringComparison.InvariantCultureIgnoreCase) OrElse
             FunctionName.Equals("MakeInput", StringComparison.InvariantCultureIgnoreCase) Then Return False
           Return True
         End If

         If FunctionName.Equals("SimTable", StringComparison.InvariantCultureIgnoreCase) Then Return True
       End If
       Return False
		End Get
	End Property
	''' <summary>
	''' Returns true if this is a multi test.
	''' </summary>
	Public ReadOnly Property IsMultiWay() As Boolean
		Get
			Dim fn As String = Me.FunctionName
			' A name ending in "Multi", or exactly "VaryMultiTable", counts as multi-way.
			Return fn.EndsWith("Multi", StringComparison.InvariantCultureIgnoreCase) OrElse fn.Equals("VaryMultiTable", StringComparison.InvariantCultureIgnoreCase)
		End Get
	End Property
	''' <summary>
	''' Returns base value of a What-If multi/table input.  Assumes this is only called for multi/table functions.
	''' </summary>
	Public Function GetBaseValue() As Double
		Dim value As Double = Double.NaN
		Dim formula As String = PDFFunction
		If Not String.IsNullOrEmpty(formula) Then
       ' Only the first evaluated value is used. An empty formula leaves NaN.
       value = ModelScan.EvaluateFormula(Context, Me.Cell, formula, False, StaticValueType.CorrectedExpectedValue)(0)
		End If
		Return value
	End Function
	Private Function GetMinValue() As Double
		Try
			' The bound comes from the second argument. A single number is returned as is and
			' an array gives its extreme. Fewer than two arguments or any other type gives
			' NaN.
			If RiskFunction.Arguments.Length < 2 Then Return Double.NaN
			Dim formula As String = RiskFunction.Arguments(1).Text
			Dim value As FlexibleValue = FlexibleValue.CreateFromResolvedExcelLocalFunctionArgument(Context, Me.Cell, formula)
			If value Is Nothing Then Return Double.NaN
			Select Case value.Type
				Case BasicValueType.Double : Return value.ValueAsDouble
				Case BasicValueType.Array : Return value.ValueAsArray.Min
				Case Else : Return Double.NaN
			End Select
		Catch ex As Exception
		End Try
		Return Double.NaN
	End Function
	Private Function GetMaxValue() As Double
		Try
			If RiskFunction.Arguments.Length < 2 Then Return Double.NaN
			Dim formula As String = RiskFunction.Arguments(1).Text
			Dim value As FlexibleValue = FlexibleValue.CreateFromResolvedExcelLocalFunctionArgument(Context, Me.Cell, formula)
			If value Is Nothing Then Return Double.NaN
			Select Case value.Type
				Case BasicValueType.Double : Return value.ValueAsDouble
				Case BasicValueType.Array : Return value.ValueAsArray.Max
				Case Else : Return Double.NaN
			End Select
		Catch ex As Exception
		End Try
		Return Double.NaN
	End Function
   Public ReadOnly Property RiskMakeInputSnapshot As DataSnapshot
     Get
       Dim value As Object = Nothing
       ' TryGetValue counts a cached Nothing as a hit, so a snapshot that failed once is never
       ' rebuilt for this instance.
       If m_CachedData.TryGetValue("RiskMakeInputSnapshot", value) Then Return DirectCast(value, DataSnapshot)
       Dim snapshot As DataSnapshot = Nothing
       Try
         snapshot = MakeRiskMakeInputDataSnapshot()
       Catch ex As Exception
       End Try
       m_CachedData.Add("RiskMakeInputSnapshot", snapshot)
       Return snapshot
     End Get
   End Property
	''' <summary>
	''' Returns a DataSnapshot for the values of a RiskMakeInput function.
	''' </summary>
	Private Function MakeRiskMakeInputDataSnapshot() As DataSnapshot
		Context.DebugLog.WriteText("MakeRiskMakeInputDataSnapshot", True)

		Dim snapshot_handle As Long = 0
		Dim istate As InterfaceState = Nothing
		Try
       ' The interface state changed here is restored in Finally.
       istate = Galvator.DT.XLUtil.XLApplication.SetInterfaceState(Context.ExcelApplication, "", False, True, True, True, True, False)

       Dim simsettings As SimulationSettings = Context.SimulationSettings
       Dim i_histocnt As Short = 0
       Dim i_use_date_formatting As Integer = If(Me.UseDateFormatting, 1, 0)
       ' SAMPLE_SIZE (1000) values are drawn with property functions that do not affect the
       ' distribution removed. The cell address is passed in external A1 form.
       Dim x As Double() = ModelScan.EvaluateFormula(Context, Me.Cell, ParsedExcelFormula.RemoveNonPdfAffectingPropertyFunctions(Context.NativeContext, Me.Cell.Address(, , Excel.XlReferenceStyle.xlA1, True), True, Me.LocalFunction), True, simsettings.StdRecalcWithoutRiskStatic, SAMPLE_SIZE, True)
       ' An empty sample also passes All and returns Nothing, as does a sample of only NaN
       ' values.
       If x.All(Function(value) Double.IsNaN(value)) Then Return Nothing
       ' The Finally block deletes this native snapshot on every path, including the success path
       ' after the DataSnapshot has been built from it.
       snapshot_handle = RskLib.RSK7_SimResultsSnapshotCreateFromArrayNet(Context.HVars, x, i_histocnt, i_use_date_formatting)
			If snapshot_handle = 0 Then Return Nothing
			Return New DataSnapshot(snapshot_handle)
		Catch
			Return Nothing
		Finally
			If snapshot_handle <> 0 Then
				RskLib.RSK5_SimResultsSnapshotDelete(snapshot_handle)
				snapshot_handle = 0
			End If
			If istate IsNot Nothing Then
				istate.Restore(Context.ExcelApplication)
			End If
			' This runs on every path, including the early Return Nothing inside the Try, so
			' the log indentation stays balanced.
			Context.DebugLog.IndentSubtract()
		End Try
	End Function
	Public ReadOnly Property RiskCompoundSnapshot As DataSnapshot
     Get
       Dim value As Object = Nothing
       If m_CachedData.TryGetValue("RiskCompoundSnapshot", value) Then Return DirectCast(value, DataSnapshot)
       Dim snapshot As DataSnapshot = Nothing
       Try
         snapshot = MakeRiskCompoundDataSnapshot()
       Catch ex As Exception
       End Try
       m_CachedData.Add("RiskCompoundSnapshot", snapshot)
       Return snapshot
     End Get
   End Property
   ''' <summary>
   ''' Returns a DataSnapshot for the values of a RiskCompound function.
   ''' </summary>
   Private Function MakeRiskCompoundDataSnapshot() As DataSnapshot
		Context.DebugLog.WriteText("MakeRiskCompoundDataSnapshot", True)

		Dim frequency_value As Double = Double.NaN
     ' This is set by reference. NaN means the frequency stays a distribution rather than a fixed
     ' number.
     Dim modified_formula As String = CreateModifiedRiskCompoundFunction(frequency_value)
     If modified_formula Is Nothing Then
       Context.DebugLog.IndentSubtract()
       Return Nothing
     End If

     ' The cell is rewritten only for the length of the snapshot, and Finally puts this formula
     ' back even on failure. When no modified formula can be built, the cell is never touched.
     Dim i_original_formula As String = XLRange.GetFormulaXLocal(Context, Me.Cell)
     Dim i_snapshot_handle As Long = 0
     Try
       XLRange.SetFormulaXLocal(Context, Me.Cell, modified_formula)

       ' These names must match the ones given to the rebuilt definitions in
       ' CreateModifiedRiskCompoundFunction. "~XX2" is passed only while the frequency is still a
       ' distribution (NaN); a fixed frequency is passed as a number instead.
       i_snapshot_handle = Dtools.GenerateSnapshotFromRiskCompound("~XX1", If(Double.IsNaN(frequency_value), "~XX2", Nothing),
         "~XX3", frequency_value, SAMPLE_SIZE)

       If i_snapshot_handle = 0 Then Return Nothing

       Return New DataSnapshot(i_snapshot_handle)
		Catch
			Return Nothing
		Finally
       If i_snapshot_handle <> 0 Then
         RskLib.RSK5_SimResultsSnapshotDelete(i_snapshot_handle)
         i_snapshot_handle = 0
       End If
			XLRange.SetFormulaXLocal(Context, Me.Cell, i_original_formula)
			Context.DebugLog.IndentSubtract()
		End Try
	End Function
   Private Function ResolveRiskCompoundArgument(p_Value As FlexibleValue, p_NonDistributionsAllowed As Boolean) As String
     If p_Value Is Nothing Then Return Nothing
     Select Case p_Value.Source
       Case FlexibleValueSource.Value
         '  This has to be a constant expected value (if p_NonDistributionsAllowed is true)
         If Not p_NonDistributionsAllowed Then Return Nothing
         Return p_Value.ValueAsDouble.ToString
       Case FlexibleValueSource.Range
         '  Get the referenced cell
         Dim pr As Excel.Range = p_Value.ValueAsRange
         Dim formula As String = pr.FormulaLocal
         Dim pp As New ModelFormula(Context, pr, formula)
         Dim pf As String = pp.LocalFormula.ToUpper.Trim
         If pp.Inputs.Count = 0 Then
           '  This must be a locked distribution with constants, and only constants, as inputs (if p_NonDistributionsAllowed is true).
           If Not p_NonDistributionsAllowed Then Return Nothing
           ' A cell with no inputs is taken at its current value. A value that is not numeric
           ' makes CDbl throw, which the caller's Try turns into Nothing.
           Return CStr(CDbl(pr.Value))
         ElseIf pp.Inputs.Count > 1 Then
           '  We'll assume not
           Return Nothing
         End If
         '  Check whether the whole formula is just a simple input distribution
         Dim pr_range As TextSegment = pp.Inputs(0).FormulaSegment
         ' The precedent cell's formula still starts with "=", so a pure input begins at offset 1
         ' and covers all the rest. For example "=RiskPoisson(4)" has length 15, and its input
         ' segment has start 1 and length 14.
         If pr_range.Start <> 1 Or pr_range.Length <> pf.Length - 1 Then
           '  Fail
           Return Nothing
         End If
         '  OK, we're pointing at a pure distribution
         Return pp.Inputs(0).LocalFunction
       Case FlexibleValueSource.Formula
         '  Remove leading at-sign
         Dim formula As String = StringUtil.RemoveLeadingString(p_Value.DefiningText, "@")
         Dim pf As New ModelFormula(Context, Me.Cell, formula)
         If pf.Inputs.Count = 0 Then
           '  A constant here (only if p_NonDistributionsAllowed is true).
           If Not p_NonDistributionsAllowed Then Return Nothing
           Return p_Value.ValueAsDouble.ToString
         End If
         If pf.Inputs.Count > 1 Then Return Nothing
         '  Make sure the entire formula is this one input
         Dim pv_range As TextSegment = pf.Inputs(0).FormulaSegment
         ' Here the "@" has been stripped and there is no "=", so the single input must start at
         ' 0 and span the whole formula text.
         If pv_range.Start <> 0 Or pv_range.Length <> formula.Length Then Return Nothing
         '  It is!
         Return pf.Inputs(0).LocalFunction
       Case Else
         Return Nothing
     End Select
   End Function
   ''' <summary>
   ''' Creates a RiskCompound function with a nominal frequency and severity for use in simulating the
   ''' referenced cell as if it were a RiskCompound(). If the Frequency and/or Severity arguments are
   ''' referenced cells themselves they will each be replaced with a unique distribution stub that can be resolved
   ''' using a RiskPtoX() function or similar for the two components because simulated worksheet values for stubs
   ''' are always U/[0-1].
   ''' </summary>
   ''' <param name="p_FixedFrequencyValue">
   ''' Nominal frequency value that can be provided to the RiskCompound() function if needed because the 
   ''' Frequency argument directly referenced constants (or their equivalents) or was an input locked to a constant.
   ''' Also applies when the input is actually a RiskCompound function. It may also be the case that the rather
   ''' esoteric Frequency argument is locked or constant-only but not of numerical type in which case this returned
   ''' value is still Double.NaN.
   ''' </param>
   ''' <returns>Appropriately modified function with stubs or Nothing.</returns>
   Private Function CreateModifiedRiskCompoundFunction(ByRef p_FixedFrequencyValue As Double) As String
		Try
			'  Get the distribution definition
       If Me.Cell Is Nothing Then Return Nothing
       Dim myDef As RiskDistributionDefinition = Me.ConstructEditableDefinition()
       If myDef Is Nothing Then Return Nothing

       'Resolve Frequency argument
       Dim freqStr As String = ResolveRiskCompoundArgument(myDef.Parameters(0).Value, True)
       If freqStr Is Nothing Then Return Nothing

       Dim freqDef As RiskDistributionDefinition = Nothing
       ' A numeric frequency is used directly and no definition is built for it.
       If IsNumeric(freqStr) Then            'Constant so store and forget
         p_FixedFrequencyValue = CDbl(freqStr)
       Else
         'constant and locked values or distributions are resolved to nominal value, otherwise NaN for private unresolved reference
         freqDef = New RiskDistributionDefinition(Context, Me.Cell, freqStr, False, Nothing, False)
         ' A locked frequency resolves in this order: lock value, then static value, then PDF
         ' mean. Date values become OLE Automation serials. An unlocked frequency stays NaN.
         If freqDef.Lock Then
           Dim lockValue As FlexibleValue = freqDef.LockValue
           If lockValue Is Nothing Then
             If freqDef.StaticValue Is Nothing Then
               p_FixedFrequencyValue = freqDef.PDF.Mean.Value
             Else
               Dim resolvedValue As FlexibleValue = freqDef.StaticValue.Resolve
               Select Case resolvedValue.Type
                 Case BasicValueType.Double : p_FixedFrequencyValue = resolvedValue.ValueAsDouble
                 Case BasicValueType.Date : p_FixedFrequencyValue = resolvedValue.ValueAsDate.ToOADate
                 Case Else : p_FixedFrequencyValue = freqDef.PDF.Mean.Value
               End Select
             End If
           Else
             Select Case lockValue.Type
               Case BasicValueType.Double : p_FixedFrequencyValue = lockValue.ValueAsDouble
               Case BasicValueType.Date : p_FixedFrequencyValue = lockValue.ValueAsDate.ToOADate
               Case Else : p_FixedFrequencyValue = freqDef.PDF.Mean.Value
             End Select
           End If
         Else
           p_FixedFrequencyValue = Double.NaN
         End If
       End If

       'Resolve Severity argument
       Dim sevStr As String = ResolveRiskCompoundArgument(myDef.Parameters(1).Value, False)
       If sevStr Is Nothing Then Return Nothing
       Dim sevDef As New RiskDistributionDefinition(Context, Me.Cell, sevStr, False, Nothing, False)

			' "~XX1", "~XX2" and "~XX3" are the lookup keys for the snapshot generator, so
			' they must stay in step with the strings passed in MakeRiskCompoundDataSnapshot.
			myDef.Name = New FlexibleValue(Context, "~XX1")
       If freqDef IsNot Nothing Then freqDef.Name = New FlexibleValue(Context, "~XX2")
       sevDef.Name = New FlexibleValue(Context, "~XX3")

			'  Set the new formula in place.
       If freqDef IsNot Nothing Then freqStr = freqDef.ExcelFunction
       sevStr = sevDef.ExcelFunction

       myDef.Parameters(0).Value = New FlexibleValue(Context, freqStr, Me.Cell)
       myDef.Parameters(1).Value = New FlexibleValue(Context, sevStr, Me.Cell)

       'Make the new formula
       Return StringUtil.AddLeadingString(myDef.ExcelFunction, "=")
		Catch
			Return Nothing
		End Try
	End Function
	''' <summary>
	''' Cache object with parameter check.
	''' </summary>
   Private Function GetParameterizedCacheItem(Of T)(p_Key As String, p_ParameterText As String) As T
     Dim value As Object = Nothing
     ' Any miss returns the default of T: a missing key, an entry that is not parameterized, a
     ' stored object of another type, or different parameter text.
     If Not m_CachedData.TryGetValue(p_Key, value) Then Return Nothing
     Dim parameterized As ParameterizedCacheItem = TryCast(value, ParameterizedCacheItem)
     If parameterized Is Nothing Then Return Nothing
     If TypeOf parameterized.StoredObject IsNot T Then Return Nothing
     If parameterized.ParameterText <> p_ParameterText Then Return Nothing
     Return DirectCast(parameterized.StoredObject, T)
   End Function
   Private Sub AddParameterizedCacheItem(p_Object As Object, p_Key As String, p_ParameterText As String)
     ' Dictionary.Add throws on an existing key, so the old entry is removed first. Only one item
     ' is kept per key, and new parameters replace the old ones.
     m_CachedData.Remove(p_Key)
     Dim cachevalue As New ParameterizedCacheItem(p_Object, p_ParameterText)
     m_CachedData.Add(p_Key, cachevalue)
   End Sub
   ''' <summary>
   ''' Gets all errors associated with a distribution or null if no errors.
   ''' </summary>
   ''' <returns>DistributionErrorInfo object.</returns>
   Public Function GetErrors() As RunningExcelSimLibContext.DistributionErrInfo
     ' m_ErrorInfo is exposed only while HasErrors is true.
     If HasErrors Then
       Return m_ErrorInfo
     Else
       Return Nothing
     End If
   End Function
   ''' <summary>
   ''' Returns true if this is a RiskMakeInput function.
   ''' </summary>
   Public ReadOnly Property IsRiskMakeInput() As Boolean
     Get
       ' This is a prefix match, so any function name beginning with MAKEINPUT counts.
       Return FunctionName.StartsWith("MAKEINPUT", StringComparison.InvariantCultureIgnoreCase)
     End Get
   End Property

#Region "Members To Be Hidden By Overriding"
   ''' <summary>True if locked.</summary>
   Public MustOverride ReadOnly Property HasLock() As Boolean
   Public MustOverride ReadOnly Property HasCollect() As Boolean
   Protected m_ErrorInfo As RunningExcelSimLibContext.DistributionErrInfo
   ''' <summary>Cell containing this model input.</summary>
   ''' <value>Contains a single cell which models a model input.</value>
   Public MustOverride ReadOnly Property Cell() As Excel.Range
   ''' <summary>Describes location of model input.</summary>
   Default Public MustOverride ReadOnly Property ExcelCellAddressDisplayText(p_Qualification As ExcelCellAddressQualification) As String
   ''' <summary>
   ''' Text segment of model input.
   ''' </summary>
   Public MustOverride ReadOnly Property FormulaSegment() As TextSegment
   Public MustOverride ReadOnly Property InputIndexInFormula() As Integer
   Public MustOverride ReadOnly Property LocalFunction() As String
   Public MustOverride ReadOnly Property Name(Optional p_ReplaceBlankNamesWithCellAddress As Boolean = True) As String
   Public MustOverride ReadOnly Property DefaultNameInUse() As Boolean
   Public MustOverride ReadOnly Property Units() As String
   ''' <summary>Category of distribution.</summary>
   Public MustOverride ReadOnly Property Category(p_HeadingType As HeadingType) As String
   Public MustOverride ReadOnly Property UseDateFormatting() As Boolean
   Public MustOverride ReadOnly Property NumberFormatter() As DistributionNumberFormatter
   ''' <summary>
   ''' Gives the simulation code's definition of this model input's risk function
   ''' </summary>
   Protected MustOverride ReadOnly Property RiskFunction() As ParsedExcelFormula.RiskFunction
   Public MustOverride ReadOnly Property CorrelationName() As String
   Public MustOverride ReadOnly Property CorrelationInstance() As String
   Public MustOverride ReadOnly Property CorrelationColumn() As String
   ''' <summary>
   ''' The correlation method to use for this model input.
   ''' </summary>
   Public MustOverride ReadOnly Property CorrelationMethod() As CorrelationMethod
   Public MustOverride ReadOnly Property FirstInputInTimeSeries() As Integer
   Public MustOverride ReadOnly Property IsTimeSeries() As Boolean
   Public MustOverride ReadOnly Property NumTimePeriods() As Integer
   Public MustOverride ReadOnly Property TimeSeriesIndex() As Integer
   ''' <summary>
   ''' PDF function for use by PDF graph, PDF graph annotation, and distribution editor.
   ''' This may be a constructed function for model inputs in some cases.
   ''' </summary>
   Public MustOverride ReadOnly Property PDFFunction() As String
   ''' <summary>True if there is a distribution error. GetErrors returns null if this is false.</summary>
   Public MustOverride ReadOnly Property HasErrors() As Boolean
#End Region

End Class
