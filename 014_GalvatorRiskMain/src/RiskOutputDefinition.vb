' Holds the settings of one spreadsheet output cell: a name, a range name and index, a units
' label, date and data-type flags, and optional convergence and six-sigma settings. One
' constructor only stores the context and cell and may create empty child settings. The other
' parses the cell's localized formula text, takes the positional arguments of its RiskOutput
' function, reads any property functions nested in it, and turns each into a FlexibleValue or an
' enum. ExcelFunction reverses that mapping and writes the settings back as localized RiskOutput
' formula text. ContainsNonDefaultSettings reports whether anything would make that text differ
' from a bare output.
Imports Galvator.DT.Core
Imports Galvator.DT.XLUtil
Imports Galvator.DT.ParseExcelFormula

Public Class RiskOutputDefinition

  ''' <summary>
  ''' The output's cell, used as the reference cell whenever an argument is parsed into a
  ''' FlexibleValue or written back as formula text.
  ''' </summary>
  Private _Cell As Microsoft.Office.Interop.Excel.Range

  Public ReadOnly Property Context() As RiskContext

  Public ReadOnly Property Cell As Microsoft.Office.Interop.Excel.Range
    Get
      Return _Cell
    End Get
  End Property

  ''' <summary>
  ''' Nothing means the argument was not given; ExcelFunction then writes an empty placeholder so
  ''' later positional arguments keep their places.
  ''' </summary>
  Public Property Name As FlexibleValue = Nothing

  Public Property RangeName As FlexibleValue = Nothing

  Public Property RangeIndex As FlexibleValue = Nothing

  Public Property UnitsLabel As FlexibleValue = Nothing

  ''' <summary>
  ''' Automatic corresponds to the absence of a RiskIsDate property function, both when parsing and
  ''' when writing.
  ''' </summary>
  Private _DateFormatting As DateFormatting = DateFormatting.Automatic
  Public Property DateFormatting As DateFormatting
    Get
      Return _DateFormatting
    End Get
    Set
      _DateFormatting = Value
    End Set
  End Property

  ''' <summary>
  ''' Automatic corresponds to the absence of a RiskIsDiscrete property function, both when parsing
  ''' and when writing.
  ''' </summary>
  Private _DataType As RandomVariableDataType = RandomVariableDataType.Automatic
  Public Property DataType As RandomVariableDataType
    Get
      Return _DataType
    End Get
    Set
      _DataType = Value
    End Set
  End Property

  ''' <summary>
  ''' When this is Nothing, ExcelFunction and ContainsNonDefaultSettings treat it the same as
  ''' settings with UseConvergenceSettings turned off.
  ''' </summary>
  Private _ConvergenceSettings As RiskConvergenceDefinition = Nothing
  Public Property ConvergenceSettings As RiskConvergenceDefinition
    Get
      Return _ConvergenceSettings
    End Get
    Set
      _ConvergenceSettings = Value
    End Set
  End Property

  ''' <summary>
  ''' When this is Nothing, ExcelFunction and ContainsNonDefaultSettings treat it the same as
  ''' settings with CalculateCapabilityMetrics turned off.
  ''' </summary>
  Private _SixSigmaSettings As RiskSixSigmaDefinition = Nothing
  Public Property SixSigmaSettings As RiskSixSigmaDefinition
    Get
      Return _SixSigmaSettings
    End Get
    Set
      _SixSigmaSettings = Value
    End Set
  End Property

  ''' <summary>
  ''' Creates a RiskOutputDefinition with default values only.
  ''' 
  ''' If p_MakeChildObjects is False, ConvergenceSettings and SixSigmaSettings stay Nothing
  ''' and code that sets them must create them first.
  ''' If p_MakeChildObjects is True, both child settings objects are created here.
  ''' </summary>
  Public Sub New(p_Context As RiskContext, p_Cell As Microsoft.Office.Interop.Excel.Range, Optional p_MakeChildObjects As Boolean = False)

    ' The check runs before any field is assigned, so a multi-cell range leaves no partly built
    ' object.
    If XLRange.ContainsMultipleCells(p_Cell) Then
      Throw New ArgumentOutOfRangeException("value", "Range of output should not have more than one cell.")
    End If
    _Context = p_Context
    _Cell = p_Cell

    If p_MakeChildObjects Then
      ConvergenceSettings = New RiskConvergenceDefinition(p_Context)
      SixSigmaSettings = New RiskSixSigmaDefinition(p_Context)
    End If

  End Sub
  ''' <summary>
  ''' Builds the definition from the cell's localized formula text. Context and Cell are stored
  ''' before parsing because the private parse helpers read them through the properties.
  ''' </summary>
  Public Sub New(p_Context As RiskContext, p_Cell As Microsoft.Office.Interop.Excel.Range, p_LocalFunction As String, Optional p_AlwaysMakeChildObjects As Boolean = False)

    _Context = p_Context
    _Cell = p_Cell

    Dim parsedFunction As Galvator.DT.ParseExcelFormula.ParsedExcelFormula = Nothing
    Try
      parsedFunction = New Galvator.DT.ParseExcelFormula.ParsedExcelFormula(CType(p_Context.NativeContext, Galvator.DT.Native.LibContext), True, p_LocalFunction)
      ' A formula with no risk output function fails here, before any argument is examined.
      If Not parsedFunction.HasRiskOutputFunction Then Throw New FunctionParsingException(p_Context, FunctionParsingStatus.NoRiskOutput, FunctionParsingErrorCategory.InternalError)

      Dim outputFunc As Galvator.DT.ParseExcelFormula.ParsedExcelFormula.RiskFunction = Nothing
      ' Takes the first function named RiskOutput. The comparison ignores case, so "riskoutput"
      ' also matches.
      For i As Integer = 0 To parsedFunction.RiskFunctions.Length - 1
        If StrComp(parsedFunction.RiskFunctions(i).Name, "RiskOutput", CompareMethod.Text) = 0 Then
          outputFunc = parsedFunction.RiskFunctions(i)
          Exit For
        End If
      Next
      If outputFunc Is Nothing Then Throw New FunctionParsingException(p_Context, FunctionParsingStatus.NoRiskOutput, FunctionParsingErrorCategory.InternalError)

      ' Positional arguments map in order to Name, RangeName and RangeIndex, and missing ones stay
      ' Nothing. For example, RiskOutput("Profit") sets only Name.
      Dim numArgs As Integer = outputFunc.Arguments.Length
      If numArgs >= 1 Then
        Name = FlexibleValue.CreateFromExcelLocalFunctionArgument(p_Context, p_Cell, outputFunc.Arguments(0).Text, FlexibleValueAllowedType.NameString)
      End If
      If numArgs >= 2 Then
        RangeName = FlexibleValue.CreateFromExcelLocalFunctionArgument(p_Context, p_Cell, outputFunc.Arguments(1).Text, FlexibleValueAllowedType.NameString)
      End If
      If numArgs >= 3 Then
        RangeIndex = FlexibleValue.CreateFromExcelLocalFunctionArgument(p_Context, p_Cell, outputFunc.Arguments(2).Text, FlexibleValueAllowedType.StatisticPercentOrRef)
      End If

      'get the units property function
      Dim numUnitsFuncs As Integer = 1
      Dim unitsFunc As Galvator.DT.ParseExcelFormula.ParsedExcelFormula.RiskPropertyFunction = ParsedExcelFormulaHelper.GetPropertyFunction(p_Context, outputFunc, ParsedExcelFormula.RiskPropertyFunction.PropertyFunctionType.Units, numUnitsFuncs)
      ' Only the first argument of the units property function is read.
      If unitsFunc IsNot Nothing Then
        UnitsLabel = FlexibleValue.CreateFromExcelLocalFunctionArgument(p_Context, p_Cell, unitsFunc.Arguments(0).Text, FlexibleValueAllowedType.NameString)
      End If

      'get the date formatting property function
      Dim numDateFormattingFuncs As Integer = 1
      Dim dateFormattingFunc As Galvator.DT.ParseExcelFormula.ParsedExcelFormula.RiskPropertyFunction = ParsedExcelFormulaHelper.GetPropertyFunction(p_Context, outputFunc, ParsedExcelFormula.RiskPropertyFunction.PropertyFunctionType.IsDate, numDateFormattingFuncs)
      ' With no IsDate function the setting is Automatic. Otherwise the boolean argument chooses
      ' between Enabled (True) and Disabled (False).
      If dateFormattingFunc Is Nothing Then
        DateFormatting = Main.DateFormatting.Automatic
      Else
        Dim dateFormattingFlexVal As FlexibleValue = FlexibleValue.CreateFromExcelLocalFunctionArgument(p_Context, p_Cell, dateFormattingFunc.Arguments(0).Text, FlexibleValueAllowedType.StaticBoolean)
        DateFormatting = If(dateFormattingFlexVal.ValueAsBoolean, Main.DateFormatting.Enabled, Main.DateFormatting.Disabled)
      End If

      'get the data type property function
      Dim numDataTypeFuncs As Integer = 1
      Dim dataTypeFunc As Galvator.DT.ParseExcelFormula.ParsedExcelFormula.RiskPropertyFunction = ParsedExcelFormulaHelper.GetPropertyFunction(p_Context, outputFunc, ParsedExcelFormula.RiskPropertyFunction.PropertyFunctionType.IsDiscrete, numDataTypeFuncs)
      ' This maps the same way as the IsDate function: no function gives Automatic, True gives
      ' Discrete and False gives Continuous.
      If dataTypeFunc Is Nothing Then
        DataType = RandomVariableDataType.Automatic
      Else
        Dim dataTypeFlexVal As FlexibleValue = FlexibleValue.CreateFromExcelLocalFunctionArgument(p_Context, p_Cell, dataTypeFunc.Arguments(0).Text, FlexibleValueAllowedType.StaticBoolean)
        DataType = If(dataTypeFlexVal.ValueAsBoolean, RandomVariableDataType.Discrete, RandomVariableDataType.Continuous)
      End If

      Dim numConvergencePropertyFuncs As Integer = -1
      Dim convergencePropertyFunc As Galvator.DT.ParseExcelFormula.ParsedExcelFormula.RiskPropertyFunction = ParsedExcelFormulaHelper.GetPropertyFunction(p_Context, outputFunc, ParsedExcelFormula.RiskPropertyFunction.PropertyFunctionType.Convergence, numConvergencePropertyFuncs)
      ' A convergence property function creates settings with UseConvergenceSettings turned on.
      ' Without one, the settings stay Nothing unless the caller asked for default child objects.
      If convergencePropertyFunc IsNot Nothing Then
        ConvergenceSettings = ParseRiskConvergencePropertyFunction(convergencePropertyFunc)
      End If
      If ConvergenceSettings Is Nothing Then
        If p_AlwaysMakeChildObjects Then ConvergenceSettings = New RiskConvergenceDefinition(p_Context)
      End If

      Dim numSigmaPropertyFuncs As Integer = -1
      Dim sixSigmaPropertyFunc As Galvator.DT.ParseExcelFormula.ParsedExcelFormula.RiskPropertyFunction = ParsedExcelFormulaHelper.GetPropertyFunction(p_Context, outputFunc, ParsedExcelFormula.RiskPropertyFunction.PropertyFunctionType.SixSigma, numSigmaPropertyFuncs)
      ' A six-sigma property function creates settings with CalculateCapabilityMetrics turned on.
      ' Without one, the settings stay Nothing unless the caller asked for default child objects.
      If sixSigmaPropertyFunc IsNot Nothing Then
        SixSigmaSettings = ParseRiskSixSigmaPropertyFunction(sixSigmaPropertyFunc)
      End If
      If SixSigmaSettings Is Nothing Then
        If p_AlwaysMakeChildObjects Then SixSigmaSettings = New RiskSixSigmaDefinition(p_Context)
      End If
    Catch ex As FunctionParsingException
      Throw ex
    Catch ex As Exception
      Throw New FunctionParsingException(p_Context, FunctionParsingStatus.ExcelFunctionParsingError, FunctionParsingErrorCategory.InternalError)
    Finally
      ' The parsed formula is disposed on every path, whether it succeeds or throws.
      If parsedFunction IsNot Nothing Then parsedFunction.Dispose()
    End Try

  End Sub

  ''' <summary>
  ''' Argument order: 0 is the tolerance, 1 is the tolerance type code, 2 is the confidence level, 3
  ''' to 5 are the mean, standard deviation and percentile test flags, and 6 is the percentile to
  ''' test.
  ''' </summary>
  Private Function ParseRiskConvergencePropertyFunction(p_ConvergenceFunc As ParsedExcelFormula.RiskPropertyFunction) As RiskConvergenceDefinition

    Dim conv As New RiskConvergenceDefinition(Context)
    conv.UseConvergenceSettings = True
    Dim numArgs As Integer = p_ConvergenceFunc.Arguments.Length

    ' The type code is read before argument 0 because the type decides how the tolerance is
    ' parsed. For example, RiskConvergence(5%,2,95%) gives a percentage tolerance of 5% with a
    ' confidence level of 95%.
    If numArgs >= 2 Then
      Dim errorTypeFlexVal As FlexibleValue = FlexibleValue.CreateFromExcelLocalFunctionArgument(Context, Cell, p_ConvergenceFunc.Arguments(1).Text, FlexibleValueAllowedType.StaticNumber)
      Select Case errorTypeFlexVal.ValueAsInteger
        Case 1
          conv.ToleranceType = ConvergenceToleranceType.Absolute
        Case 2
          conv.ToleranceType = ConvergenceToleranceType.Percentage
        Case Else
          ' Only codes 1 and 2 are accepted; any other number, such as 3, rejects the whole
          ' formula.
          Throw New FunctionParsingException(Context, FunctionParsingStatus.InvalidParameter, FunctionParsingErrorCategory.InternalError)
      End Select
    Else
      ' When the type argument is omitted, the tolerance is treated as absolute.
      conv.ToleranceType = ConvergenceToleranceType.Absolute
    End If

    If numArgs >= 1 Then
      Select Case conv.ToleranceType

        Case ConvergenceToleranceType.Absolute
          ' Only the field that matches the type is filled; the other tolerance field keeps
          ' whatever the new RiskConvergenceDefinition holds.
          conv.ToleranceAbsolute = FlexibleValue.CreateFromExcelLocalFunctionArgument(Context, Cell, p_ConvergenceFunc.Arguments(0).Text, FlexibleValueAllowedType.StatisticValueOrRef)
        Case ConvergenceToleranceType.Percentage
          conv.TolerancePercentage = FlexibleValue.CreateFromExcelLocalFunctionArgument(Context, Cell, p_ConvergenceFunc.Arguments(0).Text, FlexibleValueAllowedType.StatisticPercentOrRef)
        Case Else
          Throw New FunctionParsingException(Context, FunctionParsingStatus.InvalidParameter, FunctionParsingErrorCategory.InternalError)
      End Select
    End If

    If numArgs >= 3 Then
      conv.ConfidenceLevel = FlexibleValue.CreateFromExcelLocalFunctionArgument(Context, Cell, p_ConvergenceFunc.Arguments(2).Text, FlexibleValueAllowedType.StatisticPercentOrRef)
    End If

    If numArgs >= 4 Then
      ' The three test flags default to False when their arguments are omitted.
      conv.TestMean = FlexibleValue.CreateFromExcelLocalFunctionArgument(Context, Cell, p_ConvergenceFunc.Arguments(3).Text, FlexibleValueAllowedType.StaticBoolean).ValueAsBoolean
    Else
      conv.TestMean = False
    End If

    If numArgs >= 5 Then
      conv.TestStdDeviation = FlexibleValue.CreateFromExcelLocalFunctionArgument(Context, Cell, p_ConvergenceFunc.Arguments(4).Text, FlexibleValueAllowedType.StaticBoolean).ValueAsBoolean
    Else
      conv.TestStdDeviation = False
    End If

    If numArgs >= 6 Then
      conv.TestPercentile = FlexibleValue.CreateFromExcelLocalFunctionArgument(Context, Cell, p_ConvergenceFunc.Arguments(5).Text, FlexibleValueAllowedType.StaticBoolean).ValueAsBoolean
    Else
      conv.TestPercentile = False
    End If

    ' The percentile argument is read only when the sixth argument turned TestPercentile on.
    ' Otherwise a seventh argument is ignored.
    If numArgs >= 7 And conv.TestPercentile Then
      conv.PercentileToTest = FlexibleValue.CreateFromExcelLocalFunctionArgument(Context, Cell, p_ConvergenceFunc.Arguments(6).Text, FlexibleValueAllowedType.StatisticPercentOrRef)
    End If

    Return conv

  End Function

  ''' <summary>
  ''' Argument order: LSL, USL, Target, long-term shift, then the upper/lower X bound. Any trailing
  ''' arguments that are omitted leave those settings as the new object holds them.
  ''' </summary>
  Private Function ParseRiskSixSigmaPropertyFunction(p_SixSigmaFunc As ParsedExcelFormula.RiskPropertyFunction) As RiskSixSigmaDefinition

    Dim sixSig As New RiskSixSigmaDefinition(Context)
    sixSig.CalculateCapabilityMetrics = True

    Dim numArgs As Integer = p_SixSigmaFunc.Arguments.Length

    If numArgs >= 1 Then
      sixSig.LSL = FlexibleValue.CreateFromExcelLocalFunctionArgument(Context, Cell, p_SixSigmaFunc.Arguments(0).Text, FlexibleValueAllowedType.StatisticValueOrRef)
    End If
    If numArgs >= 2 Then
      sixSig.USL = FlexibleValue.CreateFromExcelLocalFunctionArgument(Context, Cell, p_SixSigmaFunc.Arguments(1).Text, FlexibleValueAllowedType.StatisticValueOrRef)
    End If
    If numArgs >= 3 Then
      sixSig.Target = FlexibleValue.CreateFromExcelLocalFunctionArgument(Context, Cell, p_SixSigmaFunc.Arguments(2).Text, FlexibleValueAllowedType.StatisticValueOrRef)
    End If
    If numArgs >= 4 Then

      Dim f As FlexibleValue = FlexibleValue.CreateFromExcelLocalFunctionArgument(Context, Cell, p_SixSigmaFunc.Arguments(3).Text, FlexibleValueAllowedType.StatisticPercentOrRef)
      ' The shift counts as in use when it is a nonzero number, or when its source is anything
      ' other than a plain value. For example, 0 turns it off, 1.5 turns it on, and a reference is
      ' always kept.
      If (f.Type = BasicValueType.Number AndAlso f.ValueAsDouble <> 0) Or f.Source <> FlexibleValueSource.Value Then
        sixSig.UseLongTermShift = True
        sixSig.LongTermShift = f
      Else
        sixSig.UseLongTermShift = False
        sixSig.LongTermShift = Nothing
      End If
    End If
    If numArgs >= 5 Then
      sixSig.UpperLowerXBound = FlexibleValue.CreateFromExcelLocalFunctionArgument(Context, Cell, p_SixSigmaFunc.Arguments(4).Text, FlexibleValueAllowedType.StatisticPercentOrRef)
    End If

    Return sixSig

  End Function

  ''' <summary>
  ''' The first three positional arguments are always written, with "" placeholders when unset.
  ''' Property functions are appended only for settings that differ from Automatic or that are
  ''' enabled and complete.
  ''' </summary>
  Public ReadOnly Property ExcelFunction As String
    Get

      Dim vals As New List(Of String)
      If Name IsNot Nothing Then
        vals.Add(Name.ExcelLocalArgument(Cell, True))
      Else
        vals.Add("")
      End If
      If RangeName IsNot Nothing Then
        vals.Add(RangeName.ExcelLocalArgument(Cell, True))
      Else
        vals.Add("")
      End If
      If RangeIndex IsNot Nothing Then
        vals.Add(RangeIndex.ExcelLocalArgument(Cell, True))
      Else
        vals.Add("")
      End If
      If UnitsLabel IsNot Nothing Then
        vals.Add("RiskUnits(" & UnitsLabel.ExcelLocalArgument(Cell, True) & ")")
      End If
      ' Automatic writes nothing, so reparsing the result gives Automatic again. Boolean text
      ' comes from the context's localization so it matches the workbook's language.
      Select Case Me.DateFormatting
        Case Main.DateFormatting.Enabled
          vals.Add("RiskIsDate(" & Context.ExcelLocalization.BooleanText(True) & ")")
        Case Main.DateFormatting.Disabled
          vals.Add("RiskIsDate(" & Context.ExcelLocalization.BooleanText(False) & ")")
        Case Main.DateFormatting.Automatic
          'do nothing
      End Select

      Select Case DataType
        Case RandomVariableDataType.Discrete
          vals.Add("RiskIsDiscrete(" & Context.ExcelLocalization.BooleanText(True) & ")")
        Case RandomVariableDataType.Continuous
          vals.Add("RiskIsDiscrete(" & Context.ExcelLocalization.BooleanText(False) & ")")
        Case RandomVariableDataType.Automatic
          'do nothing
      End Select

      If ConvergenceSettings IsNot Nothing AndAlso ConvergenceSettings.UseConvergenceSettings Then
        Dim convFunc As String = CreateConvergencePropertyFunction()
        ' Nothing from the builder means the convergence settings were incomplete, so the property
        ' function is silently left out and no error is raised.
        If convFunc IsNot Nothing Then
          vals.Add(convFunc)
        End If
      End If

      If SixSigmaSettings IsNot Nothing AndAlso SixSigmaSettings.CalculateCapabilityMetrics Then
        Dim sigmaFunc As String = CreateSixSigmaPropertyFunction()
        If sigmaFunc IsNot Nothing Then
          vals.Add(sigmaFunc)
        End If
      End If

      ' ConstructLocalFunction assembles the function name and argument texts into localized
      ' formula text.
      Return FormulaUtil.ConstructLocalFunction(Context, "RiskOutput", vals, True)

    End Get
  End Property

  ''' <summary>
  ''' Writes the tolerance followed by its type code, "1" for absolute or "2" for percentage, which
  ''' are the codes the parser accepts. Any missing required value returns Nothing instead of a
  ''' partial function.
  ''' </summary>
  Private Function CreateConvergencePropertyFunction() As String
    Dim vals As New List(Of String)
    XLRange.ParentWorksheet(Cell)
    Select Case ConvergenceSettings.ToleranceType
      Case ConvergenceToleranceType.Absolute
        If ConvergenceSettings.ToleranceAbsolute Is Nothing Then
          Return Nothing 'don't throw error, just don't add Converge property function
        Else
          vals.Add(ConvergenceSettings.ToleranceAbsolute.ExcelLocalArgument(Cell, True))
          vals.Add("1")
        End If
      Case ConvergenceToleranceType.Percentage
        If ConvergenceSettings.TolerancePercentage Is Nothing Then
          Return Nothing 'don't throw error, just don't add Converge property function
        Else
          vals.Add(ConvergenceSettings.TolerancePercentage.ExcelLocalArgument(Cell, True))
          vals.Add("2")
        End If
      Case Else
        Throw New ArgumentOutOfRangeException("ConvergenceToleranceType")
    End Select

    If ConvergenceSettings.ConfidenceLevel Is Nothing Then
      Return Nothing 'don't throw error, just don't add Converge property function
    Else
      vals.Add(ConvergenceSettings.ConfidenceLevel.ExcelLocalArgument(Cell, True))
      vals.Add(Context.ExcelLocalization.BooleanText(ConvergenceSettings.TestMean))
      ' Trailing flags are trimmed. The standard-deviation flag is written only when it or the
      ' percentile test is on, and the percentile flag and its value only when testing the
      ' percentile. For example, with only TestMean on, the result is (tol, 1, conf, TRUE).
      If ConvergenceSettings.TestStdDeviation Or ConvergenceSettings.TestPercentile Then vals.Add(Context.ExcelLocalization.BooleanText(ConvergenceSettings.TestStdDeviation))
      If ConvergenceSettings.TestPercentile Then
        vals.Add(Context.ExcelLocalization.BooleanText(True))
        If ConvergenceSettings.PercentileToTest Is Nothing Then
          Return Nothing 'don't throw error, just don't add Converge property function
        Else
          vals.Add(ConvergenceSettings.PercentileToTest.ExcelLocalArgument(Cell, True))
        End If
      End If

      Return FormulaUtil.ConstructLocalFunction(Context, "RiskConvergence", vals, True)

    End If
  End Function
  ''' <summary>
  ''' LSL, USL, Target and the X bound are all required; if any is Nothing the function returns
  ''' Nothing and the property function is omitted.
  ''' </summary>
  Private Function CreateSixSigmaPropertyFunction() As String
    Dim vals As New List(Of String)

    If SixSigmaSettings.LSL Is Nothing Then
      Return Nothing 'don't throw error, just don't add Six Sigma property function
    Else
      vals.Add(SixSigmaSettings.LSL.ExcelLocalArgument(Cell, True))
      If SixSigmaSettings.USL Is Nothing Then
        Return Nothing 'don't throw error, just don't add Six Sigma property function
      Else
        vals.Add(SixSigmaSettings.USL.ExcelLocalArgument(Cell, True))
        If SixSigmaSettings.Target Is Nothing Then
          Return Nothing 'don't throw error, just don't add Six Sigma property function
        Else
          vals.Add(SixSigmaSettings.Target.ExcelLocalArgument(Cell, True))
          If SixSigmaSettings.UseLongTermShift Then
            If SixSigmaSettings.LongTermShift Is Nothing Then
              Return Nothing 'don't throw error, just don't add Six Sigma property function
            Else
              vals.Add(SixSigmaSettings.LongTermShift.ExcelLocalArgument(Cell, True))
            End If
          Else
            ' An unused shift is written as "0", which the parser turns back into UseLongTermShift
            ' = False.
            vals.Add("0")
          End If
          If SixSigmaSettings.UpperLowerXBound Is Nothing Then
            Return Nothing 'don't throw error, just don't add Six Sigma property function
          Else
            vals.Add(SixSigmaSettings.UpperLowerXBound.ExcelLocalArgument(Cell, True))

            Return FormulaUtil.ConstructLocalFunction(Context, "RiskSixSigma", vals, True)
          End If
        End If
      End If
    End If
  End Function

  ''' <summary>
  ''' Reports whether ExcelFunction would write more than an empty RiskOutput. Name always counts,
  ''' while RangeName and RangeIndex count only when p_IgnoreRangeSettings is False.
  ''' </summary>
  Public Function ContainsNonDefaultSettings(p_IgnoreRangeSettings As Boolean) As Boolean
    If Name IsNot Nothing Then Return True
    If Not p_IgnoreRangeSettings AndAlso RangeName IsNot Nothing Then Return True
    If Not p_IgnoreRangeSettings AndAlso RangeIndex IsNot Nothing Then Return True
    If UnitsLabel IsNot Nothing Then Return True
    If DateFormatting <> Main.DateFormatting.Automatic Then Return True
    If DataType <> RandomVariableDataType.Automatic Then Return True
    ' The child settings count only when they are switched on, even if their other fields hold
    ' values.
    If ConvergenceSettings IsNot Nothing AndAlso ConvergenceSettings.UseConvergenceSettings Then Return True
    If SixSigmaSettings IsNot Nothing AndAlso SixSigmaSettings.CalculateCapabilityMetrics Then Return True

    Return False
  End Function
End Class
