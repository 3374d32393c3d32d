Imports System.Reflection
Imports Galvator.Risk.Main.FunctionUtilities
Imports Galvator.DT.Core
Imports Galvator.DT.XLUtil
Imports Galvator.DT.Reporting
Imports Galvator.DT.Native
Imports Galvator.DT.Simulation
Imports Galvator.DT.Simulation.Excel
Imports Galvator.DT.ParseExcelFormula

''' <summary>
''' Wraps an input found by the native model scan. Derived values are computed once and then
''' served from m_CachedData.
''' </summary>
Public Class ScannedModelInput
    Inherits ModelInput

    Public Sub New(
        ByVal p_Context As RiskContext,
        ByVal p_NativeInput As Galvator.DT.Simulation.Excel.Input,
        Optional p_ErrorInfo As Galvator.DT.Simulation.Excel.RunningExcelSimLibContext.DistributionErrInfo = Nothing)

        MyBase.New(p_Context)

        m_NativeInput = p_NativeInput
        ' Error info is optional, and HasErrors reports only whether it was supplied.
        m_ErrorInfo = p_ErrorInfo

    End Sub

#Region " ModelInput Implementation "

#Region " Basic Properties "

    Public Overrides ReadOnly Property Cell As Microsoft.Office.Interop.Excel.Range

        Get
            ' The key is the getter's own name, for example get_Cell, so each property gets
            ' its own cache slot.
            Dim cache_key As String = MethodInfo.GetCurrentMethod().Name
            If (m_CachedData.ContainsKey(cache_key)) Then
                Return DirectCast(m_CachedData(cache_key), Microsoft.Office.Interop.Excel.Range)
            End If
            ' The range is resolved from the fully qualified address on first use and reused
            ' after that.
            Dim cell_ As Microsoft.Office.Interop.Excel.Range = XLRange.FromFullyQualifiedString(m_NativeInput.Cell.FullyQualifiedAddress, Me.Context.ExcelApplication)
            m_CachedData.Add(cache_key, cell_)
            Return cell_
        End Get

    End Property

    Public Overrides ReadOnly Property ExcelCellAddressDisplayText(p_Qualification As ExcelCellAddressQualification) As String
        Get
            Return Me.Context.ModelScan.NativeCellAddressDisplayText(m_NativeInput.Cell, p_Qualification)
        End Get
    End Property

    Public Overrides ReadOnly Property FormulaSegment As TextSegment
        Get
            Return New DT.XLUtil.TextSegment(m_NativeInput.LocationInFormula.Start, m_NativeInput.LocationInFormula.Length)
        End Get
    End Property

    Public Overrides ReadOnly Property InputIndexInFormula As Integer
        Get
            Return m_NativeInput.InputOrOutputIndexInCell
        End Get
    End Property

    Public Overrides ReadOnly Property LocalFunction As String
        Get
            Return m_NativeInput.FormulaLocal
        End Get
    End Property

    Public Overrides ReadOnly Property Name(Optional p_ReplaceBlankNamesWithCellAddress As Boolean = True) As String
        Get

            Dim name_ As String = m_NativeInput.Name

            If (p_ReplaceBlankNamesWithCellAddress AndAlso String.IsNullOrWhiteSpace(name_)) Then
                ' A blank or whitespace name falls back to formatted text built from the cell
                ' address, but only when the caller asks for it.
                name_ = m_StringServer.ResourceString("BlankNameFormat", Me.ExcelCellAddressDisplayText(ExcelCellAddressQualification.Cell), Nothing, Nothing)
            End If

            Return name_

        End Get
    End Property

#End Region

