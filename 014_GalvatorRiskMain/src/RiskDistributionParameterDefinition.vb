Imports Galvator.DT.Core
Imports Galvator.DT.Core.FitLib
Imports Galvator.DT.ParseExcelFormula
Imports Galvator.DT.XLUtil

''' <summary>
''' The distribution parameter defintion for an alternate (percentile or location) argument.
''' </summary>
''' <remarks>
''' This definition is immutable...all properties are readonly.
''' </remarks>
Public Class RiskDistributionAlternateParameterDefinition
  Inherits RiskDistributionParameterDefinition

  Private m_AlternateParameterType As AlternateParameterType
  Private m_Role As ArgumentType
  Private m_Percentile As Double = Double.NaN
  Private m_UsesFormulaicDefinition As Boolean
  Private m_DisplayText As String
  Private m_FunctionText As String
  Private m_Description As String
  Private m_DomainMinimum As DomainLimit
  Private m_DomainMaximum As DomainLimit
  Private m_DateUsage As ArgumentDateUsage

  ''' <summary>
  ''' Field initializers run after MyBase.New, so Context is available here and the string server
  ''' is ready before any constructor body reads it.
  ''' </summary>
  Private m_StringServer As StringServer = Context.CreateStringServer(LocalizedStringCategory.DomainClasses,
                                                                      "Distribution_ParameterDefinition")

  ''' <summary>
  ''' This constructor accepts a percentile.
  ''' </summary>
  ''' <param name="p_Parameterization"></param>
  ''' <param name="p_Percentile"></param>
  ''' <param name="p_Position"></param>
  Friend Sub New(ByVal p_Parameterization As RiskDistributionParameterization, ByVal p_Percentile As Double,
                 ByVal p_Position As Integer)
    MyBase.New(p_Parameterization, p_Parameterization.DistributionType, p_Position)

    ' In this class -2 marks a percentile, -3 the Location, -4 a blank argument, and values 0 or
    ' higher a standard argument index.
    m_AlternateParameterType = CType(-2, AlternateParameterType)
    m_Role = ArgumentType.Other
    m_Percentile = p_Percentile
    m_UsesFormulaicDefinition = False
    ' CStr formats with the current culture, e.g. 0.05 gives "5%". The same text is reused as
    ' the function text on the next line.
    m_DisplayText = CStr(m_Percentile * 100.0) & "%"
    m_FunctionText = m_DisplayText
    m_Description = m_StringServer.ResourceString("Percentile_Description", m_DisplayText)
    m_DomainMinimum = DomainLimit.NegativeInfinity()
    m_DomainMaximum = DomainLimit.PositiveInfinity()
    m_DateUsage = If(p_Parameterization.DateMode, ArgumentDateUsage.DateValue, ArgumentDateUsage.Numeric)
  End Sub

  ''' <summary>
  ''' This constructor accepts corresponding standard parameter index (0-based).
  ''' If the parameter index does not correspond to any standard parameters,
  ''' specify -1 to indicate the Location.
  ''' </summary>
  ''' <param name="p_Parameterization"></param>
  ''' <param name="p_StandardArgIndex"></param>
  ''' <param name="p_Position"></param>
  Friend Sub New(ByVal p_Parameterization As RiskDistributionParameterization, ByVal p_StandardArgIndex As Integer,
                 ByVal p_Position As Integer)
    MyBase.New(p_Parameterization, p_Parameterization.DistributionType, p_Position)

    ' Any negative index is treated as the Location, not only -1.
    If p_StandardArgIndex >= 0 Then
      m_AlternateParameterType = CType(p_StandardArgIndex, AlternateParameterType)
      m_Role = PDFGetArgType(Me.DistributionType, CInt(m_AlternateParameterType))
      m_Percentile = Double.NaN
      m_UsesFormulaicDefinition = False
      m_DisplayText = PDFGetArgName(Me.DistributionType, CInt(m_AlternateParameterType), True, Context.Language)
      ' The function text uses the name fetched with False and no language, in quotes, so it can
      ' differ from the localized display text.
      m_FunctionText =
        StringUtil.SurroundInQuotes(PDFGetArgName(p_Parameterization.DistributionType, p_StandardArgIndex, False))
      m_Description = PdfLib.pdfGetDistributionArgDescription(Context.Language,
                                                              PDFGetName(Me.DistributionType, False),
                                                              CInt(m_AlternateParameterType))
      ' This constructor always gives infinite bounds, while the function-text constructor takes
      ' the bounds from PDFGetArgDomain for the same index.
      m_DomainMinimum = DomainLimit.NegativeInfinity()
      m_DomainMaximum = DomainLimit.PositiveInfinity()
      m_DateUsage = If(p_Parameterization.DateMode, PDFGetArgDateUsage(Me.DistributionType,
                                                                       CInt(m_AlternateParameterType)),
                                                    ArgumentDateUsage.Numeric)
    Else
      ' Special case of the Location argument.
      m_AlternateParameterType = CType(-3, AlternateParameterType)
      m_Role = ArgumentType.CentralLocation
      m_Percentile = Double.NaN
      m_UsesFormulaicDefinition = False
      m_DisplayText = m_StringServer.ResourceString("Location_DisplayText")
      m_FunctionText = StringUtil.SurroundInQuotes("Loc")
      m_Description = m_StringServer.ResourceString("Location_Description")
      m_DomainMinimum = DomainLimit.NegativeInfinity()
      m_DomainMaximum = DomainLimit.PositiveInfinity()
      m_DateUsage = If(p_Parameterization.DateMode, ArgumentDateUsage.DateValue, ArgumentDateUsage.Numeric)
    End If
  End Sub

  ''' <summary>
  ''' This ctor is used for actual excel distribution functions.
  ''' In those cases, we poll for the alternate parameter type
  ''' by reading the function text itself.
  ''' </summary>
  ''' <param name="p_Parameterization"></param>
  ''' <param name="p_FunctionText"></param>
  ''' <param name="p_Position"></param>
  Friend Sub New(ByVal p_Parameterization As RiskDistributionParameterization, ByVal p_FunctionText As String,
                 ByVal p_Position As Integer, Optional p_ReversePercentileValues As Boolean = False)

    MyBase.New(p_Parameterization, p_Parameterization.DistributionType, p_Position)
    m_FunctionText = p_FunctionText
    ' This must run before the Select below, because it sets the type, percentile and formulaic
    ' flag that the Select branches on. The raw argument text is kept as FunctionText as
    ' written, without the quoting the index constructor applies.
    ReadParameterDefinition(p_Parameterization, p_FunctionText, p_ReversePercentileValues)

    Select Case m_AlternateParameterType
      ' Both the invalid (-1) and the blank (-4) case give non-existing bounds and never a date
      ' usage, whatever the date mode.
      Case -1 ' Invalid definition?
        m_DisplayText = ""
        m_Description = ""
        m_Role = ArgumentType.Other
        m_DomainMinimum = DomainLimit.NonExisting()
        m_DomainMaximum = DomainLimit.NonExisting()
        m_DateUsage = ArgumentDateUsage.Numeric
      Case -4 ' Alternate "Blank Parameter" definition? (e.g. RiskSomething("myNamedParameter",) )
        m_DisplayText = "?"
        m_Description = ""
        m_Role = ArgumentType.Other
        m_DomainMinimum = DomainLimit.NonExisting()
        m_DomainMaximum = DomainLimit.NonExisting()
        m_DateUsage = ArgumentDateUsage.Numeric
      Case -3
        m_DisplayText = m_StringServer.ResourceString("Location_DisplayText")
        m_Description = m_StringServer.ResourceString("Location_Description")
        m_Role = ArgumentType.CentralLocation
        m_DomainMinimum = DomainLimit.NegativeInfinity()
        m_DomainMaximum = DomainLimit.PositiveInfinity()
        m_DateUsage = If(p_Parameterization.DateMode, ArgumentDateUsage.DateValue, ArgumentDateUsage.Numeric)
      Case -2
        Dim percent = m_Percentile * 100.0
        If m_UsesFormulaicDefinition Then
          ' Only formula-derived values are rounded, e.g. 0.123456 gives 12.3456, shown as
          ' "12.35%". A literal percentile shows the unrounded product.
          percent = Math.Round(percent, 2) ' Percentile formulas allow more significant digits.
        End If
        m_DisplayText = CStr(percent) & "%"
        m_Description = m_StringServer.ResourceString("Percentile_Description", m_DisplayText)
        m_Role = ArgumentType.Other
        m_DomainMinimum = DomainLimit.NegativeInfinity()
        m_DomainMaximum = DomainLimit.PositiveInfinity()
        m_DateUsage = If(p_Parameterization.DateMode, ArgumentDateUsage.DateValue, ArgumentDateUsage.Numeric)
      ' The domain comes from PDFGetArgDomain through the ByRef fields, unlike the index
      ' constructor, which always uses infinite bounds.
      Case Is >= 0
        m_DisplayText = PDFGetArgName(Me.DistributionType, CInt(m_AlternateParameterType), True, Context.Language)
        m_Description = PdfLib.pdfGetDistributionArgDescription(Context.Language,
                                                                PDFGetName(Me.DistributionType, False),
                                                                CInt(m_AlternateParameterType))
        m_Role = PDFGetArgType(Me.DistributionType, CInt(m_AlternateParameterType))
        Galvator.DT.Core.FitLib.PDFGetArgDomain(Me.DistributionType, CInt(m_AlternateParameterType),
                                                m_DomainMinimum, m_DomainMaximum)
        m_DateUsage = If(p_Parameterization.DateMode, PDFGetArgDateUsage(Me.DistributionType,
                                                                         CInt(m_AlternateParameterType)),
                                                      ArgumentDateUsage.Numeric)
    End Select
  End Sub

  Private Sub ReadParameterDefinition(ByVal p_Parameterization As RiskDistributionParameterization,
                                      ByVal p_FunctionText As String,
                                      Optional p_ReversePercentileValues As Boolean = False)
    m_AlternateParameterType = CType(-4, AlternateParameterType)
    m_Percentile = Double.NaN
    m_UsesFormulaicDefinition = False

    Try
      Dim funcVal =
        FlexibleValue.CreateFromExcelLocalFunctionArgument(p_Parameterization.Context, p_Parameterization.ContextCell,
                                                           p_FunctionText)
      ' A default-source value is used as is; anything else is resolved to its value before the
      ' type is read.
      If funcVal IsNot Nothing AndAlso funcVal.Source <> FlexibleValueSource.Value Then
        m_UsesFormulaicDefinition = True
        funcVal = funcVal.Resolve(False) ' Allow loading formula value
      End If

      If funcVal Is Nothing Then
        Return
      End If

      ' Only text (an argument name) and number (a percentile) change the type. Blank and every
      ' other value type keep -4.
      Select Case funcVal.Type
        Case BasicValueType.Unknown ' Nothing (blank) text.
          Return

        Case BasicValueType.Text
          ' The type becomes whatever index PDFGetArgIndex returns for the text. The constructor
          ' then handles -1 and any value 0 or higher.
          m_AlternateParameterType = PDFGetArgIndex(Me.DistributionType, funcVal.ValueAsText)

        Case BasicValueType.Number
          m_AlternateParameterType = CType(-2, AlternateParameterType)
          ' When reversed, the stored percentile is the complement of the cell value, e.g. 0.9
          ' is stored as 0.1.
          m_Percentile = If(p_ReversePercentileValues, 1 - funcVal.ValueAsDouble, funcVal.ValueAsDouble)

        Case Else
          Return ' Not supported.
      End Select
    Catch ex As Exception
    End Try
  End Sub

  Friend Overrides Function ConstructParameterFromParsedFunction(
    p_RiskFunction As ParsedExcelFormula.RiskDistributionFunction, p_MakeReadOnly As Boolean) _
    As RiskDistributionParameter
    ' Position 0 reads argument 1 and Position 2 reads argument 5, so the even-indexed arguments
    ' in between are never read here. When the function has too few arguments the text is
    ' Nothing.
    Dim argIndex = 1 + Position * 2 ' Account for Data Array argument.
    Dim functionText = If(p_RiskFunction.Arguments.Count > argIndex, p_RiskFunction.Arguments(argIndex).Text, Nothing)
    Return New RiskDistributionParameter(Me, p_MakeReadOnly, functionText)
  End Function

  ''' <summary>
  ''' Indicates the specific alternative parameter type,
  ''' which may be any integer 0 or higher or a value,
  ''' Location or Percentile (negative).
  ''' </summary>
  Public ReadOnly Property AltParameterType() As AlternateParameterType
    Get
      Return m_AlternateParameterType
    End Get
  End Property

  ''' <summary>
  ''' The argument role of the parameter according to the specific
  ''' distribution application.
  ''' </summary>
  Public Overrides ReadOnly Property ArgumentRole() As ArgumentType
    Get
      Return m_Role
    End Get
  End Property

  ''' <summary>
  ''' The localized display text of the distribution argument
  ''' </summary>
  Public Overrides ReadOnly Property DisplayText() As String
    Get
      Return m_DisplayText
    End Get
  End Property

  ''' <summary>
  ''' The localized description text of the distribution argument
  ''' </summary>
  Public Overrides ReadOnly Property Description() As String
    Get
      Return m_Description
    End Get
  End Property

  ''' <summary>
  ''' The minimum value of the domain
  ''' </summary>
  Public Overrides ReadOnly Property DomainMinimum() As DomainLimit
    Get
      Return m_DomainMinimum
    End Get
  End Property

  ''' <summary>
  ''' The maximum value of the domain
  ''' </summary>
  Public Overrides ReadOnly Property DomainMaximum() As DomainLimit
    Get
      Return m_DomainMaximum
    End Get
  End Property

  ''' <summary>
  ''' When true, the distribution parameter type may only accept integer values.
  ''' </summary>
  Public Overrides ReadOnly Property IntegerValuesOnly() As Boolean
    Get
      Return False
    End Get
  End Property

  ''' <summary>
  ''' Indicates whether this argument is treated as a date when
  ''' the simulation context is a date simulation (time-series)
  ''' </summary>
  Public Overrides ReadOnly Property DateUsage As ArgumentDateUsage
    Get
      Return m_DateUsage
    End Get
  End Property

  ''' <summary>
  ''' Returns the formatted function text used when this
  ''' parameter is represented as a function.
  ''' </summary>
  ''' <returns></returns>
  Public Overrides ReadOnly Property FunctionText As String
    Get
      Return m_FunctionText
    End Get
  End Property

  ''' <summary>
  ''' Returns a value that indicates whether the distriubtion parameter
  ''' is expressed as a formula. Otherwise, the parameter is economically
  ''' described as a numeric value.
  ''' It is generally preferrable to describe a distribution parameter
  ''' with a numeric value instead of a formula.
  ''' </summary>
  Public Overrides ReadOnly Property UsesFormulaicDefinition() As Boolean
    Get
      Return m_UsesFormulaicDefinition
    End Get
  End Property

  ''' <summary>
  ''' This parameter definition yields a blank to be encoded as #N/A error
  ''' </summary>
  ''' <value></value>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Overrides ReadOnly Property EncodeBlankAsNAError As Boolean
    Get
      Return True
    End Get
  End Property

  Public Overrides ReadOnly Property MathematicalComparisonHash As String
    Get
      ' A formula is keyed by its text before the type is checked, so two formulas with the same
      ' value but different text never compare equal.
      If UsesFormulaicDefinition Then
        Return "AltParamFormula:" & m_FunctionText
      End If

      Select Case m_AlternateParameterType
        Case CInt(-3) ' RiskDistribution.AlternateParameterType.Location
          Return "AltParamLocation"

        Case CInt(-2) ' RiskDistribution.AlternateParameterType.Percentile
          ' With no percentile value there is no key; Nothing is returned, as it is for invalid
          ' or blank types.
          If Double.IsNaN(m_Percentile) Then
            Return Nothing
          ElseIf Parameterization.AlternateParameterMode = AlternateParameterMode.CumDesPercentiles Then
            ' In ProbabilityGreaterThan mode the key is built from the complement, so a stored
            ' 0.25 yields "AltPercentile:0.75".
            Return "AltPercentile:" & StringUtil.DoubleToInvariantText(1 - m_Percentile)
          Else
            Return "AltPercentile:" & StringUtil.DoubleToInvariantText(m_Percentile)
          End If

        Case Is >= 0
          ' This key has the same format as the standard definition's key, so an alternate that
          ' names standard argument n gets the same key as the standard parameter at position n.
          Return "StdParam:" & CInt(m_AlternateParameterType)

        Case Else
          Return Nothing
      End Select
    End Get
  End Property

  ''' <summary>
  ''' The percentile cumulative probability value (0 - 1) or NaN if not a percentile.
  ''' </summary>
  Public ReadOnly Property Percentile() As Double
    Get
      Return m_Percentile
    End Get
  End Property

End Class

''' <summary>
''' The distribution parameter defintion for the shift argument.
''' </summary>
''' <remarks>
''' This definition is immutable...all properties are readonly.
''' </remarks>
Public Class RiskDistributionShiftParameterDefinition
  Inherits RiskDistributionParameterDefinition

  Private m_DateUsage As ArgumentDateUsage
  Private m_IsOptional As Boolean

  Private m_StringServer As StringServer = Context.CreateStringServer(LocalizedStringCategory.DomainClasses,
                                                                      "Distribution_ParameterDefinition_Shift")

  ''' <param name="p_Parameterization"></param>
  ''' <param name="p_Position"></param>
  Friend Sub New(ByVal p_Parameterization As RiskDistributionParameterization, ByVal p_Position As Integer)
    MyBase.New(p_Parameterization, p_Parameterization.DistributionType, p_Position)

    ' In date mode a required shift is a start date and an optional shift is an optional date.
    m_DateUsage = If(Me.Parameterization.DateMode,
                     If(p_Parameterization.ShiftRequired, ArgumentDateUsage.DateValue, ArgumentDateUsage.DateValue),
                     ArgumentDateUsage.Numeric)
    ' Optional exactly when the parameterization does not require a shift.
    m_IsOptional = Not p_Parameterization.ShiftRequired
  End Sub

  ''' <summary>
  ''' The localized display text of the distribution argument
  ''' </summary>
  Public Overrides ReadOnly Property DisplayText() As String
    Get
      Return m_StringServer.ResourceString("DisplayText")
    End Get
  End Property

  ''' <summary>
  ''' The localized description text of the distribution argument
  ''' </summary>
  Public Overrides ReadOnly Property Description() As String
    Get
      Return m_StringServer.ResourceString("Description")
    End Get
  End Property

  ''' <summary>
  ''' The minimum value of the domain
  ''' </summary>
  Public Overrides ReadOnly Property DomainMinimum() As DomainLimit
    Get
      Return DomainLimit.NegativeInfinity()
    End Get
  End Property

  ''' <summary>
  ''' The maximum value of the domain
  ''' </summary>
  Public Overrides ReadOnly Property DomainMaximum() As DomainLimit
    Get
      Return DomainLimit.PositiveInfinity()
    End Get
  End Property

  ''' <summary>
  ''' Indicates whether this argument is treated as a date when
  ''' the simulation context is a date simulation (time-series)
  ''' </summary>
  Public Overrides ReadOnly Property DateUsage As ArgumentDateUsage
    Get
      Return m_DateUsage
    End Get
  End Property

  ''' <summary>
  ''' Indicates that this parameter is optional and will be assumed
  ''' when omitted.  All optional parameters must be contiguously
  ''' located at the end of the parameter collection.
  ''' </summary>
  Public Overrides ReadOnly Property IsOptional As Boolean
    Get
      Return m_IsOptional
    End Get
  End Property

  Friend Overrides Function ConstructParameterFromParsedFunction(
    p_RiskFunction As ParsedExcelFormula.RiskDistributionFunction, p_MakeReadOnly As Boolean) _
    As RiskDistributionParameter
    ' The shift is read from the Shift property function's first argument, not from a position.
    ' The text is Nothing when that function is absent or has no arguments.
    Dim propFunc = ParsedExcelFormulaHelper.GetPropertyFunction(
      Parameterization.Context, p_RiskFunction,
      ParsedExcelFormula.RiskPropertyFunction.PropertyFunctionType.Shift)
    Dim shiftText = If(propFunc Is Nothing OrElse propFunc.Arguments.Count < 1, Nothing, propFunc.Arguments(0).Text)
    Return New RiskDistributionParameter(Me, p_MakeReadOnly, shiftText)
  End Function

