Imports System.Reflection
Imports Excel = Microsoft.Office.Interop.Excel

Imports Galvator.DT.Native
Imports Galvator.DT.Core
Imports Galvator.DT.XLUtil

Imports ParseExcelFormulaLib = Galvator.DT.ParseExcelFormula

''' <summary>
'''   Represents a "live" Input corresponding to a RISKxxx function in a formula in a model.
'''   This is the Excel AddIn-specific implementation of the abstract ModelInput class.
''' </summary>
Partial Public Class ScannedModelInput
	Inherits ModelInput

	''' <summary>
	'''   Constructor
	''' </summary>
	Public Sub New(ByVal p_Context As RiskContext, ByVal p_NativeInput As DT.Simulation.Excel.Input, Optional ByVal p_ErrorInfo As DT.Simulation.Excel.RunningExcelSimLibContext.DistributionErrInfo = Nothing)
		MyBase.New(p_Context)
		m_NativeInput = p_NativeInput
		' When no error info is passed this stays Nothing, which is what makes HasErrors
		' false.
		m_ErrorInfo = p_ErrorInfo
	End Sub

	''' <summary>
	'''   Indicates whether the function locks its values after it is calculated (so that it will
	'''   not be recalculated during each iteration of the simulation). Can be changed.
	''' </summary>
	Public Overrides ReadOnly Property HasLock() As Boolean
		Get
			Return m_NativeInput.HasRiskLock
		End Get
	End Property

	Public Overrides ReadOnly Property HasCollect() As Boolean
		Get
			Return m_NativeInput.HasRiskCollect
		End Get
	End Property


	Protected Overrides ReadOnly Property RiskFunction As ParseExcelFormulaLib.ParsedExcelFormula.RiskFunction
		Get
			' Only the first RISK function parsed from this input's formula text is used.
			Return m_NativeInput.ParsedFormulaLocal.RiskFunctions(0)
		End Get
	End Property

	''' <summary>
	'''   Returns the Excel cell containing the RISKxxx function to which this input corresponds.
	''' </summary>
	Public Overrides ReadOnly Property Cell() As Excel.Range
		Get
			' Inside a getter the reflected name is the accessor's, such as "get_Cell", so
			' each cached property keys m_CachedData by its own name.
			Dim MEMBER_NAME As String = MethodBase.GetCurrentMethod().Name

			If m_CachedData.ContainsKey(MEMBER_NAME) Then
				Return CType(m_CachedData(key:=MEMBER_NAME), Excel.Range)
			Else
				' The range is resolved from the scanned address only once per instance, and
				' later calls return the same Range object.
				Dim retval As Excel.Range = XLRange.FromFullyQualifiedString(s:=m_NativeInput.Cell.FullyQualifiedAddress, p_ExcelApplication:=Context.ExcelApplication)
				m_CachedData.Add(key:=MEMBER_NAME, value:=retval)
				Return retval
			End If
		End Get
	End Property

	''' <summary>
	'''   Gets the text for the address of the cell containing the RISKxxx function to which
	'''   this input corresponds.
	''' </summary>
	Default Public Overloads Overrides ReadOnly Property ExcelCellAddressDisplayText(ByVal p_Qualification As ExcelCellAddressQualification) As String
		Get
			Return Context.ModelScan.NativeCellAddressDisplayText(m_NativeInput.Cell, p_Qualification)
		End Get
	End Property

	''' <summary>
	'''   Returns the text segment of the formula within the cell associated with this input that
	'''   specifies the location of the RISKxxx function to which this corresponds.
	''' </summary>
	Public Overrides ReadOnly Property FormulaSegment() As DT.XLUtil.TextSegment
		Get
			Return New DT.XLUtil.TextSegment(m_NativeInput.LocationInFormula.Start,
											m_NativeInput.LocationInFormula.Length)
		End Get
	End Property

	Public Overrides ReadOnly Property InputIndexInFormula As Integer
		Get
			Return m_NativeInput.InputOrOutputIndexInCell
		End Get
	End Property

	''' <summary>
	'''   Returns the string that to which the LocalFunction property of this input's corresponding BasicInput
	'''   resolves. This is, for example, "RiskUniform(5,6)".
	''' </summary>
	Public Overrides ReadOnly Property LocalFunction() As String
		Get
			Return Me.m_NativeInput.FormulaLocal
		End Get
	End Property

	''' <summary>
	'''   Text label for this input.
	''' </summary>
	Public Overrides ReadOnly Property Name(Optional ByVal p_ReplaceBlankNamesWithCellAddress As Boolean = True) As String
		Get
			Dim retval As String = DirectCast(m_NativeInput, DT.Simulation.InputOrOutput).Name
			If p_ReplaceBlankNamesWithCellAddress AndAlso
					String.IsNullOrWhiteSpace(retval) Then
				' A blank or whitespace-only name is replaced by the resource format filled
				' with the cell address.
				retval = m_StringServer.ResourceString("BlankNameFormat", Me.ExcelCellAddressDisplayText(ExcelCellAddressQualification.Cell), Nothing, Nothing)
			End If
			Return retval
		End Get
	End Property

	''' <summary>
	'''  Indicates whether the name of the input is from the first cell of an ranged input
	'''  or an first cell of a time series input. When using the column heading above the
	'''  first cell, this indcate whether is the name is at the heading above
	'''  the first cell in a time series input.
	''' </summary>
	''' <value>TRUE if the name of the input is from the first cell of
	'''  an ranged input or from the first cell in of a time series input. When using the column heading above the
	'''  first cell, this indcate whether is the name is at the heading above
	'''  the first cell in a time series input. Otherwise, it is FALSE.</value>
	Public Overrides ReadOnly Property DefaultNameInUse() As Boolean
		Get
			Return m_NativeInput.UseDefaultName
		End Get
	End Property

	''' <summary>
	'''   String indicating the category of this input. Varies based on the heading type
	'''   specified by the heading type parameter.
	''' </summary>
	''' <param name="p_HeadingType">Indicates which version of the category you want.</param>
	Public Overloads Overrides ReadOnly Property Category(ByVal p_HeadingType As HeadingType) As String
		Get
			Try
				Dim MEMBER_NAME As String = MethodBase.GetCurrentMethod().Name

				Dim retval As String
				' The key includes the heading type and the period count, for example
				' "get_Category_1_12", so a change in NumTimePeriods forces a recompute.
				Dim retval_key = MEMBER_NAME & "_" & CInt(p_HeadingType) & "_" & NumTimePeriods

				If m_CachedData.ContainsKey(key:=retval_key) Then
					retval = CStr(m_CachedData(key:=retval_key))
				Else
					If IsTimeSeries Then
						' The range lookup runs only for the first member of a group; later
						' members copy its answer.
						If TimeSeriesIndex = 0 Then
							' Only need to do this if this item is the first input in a time series group.
							' Otherwise it is the same as the first input in a time series group.

							' Need to use category from simulation results, we really cannot figure out time series
							' ranges simply by parsing the formulas, at least not in all cases. For example if the
							' formula in the first cell references the formula in the second cell (which presumably
							' resolves to something different).
							Dim categoryRange As Excel.Range
							categoryRange = Me.GetTimeSeriesRange()

							retval = FunctionUtilities.DetermineInputFunctionCategory(
									Context,
									p_HeadingType,
									m_NativeInput.Category,
									DirectCast(m_NativeInput, DT.Simulation.InputOrOutput).Name,
									categoryRange)
						Else
							' This delegates to the group's first input, whose TimeSeriesIndex
							' is 0, so the chain ends after one hop.
							retval = Context.ModelScan.GetModelInput(Me.FirstInputInTimeSeries).Category(p_HeadingType)
						End If
					Else
						retval = FunctionUtilities.DetermineInputFunctionCategory(
								Context,
								p_HeadingType,
								m_NativeInput.Category,
								DirectCast(m_NativeInput, DT.Simulation.InputOrOutput).Name,
								Nothing)
					End If
					m_CachedData.Add(key:=retval_key, value:=retval)
				End If
				Return retval
			Catch ex As Exception
				Return Nothing
			End Try
		End Get
	End Property

	''' <summary>
	'''   Indicates whether the function should display dates (according to the global setting
	'''   of the DateFlag internal property).
	''' </summary>
	Public Overrides ReadOnly Property UseDateFormatting() As Boolean
		Get
			' Only TriBool.True counts; every other state of DateFlag gives False.
			Return (DirectCast(Me.m_NativeInput, DT.Simulation.InputOrOutput).DateFlag = DT.Native.TriBool.yes)
		End Get
	End Property

	''' <summary>
	'''   String containing the input's units text (if you want the input's "native" units,
	'''   formatted according to Excel locale preferences).
	''' </summary>
	Public Overrides ReadOnly Property Units() As String
		Get
			Return m_NativeInput.Units
		End Get
	End Property

	Public Overrides ReadOnly Property PDFFunction As String
		Get
			Dim MEMBER_NAME As String = MethodBase.GetCurrentMethod().Name

			Dim retval As String
			If m_CachedData.ContainsKey(key:=MEMBER_NAME) Then
				retval = CStr(m_CachedData(key:=MEMBER_NAME))
			Else
				' The PDF form is resolved against this input's cell once and then served from
				' the cache.
				retval = FunctionUtilities.ResolveRiskFunctionIntoPDFFunction(
						Context,
						Me.LocalFunction,
						True,
						Me.Cell,
						True)

				m_CachedData.Add(key:=MEMBER_NAME, value:=retval)
			End If

			Return retval
		End Get
	End Property

	''' <summary>
	'''   Object containing the properties that were derived from applying number formatting
	'''   strings to the distribution in the corresponding function.
	''' </summary>
	Public Overrides ReadOnly Property NumberFormatter() As DistributionNumberFormatter
		Get
			Dim MEMBER_NAME As String = MethodBase.GetCurrentMethod().Name

			Dim retval As DistributionNumberFormatter
			If m_CachedData.ContainsKey(key:=MEMBER_NAME) Then
				retval = CType(m_CachedData(key:=MEMBER_NAME), DistributionNumberFormatter)
			Else
				' Later members of a time series reuse the first member's formatter, so the
				' whole group formats alike.
				If IsTimeSeries AndAlso Me.TimeSeriesIndex > 0 Then
					retval = Context.ModelScan.GetModelInput(FirstInputInTimeSeries).NumberFormatter
				Else
					retval = GetDistributionFormatter(m_NativeInput.Cell.NumberFormat)
				End If
				m_CachedData.Add(key:=MEMBER_NAME, value:=retval)
			End If

			Return retval
		End Get
	End Property

	''' <summary>
	'''   Indicates whether this is a time series input (If FirstInputInTimeSeries
	'''   is not -1).
	''' </summary>
	Public Overrides ReadOnly Property IsTimeSeries() As Boolean
		Get
			' -1 is the marker for "not in a time series"; any other value means grouped.
			Return m_NativeInput.FirstInputInTimeSeries <> -1
		End Get
	End Property

	''' <summary>
	'''  If this input is part of a time series group, this indicates the number of time
	'''  periods in the time series group.
	''' </summary>
	''' <value>Returns 0 if there is no time series. Otherwise, it contains the number of
	'''  time periods in the time series group.</value>
	Public Overrides ReadOnly Property NumTimePeriods() As Integer
		Get
			Return m_NativeInput.NumTimePeriods
		End Get
	End Property

	''' <summary>
	'''   Returns a different value depending on whether this input is in a time series group.
	'''   Returns -1 if this input is not in a time series group, returns the model inputs index
	'''   of the first input in its time series group otherwise.
	''' </summary>
	Public Overrides ReadOnly Property FirstInputInTimeSeries() As Integer
		Get
			' A read-only scan keeps the stored native index. Otherwise the index is
			' recomputed from the current model position, for example model index 7 with
			' TimeSeriesIndex 3 gives 4.
			If Context.ModelScan.IsReadOnly Then
				Return m_NativeInput.FirstInputInTimeSeries
			Else
				Return If(Me.IsTimeSeries, Context.ModelScan.GetModelInputIndex(Me) - Me.TimeSeriesIndex, -1)
			End If
		End Get
	End Property

	''' <summary>
	'''   Returns -1 if this input is not in a time series group. Returns the relative index in
	'''   a time series group (starting from 0) otherwise.
	''' </summary>
	Public Overrides ReadOnly Property TimeSeriesIndex() As Integer
		Get
			If Me.IsTimeSeries Then
				Dim firstInput As Integer = m_NativeInput.FirstInputInTimeSeries
				' This is the offset from the first member, for example Index 12 with first
				' input 10 gives 2.
				Return DirectCast(m_NativeInput, DT.Simulation.InputOrOutput).Index - firstInput
			Else
				Return -1
			End If
		End Get
	End Property

	''' <summary>
	'''   Indicates the type of correlation defined for the input (Value 0 = None, 1 = Simple
	'''   rank order correlation, 2 = copula correlation).
	''' </summary>
	Public Overrides ReadOnly Property CorrelationMethod() As CorrelationMethod
		Get
			Dim retval As CorrelationMethod = Main.CorrelationMethod.None
			Dim MEMBER_NAME As String = MethodBase.GetCurrentMethod().Name

			If m_CachedData.ContainsKey(key:=MEMBER_NAME) Then
				retval = CType(m_CachedData(key:=MEMBER_NAME), CorrelationMethod)
			Else
				' Without a correlation id the method is None, whatever OtherCorrelation
				' holds.
				If String.IsNullOrEmpty(CorrelationName) Then
					retval = Main.CorrelationMethod.None
				Else
					' Copula is detected by a case-insensitive substring match; any other text
					' with an id is rank order.
					retval = If(m_NativeInput.OtherCorrelation.ToUpperInvariant().Contains(value:="COPULA"),
							Main.CorrelationMethod.Copula,
							Main.CorrelationMethod.Matrix)
				End If
				m_CachedData.Add(key:=MEMBER_NAME, value:=retval)
			End If
			Return retval
		End Get
	End Property

	Public Overrides ReadOnly Property CorrelationName As String
		Get
			Return m_NativeInput.CorrId
		End Get
	End Property

	Public Overrides ReadOnly Property CorrelationInstance As String
		Get
			Dim retval As String = Nothing
			Dim MEMBER_NAME As String = MethodBase.GetCurrentMethod().Name
			If m_CachedData.ContainsKey(key:=MEMBER_NAME) Then
				retval = CType(m_CachedData(key:=MEMBER_NAME), String)
			Else
				' An empty instance is cached as String.Empty, so later calls skip resolution.
				If String.IsNullOrEmpty(m_NativeInput.CorrInstance) Then
					retval = String.Empty
				Else
					Dim resolvedCorrInstance As FlexibleValue = FlexibleValue.CreateFromResolvedExcelLocalFunctionArgument(
							CType(Context, DT.XLUtil.AddinContext),
							Me.Cell,
							m_NativeInput.CorrInstance)
					' Only string and integer results set retval; string values are returned
					' in quotes. Any other type caches Nothing, and later calls return that.
					Select Case resolvedCorrInstance.Type
						Case BasicValueType.Text
							retval = StringUtil.SurroundInQuotes(resolvedCorrInstance.ValueAsText)
						Case BasicValueType.Number
							retval = resolvedCorrInstance.ValueAsInteger.ToString()
					End Select
				End If
				m_CachedData.Add(key:=MEMBER_NAME, value:=retval)
			End If

			Return retval
		End Get
	End Property

	''' <summary>
	'''   Indicates the data column number if the input is correlated with time series data.
	'''   Returns an empty string if the input is not correlated with time series data.
	''' </summary>
	Public Overrides ReadOnly Property CorrelationColumn() As String
		Get
			Return m_NativeInput.CorrColumn
		End Get
	End Property

	Public Overrides ReadOnly Property HasErrors() As Boolean
		Get
			' Errors exist exactly when the constructor received error info.
			Return Me.m_ErrorInfo IsNot Nothing
		End Get
	End Property

End Class
