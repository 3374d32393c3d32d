' Represents Excel cells that carry risk input or output functions as model inputs and outputs
' whose details are read directly from the cell and its formula text. The input constructor parses
' the function once and stores its name, units, category, date flag, correlation settings,
' time-series position and PDF text; most getters then just return those fields. Name, category,
' number formatter and error status are worked out lazily on first use, and the last three are
' cached in m_CachedData under keys built from the getter name. Time-series inputs rely on
' Context.ModelScan to find their first element, and every later element takes its category from
' that first one. The output constructor copies its values from the inherited Definition instead
' of parsing.
Imports System.ComponentModel

Imports Galvator.DT
Imports Galvator.DT.Reporting
Imports Galvator.DT.XLUtil

Partial Public Class UnscannedModelInput
    Inherits ModelInput

    ''' <summary>
    ''' Parses the function in one pass and fills every backing field, so the getters below need no
    ''' further parsing, apart from the label search in Name and Category.
    ''' </summary>
    Public Sub New(ByVal p_Context As RiskContext,
                   ByVal p_Cell As Microsoft.Office.Interop.Excel.Range,
                   ByVal p_FormulaSegment As XLUtil.TextSegment,
                   ByVal p_LocalFunction As String,
                   ByVal p_InputIndexInFormula As Integer,
                   ByVal p_IsTimeSeries As Boolean)
        MyBase.New(p_Context)
        _Cell = p_Cell
        _FormulaSegment = p_FormulaSegment
        _LocalFunction = p_LocalFunction
        _InputIndexInFormula = p_InputIndexInFormula
        _IsTimeSeries = p_IsTimeSeries

        ' The parsing below runs on this resolved PDF text, but the correlation names further down
        ' are cut from LocalFunction itself.
        Dim l_PDFFunction As String = FunctionUtilities.ResolveRiskFunctionIntoPDFFunction(Context, LocalFunction, True,
                                                                                           p_Cell, False)

        ' The parsed formula is disposed at End Using, so every value needed from it must be
        ' copied into a field before the block ends.
        Using l_Parsed = New ParseExcelFormula.ParsedExcelFormula(Context.NativeContext, False, l_PDFFunction)

            ' get the RiskFunction (RiskDistributionFunction or maybe RiskTimeSeriesFunction)
            Dim riskFunction As ParseExcelFormula.ParsedExcelFormula.RiskFunction
            ' The IsTimeSeries getter is safe to call here because _IsTimeSeries was assigned
            ' above. Only the first matching function is used, even if the formula contains more
            ' than one.
            If Not IsTimeSeries Then
                riskFunction = l_Parsed.RiskDistributionFunctions.FirstOrDefault()
            Else
                'TimeSeries:
                riskFunction = l_Parsed.RiskTimeSeriesFunctions.FirstOrDefault()
            End If

            ' Throws when the formula has no function of the kind the time-series flag asks for,
            ' so no partly built input is ever returned.
            If riskFunction Is Nothing Then
                Throw New FunctionParsingException(Context,
                                                   XLUtil.FunctionParsingStatus.NoRiskDistributionFunctionEncountered)
            End If

            ' We default to true.  If there are any errors, then the user probably wants to fix the errors
            ' before exporting.
            _DefaultNameInUse = True

            ' set the instance fields
            ' the Name defined by RiskName()
            If riskFunction.HasPropertyFunction(ParseExcelFormula.ParsedExcelFormula.RiskPropertyFunction.PropertyFunctionType.Name) Then
                Dim nameFunction As ParseExcelFormula.ParsedExcelFormula.RiskPropertyFunction =
                        XLUtil.ParsedExcelFormulaHelper.GetPropertyFunction(Context, riskFunction,
                                                         ParseExcelFormula.ParsedExcelFormula.RiskPropertyFunction.
                                                             PropertyFunctionType.Name)
                ' A RiskName with no arguments leaves m_Name unset and _DefaultNameInUse True, so
                ' the label search in Name and Category still runs later.
                If nameFunction.Arguments.Count > 0 Then
                    m_Name = Core.StringUtil.TryParseExcelTextArgument(nameFunction.Arguments(0).Text)
                    _DefaultNameInUse = False
                End If
            End If

            ' the units
            Dim unitsFunction = XLUtil.ParsedExcelFormulaHelper.GetPropertyFunction(Context, riskFunction,
                                                         ParseExcelFormula.ParsedExcelFormula.RiskPropertyFunction.
                                                             PropertyFunctionType.Units, 1)

            ' Names are decoded with TryParseExcelTextArgument, while the category below only has
            ' its surrounding quotes removed, so the two forms of text are handled differently.
            If unitsFunction IsNot Nothing Then
                _Units = Core.StringUtil.TryParseExcelTextArgument(unitsFunction.Arguments(0).Text)
            End If

            ' the category
            Dim categoryFunction As ParseExcelFormula.ParsedExcelFormula.RiskPropertyFunction = _
                XLUtil.ParsedExcelFormulaHelper.GetPropertyFunction(Context, riskFunction, _
                                                         ParseExcelFormula.ParsedExcelFormula.RiskPropertyFunction.
                                                             PropertyFunctionType.Category, 1)

            If categoryFunction IsNot Nothing Then
                m_CustomCategory = Core.StringUtil.RemoveSurroundingQuotes(categoryFunction.Arguments(0).Text)
            End If

            ' the use date formatting property
            If riskFunction.HasPropertyFunction(ParseExcelFormula.ParsedExcelFormula.RiskPropertyFunction.
                                                             PropertyFunctionType.Date) Then
                ' The property function is cast to the general Function type only to reach its
                ' first argument.
                Dim sUseDateFormatting As String = _
                    CType(XLUtil.ParsedExcelFormulaHelper.GetPropertyFunction(Context, riskFunction, _
                                                           ParseExcelFormula.ParsedExcelFormula.RiskPropertyFunction.
                                                               PropertyFunctionType.Date, 1),
                          ParseExcelFormula.ParsedExcelFormula.Function).Arguments(0).Text
                ' CBool throws InvalidCastException when the argument text is neither a Boolean
                ' word nor numeric, and that exception leaves the constructor.
                _UseDateFormatting = CBool(sUseDateFormatting)
            End If

            ' the correlation properties
            If riskFunction.HasPropertyFunction(ParseExcelFormula.ParsedExcelFormula.RiskPropertyFunction.
                                                             PropertyFunctionType.Corrmat) Then
                Dim correlation As ParseExcelFormula.ParsedExcelFormula.RiskPropertyFunction = _
                    XLUtil.ParsedExcelFormulaHelper.GetPropertyFunction(Context, riskFunction, _
                                                         ParseExcelFormula.ParsedExcelFormula.RiskPropertyFunction.
                                                             PropertyFunctionType.Corrmat, 2, 3)
                ' If the formula has both RiskCorrmat and RiskCopula, the Copula block runs second
                ' and its method, name, column and instance replace these.
                _CorrelationMethod = CorrelationMethod.Matrix
                ' The matrix name is the raw text from just after "RiskCorrmat(" up to the next
                ' list separator for the locale. For example, in
                ' =RiskNormal(10,1,RiskCorrmat(Mat1,2)) with "," as the separator, the slice is
                ' "Mat1", Arguments(1) is "2", and the instance is "" because there is no third
                ' argument.
                Dim nameStartIndex As Integer = LocalFunction.IndexOf("RiskCorrmat(") + "RiskCorrmat(".Length
                Dim nameStopIndex As Integer = LocalFunction.IndexOf(Context.ExcelLocalization.ListSeparator,
                                                                     nameStartIndex)
                _CorrelationName = LocalFunction.Substring(nameStartIndex, nameStopIndex - nameStartIndex)
                _CorrelationColumn = correlation.Arguments(1).Text
                ' The instance is optional, so it is set to an empty string rather than Nothing
                ' when the call has only two arguments.
                _CorrelationInstance = If(correlation.Arguments.Length > 2, correlation.Arguments(2).Text, "")
            End If

            If riskFunction.HasPropertyFunction(ParseExcelFormula.ParsedExcelFormula.RiskPropertyFunction.
                                                             PropertyFunctionType.Copula) Then
                Dim correlation As ParseExcelFormula.ParsedExcelFormula.RiskPropertyFunction = _
                    XLUtil.ParsedExcelFormulaHelper.GetPropertyFunction(Context, riskFunction, _
                                                         ParseExcelFormula.ParsedExcelFormula.RiskPropertyFunction.
                                                             PropertyFunctionType.Copula, 2, 3)
                _CorrelationMethod = CorrelationMethod.Copula
                ' Same slicing as for RiskCorrmat. For example, RiskCopula(Cop1,3,2) gives the
                ' name "Cop1", the column "3" and the instance "2".
                Dim nameStartIndex As Integer = LocalFunction.IndexOf("RiskCopula(") + "RiskCopula(".Length
                Dim nameStopIndex As Integer = LocalFunction.IndexOf(Context.ExcelLocalization.ListSeparator,
                                                                     nameStartIndex)
                _CorrelationName = LocalFunction.Substring(nameStartIndex, nameStopIndex - nameStartIndex)
                _CorrelationColumn = correlation.Arguments(1).Text
                _CorrelationInstance = If(correlation.Arguments.Length > 2, correlation.Arguments(2).Text, "")
            End If
        End Using

        If IsTimeSeries Then
            ' The series length is the number of cells in the array formula that contains this
            ' cell, and the index is where this cell sits in that array. Non-series inputs use 0
            ' and -1, and FirstInputInTimeSeries checks for that case.
            _NumTimePeriods = p_Cell.CurrentArray.Count
            _TimeSeriesIndex = XLUtil.XLRange.CellPositionInRange(p_Cell.CurrentArray, p_Cell)
        Else
            _NumTimePeriods = 0
            _TimeSeriesIndex = -1
        End If

        ' Time-series inputs skip this step, so _PDFFunction is not assigned for them by this
        ' constructor.
        If Not IsTimeSeries Then
            ' Get the non-PDF affecting properties from the local function.  These will be used in screening and
            ' debugging, ex. when validating the distribution function, then use this modified distribution function.
            _PDFFunction =
                ParseExcelFormula.ParsedExcelFormula.RemoveNonPdfAffectingPropertyFunctions(Context.NativeContext,
                                                                                            p_Cell.Address(External:=True),
                                                                                            False, l_PDFFunction)
        End If
    End Sub

    Public Overrides ReadOnly Property Cell As Microsoft.Office.Interop.Excel.Range
        Get
            Return _Cell
        End Get
    End Property

    Public Overloads Overrides ReadOnly Property ExcelCellAddressDisplayText _
        (ByVal p_Qualification As ExcelCellAddressQualification) _
        As String
        Get
            Return ModelScan.ExcelCellAddressDisplayText _
                (Cell, p_Qualification)
        End Get
    End Property

    Public Overrides ReadOnly Property FormulaSegment As TextSegment
        Get
            Return _FormulaSegment
        End Get
    End Property

    Public Overrides ReadOnly Property InputIndexInFormula As Integer
        Get
            Return _InputIndexInFormula
        End Get
    End Property

    Public Overrides ReadOnly Property LocalFunction As String
        Get
            Return _LocalFunction
        End Get
    End Property

    ''' <summary>
    ''' The label search runs only while the default name is in use and no name has been found yet,
    ''' so a RiskName argument always takes priority over a cell label.
    ''' </summary>
    Public Overloads Overrides ReadOnly Property Name _
        (Optional ByVal p_ReplaceBlankNamesWithCellAddress As Boolean = True) _
        As String
        'Access Name and in the process default the name to a cell based label if not set
        Get
            Dim r As String
            If DefaultNameInUse And m_Name Is Nothing Then
                Dim l_Output As Microsoft.Office.Interop.Excel.Range = Nothing
                Dim l_Labels As Microsoft.Office.Interop.Excel.Range = Nothing
                XLUtil.Dtools.RiskFindLabel _
                    (Cell, m_Name, l_Output, l_Labels)
            End If
            r = m_Name
            ' Both a missing name and an all-whitespace name are replaced by the BlankNameFormat
            ' resource filled in with the cell address. Passing False returns the raw value, which
            ' may be Nothing.
            If p_ReplaceBlankNamesWithCellAddress _
                AndAlso String.IsNullOrWhiteSpace(m_Name) Then
                r = m_StringServer.ResourceString("BlankNameFormat",
                                                  ExcelCellAddressDisplayText(ExcelCellAddressQualification.Cell))
            End If
            Return r
        End Get
    End Property

    Public Overrides ReadOnly Property DefaultNameInUse As Boolean
        Get
            Return _DefaultNameInUse
        End Get
    End Property

    ''' <summary>
    ''' All exceptions are caught and Nothing is returned. Nothing is cached on failure, so the next
    ''' call tries again.
    ''' </summary>
    Public Overrides ReadOnly Property Category _
        (ByVal p_UseCategoryColumnHeading As Boolean) As String
        Get
            Try
                Dim r As String
                ' The key contains the getter name, the flag and the series length. For example, a
                ' 12-period series asked for column headings gets the key "get_Category_True_12",
                ' which keeps the two flag values cached apart.
                Dim key As String = System.Reflection.MethodInfo.GetCurrentMethod.Name _
                 & "_" & p_UseCategoryColumnHeading _
                 & "_" & NumTimePeriods
                If m_CachedData.ContainsKey(key) Then
                    r = CType(m_CachedData(key), String)
                Else
                    If IsTimeSeries Then
                        ' Only the first element of a series works out the category from the whole
                        ' series range. Every other element looks up the first element through
                        ' ModelScan and uses its category, so all elements of one series share the
                        ' same result.
                        If TimeSeriesIndex = 0 Then
                            Dim TimeSeriesRange As Microsoft.Office.Interop.Excel.Range = GetTimeSeriesRange()
                            r = FunctionUtilities.DetermineInputFunctionCategory(p_UseCategoryColumnHeading,
                                                                                 m_CustomCategory, m_Name,
                                                                                 DefaultNameInUse,
                                                                                 TimeSeriesRange)
                        Else
                            r = Context.ModelScan.GetModelInput(FirstInputInTimeSeries).Category(p_UseCategoryColumnHeading)
                        End If
                    Else
                        ' Same lazy label lookup as in Name, done here so that the category rule
                        ' sees the label when no RiskName was given.
                        If DefaultNameInUse And m_Name Is Nothing Then
                            'Need to get the name in this mode
                            Dim l_Output As Microsoft.Office.Interop.Excel.Range = Nothing
                            Dim l_Labels As Microsoft.Office.Interop.Excel.Range = Nothing
                            XLUtil.Dtools.RiskFindLabel _
                                (Cell, m_Name, l_Output, l_Labels)
                        End If
                        r = FunctionUtilities.DetermineInputFunctionCategory(p_UseCategoryColumnHeading,
                                                                             m_CustomCategory, m_Name,
                                                                             DefaultNameInUse)
                    End If
                    ' The result is cached even when it is Nothing or empty, so later calls with
                    ' the same key do not compute it again.
                    m_CachedData.Add(key, r)
                End If
                Return r
            Catch ex As Exception
                Return Nothing
            End Try

        End Get
    End Property

    Public Overrides ReadOnly Property UseDateFormatting As Boolean
        Get
            Return _UseDateFormatting
        End Get
    End Property

    Public Overrides ReadOnly Property Units As String
        Get
            Return _Units
        End Get
    End Property

    Public Overrides ReadOnly Property PDFFunction As String
        Get
            Return _PDFFunction
        End Get
    End Property

    ''' <summary>
    ''' The formatter is built from the cell's number format on first use and cached under
    ''' "get_NumberFormatter". Changing the format later has no effect on this object.
    ''' </summary>
    Public Overrides ReadOnly Property NumberFormatter As Core.DistributionNumberFormatter
        Get
            Dim r As Core.DistributionNumberFormatter
            Dim key As String = System.Reflection.MethodInfo.GetCurrentMethod.Name
            If m_CachedData.ContainsKey(key) Then
                r = CType(m_CachedData(key), Core.DistributionNumberFormatter)
            Else
                r = GetDistributionFormatter(Cell.NumberFormat.ToString())
                m_CachedData.Add(key, r)
            End If

            Return r
        End Get
    End Property

    Public Overrides ReadOnly Property IsTimeSeries As Boolean
        Get
            Return _IsTimeSeries
        End Get
    End Property

    Public Overrides ReadOnly Property NumTimePeriods As Integer
        Get
            Return _NumTimePeriods
        End Get
    End Property

    Public Overrides ReadOnly Property FirstInputInTimeSeries As Integer
        Get
            If IsTimeSeries Then
                ' The input's position in the model scan minus its offset in the series gives the
                ' first element's index. For example, position 17 with TimeSeriesIndex 3 gives 14.
                Return Context.ModelScan.GetModelInputIndex(Me) - TimeSeriesIndex
            Else
                Return -1
            End If
        End Get
    End Property

    Public Overrides ReadOnly Property TimeSeriesIndex As Integer
        Get
            Return _TimeSeriesIndex
        End Get
    End Property

    Public Overrides ReadOnly Property CorrelationName As String
        Get
            Return _CorrelationName
        End Get
    End Property

    Public Overrides ReadOnly Property CorrelationInstance As String
        Get
            Return _CorrelationInstance
        End Get
    End Property

    Public Overrides ReadOnly Property CorrelationColumn As String
        Get
            Return _CorrelationColumn
        End Get
    End Property

    Public Overrides ReadOnly Property CorrelationMethod As CorrelationMethod
        Get
            Return _CorrelationMethod
        End Get
    End Property

    Public Overrides ReadOnly Property HasErrors As Boolean
        Get
            Dim r As Boolean
            Dim key As String = System.Reflection.MethodInfo.GetCurrentMethod.Name
            If m_CachedData.ContainsKey(key) Then
                r = CType(m_CachedData(key), Boolean)
            Else
                ' m_ErrorInfo is filled at most once. HasErrors is True exactly when the check
                ' returned error details, and that flag is then cached.
                If m_ErrorInfo Is Nothing Then
                    ' Check for a distribution error in the function and store details.
                    m_ErrorInfo = Simulation.Excel.RunningExcelSimLibContext.CheckDistributionForErrors(Cell,
                                                                                                        LocalFunction,
                                                                                                        True)
                End If
                ' Set flag if any distribution error detected.
                r = m_ErrorInfo IsNot Nothing
                m_CachedData.Add(key, r)
            End If

            Return r
        End Get
    End Property