#Region " Extended Properties "

    Public Overrides ReadOnly Property DefaultNameInUse As Boolean
        Get
            Return m_NativeInput.UseDefaultName
        End Get
    End Property

    Public Overrides ReadOnly Property Category(p_UseCategoryColumnHeading As Boolean) As String
        Get
            Try
                ' The key includes the heading choice and the period count, for example
                ' "get_Category_True_12", so changing either gives a separate entry.
                Dim cache_key As String = MethodInfo.GetCurrentMethod().Name & "_" & p_UseCategoryColumnHeading & "_" & Me.NumTimePeriods
                If (m_CachedData.ContainsKey(cache_key)) Then
                    Return CStr(m_CachedData(cache_key))
                End If
                Dim category_ As String

                ' Time series input needs some special aspects, compared to standard input within the model.
                If (Me.IsTimeSeries) Then
                    If (Me.TimeSeriesIndex = 0) Then
                        ' Only determine the input function category for the first input in the series.
                        ' This is to prevent calling unnecessarily within the Time Series detection code (DetermineInputCategory).
                        Dim the_range_to_search As Microsoft.Office.Interop.Excel.Range
                        the_range_to_search = GetTimeSeriesRange()
                        category_ = FunctionUtilities.DetermineInputFunctionCategory(p_UseCategoryColumnHeading, m_NativeInput.Category, m_NativeInput.Name, m_NativeInput.UseDefaultName, the_range_to_search)
                    Else
                        ' All other inputs within a time series are the same as the first one.
                        category_ = Me.Context.ModelScan.GetModelInput(Me.FirstInputInTimeSeries).Category(p_UseCategoryColumnHeading)
                    End If
                Else
                    category_ = FunctionUtilities.DetermineInputFunctionCategory(p_UseCategoryColumnHeading, m_NativeInput.Category, m_NativeInput.Name, m_NativeInput.UseDefaultName, Nothing)
                End If

                m_CachedData.Add(cache_key, category_)
                Return category_
            Catch ex As Exception
                ' Any failure yields Nothing and nothing is cached, so the next call tries
                ' again.
                Return Nothing
            End Try

        End Get
    End Property

    Public Overrides ReadOnly Property UseDateFormatting As Boolean
        Get
            ' DateFlag is tri-state, and only an explicit true enables date formatting.
            Return (m_NativeInput.DateFlag = TriBool.tbTrue)
        End Get
    End Property

    Public Overrides ReadOnly Property Units As String
        Get
            Return m_NativeInput.Units
        End Get
    End Property

#End Region

#Region " Distribution properties "

    Public Overrides ReadOnly Property PDFFunction As String
        Get

            Dim cache_key As String = MethodInfo.GetCurrentMethod().Name

            If (m_CachedData.ContainsKey(cache_key)) Then
                Return CStr(m_CachedData(cache_key))
            End If

            ' This is resolved once with fixed flags, and the cached text serves every later
            ' call.
            Dim function_ As String = FunctionUtilities.ResolveRiskFunctionIntoPDFFunction(Me.Context, Me.LocalFunction, True, Me.Cell, True)
            m_CachedData.Add(cache_key, function_)
            Return function_

        End Get
    End Property

    Public Overrides ReadOnly Property NumberFormatter As DistributionNumberFormatter
        Get

            Dim cache_key As String = MethodInfo.GetCurrentMethod().Name

            ' Return cached value if it exists
            If (m_CachedData.ContainsKey(cache_key)) Then
                Return DirectCast(m_CachedData(cache_key), DistributionNumberFormatter)
            End If

            ' The formatter reflects the cell's number format at first use. Later format
            ' changes do not reach the cached instance.
            Dim number_formatter_ As DistributionNumberFormatter = GetDistributionFormatter(m_NativeInput.Cell.NumberFormat)
            m_CachedData.Add(cache_key, number_formatter_)

            Return number_formatter_

        End Get
    End Property

#End Region

