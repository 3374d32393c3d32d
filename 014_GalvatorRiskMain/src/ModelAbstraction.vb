' Wraps worksheet cells that hold risk distribution or output functions as model inputs and
' outputs, and adds adjustable cell groups for a model held in memory. The input constructor
' resolves the cell's local function into a PDF function and parses it. While the parser is open,
' it reads the name, lock, collect, units, category, date and correlation property functions into
' backing fields. Time-series elements after the first defer their category and number formatter
' to the first element, which they find by index through the model scan. Several getters cache
' results in m_CachedData by key, and output settings are read lazily from Definition.
Imports Galvator.DT.Core
Imports Galvator.DT.ParseExcelFormula
Imports Galvator.DT.ParseExcelFormula.ParsedExcelFormula
Imports Galvator.DT.XLUtil

''' <summary>
'''Class to represent an unscanned input in the model
''' </summary>
Partial Public Class UnscannedModelInput
	Inherits ModelInput
	''' <summary>
	''' m_RiskFunction keeps the parsed function after the Using block ends and is exposed through
	''' RiskFunction. m_Name stays Nothing until a Name property function or a worksheet label
	''' supplies it.
	''' </summary>
	Private m_RiskFunction As ParsedExcelFormula.RiskFunction, m_HasLock, m_HasCollect As Boolean, m_Name, m_CustomCategory As String

	''' <summary>
	''' Uses isTimeSeries to interpret p_Cell; if true, p_Cell is the first cell of a time
	''' series, and the series extends to the right. If false, p_Cell is a normal (non-time-series) input
	''' </summary>
	Sub New(p_Context As RiskContext, p_Cell As Microsoft.Office.Interop.Excel.Range, p_FormulaSegment As TextSegment,
		   p_LocalFunction As String, p_InputIndexInFormula As Integer, p_IsTimeSeries As Boolean)
		MyBase.New(p_Context)
		Cell = p_Cell
		FormulaSegment = p_FormulaSegment
		LocalFunction = p_LocalFunction
		InputIndexInFormula = p_InputIndexInFormula
		_IsTimeSeries = p_IsTimeSeries

		' The resolved PDF text is parsed here. For non-time-series inputs it is also the source
		' for _PDFFunction at the end of the constructor.
		Dim pdfFunction As String = FunctionUtilities.ResolveRiskFunctionIntoPDFFunction(Context, LocalFunction, True, p_Cell, False)
		Using parser As New ParsedExcelFormula(Context.NativeContext, False, pdfFunction)
			Dim f As ParsedExcelFormula.RiskFunction
			' Only the first matching function is used: a time-series function for series inputs,
			' a distribution function otherwise. Any further functions of that kind in the formula
			' are ignored.
			If IsTimeSeries Then
				f = parser.RiskTimeSeriesFunctions.FirstOrDefault()
			Else
				f = parser.RiskDistributionFunctions.FirstOrDefault()
			End If
			' If the expected kind of function is missing, construction fails with a parsing
			' exception, so no input object is created.
			If f Is Nothing Then Throw New FunctionParsingException(Context, FunctionParsingStatus.RiskFunctionNotFound, FunctionParsingErrorCategory.InvalidSemantic)
			m_RiskFunction = f

			' For inputs, the default name is dropped whenever the Name property function has an
			' argument, even if parsing that argument yields Nothing. Outputs instead test the
			' parsed value.
			_DefaultNameInUse = True
			If m_RiskFunction.HasPropertyFunction(RiskPropertyFunction.PropertyFunctionType.Name) Then
				Dim p = ParsedExcelFormulaHelper.GetPropertyFunction(Context, m_RiskFunction, RiskPropertyFunction.PropertyFunctionType.Name, 0, 1)
				If p.Arguments.Count > 0 Then
					m_Name = StringUtil.TryParseExcelTextArgument(p.Arguments(0).Text)
					_DefaultNameInUse = False
				End If
			End If
			m_HasLock = m_RiskFunction.HasPropertyFunction(RiskPropertyFunction.PropertyFunctionType.Lock)
			m_HasCollect = m_RiskFunction.HasPropertyFunction(RiskPropertyFunction.PropertyFunctionType.Collect)
			Dim unitsTerm As RiskPropertyFunction = ParsedExcelFormulaHelper.GetPropertyFunction(Context, m_RiskFunction, RiskPropertyFunction.PropertyFunctionType.Units, 1)
			' Units come from the first argument, parsed as Excel text.
			If unitsTerm IsNot Nothing Then _Units = StringUtil.TryParseExcelTextArgument(unitsTerm.Arguments(0).Text)
			Dim categoryTerm = ParsedExcelFormulaHelper.GetPropertyFunction(Context, m_RiskFunction, RiskPropertyFunction.PropertyFunctionType.Category, 1)
			' Category text is not parsed as an Excel text argument; it only has its surrounding
			' quotes stripped.
			If categoryTerm IsNot Nothing Then m_CustomCategory = StringUtil.RemoveSurroundingQuotes(categoryTerm.Arguments(0).Text, False)
			If m_RiskFunction.HasPropertyFunction(RiskPropertyFunction.PropertyFunctionType.IsDate) Then
				Dim useDateFormatString As String = DirectCast(ParsedExcelFormulaHelper.GetPropertyFunction(Context, m_RiskFunction, RiskPropertyFunction.PropertyFunctionType.IsDate, 1), RiskPropertyFunction).Arguments(0).Text
				' The argument text goes through CBool. Text that cannot convert to Boolean raises
				' a cast exception out of the constructor.
				_UseDateFormatting = CBool(useDateFormatString)
			End If

			' The correlation name is cut from the raw local function text, not from the parsed
			' arguments. For example, with "," as separator, "RiskCorrmat(MyMat,2)" gives startPos
			' just after "(" and endPos at the comma, so the name is "MyMat". The column is the
			' second parsed argument, and the instance is the third argument or empty.
			If m_RiskFunction.HasPropertyFunction(RiskPropertyFunction.PropertyFunctionType.Corrmat) Then
				Dim tCorrFunct As RiskPropertyFunction = ParsedExcelFormulaHelper.GetPropertyFunction(Context, m_RiskFunction, RiskPropertyFunction.PropertyFunctionType.Corrmat, 2, 3)
				_CorrelationMethod = CorrelationMethod.Matrix
				Dim startPos As Integer = LocalFunction.IndexOf("RiskCorrmat(") + "RiskCorrmat(".Length
				Dim residualExpr As String = Context.ExcelLocalization.ListSeparator
				Dim endPos As Integer = LocalFunction.IndexOf(residualExpr, startPos)
				_CorrelationName = LocalFunction.Substring(startPos, endPos - startPos)
				_CorrelationColumn = tCorrFunct.Arguments(1).Text
				_CorrelationInstance = If(tCorrFunct.Arguments.Length > 2, tCorrFunct.Arguments(2).Text, "")
				tCorrFunct = Nothing
			End If

			' The Copula check runs after the Corrmat check, so when both are present the copula
			' method, name, column and instance overwrite the matrix values.
			If m_RiskFunction.HasPropertyFunction(RiskPropertyFunction.PropertyFunctionType.Copula) Then
				Dim tCopulaFunct As RiskPropertyFunction = ParsedExcelFormulaHelper.GetPropertyFunction(Context, m_RiskFunction, RiskPropertyFunction.PropertyFunctionType.Copula, 2, 3)
				_CorrelationMethod = CorrelationMethod.Copula
				Dim startPos As Integer = LocalFunction.IndexOf("RiskCopula(") + "RiskCopula(".Length
				Dim residualExpr As String = Context.ExcelLocalization.ListSeparator
				Dim endPos As Integer = LocalFunction.IndexOf(residualExpr, startPos)
				_CorrelationName = LocalFunction.Substring(startPos, endPos - startPos)
				_CorrelationColumn = tCopulaFunct.Arguments(1).Text
				_CorrelationInstance = If(tCopulaFunct.Arguments.Length > 2, tCopulaFunct.Arguments(2).Text, "")
				tCopulaFunct = Nothing
			End If

		End Using

		If IsTimeSeries Then
			' The period count is the size of the cell's array range, and the index is this cell's
			' position within it. The first cell of the series gets index 0.
			_NumTimePeriods = p_Cell.CurrentArray.Count
			_TimeSeriesIndex = XLRange.CellPositionInRange(p_Cell.CurrentArray, p_Cell)
		Else
			' A non-series input gets 0 periods and index -1, which also makes
			' FirstInputInTimeSeries return -1.
			_NumTimePeriods = 0
			_TimeSeriesIndex = -1
		End If
		' Only non-series inputs get a PDFFunction; for time-series inputs it stays Nothing.
		' Property functions that do not affect the distribution are stripped, and the cell's
		' external A1 address is passed along.
		If Not IsTimeSeries Then _PDFFunction = ParsedExcelFormula.RemoveNonPdfAffectingPropertyFunctions(Context.NativeContext, p_Cell.Address(, , Microsoft.Office.Interop.Excel.XlReferenceStyle.xlA1, True), False, pdfFunction, Nothing)
	End Sub

	Public Overrides ReadOnly Property HasLock As Boolean
		Get
			Return m_HasLock
		End Get
	End Property
	Public Overrides ReadOnly Property HasCollect As Boolean
		Get
			Return m_HasCollect
		End Get
	End Property

	Protected Overrides ReadOnly Property RiskFunction As ParsedExcelFormula.RiskFunction
		Get
			Return m_RiskFunction
		End Get
	End Property

	''' <summary>
	''' Returns the excel cell where the model input is located
	''' </summary>
	''' <returns></returns>
	Public Overrides ReadOnly Property Cell As Microsoft.Office.Interop.Excel.Range

	Default Public Overrides ReadOnly Property ExcelCellAddressDisplayText(p_Qualification As ExcelCellAddressQualification) As String
		Get
			Return ModelScan.ExcelCellAddressDisplayText(Cell, p_Qualification)
		End Get
	End Property

	Public Overrides ReadOnly Property FormulaSegment As TextSegment

	Public Overrides ReadOnly Property InputIndexInFormula As Integer

	''' <summary>
	''' Returns the local function used to define the risk input (i.e., the prepared formula that may have been modified 
	''' to account for properties in the actual cell, such as RiskDefault or RiskCopula). If the input
	''' is not parameterized, this property is null.
	''' </summary>
	''' <returns></returns>
	Public Overrides ReadOnly Property LocalFunction As String

	Public Overrides ReadOnly Property Name(Optional p_ReplaceBlankNamesWithCellAddress As Boolean = True) As String
		Get
			' The label lookup is tried on every call while the default name is in use and m_Name
			' is still Nothing.
			If DefaultNameInUse And (m_Name Is Nothing) Then
				Dtools.RiskFindLabel(Cell, m_Name, Nothing, Nothing)
			End If
			Dim name_ As String = m_Name
			' A blank or whitespace name becomes the BlankNameFormat resource filled with the cell
			' address, but only when the flag is True. Category calls Name(False), so it sees the
			' raw blank name.
			If p_ReplaceBlankNamesWithCellAddress AndAlso String.IsNullOrWhiteSpace(m_Name) Then name_ = m_StringServer.ResourceString("BlankNameFormat", ExcelCellAddressDisplayText(ExcelCellAddressQualification.Cell), Nothing, Nothing)
			Return name_
		End Get
	End Property

	Public Overrides ReadOnly Property DefaultNameInUse As Boolean

	''' <summary>
	''' Returns the category to use for displaying this input on reports/graphs
	''' </summary>
	Public Overrides ReadOnly Property Category(p_HeadingType As HeadingType) As String
		Get
			Try
				' The key joins the getter's method name, the heading type as an integer and the
				' period count. For example, heading type 2 with 5 periods gives
				' "get_Category_2_5".
				Dim outputProperty As String = Reflection.MethodBase.GetCurrentMethod.Name & "_" & CInt(p_HeadingType) & "_" & NumTimePeriods
				If m_CachedData.ContainsKey(outputProperty) Then Return CStr(m_CachedData(outputProperty))
				Dim inputs As String
				If IsTimeSeries Then
					' The first element of a series works out the category over the whole series
					' range. Later elements reuse that result through the model scan, so the whole
					' series shares one category.
					If TimeSeriesIndex = 0 Then
						Dim modelInput As Microsoft.Office.Interop.Excel.Range = GetTimeSeriesRange()
						inputs = FunctionUtilities.DetermineInputFunctionCategory(Context, p_HeadingType, m_CustomCategory, Name(False), modelInput)
					Else
						inputs = Context.ModelScan.GetModelInput(FirstInputInTimeSeries).Category(p_HeadingType)
					End If
				Else
					inputs = FunctionUtilities.DetermineInputFunctionCategory(Context, p_HeadingType, m_CustomCategory, Name(False), Nothing)
				End If
				' Only successful results are cached. An exception returns Nothing without
				' caching, so the next call tries again.
				m_CachedData.Add(outputProperty, inputs)
				Return inputs
			Catch ex As Exception
				Return Nothing
			End Try
		End Get
	End Property

	Public Overrides ReadOnly Property UseDateFormatting As Boolean

	Public Overrides ReadOnly Property Units As String

	Public Overrides ReadOnly Property PDFFunction As String

	Public Overrides ReadOnly Property NumberFormatter As DistributionNumberFormatter
		Get
			Dim key As String = Reflection.MethodBase.GetCurrentMethod.Name
			If m_CachedData.ContainsKey(key) Then Return CType(m_CachedData(key), DistributionNumberFormatter)
			Dim formatter As DistributionNumberFormatter
			' Series elements after the first reuse the first element's formatter. Every other
			' input builds one from its own cell's NumberFormat. The result is cached under
			' "get_NumberFormatter".
			If IsTimeSeries AndAlso TimeSeriesIndex > 0 Then formatter = Context.ModelScan.GetModelInput(FirstInputInTimeSeries).NumberFormatter Else formatter = GetDistributionFormatter(Cell.NumberFormat.ToString)
			m_CachedData.Add(key, formatter)
			Return formatter
		End Get
	End Property

	Public Overrides ReadOnly Property IsTimeSeries As Boolean

	Public Overrides ReadOnly Property NumTimePeriods As Integer

	Public Overrides ReadOnly Property FirstInputInTimeSeries As Integer
		Get
			If Me.IsTimeSeries Then
				' This relies on the elements of a series sitting one after another in the model
				' scan. For example, scan index 12 with TimeSeriesIndex 3 gives 9 as the first
				' element's index.
				Return Context.ModelScan.GetModelInputIndex(Me) - Me.TimeSeriesIndex
			Else
				Return -1
			End If
		End Get
	End Property

	Public Overrides ReadOnly Property TimeSeriesIndex As Integer

	Public Overrides ReadOnly Property CorrelationName As String

	Public Overrides ReadOnly Property CorrelationInstance As String

	Public Overrides ReadOnly Property CorrelationColumn As String

	Public Overrides ReadOnly Property CorrelationMethod As CorrelationMethod

	Public Overrides ReadOnly Property HasErrors As Boolean
		Get
			Dim key As String = Reflection.MethodBase.GetCurrentMethod.Name
			If m_CachedData.ContainsKey(key) Then Return CBool(m_CachedData(key))
			' The distribution is checked for errors only while m_ErrorInfo is Nothing. HasErrors
			' is True when error info came back, and the Boolean is cached, so later calls skip
			' the check.
			If m_ErrorInfo Is Nothing Then m_ErrorInfo = Galvator.DT.Simulation.Excel.RunningExcelSimLibContext.CheckDistributionForErrors(Cell, LocalFunction, True)
			Dim ans As Boolean = m_ErrorInfo IsNot Nothing
			m_CachedData.Add(key, ans)
			Return ans
		End Get
	End Property

End Class

''' <summary>
''' A class to represent an unscanned model output
''' </summary>
Partial Public Class UnscannedModelOutput
	Inherits ModelOutput
	''' <summary>
	''' m_UseDateFormatting is nullable so that "not read yet" can be told apart from False.
	''' </summary>
	Private m_Name, m_RangeName, m_Units As String, m_RangeIndex As Integer, m_UseDateFormatting As Boolean?

	Sub New(p_Context As RiskContext, p_Cell As Microsoft.Office.Interop.Excel.Range, p_FormulaSegment As TextSegment, p_LocalFunction As String)
		MyBase.New(p_Context)
		Cell = p_Cell
		FormulaSegment = p_FormulaSegment
		LocalFunction = p_LocalFunction
		Dim pdfFunction As String = FunctionUtilities.ResolveRiskFunctionIntoPDFFunction(Context, LocalFunction, True, p_Cell, False)
		Using parser As New ParsedExcelFormula(Context.NativeContext, False, pdfFunction)

			' The output must contain exactly one function named RiskOutput, matched
			' case-sensitively. SingleOrDefault throws if there are two or more, and the next line
			' throws if there are none.
			Dim outputRisk As ParsedExcelFormula.RiskFunction = parser.RiskFunctions.SingleOrDefault(Function(x) x.Name.Equals("RiskOutput", StringComparison.InvariantCulture))
			If outputRisk Is Nothing Then Throw New FunctionParsingException(Context, FunctionParsingStatus.RiskFunctionNotFound, FunctionParsingErrorCategory.InvalidSemantic)

			_DefaultNameInUse = True
			If outputRisk.Arguments.Count > 0 Then
				m_Name = StringUtil.TryParseExcelTextArgument(outputRisk.Arguments(0).Text)
				' The default name stays in use when the first argument does not parse as text.
				_DefaultNameInUse = m_Name Is Nothing
			End If
		End Using

	End Sub

	Public Overrides ReadOnly Property Name(Optional p_ReplaceBlankNamesWithCellAddress As Boolean = True) As String
		Get
			If DefaultNameInUse And (m_Name Is Nothing) Then
				Dtools.RiskFindLabel(Cell, m_Name, Nothing, Nothing)
			End If
			Dim name_ As String = m_Name
			If p_ReplaceBlankNamesWithCellAddress AndAlso String.IsNullOrWhiteSpace(name_) Then name_ = m_StringServer.ResourceString("BlankNameFormat", Me.ExcelCellAddressDisplayText(ExcelCellAddressQualification.Cell), Nothing, Nothing)
			Return name_
		End Get
	End Property

	Public Overrides ReadOnly Property DefaultNameInUse As Boolean

	Public Overrides ReadOnly Property LocalFunction As String

	''' <summary>
	''' Returns the excel cell where the output is located
	''' </summary>
	''' <returns></returns>
	Public Overrides ReadOnly Property Cell As Microsoft.Office.Interop.Excel.Range

	Public Overrides ReadOnly Property FormulaSegment As TextSegment

	''' <summary>
	''' Returns the name of the range that is used to create the output statistics on reports
	''' </summary>
	''' <returns></returns>
	Public Overrides ReadOnly Property RangeName(p_HeadingType As HeadingType) As String
		Get
			Try
				' Each heading type gets its own cache entry, so the range is worked out once per
				' heading type.
				Dim outputProperty As String = Reflection.MethodBase.GetCurrentMethod.Name & "_" & CInt(p_HeadingType)
				If m_CachedData.ContainsKey(outputProperty) Then Return CStr(m_CachedData(outputProperty))
				' The range name is resolved from Definition only while m_RangeName is Nothing, so
				' it is resolved at most once once it is set.
				If m_RangeName Is Nothing AndAlso Definition.RangeName IsNot Nothing Then m_RangeName = Definition.RangeName.ResolveAsName()
				Dim outputs As String = FunctionUtilities.DetermineOutputFunctionRange(p_HeadingType, m_RangeName, Name(False))
				m_CachedData.Add(outputProperty, outputs)
				Return outputs
			Catch ex As Exception
				Return Nothing
			End Try
		End Get
	End Property

	''' <summary>
	''' Returns the index (1-based) of the variables listed in RiskOutput to report
	''' </summary>
	''' <returns></returns>
	Public Overrides ReadOnly Property RangeIndex As Integer
		Get
			' Zero means "not read yet". If Definition gives 0 or has no index, Definition is
			' consulted again on each call.
			If m_RangeIndex = 0 AndAlso Definition.RangeIndex IsNot Nothing Then m_RangeIndex = Definition.RangeIndex.ValueAsInteger
			Return m_RangeIndex
		End Get
	End Property

	''' <summary>
	''' Returns the units listed in RiskOutput
	''' </summary>
	''' <returns></returns>
	Public Overrides ReadOnly Property Units As String
		Get
			' Units are read from Definition on first use. If they are still Nothing, the read is
			' repeated later.
			If m_Units Is Nothing AndAlso Definition.UnitsLabel IsNot Nothing Then m_Units = Definition.UnitsLabel.ValueAsText
			Return m_Units
		End Get
	End Property

	Public Overrides ReadOnly Property UseDateFormatting As Boolean
		Get
			' The comparison is made once and stored. Later calls return the stored value even if
			' Definition changes.
			If Not m_UseDateFormatting.HasValue Then m_UseDateFormatting = Definition.DateFormatting = DateFormatting.Enabled
			Return m_UseDateFormatting.Value
		End Get
	End Property

	Public Overrides ReadOnly Property ExcelCellAddressDisplayText(p_Qualification As ExcelCellAddressQualification) As String
		Get
			Return ModelScan.ExcelCellAddressDisplayText(Cell, p_Qualification)
		End Get
	End Property

End Class

Partial Public Class OptAdjustableCellGroupsInMemory
	Inherits OptAdjustableCellGroups
	Implements IReadOnlyCollection(Of OptAdjustableCellGroupInMemory)

	Public Overrides Function Add(p_SolvingMethod As OptimizerSolvingMethod, Optional p_Description As String = "", Optional p_NumTimeBlocks As Integer = 2, Optional p_ConstraintRange As Microsoft.Office.Interop.Excel.Range = Nothing, Optional p_GroupNameRange As Microsoft.Office.Interop.Excel.Range = Nothing, Optional p_AllGroupsMustBeUsed As Boolean = False) As OptAdjustableCellGroup
		' Each new group's index is the collection count before it is added, so indexes follow
		' insertion order: 0, 1, 2 and so on.
		Dim acg = New OptAdjustableCellGroupInMemory(m_ModelInMemory, m_Collection.Count)
		acg.SolvingMethod = p_SolvingMethod
		acg.Description = p_Description
		acg.NumTimeBlocks = p_NumTimeBlocks
		acg.ConstraintRange = p_ConstraintRange
		acg.GroupNameRange = p_GroupNameRange
		acg.AllGroupsMustBeUsed = p_AllGroupsMustBeUsed
		' The group is added only after all its settings are assigned, so the collection never
		' holds a half-configured group.
		m_Collection.Add(acg)
		Return acg
	End Function

End Class