End Class

''' <summary>
''' The Distribution parameter defintion for a traditional PDF argument
''' that is not supported as an alternate argument.  In this case,
''' the distribution parameter value must always be a specific value.
''' </summary>
''' <remarks>
''' This definition is immutable...all properties are readonly.
''' </remarks>
Public Class RiskDistributionStandardParameterDefinition
  Inherits RiskDistributionParameterDefinition

  Private m_DisplayText As String
  Private m_Description As String
  Private m_Role As ArgumentType
  Private m_DomainMinimum As DomainLimit
  Private m_DomainMaximum As DomainLimit
  Private m_IntegerValuesOnly As Boolean
  Private m_DateUsage As ArgumentDateUsage

  Friend Sub New(ByVal p_Parameterization As RiskDistributionParameterization, ByVal p_Position As Integer)
    MyBase.New(p_Parameterization, p_Parameterization.DistributionType, p_Position)
    m_DisplayText = PDFGetArgName(Me.DistributionType, Me.Position, True, Context.Language)
    m_Description = PdfLib.pdfGetDistributionArgDescription(Context.Language, p_Parameterization.FunctionName,
                                                            p_Position)
    m_Role = PDFGetArgType(Me.DistributionType, p_Position)
    PDFGetArgDomain(Me.DistributionType, Me.Position, m_DomainMinimum, m_DomainMaximum)
    m_IntegerValuesOnly = PDFGetArgIsInteger(Me.DistributionType, p_Position)
    m_DateUsage = If(p_Parameterization.DateMode, PDFGetArgDateUsage(Me.DistributionType, p_Position),
                     ArgumentDateUsage.Numeric)
  End Sub

  ''' <summary>
  ''' Returns True when the paramter is optional and omission results
  ''' in the parameter having the default value.
  ''' </summary>
  Public Overrides ReadOnly Property IsOptional() As Boolean
    Get
      Select Case Me.DistributionType
        Case DistributionType.PTHistogramZeroShift
          ' Only these positions are optional, and only for these two types. Every other type
          ' has no optional standard arguments.
          Return (Me.Position = 3) Or (Me.Position = 4) Or (Me.Position = 5)
        Case DistributionType.TrapBimodal
          Return (Me.Position = 2) Or (Me.Position = 3)
        Case Else
          Return False
      End Select
    End Get
  End Property

  ''' <summary>
  ''' The localized display text of the distribution argument
  ''' </summary>
  Public Overrides ReadOnly Property DisplayText() As String
    Get
      Return m_DisplayText
    End Get
  End Property

  ''' <summary>
  ''' The localized description text of the distribution argument
  ''' </summary>
  Public Overrides ReadOnly Property Description() As String
    Get
      Return m_Description
    End Get
  End Property

  ''' <summary>
  ''' The argument role of the parameter according to the specific
  ''' distribution application.
  ''' </summary>
  Public Overrides ReadOnly Property ArgumentRole() As ArgumentType
    Get
      Return m_Role
    End Get
  End Property

  ''' <summary>
  ''' The minimum value of the domain
  ''' </summary>
  Public Overrides ReadOnly Property DomainMinimum() As DomainLimit
    Get
      Return m_DomainMinimum
    End Get
  End Property

  ''' <summary>
  ''' The maximum value of the domain
  ''' </summary>
  Public Overrides ReadOnly Property DomainMaximum() As DomainLimit
    Get
      Return m_DomainMaximum
    End Get
  End Property

  ''' <summary>
  ''' When true, the distribution parameter type may only accept integer values.
  ''' </summary>
  Public Overrides ReadOnly Property IntegerValuesOnly() As Boolean
    Get
      Return m_IntegerValuesOnly
    End Get
  End Property

  ''' <summary>
  ''' Indicates whether this argument is treated as a date when
  ''' the simulation context is a date simulation (time-series)
  ''' </summary>
  Public Overrides ReadOnly Property DateUsage As ArgumentDateUsage
    Get
      Return m_DateUsage
    End Get
  End Property

  ''' <summary>
  ''' This parameter definition yields a blank to be encoded as #N/A error
  ''' </summary>
  ''' <value></value>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Overrides ReadOnly Property EncodeBlankAsNAError As Boolean
    Get
      Return True
    End Get
  End Property

  Public Overrides ReadOnly Property MathematicalComparisonHash As String
    Get
      ' This key depends on the position only, so all standard parameters at the same position
      ' compare equal regardless of distribution type.
      Return "StdParam:" & Me.Position
    End Get
  End Property

  Friend Overrides Function ConstructParameterFromParsedFunction(
    p_RiskFunction As ParsedExcelFormula.RiskDistributionFunction, p_MakeReadOnly As Boolean) _
    As RiskDistributionParameter
    ' The text is Nothing when the function has no argument at this position; that case is not
    ' checked against the property functions.
    Dim functionText As String = If(p_RiskFunction.Arguments.Count > Position, p_RiskFunction.Arguments(Position).Text, Nothing)

    If functionText IsNot Nothing Then
      ' The argument counts as omitted when a property function starts at the same token offset
      ' as the argument itself.
      Dim pos As Integer = p_RiskFunction.Arguments(Position).Token.Position.Start
      For Each propDef In p_RiskFunction.PropertyFunctions
        If propDef.Token.Position.Start = pos Then
          ' This is the case where the "Shift" argument (previously property) is passed as the first argument
          ' because it was omitted in a prior version of the XLA (during time series support development).
          ' Note: this condition probably does not occur in Simulator-generated excel functions.
          functionText = Nothing
        End If
      Next
    End If

    Return New RiskDistributionParameter(Me, p_MakeReadOnly, functionText)
  End Function

End Class

''' <summary>
''' The Distribution parameter definition for a table (Xs or Ps) argument.
''' </summary>
''' <remarks>
''' This definition is immutable...all properties are readonly.
''' </remarks>
Public Class RiskDistributionTableParameterDefinition
  Inherits RiskDistributionParameterDefinition

  Private m_TableType As TableParameterType
  Private m_Description As String
  Private m_DateUsage As ArgumentDateUsage

  Private m_StringServer As StringServer = Context.CreateStringServer(LocalizedStringCategory.DomainClasses,
                                                                      "Distribution_ParameterDefinition")

  Friend Sub New(ByVal p_Parameterization As RiskDistributionParameterization, ByVal p_TableType As TableParameterType,
                 ByVal p_Position As Integer)
    MyBase.New(p_Parameterization, p_Parameterization.DistributionType, p_Position)
    m_TableType = p_TableType
    m_Description = PdfLib.pdfGetDistributionArgDescription(Context.Language, p_Parameterization.FunctionName,
                                                            Me.Position)
    ' In date mode only an Xs table is treated as dates, as a start date; a Ps table never is.
    m_DateUsage = If(p_Parameterization.DateMode And m_TableType = TableParameterType.XTable, ArgumentDateUsage.DateValue,
                     ArgumentDateUsage.Numeric)
  End Sub

  ''' <summary>
  ''' Indicates whether the table is an Xs or Ps table.
  ''' </summary>
  Public ReadOnly Property TableType() As TableParameterType
    Get
      Return m_TableType
    End Get
  End Property

  ''' <summary>
  ''' The localized display text of the distribution argument
  ''' </summary>
  Public Overrides ReadOnly Property DisplayText() As String
    Get
      Select Case m_TableType
        Case TableParameterType.XTable
          Return m_StringServer.ResourceString("TableX_DisplayText")
        Case TableParameterType.PTable
          Return m_StringServer.ResourceString("TableP_DisplayText")
        Case Else
          ' Any table type other than Xs or Ps throws here on read, not at construction.
          Throw New ArgumentOutOfRangeException("TableType")
      End Select
    End Get
  End Property

  ''' <summary>
  ''' The localized description text of the distribution argument
  ''' </summary>
  Public Overrides ReadOnly Property Description() As String
    Get
      Return m_Description
    End Get
  End Property

  ''' <summary>
  ''' Indicates whether this argument is treated as a date when
  ''' the simulation context is a date simulation (time-series)
  ''' </summary>
  Public Overrides ReadOnly Property DateUsage As ArgumentDateUsage
    Get
      Return m_DateUsage
    End Get
  End Property

  ''' <summary>
  ''' This parameter definition yields a blank to be encoded as #N/A error
  ''' </summary>
  ''' <value></value>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Overrides ReadOnly Property EncodeBlankAsNAError As Boolean
    Get
      Return True
    End Get
  End Property

  Friend Overrides Function ConstructParameterFromParsedFunction(
    p_RiskFunction As ParsedExcelFormula.RiskDistributionFunction, p_MakeReadOnly As Boolean) _
    As RiskDistributionParameter
    Dim functionText As String = Nothing
    ' The text is Nothing when the function has fewer arguments than Position + 1.
    If p_RiskFunction.Arguments.Count > Position Then
      functionText = p_RiskFunction.Arguments(Position).Text
    End If
    Return New RiskDistributionParameter(Me, p_MakeReadOnly, functionText)
  End Function

  Public Overrides Function ToString() As String
    ' The table type is prefixed on its own line before the base description.
    Return "TableParameter: " & m_TableType.ToString() & vbCrLf & MyBase.ToString()
  End Function

End Class

Public Class DistributionDomainLimits
  Sub New()
  End Sub

End Class
