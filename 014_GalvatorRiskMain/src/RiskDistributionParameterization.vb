Imports System.Exception
Imports Microsoft.Office.Interop

Imports Galvator.DT.Core
Imports Galvator.DT.CoreUI
Imports Galvator.DT.Core.FitLib
Imports Galvator.DT.XLUtil
Imports Galvator.DT.ParseExcelFormula

''' ----------------------------------------------------------------------------
''' <summary>
''' Provides a mutable model of a Risk distribution function's mathematical
''' definition - its distribution, parameters and method of parameterization
''' </summary>
''' ----------------------------------------------------------------------------
Partial Public Class RiskDistributionParameterization
    Private m_Context As RiskContext

#Region " Members"

    Private m_ContextCell As Excel.Range

    ''' <summary>
    ''' identifies the probability distribution defined by this parameterization
    ''' </summary>
    Private m_DistributionType As FitLib.DistributionType
    ''' <summary>
    ''' Name Of the function used To define this distribution
    ''' </summary>
    Private m_FunctionName As String

    ''' <summary>
    ''' flags whether the parameters used to define this distribution are based on
    ''' one of the accepted 'alternate' parameterizations instead of the distribution's
    ''' standard parameters.  Also identifies which alternate parameterization is being used.
    ''' </summary>
    Private m_AlternateParameterMode As FitLib.AlternateParameterMode

    ''' <summary>
    ''' specifies whether a Risk Is Date property function is present in the current
    ''' parameterization, and if present if it is enabled, disabled or automatic
    ''' </summary>
    Private m_RiskIsDateMode As DateFormatting

    ''' <summary>
    ''' provides definitions for the parameters of the formula used
    ''' to define this distribution. Does not include definitions for optional
    ''' parameters like distribution truncation and shift
    ''' </summary>
    ''' <remarks>This list should not include definitions which are declared 'optional'.</remarks>
    Private m_BasicParameterDefinitions As List(Of RiskDistributionParameterDefinition)

    ''' <summary>
    ''' specifies whether the distribution will be truncated, and if so identifies
    ''' whether the truncation is defined in value or percentile Space, or both.
    ''' </summary>
    Private m_TruncationType As DistributionTruncation

    ''' <summary>
    ''' When truncation exists (the Truncate Property function has been used), this value defines
    ''' the lower bound Of the truncated range.
    ''' </summary>
    Private m_TruncationMinParameterDefinition As RiskDistributionTruncationParameterDefinition

    ''' <summary>
    ''' When truncation exists (the Truncate Property function has been used), this value defines
    ''' the upper bound Of the truncated range.
    ''' </summary>
    Private m_TruncationMaxParameterDefinition As RiskDistributionTruncationParameterDefinition

    ''' <summary>
    ''' flags whether a shift Of the distribution has been defined by use of the SHIFT
    ''' Property function
    ''' </summary>
    Private m_ShiftExists As Boolean

    ''' <summary>
    ''' flags whether a shift of the distribution is logically required based on the
    ''' definition of the distribution
    ''' </summary>
    Private m_ShiftRequired As Boolean

    ''' <summary>
    ''' identifies the Paramter Definition, included in the BasicParamterDefinitions, which
    ''' defines the shift value which General Shift operations change.
    ''' </summary>
    Private m_ShiftParameterDefinition As RiskDistributionShiftParameterDefinition

#End Region

    ''' <summary>
    ''' copy-constructor used for converting between various date and non-date
    ''' parameterizations and, if required, removing the distribution shift
    ''' </summary>
    ''' <param name="p_SourceParameterization"></param>
    ''' <param name="p_DateMode"></param>
    ''' <param name="p_RemoveShift"></param>
    Public Sub New(ByVal p_SourceParameterization As RiskDistributionParameterization, ByVal p_DateMode As Boolean, ByVal p_RemoveShift As Boolean)

        MyBase.New()
        Me.m_Context = p_SourceParameterization.Context
        m_ContextCell = p_SourceParameterization.ContextCell

        ' construct everything from the source parameterization
        Me.InitializeFromDefinitionString(p_SourceParameterization.DefinitionString,
                                          CType(If(p_DateMode, DateFormatting.Enabled, DateFormatting.Disabled), DateFormatting))
        ' Date mode becomes Enabled or Disabled, never Automatic. Truncation type is kept, but
        ' its values are rebuilt from the definitions. A shift that date mode requires is
        ' restored by ConfigureTruncationAndShift even when p_RemoveShift is True.
        Me.ConfigureTruncationAndShift(p_SourceParameterization.TruncationType, p_SourceParameterization.ShiftExists And Not p_RemoveShift)
    End Sub

    ''' <summary>
    ''' copy constructor used to change the truncation type and shift status used
    ''' by the distribution. Does not change the parameterization, IsDate status or
    ''' distribution truncation
    public Sub New(ByVal p_SourceParameterization As RiskDistributionParameterization, ByVal p_TruncationType As DistributionTruncation, ByVal p_IncludeShift As Boolean)
        MyBase.New()
        Me.m_Context = p_SourceParameterization.Context
        Me.m_ContextCell = p_SourceParameterization.ContextCell

        ' Unlike the date-converting copy constructor, this keeps the source's RiskIsDateMode
        ' as is, including Automatic.
        Me.InitializeFromDefinitionString(p_SourceParameterization.DefinitionString,
                                          p_SourceParameterization.RiskIsDateMode)
        Me.ConfigureTruncationAndShift(p_TruncationType, p_IncludeShift)
    End Sub

    ''' <summary>
    ''' constructor used to construct the default parameterization for a given
    ''' distribution and desired (nonDate, AltParam, AltDParam) parameterization
    ''' </summary>
    ''' <param name="p_Context"></param>
    ''' <param name="p_Cell"></param>
    ''' <param name="p_DistType"></param>
    ''' <param name="p_AltParamMode"></param>
    ''' <param name="p_RiskIsDateMode"></param>
    ''' <param name="p_TruncationType"></param>
    ''' <param name="p_IncludeShift"></param>
    Public Sub New(ByVal p_Context As RiskContext,
                   ByVal p_Cell As Excel.Range,
                   ByVal p_DistType As FitLib.DistributionType,
                   ByVal p_AltParamMode As FitLib.AlternateParameterMode,
                   ByVal p_RiskIsDateMode As DateFormatting,
                   ByVal p_TruncationType As DistributionTruncation,
                   ByVal p_IncludeShift As Boolean)
        MyBase.New()
        Me.m_Context = p_Context
        Me.m_ContextCell = p_Cell
        Me.m_DistributionType = p_DistType
        Me.m_AlternateParameterMode = p_AltParamMode
        ' The name includes the Risk prefix and the suffix for the requested mode.
        Me.m_FunctionName = FitLib.PDFGetName(p_DistType, True, p_AltParamMode)
        Me.m_RiskIsDateMode = p_RiskIsDateMode

        ' ConstructAlternateParameterDefinitions() needs to know which Alt or AltD parameterScheme to use to
        ' construct its set of parameters. We'll setup that information here and pass
        ' the relevant information to the alt param constructor function
        Select Case Me.m_AlternateParameterMode
            Case FitLib.AlternateParameterMode.NotUsed
                Me.m_BasicParameterDefinitions = ConstructStandardParameterDefinitions()

            Case FitLib.AlternateParameterMode.CumAscPercentiles, FitLib.AlternateParameterMode.CumDesPercentiles
                ' Alt and AltD modes rely on User Preferences to specify a default alt parameterization
                ' for each distribution
                Dim s As String = RiskFunctions.UserDefaultAltParameterization(p_Context, m_DistributionType, True)
                ' A user default of the other kind is rejected here. Since "Alt(" is not a
                ' substring of "AltD(", the two tests are distinct. If Alt is requested and
                ' the default contains "AltD(", or AltD is requested and it contains "Alt(",
                ' the internal default for the requested mode is used instead.
                If ((s.Contains("AltD(") AndAlso p_AltParamMode = FitLib.AlternateParameterMode.CumAscPercentiles) OrElse
                    (s.Contains("Alt(") AndAlso p_AltParamMode = FitLib.AlternateParameterMode.CumDesPercentiles)) Then
                    s = RiskFunctions.InternalDefaultAltParameterization(p_Context, m_DistributionType, p_AltParamMode = FitLib.AlternateParameterMode.CumDesPercentiles, True)
                End If
                ' construct everything from the source parameterization
                Me.InitializeFromDefinitionString(s, p_RiskIsDateMode)
            Case Else
                Throw New ArgumentOutOfRangeException("AlternateParameterMode")
        End Select
        Me.ConfigureTruncationAndShift(p_TruncationType, p_IncludeShift)

    End Sub

    ''' <summary>
    ''' Constructor used to define a new parameterization based on a set of
    ''' user specified percentiles.  This constructor currently assumes that
    ''' the user has the same number Of arguments in the function as he has
    ''' percentiles.
    ''' <param name="p_Context"></param>
    ''' <param name="p_Cell"></param>
    ''' <param name="p_DistType"></param>
    ''' <param name="p_AltPercentiles"></param>
    ''' <param name="p_CumDescendingPercentiles">True if the user's percentiles were
    ''' specified in cumulative descending mode (e.g. 2.5%, 50%, 97.5%) (the higher
    ''' the parameter value, the more likely it is smaller)</param>
    ''' <param name="p_RiskIsDateMode"></param>
    ''' <param name="p_TruncationType"></param>
    ''' <param name="p_IncludeShift"></param>
    Public Sub New(ByVal p_Context As RiskContext, ByVal p_Cell As Excel.Range, ByVal p_DistType As FitLib.DistributionType, ByVal p_AltPercentiles As Double(), ByVal p_CumDescendingPercentiles As Boolean, ByVal p_RiskIsDateMode As DateFormatting, ByVal p_TruncationType As DistributionTruncation, ByVal p_IncludeShift As Boolean)
        MyBase.New()
        Me.m_Context = p_Context
        Me.m_ContextCell = p_Cell
        Me.m_DistributionType = p_DistType
        ' This must be set before the loop, because ExtraLocationParameterInUse reads it.
        ' Since the mode is always Alt or AltD here, that property equals
        ' PDFAltParamsUseAdditionalLocationParameter for this distribution.
        Me.m_AlternateParameterMode = If(p_CumDescendingPercentiles, FitLib.AlternateParameterMode.CumDesPercentiles, FitLib.AlternateParameterMode.CumAscPercentiles)
        Me.m_FunctionName = FitLib.PDFGetName(p_DistType, True, Me.m_AlternateParameterMode)
        Me.m_RiskIsDateMode = p_RiskIsDateMode

        ' One percentile is expected per argument, plus one more when the alternate form uses
        ' an extra location parameter. For example, 3 arguments with the extra parameter
        ' require exactly 4 entries, or an ArgumentException is thrown.
        Dim cArgCount As Integer = FitLib.PDFGetArgCount(Me.m_DistributionType) +
                                   If(FitLib.PDFAltParamsUseAdditionalLocationParameter(Me.m_DistributionType), 1, 0)

        If (p_AltPercentiles.Length <> cArgCount) Then Throw New ArgumentException("Incorrect number of AltPercentiles")

        ' The definitions are built in argument order, so each definition's index is also its
        ' position.
        Me.m_BasicParameterDefinitions = New List(Of RiskDistributionParameterDefinition)
        For c As Integer = 0 To cArgCount - 1
            ' A NaN entry takes the overload given an integer position instead of a percentile
            ' value. The last slot gets -1 in place of its position when the extra location
            ' parameter is in use.
            If Double.IsNaN(p_AltPercentiles(c)) Then
                If (ExtraLocationParameterInUse And c = cArgCount - 1) Then
                    Me.m_BasicParameterDefinitions.Add(New RiskDistributionAlternateParameterDefinition(Me, -1, c))
                Else
                    Me.m_BasicParameterDefinitions.Add(New RiskDistributionAlternateParameterDefinition(Me, c, c))
                End If
            Else
                Me.m_BasicParameterDefinitions.Add(New RiskDistributionAlternateParameterDefinition(Me, p_AltPercentiles(c), c))
            End If
        Next
        Me.ConfigureTruncationAndShift(p_TruncationType, p_IncludeShift)
    End Sub
    ''' <summary>
    ''' constructor used to construct a parameterization by parsing a
    ''' local function defining an specific Risk distribution.
    ''' </summary>
    ''' <param name="p_Context">identifies the current Risk context</param>
    ''' <param name="p_Cell">identifies the cell in which the distribution resides</param>
    ''' <param name="p_LocalFunctionText">contains a local function definition
    ''' containing the math properties of a Risk distribution</param>
    ''' <remarks>should be used as the primary constructor,
    ''' unless a new parameterization needs to be constructed from an existing
    ''' distribution, truncation, and/or shift.</remarks>
    Public Sub New(ByVal p_Context As RiskContext, ByVal p_Cell As Excel.Range, ByVal p_LocalFunctionText As String)
        MyBase.New()
        Me.m_Context = p_Context
        Me.m_ContextCell = p_Cell
        Me.InitializeFromDefinitionString(p_LocalFunctionText)
    End Sub

    ''' <summary>
    ''' constructor used to construct a parameterization to a given parsed distribution
    ''' </summary>
    ''' <param name="p_Context">identifies the current Risk context</param>
    ''' <param name="p_Cell">identifies the cell in which the distribution resides</param>
    ''' <param name="p_ParsedDistFunction">a Parsed Riskxxxx() distribution function</param>
    Public Sub New(ByVal p_Context As RiskContext, ByVal p_Cell As Excel.Range, ByVal p_ParsedDistFunction As ParsedExcelFormula.RiskDistributionFunction)
        MyBase.New()
        Me.m_Context = p_Context
        Me.m_ContextCell = p_Cell
        Me.InitializeFromParsedDistFunction(p_ParsedDistFunction)
    End Sub

#Region " Initialization Functions"

    ''' <summary>
    ''' Initializer used for constructing a math definition of a specific
    ''' distribution from the local definition string that would be used in
    ''' a Risk function
    ''' </summary>
    ''' <param name="p_LocalFunctionText">provides Risk equivalent function text used to define the distribution. May or may not 
    ''' contain a 'Risk' prefix and is expected to be local</param>
    ''' 
    ''' <param name="p_OverrideDateMode">data to override parsed date mode property or
    ''' NOTHING to allow the data date prop to be obtained from the formula.</param>
    ''' 
    ''' <param name="p_ReverseAltParamPercentiles">TRUE to reverse the sense of the desired percentile matching</param>
    ''' <remarks></remarks>
    Private Sub InitializeFromDefinitionString(ByVal p_LocalFunctionText As String, Optional ByVal p_OverrideDateMode As DateFormatting? = Nothing, Optional ByVal p_ReverseAltParamPercentiles As Boolean = False)

        ' address input as needed

        p_LocalFunctionText = StringUtil.AddLeadingString(p_LocalFunctionText, "Risk")

        ' The parsed formula is disposed at End Using, so everything needed from it must be
        ' read inside InitializeFromParsedDistFunction. Only the first distribution function
        ' in the text is used.
        Using localFunction As New ParsedExcelFormula(Me.m_Context.NativeContext, True, p_LocalFunctionText)
            Dim parsedDistFunction As ParsedExcelFormula.RiskDistributionFunction = localFunction.RiskDistributionFunctions(0)
            InitializeFromParsedDistFunction(parsedDistFunction, p_OverrideDateMode, p_ReverseAltParamPercentiles)
        End Using
    End Sub
    Private Sub InitializeFromParsedDistFunction(ByVal p_ParsedDistFunction As ParsedExcelFormula.RiskDistributionFunction, Optional ByVal p_OverrideDateMode As DateFormatting? = Nothing, Optional ByVal p_ReverseAltParamSense As Boolean = False)
        Dim shiftFound As Boolean
        Dim truncate As DistributionTruncation

        ' m_AlternateParameterMode is passed along with the function name. For instances built
        ' only from text, no other line in this class assigns it before it is read below.
        Me.m_DistributionType = FitLib.PDFGetIDAndParameterization(p_ParsedDistFunction.Name, Me.m_AlternateParameterMode)
        If (Me.m_DistributionType = DistributionType.None) Then
            ' A name that does not resolve to a known distribution is treated as a programming
            ' fault rather than user input.
            Throw New FunctionParsingException(Me.m_Context, FunctionParsingStatus.ISL_DISTTYP_UNKNOWN, FunctionParsingErrorCategory.InternalError)
        End If

        Me.m_FunctionName = p_ParsedDistFunction.Name
        'The user might want to reverse the sense for AltD <-> Alt
        If p_ReverseAltParamSense Then
            Select Case Me.m_AlternateParameterMode
                Case FitLib.AlternateParameterMode.CumDesPercentiles
                    Me.m_AlternateParameterMode = FitLib.AlternateParameterMode.CumAscPercentiles
                Case FitLib.AlternateParameterMode.CumAscPercentiles
                    Me.m_AlternateParameterMode = FitLib.AlternateParameterMode.CumDesPercentiles
            End Select
        End If

        ' An explicit override always wins over the formula. Without one, an absent DataDate
        ' property gives Automatic, and a present one gives Enabled or Disabled from its first
        ' argument read as a Boolean.
        If Not p_OverrideDateMode.HasValue Then
            ' obtain date status from parsed function
            Dim r As ParsedExcelFormula.RiskPropertyFunction = ParsedExcelFormulaHelper.GetPropertyFunction(Me.Context, p_ParsedDistFunction, ParsedExcelFormula.RiskPropertyFunction.PropertyFunctionType.IsDate, 1)
            If r Is Nothing Then
                ' property not defined
                Me.m_RiskIsDateMode = DateFormatting.Automatic
            Else
                ' analyze property data
                Dim value As FlexibleValue = FlexibleValue.CreateFromExcelLocalFunctionArgument(Me.Context, Me.m_ContextCell, r.Arguments(0).Text, FlexibleValueAllowedType.StaticBoolean)
                Me.m_RiskIsDateMode = If(value.ValueAsBoolean, DateFormatting.Enabled, DateFormatting.Disabled)
            End If
        Else
            ' override date and use data provided
            Me.m_RiskIsDateMode = p_OverrideDateMode.Value
        End If

        If (Me.m_AlternateParameterMode = FitLib.AlternateParameterMode.NotUsed) Then
            Me.m_BasicParameterDefinitions = ConstructStandardParameterDefinitions()
        Else
            Me.m_BasicParameterDefinitions = ConstructAlternateParameterDefinitions(p_ParsedDistFunction, p_ReverseAltParamSense)
        End If

        ' Only the presence of a Shift property is recorded here. Its value is taken later
        ' through the shift parameter definition.
        shiftFound = ParsedExcelFormulaHelper.GetPropertyFunction(Me.Context, p_ParsedDistFunction, ParsedExcelFormula.RiskPropertyFunction.PropertyFunctionType.Shift, 0, 1) IsNot Nothing
        truncate = DistributionTruncation.None
        ' Truncate, Truncate2 and TruncateP are mutually exclusive. Finding a second one
        ' throws, so the checks only ever move truncate away from None once.
        If ParsedExcelFormulaHelper.GetPropertyFunction(Me.Context, p_ParsedDistFunction, ParsedExcelFormula.RiskPropertyFunction.PropertyFunctionType.Truncate, 0, 2) IsNot Nothing Then
            truncate = DistributionTruncation.Value
        End If
        If ParsedExcelFormulaHelper.GetPropertyFunction(Me.Context, p_ParsedDistFunction, ParsedExcelFormula.RiskPropertyFunction.PropertyFunctionType.Truncate2, 0, 2) IsNot Nothing Then
            If truncate <> DistributionTruncation.None Then
                Throw New FunctionParsingException(Me.m_Context, FunctionParsingStatus.PUPDF_INVALID_PARAMETER, FunctionParsingErrorCategory.InternalError)
            End If
            truncate = DistributionTruncation.ValuePS
        End If
        If ParsedExcelFormulaHelper.GetPropertyFunction(Me.Context, p_ParsedDistFunction, ParsedExcelFormula.RiskPropertyFunction.PropertyFunctionType.TruncateP, 0, 2) IsNot Nothing Then
            If truncate <> DistributionTruncation.None Then
                Throw New FunctionParsingException(Me.m_Context, FunctionParsingStatus.PUPDF_INVALID_PARAMETER, FunctionParsingErrorCategory.InternalError)
            End If
            truncate = DistributionTruncation.Percentile
        End If
        ' This must come after the parameter definitions are built, because positions start at
        ' their count. It must also come after date mode is set, because a required shift
        ' depends on DateMode.
        Me.ConfigureTruncationAndShift(truncate, shiftFound)
    End Sub
#End Region

#Region " Construct Parameter Definitions"

    ''' <summary>
    ''' constructs the basic parameter definitions based on the arguments
    ''' defined for the distribution.  Does not include definitions
    ''' for truncation or shift parameter definitions
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks>
    ''' optionally skips the table parameter definitions, since the Table Parameter Definitions
    ''' may not be available during the constructor process.
    ''' </remarks>
    Private Function ConstructStandardParameterDefinitions() As List(Of RiskDistributionParameterDefinition)
        Dim list As New List(Of RiskDistributionParameterDefinition)

        Dim p As Integer = FitLib.PDFGetArgCount(Me.m_DistributionType)
        ' A negative argument count means the distribution type is not recognised.
        If p < 0 Then Throw New FunctionParsingException(Me.m_Context, FunctionParsingStatus.ISL_DISTTYP_UNKNOWN, FunctionParsingErrorCategory.InternalError)

        For i As Integer = 0 To p - 1
            list.Add(New RiskDistributionStandardParameterDefinition(Me, i))
        Next

        ' make provision for tables... 1st and 2nd table
        If FitLib.PDFUsesTable(Me.m_DistributionType, TableParameterType.XTable) Then
            ' Table definitions follow the standard arguments. For example, 2 arguments and
            ' both tables give positions 0 and 1 for the standard arguments, 2 for the first
            ' table and 3 for the second.
            list.Add(New RiskDistributionTableParameterDefinition(Me, FitLib.TableParameterType.XTable, p))
            p += 1
        End If
        If FitLib.PDFUsesTable(Me.m_DistributionType, TableParameterType.PTable) Then
            list.Add(New RiskDistributionTableParameterDefinition(Me, FitLib.TableParameterType.PTable, p))
            p += 1
        End If

        Return list
    End Function

    ''' <summary>
    ''' syntesizes Alt parameter definitions based on a parsed function
    ''' </summary>
    ''' <param name="p_ParsedDistFunction"></param>
    ''' <param name="p_ReversePercentileDefinitions">true to reverse the sense of the definitions</param>
    ''' <returns></returns>
    Private Function ConstructAlternateParameterDefinitions(ByVal p_ParsedDistFunction As ParsedExcelFormula.RiskDistributionFunction, Optional ByVal p_ReversePercentileDefinitions As Boolean = False) As List(Of RiskDistributionParameterDefinition)
        Dim list As New List(Of RiskDistributionParameterDefinition)

        ' assume no table params are allowed in this 'default' parameterization, so we skip consideration of optional table params here...

        For i As Integer = 0 To FitLib.PDFGetArgCount(Me.m_DistributionType) +
                                If(FitLib.PDFAltParamsUseAdditionalLocationParameter(Me.m_DistributionType), 1, 0) - 1
            ' Only even-numbered arguments are read, so for n definitions the parsed function
            ' must supply at least 2 * n - 1 arguments. Only the argument text is passed on,
            ' so nothing here keeps the parsed function, which is disposed after
            ' initialization.
            list.Add(New RiskDistributionAlternateParameterDefinition(Me, p_ParsedDistFunction.Arguments(2 * i).Text, i, p_ReversePercentileDefinitions))
        Next

        Return list
    End Function

    ''' <summary>
    ''' constructs truncation, shift, and other special parameter definitions based
    ''' on the assumption that it will be appended to the current parameter list
    ''' </summary>
    ''' <param name="p_TruncationType">identifies the type of truncation to be used</param>
    ''' <param name="p_IncludeShift">flags that a shift is known to be included in the definition</param>
    ''' <remarks></remarks>
    Private Sub ConfigureTruncationAndShift(ByVal p_TruncationType As DistributionTruncation, ByVal p_IncludeShift As Boolean)

        ' Parameter positions are handed out in a fixed order: the basic definitions first,
        ' then Value or Percentile truncation min and max, then the shift, then ValuePS
        ' truncation min and max. For example, with three basic definitions, Value truncation
        ' and a shift, min is 3, max is 4 and shift is 5. With ValuePS instead, shift is 3,
        ' min is 4 and max is 5. Both ConstructParameters functions append in this same order,
        ' so they must change together with this method.
        Dim paramPosition As Integer = Me.m_BasicParameterDefinitions.Count

        ' define truncation parameters if used
        Me.m_TruncationType = p_TruncationType
        If Me.m_TruncationType = DistributionTruncation.Value Or Me.m_TruncationType = DistributionTruncation.Percentile Then
            Me.m_TruncationMinParameterDefinition = New RiskDistributionTruncationParameterDefinition(Me, 0, p_TruncationType, paramPosition)
            paramPosition += 1
            Me.m_TruncationMaxParameterDefinition = New RiskDistributionTruncationParameterDefinition(Me, 1, p_TruncationType, paramPosition)
            paramPosition += 1
        End If

        ' Flag for the presence of Shift parameters
        ' 1) Flag if a shift is 'required' based on the assigned parameterization
        Me.m_ShiftRequired = Me.DateMode AndAlso FitLib.PDFDateShiftRequired(Me.m_DistributionType, Me.m_AlternateParameterMode)
        ' 2) Flag if the shift parameter is included (for cases of non-required shifts)
        If Me.ShiftRequired Then p_IncludeShift = True
        ' 3) construct a shift parameter definition if it is included
        If p_IncludeShift Then
            ' This is reached whenever ShiftRequired is true, because a required shift forces
            ' p_IncludeShift on above. A caller therefore cannot drop a required shift by
            ' passing False. ShiftRequired reads DateMode, so m_RiskIsDateMode must be set
            ' before this method runs.
            Me.m_ShiftExists = True
            Me.m_ShiftParameterDefinition = New RiskDistributionShiftParameterDefinition(Me, paramPosition)
            paramPosition += 1
        End If

        ' define Value, Percentile space truncation parameters if used
        If Me.m_TruncationType = DistributionTruncation.ValuePS Then
            ' ValuePS truncation is positioned after the shift, unlike Value and Percentile
            ' truncation. With no truncation, both truncation definitions stay Nothing.
            Me.m_TruncationMinParameterDefinition = New RiskDistributionTruncationParameterDefinition(Me, 0, p_TruncationType, paramPosition)
            paramPosition += 1
            Me.m_TruncationMaxParameterDefinition = New RiskDistributionTruncationParameterDefinition(Me, 1, p_TruncationType, paramPosition)
            paramPosition += 1
        End If

    End Sub

#End Region

#Region " Properties"

    Public ReadOnly Property Context As RiskContext
        Get
            Return Me.m_Context
        End Get
    End Property

    Public ReadOnly Property ContextCell As Excel.Range
        Get
            Return Me.m_ContextCell
        End Get
    End Property

    ''' <summary>
    ''' identifies the probability distribution defined by this parameterization
    ''' </summary>
    Public ReadOnly Property DistributionType As DistributionType
        Get
            Return Me.m_DistributionType
        End Get
    End Property
    ''' <summary>
    ''' specifies the name of this distribution's computational function.  may
    ''' or may not include the Risk prefix and may or not include the Alt or AltD
    ''' suffix, depending on the existing parameterization.
    ''' </summary>
    Public ReadOnly Property FunctionName As String
        Get
            Return Me.m_FunctionName
        End Get
    End Property

    ''' <summary>
    ''' defines the name of this distribution's computational function
    ''' </summary>
    ''' <param name="p_IncludeRiskPrefix">True to include the 'Risk' prefix in the function name</param>
    ''' <param name="p_IncludeAltParamSuffix">True to include the 'Alt' or 'AltD' suffix in the function name</param>
    Public ReadOnly Property FunctionName(ByVal p_IncludeRiskPrefix As Boolean, ByVal p_IncludeAltParamSuffix As Boolean) As String
        Get
            Return FitLib.PDFGetName(Me.m_DistributionType, p_IncludeRiskPrefix, If(p_IncludeAltParamSuffix, Me.m_AlternateParameterMode, FitLib.AlternateParameterMode.NotUsed))
        End Get
    End Property

    ''' <summary>
    ''' flags whether the parameters used to define this distribution are based on
    ''' one of the accepted 'alternate' parameterizations instead of the distribution's
    ''' standard parameters.  Also identifies which alternate parameterization is being used.
    ''' </summary>
    Public ReadOnly Property AlternateParameterMode As FitLib.AlternateParameterMode
        Get
            Return Me.m_AlternateParameterMode
        End Get
    End Property

    ''' <summary>
    ''' Specifies whether a Risk Is Date property function is present in the current
    ''' parameterization, and if present if it is enabled, disabled or automatic
    ''' </summary>
    Public ReadOnly Property RiskIsDateMode As DateFormatting
        Get
            Return Me.m_RiskIsDateMode
        End Get
    End Property

    ''' <summary>
    ''' flags whether this parameterization defines a distribution which is in
    ''' date mode.  For parameterizations which allow the date mode to be automatic,
    ''' IsDateMode should be examined to see if the distribution actually is
    ''' in date mode.
    ''' </summary>
    Public ReadOnly Property DateMode As Boolean
        Get
            ' Automatic counts as not in date mode, so an Automatic parameterization never has
            ' a required shift.
            Select Case Me.m_RiskIsDateMode
                Case DateFormatting.Automatic
                    Return False
                Case DateFormatting.Enabled
                    Return True
                Case DateFormatting.Disabled
                    Return False
                Case Else
                    Throw New ArgumentOutOfRangeException("RiskIsDateMode")
            End Select
        End Get
    End Property

    ''' <summary>
    ''' Returns a list of basic parameter definitions (excluding 
    ''' distributin truncation, or shift definitions) needed to 
    ''' parameterize the distribution type.  Will also optionally 
    ''' include Table Parameter definitions.
    ''' </summary>
    Public ReadOnly Property BasicParameterDefinitions As IEnumerable(Of RiskDistributionParameterDefinition)
        Get
            Return Me.m_BasicParameterDefinitions
        End Get
    End Property

    ''' <summary>
    ''' Flags whether the parameterization specifies a 
    ''' truncated distribution and how it should be truncated
    ''' </summary>
    Public ReadOnly Property TruncationType As DistributionTruncation
        Get
            Return Me.m_TruncationType
        End Get
    End Property

    Public ReadOnly Property TruncationMinParameterDefinition As RiskDistributionTruncationParameterDefinition
        Get
            Return Me.m_TruncationMinParameterDefinition
        End Get
    End Property

    Public ReadOnly Property TruncationMaxParameterDefinition As RiskDistributionTruncationParameterDefinition
        Get
            Return Me.m_TruncationMaxParameterDefinition
        End Get
    End Property

    ''' <summary>
    ''' Specifies if a Risk Shift property function is present in the current
    ''' parameterization.
    ''' </summary>
    Public ReadOnly Property ShiftExists As Boolean
        Get
            Return Me.m_ShiftExists
        End Get
    End Property

    ''' <summary>
    ''' flags whether a shift of the distribution is logically required based on the
    ''' definition of the distribution
    ''' </summary>
    Public ReadOnly Property ShiftRequired As Boolean
        Get
            Return Me.m_ShiftRequired
        End Get
    End Property

    ''' <summary>
    ''' identifies the Paramter Definition, included in the BasicParamterDefinitions, which
    ''' defines the shift value which General Shift operations change.
    ''' </summary>
    Public ReadOnly Property ShiftParameterDefinition As RiskDistributionShiftParameterDefinition
        Get
            Return Me.m_ShiftParameterDefinition
        End Get
    End Property

    ''' <summary>
    ''' Some Alt distributions consist of a mixture of optional and required parameters
    ''' (like Alt MODE and MINIMUM for the TriangDist).  This property should diferentiate
    ''' between optional parameters and the variety of required alt parameter sets.
    ''' </summary>
    Public ReadOnly Property ExtraLocationParameterInUse As Boolean
        Get
            Dim inUse As Nullable(Of Boolean)
            If inUse Is Nothing Then
                ' In standard mode no extra location parameter is used, whatever the
                ' distribution supports.
                If Me.m_AlternateParameterMode = FitLib.AlternateParameterMode.NotUsed Then
                    inUse = False
                Else
                    inUse = FitLib.PDFAltParamsUseAdditionalLocationParameter(Me.m_DistributionType)
                End If
            End If
            Return inUse.Value
        End Get
    End Property

    ''' <summary>
    ''' This read-only property specifies the number of non-optional parameters
    ''' defined for this distribution
    ''' </summary>
    Public ReadOnly Property NumRequiredParameters As Integer
        Get
            Dim count As Integer = 0
            For Each definition As RiskDistributionParameterDefinition In Me.m_BasicParameterDefinitions
                ' Only basic definitions are counted. Truncation and shift definitions never
                ' contribute.
                If Not definition.IsOptional Then count += 1
            Next
            Return count
        End Get
    End Property

    ''' <summary>
    ''' flags whether table parameters are involved in this parameterization
    ''' </summary>
    Public ReadOnly Property HasTableParameter As Boolean
        Get
            ' This depends only on the distribution type. In Alt and AltD modes it can be true
            ' even though no table definition was built.
            Return FitLib.PDFUsesTable(Me.m_DistributionType, FitLib.TableParameterType.XTable) OrElse FitLib.PDFUsesTable(Me.m_DistributionType, FitLib.TableParameterType.PTable)
        End Get
    End Property

#End Region

    ''' <summary>
    ''' Constructs a list of Parameters based on this Parameterization.  Each 
    ''' parameter is constructed from a base parameter definition.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks>This method should only be used after the 'family' of 
    ''' DistributionParameter sub-classes has been implemented, not soon enough!</remarks>
    Friend Function ConstructParameters() As List(Of RiskDistributionParameter)
        Dim paramList As New List(Of RiskDistributionParameter)
        For Each definition As RiskDistributionParameterDefinition In Me.m_BasicParameterDefinitions
            paramList.Add(New RiskDistributionParameter(definition, False, Nothing))
        Next

        ' This must follow the position order set in ConfigureTruncationAndShift: Value or
        ' Percentile truncation, then shift, then ValuePS truncation.
        If Me.m_TruncationType = DistributionTruncation.Percentile Or Me.m_TruncationType = DistributionTruncation.Value Then
            If Me.TruncationMinParameterDefinition IsNot Nothing Then
                paramList.Add(New RiskDistributionParameter(Me.TruncationMinParameterDefinition, False, Nothing))
            End If
            If Me.TruncationMaxParameterDefinition IsNot Nothing Then
                paramList.Add(New RiskDistributionParameter(Me.TruncationMaxParameterDefinition, False, Nothing))
            End If
        End If

        If Me.ShiftParameterDefinition IsNot Nothing Then
            paramList.Add(New RiskDistributionParameter(Me.ShiftParameterDefinition, False, Nothing))
        End If

        If Me.m_TruncationType = DistributionTruncation.ValuePS Then
            If Me.TruncationMinParameterDefinition IsNot Nothing Then
                paramList.Add(New RiskDistributionParameter(Me.TruncationMinParameterDefinition, False, Nothing))
            End If
            If Me.TruncationMaxParameterDefinition IsNot Nothing Then
                paramList.Add(New RiskDistributionParameter(Me.TruncationMaxParameterDefinition, False, Nothing))
            End If
        End If
        Return paramList
    End Function

    ''' <summary>
    ''' Creates a list of parameters which are similar in class to either the list of parameters 
    ''' provided by ConstructParameters() or to the arguments of an existing ParsedFunction.
    ''' </summary>
    ''' <param name="p_ParsedRiskFunction">the parsed RiskxxxxA/AltD() function. This function
    ''' must be created using the A1 location defined by ContextCell, since it is assumed
    ''' that all Parsed Excel range references are written relative to the A1 cell when performing
    ''' the construction process.</param>
    ''' <param name="p_MakeReadOnly">informs the parameter constructor process thatt it should
    ''' ignore parameter arguments.  This is used when initially creating a risk distribution
    ''' from a function, where adding distribution from an existing function which matches the
    ''' form required for the new distribution</param>
    ''' <returns>a list of parameters identical in definition to list provided by ConstructParameters()</returns>
    ''' <remarks></remarks>
    Friend Function ConstructParameters(ByVal p_ParsedRiskFunction As ParsedExcelFormula.RiskDistributionFunction, ByVal p_MakeReadOnly As Boolean) As List(Of RiskDistributionParameter)
        Dim paramList As New List(Of RiskDistributionParameter)

        For Each definition As RiskDistributionParameterDefinition In Me.m_BasicParameterDefinitions
            Dim x As RiskDistributionParameter = definition.ConstructParameterFromParsedFunction(p_ParsedRiskFunction, p_MakeReadOnly)
            paramList.Add(x)
        Next

        ' The order must match the parameterless overload and ConfigureTruncationAndShift, so
        ' that both lists line up one-to-one by definition.
        If Me.m_TruncationType = DistributionTruncation.Percentile Or Me.m_TruncationType = DistributionTruncation.Value Then
            If Me.TruncationMinParameterDefinition IsNot Nothing Then
                paramList.Add(Me.TruncationMinParameterDefinition.ConstructParameterFromParsedFunction(p_ParsedRiskFunction, p_MakeReadOnly))
            End If
            If Me.TruncationMaxParameterDefinition IsNot Nothing Then
                paramList.Add(Me.TruncationMaxParameterDefinition.ConstructParameterFromParsedFunction(p_ParsedRiskFunction, p_MakeReadOnly))
            End If
        End If

        If Me.ShiftParameterDefinition IsNot Nothing Then
            paramList.Add(Me.ShiftParameterDefinition.ConstructParameterFromParsedFunction(p_ParsedRiskFunction, p_MakeReadOnly))
        End If

        If Me.m_TruncationType = DistributionTruncation.ValuePS Then
            If Me.TruncationMinParameterDefinition IsNot Nothing Then
                paramList.Add(Me.TruncationMinParameterDefinition.ConstructParameterFromParsedFunction(p_ParsedRiskFunction, p_MakeReadOnly))
            End If
            If Me.TruncationMaxParameterDefinition IsNot Nothing Then
                paramList.Add(Me.TruncationMaxParameterDefinition.ConstructParameterFromParsedFunction(p_ParsedRiskFunction, p_MakeReadOnly))
            End If
        End If

        Return paramList
    End Function

    ''' <summary>
    ''' Returns the Function Name to be used by this parameterization when
    ''' a parameterized distribution has been chosen.
    ''' </summary>
    ''' <param name="p_IncludeRiskPrefix">flags distribution should include the
    ''' 'Risk' prefix in its function name.</param>
    ''' <param name="p_IncludeAltParameterSuffix">flags whether the Alt or AltD
    ''' funciton variant should be used, if available</param>
    ''' <param name="p_IsMultiWay">true if given function is multiway</param>
    ''' <value>a string containing the computational function name
    ''' used to establish this type of distribution within a function.
    ''' In the case (very unusual, most likely a programming error),
    ''' throws a ArgumentOutOfRangeException.</value>
    ''' <returns>a string containing a Risk-prefaced function name.</returns>
    ''' <remarks>
    ''' This function does not take into account the In-Cell or Compiled versions 
    ''' of the Risk distribution function names.
    ''' </remarks>
    Public ReadOnly Property ExcelFunctionName(p_IncludeRiskPrefix As Boolean,
                                           p_IncludeAltParameterSuffix As Boolean,
                                           p_IsMultiWay As Boolean) As String
        Get

            ' The base name is fetched without prefix or suffix, so each part can be added
            ' independently. For example, with all flags set the result is "Risk" + base +
            ' "AltD" + "Multi", with the alternate suffix always ahead of "Multi".
            Dim baseName As String = FitLib.PDFGetName(Me.m_DistributionType,
                                                   False,
                                                   FitLib.AlternateParameterMode.NotUsed)
            Dim fullName As String = baseName
            If (p_IncludeRiskPrefix) Then
                fullName = "Risk" + baseName
            End If

            If (p_IncludeAltParameterSuffix) Then
                Select Case Me.m_AlternateParameterMode
                    Case FitLib.AlternateParameterMode.NotUsed
                    Case FitLib.AlternateParameterMode.CumAscPercentiles
                        fullName = fullName + "Alt"
                    Case FitLib.AlternateParameterMode.CumDesPercentiles
                        fullName = fullName + "AltD"
                    ' An unrecognised mode only throws when the suffix is requested.
                    Case Else
                        Throw New ArgumentOutOfRangeException("AlternateParameterMode")
                End Select
            End If
            If p_IsMultiWay Then
                fullName = fullName + "Multi"
            End If
            Return fullName
        End Get
    End Property

    ''' <summary>
    ''' Returns a string containing a parameterized distribution function
    ''' as it would appear in a Risk... worksheet function, that is, 
    ''' including the 'Risk' prefix and including distribution truncation
    ''' and shift properties.
    ''' </summary>
    ''' <value>a string containing a Risk-prefaced, complete function name.
    ''' In the case (very unusual, most likely a programming error), this function
    ''' throws a ArgumentOutOfRangeException.  Will always use the 'Alternate' format.
    ''' </value>
    ''' <remarks>Does not take into account the current In-Cell or Compiled setting.</remarks>
    Public ReadOnly Property DefinitionString As String
        Get

            Dim p As New List(Of String)

            ' In standard mode no arguments are written at all, because
            ' ConstructStandardParameterDefinitions builds its definitions from the
            ' distribution type alone. The result is a bare function name with an empty
            ' argument list.
            If (Me.m_AlternateParameterMode <> FitLib.AlternateParameterMode.NotUsed) Then
                For Each pd As RiskDistributionParameterDefinition In Me.m_BasicParameterDefinitions
                    p.Add(pd.FunctionText)
                    ' Each alternate definition is written as a pair of its own text followed
                    ' by a placeholder. ConstructAlternateParameterDefinitions reads only the
                    ' even-numbered arguments, 2 * i, so the placeholder positions are
                    ' skipped. For three definitions the list is t0, x, t1, x, t2, x.
                    p.Add("x")
                Next
            End If
            ' The text has no Risk prefix and carries no date, truncation or shift properties.
            ' That is why the copy constructors pass date mode, truncation type and shift
            ' separately instead of relying on this string. InitializeFromDefinitionString
            ' adds the Risk prefix before parsing.
            Return FormulaUtil.ConstructLocalFunction(Me.m_Context, Me.ExcelFunctionName(False, True, False), p, False)
        End Get
    End Property

    ''' <summary>
    ''' For diagnostic testing.  Generally should not be used as a production 
    ''' source of information.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides Function ToString() As String
        Dim s As String
        s = ""
        s += m_DistributionType.ToString
        Select Case m_AlternateParameterMode
            Case AlternateParameterMode.CumAscPercentiles
                s += "Alt"
            Case AlternateParameterMode.CumDesPercentiles
                s += "AltD"
            Case AlternateParameterMode.NotUsed
                'Nothing
        End Select
        If DateMode Then s += "+Date"
        If Me.m_ShiftExists Then
            s += "+Shift"
        End If
        ' "(R)" always follows "+Shift", since a required shift forces ShiftExists. An example
        ' result is "<type>Alt+Date+Shift(R)+TruncateP" followed by each definition's text.
        If Me.ShiftRequired Then s += "(R)"
        Select Case m_TruncationType
            Case DistributionTruncation.Percentile
                s += "+TruncateP"
            Case DistributionTruncation.Value
                s += "+Truncate"
            Case DistributionTruncation.ValuePS
                s += "+Truncate2"
            Case DistributionTruncation.None
                'Nothing
        End Select

        For Each def As RiskDistributionParameterDefinition In BasicParameterDefinitions
            s += def.ToString
        Next
        Return s
    End Function

    ''' <summary>
    ''' Provides a method of translating a source parameter definition, defined in
    ''' another parameterization, into a 'mathematically equivalent' definition in
    ''' this parameterization.  If no math equivlanet definition is found, returns
    ''' NULL.
    ''' </summary>
    ''' <param name="p_SourceDef">a parameter definition, as defined in  
    ''' another parameterization</param>
    ''' <returns>a parameterdefinition consisting of a 'mathematically
    ''' equivalent' parameter definition in this parameterization, or
    ''' NULL if no equivalent exists.  This routine returns the *first*
    ''' equivalent definition it can find.</returns>
    ''' <remarks>this should a one-to-one or perhaps one-to-null match</remarks>
    Public Function FindMathematicalEquivalentBasicParameterDefinition(ByVal p_SourceDef As RiskDistributionParameterDefinition) As RiskDistributionParameterDefinition
        Dim hash As String = p_SourceDef.MathematicalComparisonHash
        ' A source with no hash never matches. Target definitions with no hash are skipped,
        ' and the first equal hash in list order is returned.
        If hash Is Nothing Then Return Nothing
        For Each d As RiskDistributionParameterDefinition In Me.m_BasicParameterDefinitions
            Dim dhash As String = d.MathematicalComparisonHash
            If Not dhash Is Nothing Then
                If (hash = dhash) Then Return d
            End If
        Next
        Return Nothing
    End Function

End Class