#Region " Time series-related properties "

    Public Overrides ReadOnly Property IsTimeSeries As Boolean
        Get
            ' A FirstInputInTimeSeries of -1 marks an input that is not part of a series.
            Return Me.m_NativeInput.FirstInputInTimeSeries <> -1
        End Get
    End Property

    Public Overrides ReadOnly Property NumTimePeriods As Integer
        Get
            Return m_NativeInput.NumTimePeriods
        End Get
    End Property

    Public Overrides ReadOnly Property FirstInputInTimeSeries As Integer
        Get
            ' A read-only scan reports the native first index. Otherwise the first index is
            ' recomputed as this input's current position minus its offset, so position 17
            ' with TimeSeriesIndex 3 gives 14.
            If Me.Context.ModelScan.IsReadOnly Then
                Return m_NativeInput.FirstInputInTimeSeries
            Else
                If Me.IsTimeSeries Then
                    Return Me.Context.ModelScan.GetModelInputIndex(Me) - Me.TimeSeriesIndex
                Else
                    Return -1
                End If
            End If
        End Get
    End Property

    Public Overrides ReadOnly Property TimeSeriesIndex As Integer
        Get
            ' Only return a valid number if this is a time series input
            If (Me.IsTimeSeries()) Then
                Dim first_input_in_time_series As Integer = m_NativeInput.FirstInputInTimeSeries
                ' This is the offset within the series. For example, native index 10 in a
                ' series starting at 7 gives 3.
                Return m_NativeInput.Index - first_input_in_time_series
            Else
                Return -1
            End If
        End Get
    End Property

#End Region

#Region " Correlation-related properties "

    Public Overrides ReadOnly Property CorrelationMethod As CorrelationMethod
        Get
            Dim correlation_method As CorrelationMethod = Main.CorrelationMethod.None
            Dim cache_key As String = MethodInfo.GetCurrentMethod().Name
            If (m_CachedData.ContainsKey(cache_key)) Then
                Return CType(m_CachedData(cache_key), CorrelationMethod)
            End If
            ' No correlation name means no correlation. Otherwise, other-correlation text
            ' containing "COPULA" in any case selects Copula, and anything else selects
            ' Matrix.
            If String.IsNullOrEmpty(Me.CorrelationName) Then
                correlation_method = Main.CorrelationMethod.None
            Else
                correlation_method = If(m_NativeInput.OtherCorrelation.ToUpperInvariant().Contains("COPULA"), CorrelationMethod.Copula, CorrelationMethod.Matrix)
            End If
            m_CachedData.Add(cache_key, correlation_method)
            Return correlation_method
        End Get
    End Property

    Public Overrides ReadOnly Property CorrelationName As String
        Get
            Return m_NativeInput.CorrId
        End Get
    End Property

    Public Overrides ReadOnly Property CorrelationInstance As String
        Get

            Dim correlation_instance As String = Nothing
            Dim cache_key As String = MethodInfo.GetCurrentMethod().Name
            If (m_CachedData.ContainsKey(cache_key)) Then
                Return CStr(m_CachedData(cache_key))
            End If

            ' No instance gives an empty string. A text value comes back quoted and an integer
            ' as plain digits. Any other value type leaves Nothing, and that result is cached
            ' too.
            If String.IsNullOrEmpty(m_NativeInput.CorrInstance) Then
                correlation_instance = String.Empty
            Else
                Dim flexible_value As FlexibleValue = FlexibleValue.CreateFromResolvedExcelLocalFunctionArgument(Me.Context, Me.Cell, m_NativeInput.CorrInstance, FlexibleValueAllowedType.All)
                Select Case flexible_value.Type
                    Case BasicValueType.String
                        correlation_instance = StringUtil.SurroundInQuotes(flexible_value.ValueAsText)
                    Case BasicValueType.Integer
                        correlation_instance = flexible_value.ValueAsInteger.ToString
                End Select
            End If
            m_CachedData.Add(cache_key, correlation_instance)
            Return correlation_instance

        End Get
    End Property

    Public Overrides ReadOnly Property CorrelationColumn As String
        Get
            Return m_NativeInput.CorrColumn
        End Get
    End Property

    Public Overrides ReadOnly Property HasErrors As Boolean
        Get
            Return (Not m_ErrorInfo Is Nothing)
        End Get
    End Property

#End Region

#End Region

#Region " Private Member Variables "

    Private m_NativeInput As Input
    Private m_ErrorInfo As RunningExcelSimLibContext.DistributionErrInfo

#End Region

End Class