End Class

Partial Public Class UnscannedModelOutput
    Inherits ModelOutput

    ''' <summary>
    ''' Unlike the input class, this constructor does not parse the formula; every value comes from
    ''' the inherited Definition.
    ''' </summary>
    Public Sub New(ByVal p_Context As RiskContext,
                   ByVal p_Cell As Microsoft.Office.Interop.Excel.Range,
                   ByVal p_FormulaSegment As XLUtil.TextSegment,
                   ByVal p_LocalFunction As String)
        MyBase.New(p_Context)
        m_Cell = p_Cell
        m_FormulaSegment = p_FormulaSegment
        m_LocalFunction = p_LocalFunction

        ' Definition is read once into a local, so every field below comes from the same
        ' definition object.
        Dim RiskOutputDefinition As RiskOutputDefinition = Definition
        ' Only the Enabled setting turns on date formatting; every other DateFormatting value
        ' leaves it False.
        m_UseDateFormatting = (RiskOutputDefinition.DateFormatting = DateFormatting.Enabled)
        ' Each optional part is copied only when it is present, so absent parts leave their fields
        ' at their defaults, for example RangeIndex stays 0.
        If RiskOutputDefinition.Name IsNot Nothing Then
            m_Name = RiskOutputDefinition.Name.ResolveAsName
        End If
        If RiskOutputDefinition.RangeName IsNot Nothing Then
            m_RangeName = RiskOutputDefinition.RangeName.ResolveAsName
        End If
        If RiskOutputDefinition.RangeIndex IsNot Nothing Then
            m_RangeIndex = RiskOutputDefinition.RangeIndex.ValueAsInteger
        End If
        If RiskOutputDefinition.UnitsLabel IsNot Nothing Then
            m_Units = RiskOutputDefinition.UnitsLabel.ValueAsText
        End If

    End Sub

    Public Overloads Overrides ReadOnly Property Name _
        (Optional ByVal p_ReplaceBlankNamesWithCellAddress As Boolean = True) As String
        Get
            ' Unlike the input, the label search runs whenever m_Name is Nothing, because outputs
            ' have no DefaultNameInUse check.
            If m_Name Is Nothing Then
                Dim l_Output As Microsoft.Office.Interop.Excel.Range = Nothing
                Dim l_Labels As Microsoft.Office.Interop.Excel.Range = Nothing
                XLUtil.Dtools.RiskFindLabel(m_Cell, m_Name, l_Output, l_Labels)
            End If
            Dim r As String = m_Name
            ' As for inputs, a name that is missing or only whitespace is shown as BlankNameFormat
            ' with the cell address, unless the caller passes False.
            If p_ReplaceBlankNamesWithCellAddress _
                AndAlso String.IsNullOrWhiteSpace(r) Then
                r = m_StringServer.ResourceString("BlankNameFormat",
                                                  ExcelCellAddressDisplayText _
                                                  (ExcelCellAddressQualification.Cell))
            End If
            Return r
        End Get
    End Property

    Public Overrides ReadOnly Property LocalFunction() As String
        Get
            Return m_LocalFunction
        End Get
    End Property

    Public Overrides ReadOnly Property Cell() As Microsoft.Office.Interop.Excel.Range
        Get
            Return m_Cell
        End Get
    End Property

    Public Overrides ReadOnly Property FormulaSegment() As TextSegment
        Get
            Return m_FormulaSegment
        End Get
    End Property

    Public Overrides ReadOnly Property RangeName() As String
        Get
            Return m_RangeName
        End Get
    End Property

    Public Overrides ReadOnly Property RangeIndex() As Integer
        Get
            Return m_RangeIndex
        End Get
    End Property

    Public Overrides ReadOnly Property Units() As String
        Get
            Return m_Units
        End Get
    End Property

    Public Overrides ReadOnly Property UseDateFormatting() As Boolean
        Get
            Return m_UseDateFormatting
        End Get
    End Property

    Public Overloads Overrides ReadOnly Property ExcelCellAddressDisplayText _
        (ByVal p_Qualification As ExcelCellAddressQualification) _
        As String
        Get
            Return ModelScan.ExcelCellAddressDisplayText _
                (Cell, p_Qualification)
        End Get
    End Property

End Class
