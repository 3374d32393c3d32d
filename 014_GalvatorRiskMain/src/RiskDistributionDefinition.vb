Imports Galvator.DT.Core
Imports Galvator.DT.Core.FitLib
Imports Galvator.DT.ParseExcelFormula
Imports Galvator.DT.ParseExcelFormula.ParsedExcelFormula
Imports Galvator.DT.Graphing
Imports Galvator.DT.Native
Imports Galvator.DT.Reporting
Imports Galvator.DT.XLUtil
Imports System.Text.RegularExpressions
Imports System.ComponentModel
Imports Range = Microsoft.Office.Interop.Excel.Range

''' <summary>
''' Holds one parsed distribution: m_Parameters follows the Parameterization positions, and
''' non-mathematical properties sit beside it. Reparameterize methods return either this same
''' instance (no change needed) or a new definition. Setters throw when IsReadOnly is set.
''' </summary>
Public Class RiskDistributionDefinition

#Region " Private Constructors "

    ' Construct from a parameterization and an existing instance. (With non-mathematical properties 
    ' etc being copied from the existing instance.) Can be constructed so that parameters are either:
    ' blank or filled with default values. (This facilitates reparameterizing a distribution.)
    Private Sub New(ByVal p_Parameterization As RiskDistributionParameterization, ByVal p_SourceForNonMathematicalProperties As RiskDistributionDefinition, ByVal p_FillWithDefaultValues As Boolean)

        ' Note, we call this constructor when reparameterizing things etc, so it is possible / likely that it will
        ' raise an exception and error out. We need to construct it in the simplest manner possible to avoid the
        ' risk of having side-effects or failing. One absolutely simplest way to do it would be to just construct
        ' a simple distribution with default values and then leave any other properties to be copied from previous
        ' objects explicitly.

        ' Setup fields.
        _Context = p_SourceForNonMathematicalProperties.Context
        _Cell = p_SourceForNonMathematicalProperties.Cell
        ' Must be assigned before SupportsStandardDefinition and ConstructParameters are used
        ' below, since both read Parameterization.
        _Parameterization = p_Parameterization

        ' Construct all the parameters.
        m_Parameters = Parameterization.ConstructParameters()

        ' Transfer non-mathematical properties. (This won't change the parameters so shouldn't throw
        ' any errors ... if it does it would relate to the ORIGINAL object anyway, so doesn't make
        ' sense to deal with it differently.)
        m_Name = p_SourceForNonMathematicalProperties.Name
        m_Units = p_SourceForNonMathematicalProperties.Units
        m_Category = p_SourceForNonMathematicalProperties.Category
        ' Lock, seed and multi-way are dropped when the new parameterization is MakeInput.
        m_Lock = If(SupportsStandardDefinition, p_SourceForNonMathematicalProperties.Lock, False)
        m_LockValue = p_SourceForNonMathematicalProperties.LockValue
        m_Collect = p_SourceForNonMathematicalProperties.Collect
        m_Seed = If(SupportsStandardDefinition, p_SourceForNonMathematicalProperties.Seed, Nothing)
        ' A new list, so later changes here do not alter the source definition's list.
        m_UnparsedPropertyFunctions = New List(Of String)(p_SourceForNonMathematicalProperties.UnparsedPropertyFunctions)

        ' Just copy auto truncate / auto shift settings (these don't change mathematical parameters).
        m_AutoTruncation = p_SourceForNonMathematicalProperties.m_AutoTruncation
        ' Auto flags are copied so later ExcelFunction calls still hide auto-added blank
        ' shift/truncation.
        m_AutoShiftFactor = p_SourceForNonMathematicalProperties.m_AutoShiftFactor

        ' Multi way - only for appropriate distributions.
        m_IsMultiWay = If(SupportsStandardDefinition, p_SourceForNonMathematicalProperties.IsMultiWay, False)

        ' Static value is the only tricky one. If we have a static value we should copy it only if it
        ' uses the appropriate type for our parameterization.
        Dim l_StaticValue As FlexibleValue = p_SourceForNonMathematicalProperties.StaticValue
        ' A static value is kept only when it matches the new date mode. Other value types are
        ' kept unchanged.
        If l_StaticValue IsNot Nothing Then

            If l_StaticValue.Type = BasicValueType.Date And Not p_Parameterization.DateMode Then
                ' Static is a date but dist is non-date - set null.
                l_StaticValue = Nothing
            ElseIf l_StaticValue.Type = BasicValueType.Number And p_Parameterization.DateMode Then
                ' Static is numeric but dist is date mode - set null.
                l_StaticValue = Nothing
            End If

        End If
        m_StaticValue = l_StaticValue

        ' Fill with defaults if so requested.
        If p_FillWithDefaultValues Then

            ' Deal with the special case of a non-numeric dist where the default value is based on a property.
            Dim l_DefaultString As String
            ' Date distributions get a default built around today's date; others get the
            ' numeric default for the type.
            If p_Parameterization.DateMode Then
                l_DefaultString = RiskDistributionDefaults.ReplacementForDate(Context, p_Parameterization.FunctionName,
                    Today, True, Nothing)
            Else
                l_DefaultString = RiskDistributionDefaults.DefaultNumeric(Context, p_Parameterization.DistributionType, True)
            End If

            ' Next, get distribution definition from the default string.
            Dim l_DefaultDef As New RiskDistributionDefinition(Context, Cell, l_DefaultString, False, Nothing, False)

            ' If this distribution def uses alternate parameters, reparameterize the default dist.
            If p_Parameterization.AlternateParameterMode <> AlternateParameterMode.NotUsed Then
                ' The default formula is parsed in standard form, so it is converted to the
                ' target alternate mode first. CopyCompatibleParameters copies basic values
                ' only when type and alternate mode both match. A parse failure here
                ' propagates out of this constructor.
                l_DefaultDef = l_DefaultDef.ReparameterizeAltParameters(p_Parameterization)
            End If

            ' Match as best we can with default parameters on the standard formula representation
            ' of the default distribution.
            CopyCompatibleParameters(l_DefaultDef, True, True, True)

        End If

    End Sub

#End Region

#Region " Private Construction Helper Methods - Parsing using XLParser etc "

    ''' <summary>
    ''' Constructor. Args expect as <c>string</c> param and optional <c>bool</c> flag
    ''' to permit the entire input formula to contain only part of a local Excel function.
    ''' <c>DistributionType</c>.
    ''' </summary>
    ''' <param name="p_Context">Excel add-in context.</param>
    ''' <param name="p_Cell">The cell.</param>
    ''' <param name="p_LocalFunction">A local Excel function for the desired formula.</param>
    ''' <param name="p_MakeReadOnly">Should the Distribution be read only.</param>
    ''' <param name="p_MustUseEntireFormula"></param>
    ''' <exception cref="System.Exception">A <c>FunctionParsingException</c> is thrown
    ''' if the formula is not in a suitable form.</exception>
    Public Sub New(ByVal p_Context As RiskContext, ByVal p_Cell As Range, ByVal p_LocalFunction As String, ByVal p_MakeReadOnly As Boolean, Optional ByVal p_CopyPropertiesFrom As RiskDistributionDefinition = Nothing, Optional ByVal p_MustUseEntireFormula As Boolean = False)

        ' Declared outside Try so Finally can dispose it on every path.
        Dim l_ParsedObject As ParsedExcelFormula = Nothing

        Try

            ' Setup fields.
            _Context = p_Context
            _Cell = p_Cell
            _IsReadOnly = p_MakeReadOnly

            ' Use XLParse to parse the function string.
            l_ParsedObject = New ParsedExcelFormula(Context.NativeContext, True, p_LocalFunction)

            ' See if we have a distribution function.
            If Not l_ParsedObject.HasDistributionFunction Then
                ' A formula without any distribution function is reported as
                ' InvalidNumberOfArguments.
                Throw New FunctionParsingException(p_Context, FunctionParsingStatus.InvalidNumberOfArguments,
                    FunctionParsingErrorCategory.DistributionFunctionParsing)
            End If

            ' Get the parsed object for this distribution
            Dim l_RiskFunction As RiskDistributionFunction = l_ParsedObject.RiskDistributionFunctions(0)

            ' If the entire formula is required, check that the start of the token that was passed in and
            ' the token from the parsed object are the same
            If p_MustUseEntireFormula Then
                ' Text of the first token, trimmed. The distribution function is taken from
                ' RiskDistributionFunctions(0), so only the first one is used.
                Dim l_Check As String = p_LocalFunction.Substring(l_ParsedObject.Tokens(0).Position.Start,
                    l_ParsedObject.Tokens(0).Length).Trim
                ' A distribution token shorter than the first token means the formula holds
                ' more than the distribution function, which is rejected when the whole
                ' formula must be used.
                If (l_RiskFunction.Token.Length < l_Check.Length) Then
                    Throw New FunctionParsingException(p_Context, FunctionParsingStatus.Invalid,
                        FunctionParsingErrorCategory.DistributionFunctionParsing)
                End If
            End If

            ' Now have a distribution function. Construct parameterization, parameters and non-mathematical property settings.
            ' Performing these initial steps prior to parsing the properties means that we have a structure to parse against.
            ' Not doing the parsing of the distribution properties here ensures that they are shared between local and native defs.
            _Parameterization = New RiskDistributionParameterization(p_Context, p_Cell, l_RiskFunction)
            ' The read-only flag is handed to the parameters as well as to this object.
            m_Parameters = Parameterization.ConstructParameters(l_RiskFunction, p_MakeReadOnly)

            ' Parse parameters and properties into the current object, but ONLY if we're not copying properties etc 
            ' from a source (Reparameterize) Now dealing with alternate parameters for Risk 7 we need to retain the
            ' properties when swapping from Alt Params to Std Params. If we allow Parse to alter them we lose lots
            ' of config info.
            If p_CopyPropertiesFrom Is Nothing Then
                ' Parsing and copying are exclusive. With a source, properties in the formula
                ' text are ignored, so the source's settings survive reparameterization.
                ParseProperties(l_RiskFunction)
            Else
                CopyProperties(p_CopyPropertiesFrom)
            End If

        Catch ex As FunctionParsingException
            ' Parsing exceptions are rethrown unchanged. Any other exception becomes
            ' OneOrMoreParseErrors without the original attached.
            Throw
        Catch ex As Exception
            Throw New FunctionParsingException(p_Context, FunctionParsingStatus.OneOrMoreParseErrors,
                FunctionParsingErrorCategory.DistributionFunctionParsing)
        Finally
            ' Disposed on success and failure alike; nothing here keeps a reference to it.
            If l_ParsedObject IsNot Nothing Then
                ' Always dispose the parsed function, regardless of new function or existing as
                ' distn function is reparsed each time.
                l_ParsedObject.Dispose()
                l_ParsedObject = Nothing
            End If
        End Try

    End Sub

    ''' <summary>
    ''' A property function that is absent leaves the matching property Nothing or False.
    ''' </summary>
    Private Sub ParseProperties(ByVal p_RiskFunction As RiskDistributionFunction)

        ' Handle parsing of individual property functions.
        m_Name = FlexibleValueFromSingleArgumentPropertyFunction(p_RiskFunction, RiskPropertyFunction.PropertyFunctionType.Name)
        m_Units = FlexibleValueFromSingleArgumentPropertyFunction(p_RiskFunction, RiskPropertyFunction.PropertyFunctionType.Units)
        m_Category = FlexibleValueFromSingleArgumentPropertyFunction(p_RiskFunction, RiskPropertyFunction.PropertyFunctionType.Category)
        m_StaticValue = FlexibleValueFromSingleArgumentPropertyFunction(p_RiskFunction, RiskPropertyFunction.PropertyFunctionType.Static)

        ' Collect property.
        m_Collect = p_RiskFunction.HasPropertyFunction(RiskPropertyFunction.PropertyFunctionType.Collect)

        ' Deal with settings for distributions which can be statically defined.
        m_Lock = If(SupportsStandardDefinition, GetLockFromPropertyFunction(p_RiskFunction, m_LockValue), False)
        ' If() evaluates only the chosen branch, so for MakeInput neither the lock nor the
        ' seed is parsed, and m_LockValue keeps its earlier value.
        m_Seed = If(SupportsStandardDefinition, GetSeedDefinitionFromPropertyFunction(p_RiskFunction), Nothing)

        ' Deal with multi-way what-if.
        m_IsMultiWay = If(SupportsStandardDefinition, p_RiskFunction.Name.EndsWith("Multi", StringComparison.InvariantCultureIgnoreCase), False)

        ' Parse unparsed property functions - these remain as they are.
        For Each l_PropertyFunction As RiskPropertyFunction In p_RiskFunction.PropertyFunctions
            ' These types are regenerated from fields, parameters and Parameterization when
            ' the formula is rebuilt. RiskShift and RiskTruncate* come back through the shift
            ' and truncation parameters, and RiskIsDate through RiskIsDateMode. A RiskLock or
            ' RiskSeed that fails to parse is therefore dropped.
            Select Case l_PropertyFunction.Type

                ' List of functions that have been parsed - these will be replaced with the re-generated
                ' properties when the distribution def is reconstructed to a Excel formula.
                Case RiskPropertyFunction.PropertyFunctionType.Name, RiskPropertyFunction.PropertyFunctionType.Collect,
                     RiskPropertyFunction.PropertyFunctionType.IsDate, RiskPropertyFunction.PropertyFunctionType.Lock,
                     RiskPropertyFunction.PropertyFunctionType.Seed, RiskPropertyFunction.PropertyFunctionType.Units,
                     RiskPropertyFunction.PropertyFunctionType.Category, RiskPropertyFunction.PropertyFunctionType.Static,
                     RiskPropertyFunction.PropertyFunctionType.Shift, RiskPropertyFunction.PropertyFunctionType.Truncate,
                     RiskPropertyFunction.PropertyFunctionType.TruncateP, RiskPropertyFunction.PropertyFunctionType.Truncate2
                ' Anything else goes through unparsed.
                Case Else
                    ' Kept verbatim, duplicates included.
                    m_UnparsedPropertyFunctions.Add(l_PropertyFunction.Text)
            End Select
        Next

    End Sub

    ''' <summary>
    ''' Copies properties that have been used to construct an existing risk distribution definition object
    ''' to allow re-parameterisation.
    ''' </summary>
    ''' <param name="p_SourceDefinition"></param>
    ''' <remarks></remarks>
    Private Sub CopyProperties(ByVal p_SourceDefinition As RiskDistributionDefinition)
        ' Copy property settings - except for mathematical parameters and auto truncate / shift which were already 
        ' handled above.

        m_Name = p_SourceDefinition.Name
        m_Units = p_SourceDefinition.Units
        m_Category = p_SourceDefinition.Category
        m_StaticValue = p_SourceDefinition.StaticValue
        ' As in parsing, MakeInput cannot carry lock, seed or multi-way.
        m_Lock = If(SupportsStandardDefinition, p_SourceDefinition.Lock, False)
        m_LockValue = p_SourceDefinition.LockValue
        m_Collect = p_SourceDefinition.Collect
        m_Seed = If(SupportsStandardDefinition, p_SourceDefinition.Seed, Nothing)
        m_IsMultiWay = If(SupportsStandardDefinition, p_SourceDefinition.IsMultiWay, False)
        ' Copied so the two definitions never share one list.
        m_UnparsedPropertyFunctions = New List(Of String)(p_SourceDefinition.UnparsedPropertyFunctions)
    End Sub

    ''' <summary>
    ''' Returns Nothing when the property function is absent. The argument is kept as formula
    ''' text and resolved later, not evaluated here.
    ''' </summary>
    Private Function FlexibleValueFromSingleArgumentPropertyFunction(ByVal p_RiskFunction As RiskDistributionFunction,
            ByVal p_Property As RiskPropertyFunction.PropertyFunctionType) As FlexibleValue

        ' Get the parsed property function for the distribution of interest
        Dim l_PropFunc As RiskPropertyFunction =
            ParsedExcelFormulaHelper.GetPropertyFunction(Context, p_RiskFunction, p_Property, 1)
        If l_PropFunc Is Nothing Then
            Return Nothing
        End If

        ' Since the property function will return a formula that the distribution is dependant on, we
        ' need to create a FlexibleValue object in the property, NOT the parsed value. The procedure
        ' calling this function will be responsible for setting and resolving the underlying formula
        Return FlexibleValue.CreateFromExcelLocalFunctionArgument(Context, Cell, l_PropFunc.Arguments(0).Text, FlexibleValueAllowedType.All)

    End Function

    ''' <summary>
    ''' p_LockValue is written only when RiskLock is present. Any exception turns the lock off
    ''' and may leave p_LockValue unchanged.
    ''' </summary>
    Private Function GetLockFromPropertyFunction(ByVal p_RiskFunction As RiskDistributionFunction,
            ByRef p_LockValue As FlexibleValue) As Boolean

        Try

            ' Get the parsed RiskLock function for the distribution of interest. To create the
            ' deterministic function, start by creating a Flexible Value object from the boolean argument
            ' in the property function. This will expand any Name or Formula property in the function
            ' into a form that can be resolved onto the sheet, which is then resolved and converted to a
            ' deterministic value
            Dim l_PropFunc As RiskPropertyFunction =
                ParsedExcelFormulaHelper.GetPropertyFunction(Context, p_RiskFunction, RiskPropertyFunction.PropertyFunctionType.Lock, 0, 1)

            ' Property function hasn't been defined, so return false
            If l_PropFunc Is Nothing Then
                ' No RiskLock means unlocked.
                Return False
            ElseIf l_PropFunc.Arguments.Length = 0 Then
                ' RiskLock has been set, but without a constant argument. This equates to True so return 
                ' nothing as the lock value and true as the result.
                p_LockValue = Nothing
                ' A bare RiskLock() counts as locked, and a Nothing lock value makes
                ' ExcelFunction write it back as RiskLock().
                Return True
            End If

            Dim l_Lock As Boolean
            ' Resolve(False) evaluates the argument, so the Select below sees the resolved
            ' type rather than the formula.
            Dim l_PropertyValue As FlexibleValue =
                FlexibleValue.CreateFromExcelLocalFunctionArgument(Context, Cell, l_PropFunc.Arguments(0).Text, CType(59, FlexibleValueAllowedType)).Resolve(False)

            Select Case l_PropertyValue.Type
                Case BasicValueType.Boolean
                    l_Lock = l_PropertyValue.ValueAsBoolean
                Case BasicValueType.Number, BasicValueType.Date
                    ' Any non zero value equates to TRUE, so return true for a numeric value
                    ' <> 0, or a date serial <> 0 (12/30/1899)
                    l_Lock = If(l_PropertyValue.Type = BasicValueType.Number, l_PropertyValue.ValueAsDouble <> 0, l_PropertyValue.ValueAsDate.ToOADate <> 0)
                ' Blank, text and any other resolved type unlock.
                Case Else
                    ' Handles case of blank property
                    l_Lock = False
            End Select

            ' Stored even when it resolved to False, so the value can be written back later.
            p_LockValue = l_PropertyValue

            Return l_Lock

        Catch ex As Exception
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Returns Nothing when RiskSeed is absent or its definition throws.
    ''' </summary>
    Private Function GetSeedDefinitionFromPropertyFunction(ByVal p_RiskFunction As RiskDistributionFunction) As RiskSeedDefinition

        Try

            Dim l_SeedDef As RiskSeedDefinition = Nothing

            ' Get the parsed RiskSeed function for the distribution of interest. To create the
            ' deterministic function, start by creating a Flexible Value object from the boolean argument
            ' in the property function. This will expand any Name or Formula property in the function
            ' into a form that can be resolved onto the sheet, which is then resolved and converted to a
            ' deterministic value
            Dim l_PropFunc As RiskPropertyFunction =
                ParsedExcelFormulaHelper.GetPropertyFunction(Context, p_RiskFunction, RiskPropertyFunction.PropertyFunctionType.Seed, 2)

            ' Property function has been defined - create a new seed definition associated with this object
            If l_PropFunc IsNot Nothing Then
                ' The seed definition is given this instance and the read-only flag.
                l_SeedDef = New RiskSeedDefinition(Me, l_PropFunc, IsReadOnly)
            End If

            Return l_SeedDef

        Catch ex As Exception
            Return Nothing
        End Try

    End Function

#End Region

#Region " Parameters "

    ' m_Parameters in order corresponding to the parameters defined by Parameterization.
    ' NOTE: This means we _must_ guarantee to try to setup parameters etc for the
    ' fitting system in the same order.
    Private m_Parameters As List(Of RiskDistributionParameter)

    ''' <summary>
    ''' Get a collection of the underlying risk distribution parameters.
    ''' </summary>
    Public ReadOnly Property Parameters() As IEnumerable(Of RiskDistributionParameter)
        Get
            ' Returns the live list: changing a returned parameter's Value changes this
            ' definition.
            Return m_Parameters
        End Get
    End Property

    Public ReadOnly Property ShiftParameter() As RiskDistributionParameter
        Get
            If Not Parameterization.ShiftExists Then
                Return Nothing
            Else
                ' Indexed by the shift definition's position in the parameter list.
                Return m_Parameters(Parameterization.ShiftParameterDefinition.Position)
            End If
        End Get
    End Property

    Public ReadOnly Property ShiftMissingOrBlank() As Boolean
        Get
            ' Missing (no shift in the parameterization) and blank are treated alike.
            Return ShiftParameter Is Nothing OrElse ShiftParameter.Value Is Nothing
        End Get
    End Property

    Public ReadOnly Property TruncationMinParameter() As RiskDistributionParameter
        Get
            ' Both truncation bounds exist exactly when the truncation type is not None.
            If Parameterization.TruncationType = DistributionTruncation.None Then
                Return Nothing
            Else
                Return m_Parameters(Parameterization.TruncationMinParameterDefinition.Position)
            End If
        End Get
    End Property

    Public ReadOnly Property TruncationMaxParameter() As RiskDistributionParameter
        Get
            If Parameterization.TruncationType = DistributionTruncation.None Then
                Return Nothing
            Else
                Return m_Parameters(Parameterization.TruncationMaxParameterDefinition.Position)
            End If
        End Get
    End Property

    Public ReadOnly Property TruncationMissingOrBlank() As Boolean
        Get
            ' Blank means neither bound is set; one bound set is not blank.
            Return (TruncationMinParameter Is Nothing AndAlso TruncationMaxParameter Is Nothing) OrElse (
                TruncationMinParameter.Value Is Nothing AndAlso TruncationMaxParameter.Value Is Nothing)
        End Get
    End Property

    ''' <summary>
    ''' First parameter with the role, or Nothing when none has it.
    ''' </summary>
    Private Function FindParameterWithRole(ByVal p_Role As ArgumentType) As RiskDistributionParameter
        For Each l_RiskParam As RiskDistributionParameter In m_Parameters
            If l_RiskParam.ParameterDefinition.ArgumentRole = p_Role Then
                Return l_RiskParam
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Special function to set some or all parameters deterministically using
    ''' values from an array.
    ''' </summary>
    ''' <param name="p_Values">Values (In terms of the DisplayText of the associated
    ''' RiskDistributionParameter.</param>
    Public Sub SetParameterValues(ByVal ParamArray p_Values() As Object)

        ' Values fill parameters from index 0 onward; parameters beyond the supplied count are
        ' left unchanged.
        For l_ValueNumber As Integer = 0 To p_Values.Length - 1
            Dim l_Value As Object = p_Values(l_ValueNumber)
            Dim l_FlexibleValue As FlexibleValue
            ' Numeric values and numeric strings become doubles. Other strings are parsed as
            ' formula arguments against Cell, FlexibleValues pass through, and anything else
            ' (including Nothing) throws ArgumentException.
            If (Not IsNumeric(l_Value)) Then
                If TypeOf l_Value Is String Then
                    l_FlexibleValue = New FlexibleValue(Context, CStr(l_Value), Cell)
                ElseIf TypeOf l_Value Is FlexibleValue Then
                    l_FlexibleValue = CType(l_Value, FlexibleValue)
                Else
                    Throw New ArgumentException()
                End If
            Else
                l_FlexibleValue = New FlexibleValue(Context, CDbl(l_Value), False, Nothing)
            End If
            Parameters(l_ValueNumber).Value = l_FlexibleValue
        Next
    End Sub

    ''' <summary>
    ''' Each flag enables one group. A group is copied only when both definitions are
    ''' structurally compatible, so positions line up.
    ''' </summary>
    Friend Sub CopyCompatibleParameters(ByVal p_Source As RiskDistributionDefinition, Optional ByVal p_IncludeBasicParameters As Boolean = True,
        Optional ByVal p_IncludeShift As Boolean = True, Optional ByVal p_IncludeTruncation As Boolean = True)

        If p_IncludeBasicParameters Then
            ' Distribution type - this between this and p_DestinationParameterization
            ' may not match in which case we do not copy parameters.
            If p_Source.Parameterization.DistributionType = Parameterization.DistributionType And
                    p_Source.Parameterization.AlternateParameterMode = Parameterization.AlternateParameterMode Then

                ' Dist types match - copy all corresponding existing defs.
                For l_ParamIndex As Integer = 0 To Parameterization.BasicParameterDefinitions.Count - 1
                    ' Copied by index, which is valid only because type and alternate mode
                    ' match.
                    Parameters(l_ParamIndex).Value = p_Source.Parameters(l_ParamIndex).Value
                Next
            End If
        End If
        ' Copied only when both definitions have a shift parameter.
        If p_IncludeShift AndAlso ShiftParameter IsNot Nothing AndAlso p_Source.ShiftParameter IsNot Nothing Then
            ShiftParameter.Value = p_Source.ShiftParameter.Value
        End If
        ' Copied only for equal, non-None truncation types, so min and max exist on both
        ' sides.
        If p_IncludeTruncation AndAlso (Parameterization.TruncationType <> DistributionTruncation.None And
                p_Source.Parameterization.TruncationType = Parameterization.TruncationType) Then
            TruncationMinParameter.Value = p_Source.TruncationMinParameter.Value
            TruncationMaxParameter.Value = p_Source.TruncationMaxParameter.Value
        End If
    End Sub

    ''' <summary>
    ''' True for a missing shift, a blank value, numeric zero, or a date with an invalid serial.
    ''' Other value types count as set.
    ''' </summary>
    Private ReadOnly Property ShiftIsBlankZeroOrInvalidDate() As Boolean
        Get
            If ShiftParameter Is Nothing Then
                Return True
            ElseIf ShiftParameter.Value Is Nothing Then
                Return True
            End If

            Dim l_ShiftValue As FlexibleValue = ShiftParameter.Value
            Select Case l_ShiftValue.Type
                Case BasicValueType.Number
                    Return l_ShiftValue.ValueAsDouble = 0
                Case BasicValueType.Date
                    Return Not DateUtil.IsValidDateSerial(l_ShiftValue.ValueAsDate.ToOADate)
            End Select
            Return False
        End Get
    End Property

#End Region

#Region " Properties "

    Private m_Name As FlexibleValue = Nothing

    Public Property Name() As FlexibleValue
        Get
            Return m_Name
        End Get
        Set(ByVal p_Value As FlexibleValue)
            ' Every property setter below throws while IsReadOnly is set.
            If IsReadOnly Then
                Throw New InvalidOperationException("Object is read-only.")
            Else
                m_Name = p_Value
            End If
        End Set
    End Property

    Private m_CachedDefaultName As String = Nothing

    ' NOTE: Name must be read in the context of the RiskContext of the current thread,
    ' which may be different from that of Parameterization.

    ''' <summary>
    ''' Get default name (cell label).
    ''' </summary>
    Public ReadOnly Property DefaultName() As String
        Get
            ' Computed once per instance; later changes to the sheet label are not seen.
            If m_CachedDefaultName IsNot Nothing Then
                Return m_CachedDefaultName
            End If
            Dtools.RiskFindLabel(Cell, m_CachedDefaultName, Nothing, Nothing)
            ' Caching an empty string stops the lookup from repeating when no label is found.
            If m_CachedDefaultName Is Nothing Then
                m_CachedDefaultName = ""
            End If
            Return m_CachedDefaultName
        End Get
    End Property

    Private m_Units As FlexibleValue = Nothing

    Public Property Units() As FlexibleValue
        Get
            Return m_Units
        End Get
        Set(ByVal p_Value As FlexibleValue)
            If IsReadOnly Then
                Throw New InvalidOperationException("Object is read-only.")
            Else
                m_Units = p_Value
            End If
        End Set
    End Property

    Private m_Category As FlexibleValue = Nothing

    Public Property Category() As FlexibleValue
        Get
            Return m_Category
        End Get
        Set(ByVal p_Value As FlexibleValue)
            If IsReadOnly Then
                Throw New InvalidOperationException("Object is read-only.")
            Else
                m_Category = p_Value
            End If
        End Set
    End Property

    Private m_StaticValue As FlexibleValue = Nothing

    Public Property StaticValue() As FlexibleValue
        Get
            Return m_StaticValue
        End Get
        Set(ByVal p_Value As FlexibleValue)
            If IsReadOnly Then
                Throw New InvalidOperationException("Object is read-only.")
            Else
                m_StaticValue = p_Value
            End If
        End Set
    End Property

    Private m_Lock As Boolean = False

    Public Property Lock() As Boolean
        Get
            Return m_Lock
        End Get
        Set(ByVal p_Value As Boolean)
            If IsReadOnly Then
                Throw New InvalidOperationException("Object is read-only.")
            Else
                ' Only turning the lock on is rejected for MakeInput; turning it off is always
                ' allowed.
                If p_Value AndAlso Parameterization.DistributionType = DistributionType.MakeInput Then
                    Throw New InvalidOperationException("RiskLock property is not supported for RiskMakeInput distributions.")
                End If
                m_Lock = p_Value
            End If
        End Set
    End Property

    Private m_LockValue As FlexibleValue = Nothing
    ''' <summary>
    ''' Set only by parsing or copying; there is no setter.
    ''' </summary>
    Public ReadOnly Property LockValue() As FlexibleValue
        Get
            Return m_LockValue
        End Get
    End Property

    Private m_Collect As Boolean = False

    ''' <summary>
    ''' Obsolete in Risk7.
    ''' </summary>
    ''' <remarks>Retained for backwards compatibility.</remarks>
    Public Property Collect() As Boolean
        Get
            Return m_Collect
        End Get
        Set(ByVal p_Value As Boolean)
            If IsReadOnly Then
                Throw New InvalidOperationException("Object is read-only.")
            Else
                m_Collect = p_Value
            End If
        End Set
    End Property

    Private m_Seed As RiskSeedDefinition = Nothing

    Public Property Seed() As RiskSeedDefinition
        Get
            Return m_Seed
        End Get
        Set(ByVal p_Value As RiskSeedDefinition)
            If IsReadOnly Then
                Throw New InvalidOperationException("Object is read-only.")
            Else
                ' Only a non-Nothing seed is rejected for MakeInput; clearing it is always
                ' allowed.
                If (p_Value IsNot Nothing AndAlso Parameterization.DistributionType = DistributionType.MakeInput) Then
                    Throw New InvalidOperationException("Seed property is not supported for RiskMakeInput distributions.")
                End If
                m_Seed = p_Value
            End If
        End Set
    End Property

    Private m_IsMultiWay As Boolean = False

    Public Property IsMultiWay() As Boolean
        Get
            Return m_IsMultiWay
        End Get
        Set(ByVal p_Value As Boolean)
            If IsReadOnly Then
                Throw New InvalidOperationException("Object is read-only.")
            Else
                ' Turning multi-way off is always allowed; turning it on is rejected for
                ' Compound and MakeInput.
                If p_Value Then
                    Dim l_FunctionName As String = Parameterization.ExcelFunctionName(False, False, False)
                    If l_FunctionName.Equals("Compound", StringComparison.InvariantCultureIgnoreCase) Then
                        Throw New InvalidOperationException("RiskCompound doesn't support multi-way what-if analysis.")
                    End If
                    If l_FunctionName.Equals("MakeInput", StringComparison.InvariantCultureIgnoreCase) Then
                        Throw New InvalidOperationException("RiskMakeInput doesn't support multi-way what-if analysis.")
                    End If
                End If
                m_IsMultiWay = p_Value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Set only through ReparameterizeForAutoParameters or copied from a source, never by
    ''' parsing.
    ''' </summary>
    Private m_AutoTruncation As DistributionTruncation = DistributionTruncation.None

    Private m_AutoShiftFactor As Boolean = False

    Private m_UnparsedPropertyFunctions As New List(Of String)

    Public ReadOnly Property UnparsedPropertyFunctions() As IEnumerable(Of String)
        Get
            Return m_UnparsedPropertyFunctions
        End Get
    End Property

#End Region

#Region " Public Readonly Properties "

    ' NB. See docu for RiskDefinition for a discussion of the context in which this is interpreted.
    ''' <summary>
    ''' Get or set the Excel formula associated with this object.
    ''' </summary>
    ''' <remarks>Set requires property <c>IsReadOnly</c> to be <c>false</c>.</remarks>
    Public ReadOnly Property ExcelFunction() As String
        Get
            ' Full formula: every argument, no display formatting, blanks and non-mathematical
            ' properties kept.
            Return ExcelFunction(False, False, False, False)
        End Get

    End Property

    ''' <summary>
    ''' Get or set the Excel formula associated with this object optimized for display to the user.
    ''' For example the display function will remove the shift factor if not required and will not
    ''' include the truncation parameters if they are not set
    ''' </summary>
    ''' <remarks>Set requires property <c>IsReadOnly</c> to be <c>false</c>.</remarks>
    Public ReadOnly Property DisplayFunction() As String
        Get
            ' Display form: display text, truncation/shift kept, non-mathematical properties
            ' and blank shift/truncation removed.
            Return ExcelFunction(True, False, True, True)
        End Get

    End Property

    ' NB. See docu for RiskDefinition for a discussion of the context in which this is interpreted.
    Public ReadOnly Property ExcelFunction(ByVal p_DisplayFormat As Boolean, ByVal p_RemoveTruncationAndUnRequiredShift As Boolean,
                                   ByVal p_RemoveNonMathematicalProperties As Boolean, ByVal p_RemoveBlankTruncationAndShift As Boolean) As String
        Get

            ' Argument order in the rebuilt formula: basic parameters, then truncation/shift
            ' property functions, then non-mathematical properties, then unparsed functions.
            Dim l_ExcelFuncArgs As List(Of String) = New List(Of String)
            ' In standard mode arguments are positional, taken in BasicParameterDefinitions
            ' order through each definition's Position.
            If Parameterization.AlternateParameterMode = AlternateParameterMode.NotUsed Then
                For Each l_ParameterDefinition As RiskDistributionParameterDefinition In Parameterization.BasicParameterDefinitions
                    Dim l_RiskParam As RiskDistributionParameter = m_Parameters(l_ParameterDefinition.Position)
                    l_ExcelFuncArgs.Add(l_RiskParam(p_DisplayFormat))
                Next

                ' If the last params are not set then remove them from the user defined parameters
                ' BUT only do this with arguments flagged as optional
                For l_ArgIndex As Integer = l_ExcelFuncArgs.Count - 1 To 0 Step -1
                    ' Only trailing optional arguments that render empty are dropped. The loop
                    ' stops at the first required or non-empty argument from the end, so an
                    ' empty optional argument in the middle stays as an empty slot and later
                    ' arguments keep their positions. Example: {"1","","",""} with only the
                    ' last two optional becomes {"1",""}.
                    If Parameterization.BasicParameterDefinitions(l_ArgIndex).IsOptional AndAlso
                            String.IsNullOrEmpty(l_ExcelFuncArgs(l_ArgIndex)) Then
                        l_ExcelFuncArgs.RemoveAt(l_ArgIndex)
                    Else
                        Exit For
                    End If
                Next
            Else
                ' Alternate parameterizations are written as label/value pairs, display label
                ' or function label depending on p_DisplayFormat. Blank values are not trimmed
                ' here, because removing one would unpair the list.
                For Each l_ParameterDefinition As RiskDistributionParameterDefinition In Parameterization.BasicParameterDefinitions
                    Dim l_RiskParam As RiskDistributionParameter = m_Parameters(l_ParameterDefinition.Position)
                    Dim s As String = If(p_DisplayFormat, l_ParameterDefinition.DisplayText, l_ParameterDefinition.FunctionText)
                    l_ExcelFuncArgs.Add(s)
                    l_ExcelFuncArgs.Add(l_RiskParam(p_DisplayFormat))
                Next

            End If

            ' Percentile and Value truncation are written before RiskShift, while ValuePS
            ' truncation (RiskTruncate2) is written after it at the next block. Keep this
            ' order when adding property functions.
            If Not p_RemoveTruncationAndUnRequiredShift And (Parameterization.TruncationType = DistributionTruncation.Percentile Or
                    Parameterization.TruncationType = DistributionTruncation.Value) Then
                Dim l_Str As String = RiskTruncationPropertyFunction(p_DisplayFormat)
                ' A truncation with a bound set is always written. With both bounds blank it
                ' is written only when blanks are not being stripped and this truncation type
                ' was not added automatically. An auto-added blank truncation therefore does
                ' not appear in the cell formula.
                If l_Str IsNot Nothing Then
                    ' Add Risk truncate string unless the truncation parameters are blank AND we don't want
                    ' to force an interpretation which might make an alternative parameter value explicit - which
                    ' [as well as adding unnecessary text] may also change the value shown on the sheet
                    If Not TruncationMissingOrBlank OrElse (Not p_RemoveBlankTruncationAndShift AndAlso m_AutoTruncation <> Parameterization.TruncationType) Then
                        l_ExcelFuncArgs.Add(l_Str)
                    End If
                End If
            End If

            If Not p_RemoveTruncationAndUnRequiredShift OrElse Parameterization.ShiftRequired Then
                Dim l_Str As String = RiskShiftPropertyFunction(p_DisplayFormat)
                ' RiskShiftPropertyFunction returns "RiskShift()" when the shift value renders
                ' empty, and that text is compared case-insensitively. A blank shift is
                ' written only when blanks are kept and the shift was not added automatically.
                If ShiftParameter IsNot Nothing Then
                    ' Add Risk shift string unless the shift parameters is blank AND we don't want
                    ' to force an interpretation which might make an alternative parameter value explicit - which
                    ' [as well as adding unnecessary text] may also change the value shown on the sheet
                    If StrComp(l_Str, "RiskShift()", vbTextCompare) <> 0 OrElse (Not p_RemoveBlankTruncationAndShift AndAlso
                            Not m_AutoShiftFactor) Then
                        l_ExcelFuncArgs.Add(l_Str)
                    End If
                End If
            End If

            ' Same emission rule as the Percentile/Value block above, but placed after the
            ' shift.
            If Not p_RemoveTruncationAndUnRequiredShift And Parameterization.TruncationType = DistributionTruncation.ValuePS Then
                Dim l_Str As String = RiskTruncationPropertyFunction(p_DisplayFormat)
                If l_Str IsNot Nothing Then
                    ' Add Risk truncate string unless the truncation parameters are blank AND we don't want
                    ' to force an interpretation which might make an alternative parameter value explicit - which
                    ' [as well as adding unnecessary text] may also change the value shown on the sheet
                    If Not TruncationMissingOrBlank OrElse (Not p_RemoveBlankTruncationAndShift AndAlso m_AutoTruncation <> Parameterization.TruncationType) Then
                        l_ExcelFuncArgs.Add(l_Str)
                    End If
                End If
            End If

            If Not p_RemoveNonMathematicalProperties Then
                If m_Name IsNot Nothing Then
                    l_ExcelFuncArgs.Add("RiskName(" & m_Name.ExcelLocalArgument(Cell, True) & ")")
                End If
                If m_Units IsNot Nothing Then
                    l_ExcelFuncArgs.Add("RiskUnits(" & m_Units.ExcelLocalArgument(Cell, True) & ")")
                End If
                If m_Category IsNot Nothing Then
                    l_ExcelFuncArgs.Add("RiskCategory(" & m_Category.ExcelLocalArgument(Cell, True) & ")")
                End If
                If m_StaticValue IsNot Nothing Then
                    l_ExcelFuncArgs.Add("RiskStatic(" & m_StaticValue.ExcelLocalArgument(Cell, True) & ")")
                End If

                ' Automatic date formatting writes no RiskIsDate, so a parsed RiskIsDate is
                ' regenerated only when it sets an explicit mode.
                Select Case Parameterization.RiskIsDateMode
                    Case DateFormatting.Enabled
                        l_ExcelFuncArgs.Add("RiskIsDate(" & Context.ExcelLocalization.BooleanText(True) & ")")
                    Case DateFormatting.Disabled
                        l_ExcelFuncArgs.Add("RiskIsDate(" & Context.ExcelLocalization.BooleanText(False) & ")")
                    Case DateFormatting.Automatic
                        ' Do nothing
                End Select

                If m_Lock Then
                    If m_LockValue Is Nothing Then
                        l_ExcelFuncArgs.Add("RiskLock()")
                    Else

                        ' It is possible to have a lock with a property containing data but where resolving the
                        ' data yielded a blank or string. This equates to FALSE. Treat this as a special case
                        ' and always return FALSE if this is the case
                        Dim l_LockText As String
                        Select Case m_LockValue.Type
                            Case BasicValueType.Boolean
                                l_LockText = Context.ExcelLocalization.BooleanText(m_LockValue.ValueAsBoolean)
                            Case BasicValueType.Number
                                l_LockText = m_LockValue.ValueAsDouble.ToString
                            Case BasicValueType.Date
                                l_LockText = m_LockValue.ValueAsDate.ToString
                            ' A lock value that resolved to blank, text or any other type is
                            ' written back as the localized FALSE.
                            Case Else
                                l_LockText = Context.ExcelLocalization.BooleanText(False)
                        End Select

                        l_ExcelFuncArgs.Add("RiskLock(" & l_LockText & ")")
                    End If
                End If

                If m_Collect Then
                    l_ExcelFuncArgs.Add("RiskCollect()")
                End If

                If m_Seed IsNot Nothing Then
                    l_ExcelFuncArgs.Add(m_Seed.ExcelLocalFunction())
                End If

                ' Unparsed property functions go last, verbatim and in their original order,
                ' so they survive a parse/rebuild round trip.
                l_ExcelFuncArgs.AddRange(m_UnparsedPropertyFunctions)
            End If

            ' The function name depends on m_IsMultiWay, so toggling IsMultiWay changes the
            ' function name, not an argument.
            Return FormulaUtil.ConstructLocalFunction(Context, Parameterization.ExcelFunctionName(True, True, m_IsMultiWay), l_ExcelFuncArgs, True)

        End Get
    End Property

#End Region

#Region " Private Helper Functions "

    ''' <summary>
    ''' None gives Nothing; any unlisted truncation type throws.
    ''' </summary>
    Private Function RiskTruncationPropertyFunction(ByVal p_DisplayFormat As Boolean) As String

        Dim l_TruncatePropFunctionName As String
        Select Case Parameterization.TruncationType

            Case DistributionTruncation.None

                Return Nothing

            Case DistributionTruncation.Percentile

                l_TruncatePropFunctionName = "RiskTruncateP"

            Case DistributionTruncation.Value

                l_TruncatePropFunctionName = "RiskTruncate"

            Case DistributionTruncation.ValuePS

                l_TruncatePropFunctionName = "RiskTruncate2"

            Case Else
                Throw New ArgumentOutOfRangeException("TruncationType")
        End Select

        ' Add truncation min and max parameters.
        Dim l_TruncParamStrings As New List(Of String)
        ' Bounds are written min first, then max.
        l_TruncParamStrings.Add(m_Parameters(Parameterization.TruncationMinParameterDefinition.Position)(p_DisplayFormat))
        l_TruncParamStrings.Add(m_Parameters(Parameterization.TruncationMaxParameterDefinition.Position)(p_DisplayFormat))
        Return FormulaUtil.ConstructLocalFunction(Context, l_TruncatePropFunctionName, l_TruncParamStrings, True)

    End Function

    Private Function RiskShiftPropertyFunction(ByVal p_DisplayFormat As Boolean) As String
        If Not Parameterization.ShiftExists Then
            Return Nothing
        End If

        Dim l_ShiftParamString As String =
            m_Parameters(Parameterization.ShiftParameterDefinition.Position)(p_DisplayFormat)

        ' An empty shift renders as "RiskShift()", which ExcelFunction tests for.
        Return "RiskShift(" & l_ShiftParamString & ")"

    End Function

#End Region

#Region " Private/Internal Readonly Properties "

    ''' <summary>
    ''' False only for MakeInput; gates lock, seed and multi-way.
    ''' </summary>
    Private ReadOnly Property SupportsStandardDefinition() As Boolean
        Get
            Return Parameterization.DistributionType <> DistributionType.MakeInput
        End Get
    End Property

#End Region

#Region " Special Distributions "

    ''' <summary>
    ''' Get the probability density function for this object.
    ''' </summary>
    ''' <remarks></remarks>
    Public ReadOnly Property PDF() As Distribution
        Get
            Return Me.PDF(False)
        End Get
    End Property

    ''' <summary>
    ''' Get the PDF for this distribution. Optionally can remove truncation 
    ''' and shift properties that aren't required.
    ''' </summary>
    ''' <param name="p_RemoveTruncationAndUnRequiredShift">Should a truncated
    ''' but not pre-shifted RiskTruncate definition be stripped before
    ''' we build the PDF ?</param>
    ''' <returns>PDF.</returns>
    ''' <remarks></remarks>
    Private ReadOnly Property PDF(ByVal p_RemoveTruncationAndUnRequiredShift As Boolean) As Distribution
        Get
            ' Built from the formula without non-mathematical properties or blank
            ' shift/truncation. Any failure returns Nothing, which callers must check.
            Try
                ' Get function.
                Dim l_Function As String = ExcelFunction(False, p_RemoveTruncationAndUnRequiredShift, True, True)

                ' Resolve to PDFIdeal form.
                Dim l_PDFFunc As String = FunctionUtilities.ResolveRiskFunctionIntoPDFFunction(Context, l_Function, True, Cell, True)

                Dim l_Dist As New Distribution(l_PDFFunc)

                ' Resolve Alt Params if required
                If FitLib.DistGetAltParamsMode(l_Dist.Handle) <> AlternateParameterMode.NotUsed Then
                    ' Alternate-parameter PDFs are resolved before being returned.
                    FitLib.DistResolveAltParams(l_Dist.Handle)
                End If

                Return l_Dist

            Catch ex As Exception
                Return Nothing
            End Try

        End Get
    End Property

#End Region

#Region " Parameterization "

    Public ReadOnly Property Context() As RiskContext

    Public ReadOnly Property Cell() As Range

    Public ReadOnly Property IsReadOnly() As Boolean

    Public ReadOnly Property Parameterization() As RiskDistributionParameterization

#End Region

#Region " Matching Parameters "

    ' This routine takes a distribution definition made environmentally and re-parameterizes it to try to 
    ' best match this existing definition.

    ' Note that the transformed returned object may have a different parameterization to the
    ' original p_SourceDefinition, as long as it represents the same distribution and parameter values.
    ' i.e. this function does not necessarily just return a copy of p_SourceDefinition.

    ''' <summary>
    ''' Match function metadata to the distribution definition defining <c>this</c>.
    ''' </summary>
    ''' <param name="p_DistFuncName">Distribution function name.</param>
    ''' <returns>New distribution defintion.</returns>
    ''' <remarks></remarks>
    Public Function Match(ByVal p_DistFuncName As String) As RiskDistributionDefinition

        ' First, get generic information about distribution we're to match on.
        Dim l_AlternateParameters As AlternateParameterMode
        ' l_AlternateParameters is filled by the call.
        Dim l_DistributionType As DistributionType = PDFGetIDAndParameterization(p_DistFuncName, l_AlternateParameters)

        ' Check to see if this function is currently correct.
        If l_DistributionType = Parameterization.DistributionType _
        And l_AlternateParameters = Parameterization.AlternateParameterMode Then

            ' One easy case is where the function's the correct type & parameterization.
            Return Me
        End If

        ' Next, construct parameterization representing the parameterization of the existing dist
        ' reparameterized as this distribution.
        Dim l_NewParameterization As RiskDistributionParameterization

        ' Same type with a different alternate mode needs no PDF matching, just a
        ' reparameterization that keeps date mode, truncation and shift.
        If l_DistributionType = Parameterization.DistributionType Then

            ' Should be the same as before except for alternate parameters.
            l_NewParameterization = New RiskDistributionParameterization(Context, Cell, l_DistributionType, l_AlternateParameters,
                                                                 Parameterization.RiskIsDateMode, Parameterization.TruncationType,
                                                                 Parameterization.ShiftExists)
            Return ReparameterizeAltParameters(l_NewParameterization)
        End If

        ' For date dists, shift required is determined by whether the distribution type
        ' uses 1900 origin. This isn't true for non-date dists.
        Dim l_ShiftExists As Boolean
        Dim l_Truncation As DistributionTruncation
        ' For date distributions, shift presence follows the new type; otherwise the current
        ' shift setting is kept.
        If Parameterization.DateMode Then
            l_ShiftExists = PDFDateShiftRequired(l_DistributionType, l_AlternateParameters)
            l_Truncation = Parameterization.TruncationType
        Else
            l_ShiftExists = Parameterization.ShiftExists
            l_Truncation = Parameterization.TruncationType
        End If

        ' Next construct vanilla definitions of distributions.
        l_NewParameterization = New RiskDistributionParameterization(Context, Cell, l_DistributionType,
            l_AlternateParameters, Parameterization.RiskIsDateMode, l_Truncation, l_ShiftExists)

        ' Then, try to match this distribution using defaults and the simplest parameters for
        ' the distribution.
        Dim l_NewDef As RiskDistributionDefinition
        ' Any failure in matching falls back to default-filled parameters. Afterwards only
        ' truncation, and a shift that is still blank, are copied from this definition; basic
        ' parameters never are, since the types differ.
        Try
            If (l_NewParameterization.AlternateParameterMode = AlternateParameterMode.NotUsed) Then
                l_NewDef = Match_StandardParameterization(l_NewParameterization)
            Else
                ' Matching is done in the standard form and then converted to the requested
                ' alternate mode.
                Dim l_NewParameterizationStandard As New RiskDistributionParameterization(Context, Cell, l_DistributionType,
                        AlternateParameterMode.NotUsed, Parameterization.RiskIsDateMode, l_Truncation, l_ShiftExists)

                ' matching gets done within the std parameters, then a reparameterize is used to
                ' switch over to the 7.5 AltParams
                l_NewDef = Match_StandardParameterization(l_NewParameterizationStandard).ReparameterizeAltParameters(l_NewParameterization)
            End If
        Catch
            ' Couldn't set default vals - nevermind we'll just deal 
            ' with that later.
            l_NewDef = New RiskDistributionDefinition(l_NewParameterization, Me, True)

        End Try

        ' Copy over shift / truncation / basic parameter values when appropriate.
        l_NewDef.CopyCompatibleParameters(Me, False, l_NewDef.ShiftParameter IsNot Nothing AndAlso l_NewDef.ShiftParameter.Value Is Nothing, True)

        ' Done.
        Return l_NewDef

    End Function

    ''' <summary>
    ''' This function analyzes the PDF of the existing distribution and compares
    ''' it to 'simple' instances of the new distribution.
    ''' </summary>
    ''' <param name="p_Parameterization">Parametrisation.</param>
    ''' <returns>Definition.</returns>
    ''' <remarks></remarks>
    Private Function Match_StandardParameterization(ByVal p_Parameterization As RiskDistributionParameterization) As RiskDistributionDefinition

        ' Get the distribution.
        Dim l_Dist As Distribution = PDF(True)
        ' The PDF is built with removable truncation and shift stripped.
        If l_Dist Is Nothing Then
            ' Error - no match
            ' Cannot find distribution - should never happen if we are dealing with a
            ' standard distribution.
            Throw New InvalidOperationException()
        End If

        ' Get part of parameterization once only.
        Dim l_DistType As DistributionType = p_Parameterization.DistributionType
        Dim l_DateMode As Boolean = p_Parameterization.DateMode

        ' Get 'pretty' min,max range. (We'll use this to deal with
        ' parameters with minimum / maximum / amplitude like properties.)
        Dim l_Min As Double
        ' These rounded axis limits come from the source PDF built without removable
        ' truncation and shift, so defaults reflect the underlying distribution.
        Dim l_Max As Double
        Dim l_Subdivisions As Integer
        GraphAxis.NiceTickSpacing(l_Dist.AsymptoticMin, l_Dist.AsymptoticMax, False, False,
            l_Min, l_Max, l_Subdivisions)
        ' Worked example: min 0 and max 10 give mid 5 and range 10.
        Dim l_Mid As Double = (l_Max + l_Min) / 2
        Dim l_Range As Double = l_Max - l_Min

        Dim l_Scaler As Double
        ' Zero-based types and date mode scale by the full range. Other types scale by the
        ' midpoint, or by 1 when the midpoint is not positive, so scale-like defaults stay
        ' positive. With min 0 and max 10, the scaler is 10 or 5 respectively.
        If PDFZeroBasedScaler(l_DistType) Or l_DateMode Then
            l_Scaler = l_Range
        Else
            If l_Mid > 0 Then
                l_Scaler = l_Mid
            Else
                l_Scaler = 1
            End If
        End If

        ' Some typical Flexible Values for default parameters
        Dim l_MinValue As FlexibleValue =
            ConstructStandardMatchingParameterValue(FindParameterWithRole(ArgumentType.LowerLocation),
                l_DateMode, If(l_Dist.Minimum.StdValue = 0, 0, l_Min))

        ' Parameters of the current definition with the Minimum, Maximum, Location or Scale
        ' role keep their own values. Otherwise defaults are used: minimum 0 when the source
        ' PDF minimum is exactly 0, else the rounded axis minimum; maximum 1 when the source
        ' maximum is exactly 1, else the rounded axis maximum.
        Dim l_MaxValue As FlexibleValue =
            ConstructStandardMatchingParameterValue(FindParameterWithRole(ArgumentType.UpperLocation),
                l_DateMode, If(l_Dist.Maximum.StdValue = 1, 1, l_Max))

        Dim l_MeanValue As FlexibleValue =
            ConstructStandardMatchingParameterValue(FindParameterWithRole(ArgumentType.CentralLocation),
                l_DateMode, l_Mid)

        ' Scale is a width rather than a position, so it is never converted to a date even in
        ' date mode.
        Dim l_SDValue As FlexibleValue =
            ConstructStandardMatchingParameterValue(FindParameterWithRole(ArgumentType.Scale),
                False, l_Range)

        ' Only table-based types get an X array. For the others it stays Nothing and is never
        ' passed.
        Dim l_XArrayParam As String =
                If(PDFUsesTable(l_DistType, TableParameterType.XTable), ConstructXArrayMatchingArgumentString(l_Min, l_Max), Nothing)

        ' Build new corresponding definition with basic parameters chosen carefully.
        Dim l_VeryBasicDef As New RiskDistributionDefinition(p_Parameterization, Me, False)

        ' Values are assigned by position in the new parameterization's parameter order, so
        ' every list must follow that order. Parameters beyond the supplied count stay blank.
        Select Case l_DistType

            Case DistributionType.BetaGeneral
                l_VeryBasicDef.SetParameterValues(2, 2, l_MinValue, l_MaxValue)
            Case DistributionType.BetaSubj
                ' The inner points sit at 30% and 40% of the range: with min 0 and max 10 they
                ' are 3 and 4, keeping min < ml < mean < max.
                l_VeryBasicDef.SetParameterValues(l_MinValue, l_Min + 0.3 * (l_Max - l_Min), l_Min + 0.4 * (l_Max - l_Min), l_MaxValue)
            Case DistributionType.Binomial
                l_VeryBasicDef.SetParameterValues(5, 0.5)
            Case DistributionType.Cumul
                ' The four cumulative probabilities must rise to pair with the four ascending
                ' X points. CumulD below uses the descending set.
                l_VeryBasicDef.SetParameterValues(l_MinValue, l_MaxValue, l_XArrayParam, TableArrayString(0.3, 0.7, 0.8, 0.9))
            Case DistributionType.Erlang
                l_VeryBasicDef.SetParameterValues(2, l_Scaler)
            Case DistributionType.Expon
                l_VeryBasicDef.SetParameterValues(l_Scaler)
            Case DistributionType.ExtValue
                l_VeryBasicDef.SetParameterValues(l_MeanValue, l_SDValue)
            Case DistributionType.Gamma
                l_VeryBasicDef.SetParameterValues(2, l_Scaler)
            Case DistributionType.General
                l_VeryBasicDef.SetParameterValues(l_MinValue, l_MaxValue, l_XArrayParam, TableArrayString(1, 4, 3, 2))
            Case DistributionType.Geomet
                l_VeryBasicDef.SetParameterValues(0.5)
            Case DistributionType.Histogram
                l_VeryBasicDef.SetParameterValues(l_MinValue, l_MaxValue, TableArrayString(1, 4, 3, 2))
            Case DistributionType.IntUniform
                l_VeryBasicDef.SetParameterValues(Math.Floor(l_Min), Math.Ceiling(l_Max))
            Case DistributionType.InvGauss
                l_VeryBasicDef.SetParameterValues(l_Scaler / 2, l_Scaler / 2)
            Case DistributionType.Logistic
                l_VeryBasicDef.SetParameterValues(l_MeanValue, l_SDValue)
            Case DistributionType.LogLogistic
                l_VeryBasicDef.SetParameterValues(l_MinValue, l_SDValue, 3)
            Case DistributionType.Lognorm
                l_VeryBasicDef.SetParameterValues(l_Scaler / 2, l_Scaler / 2)
            Case DistributionType.Lognorm2
                ' Location = ln(scaler / (2·√2)) rounded to 3 places. With scaler 5: 5/2.828 ≈
                ' 1.768, ln ≈ 0.570.
                l_VeryBasicDef.SetParameterValues(Math.Round(Math.Log(l_Scaler / (Math.Sqrt(2) * 2)), 3), 1)
            Case DistributionType.Normal
                l_VeryBasicDef.SetParameterValues(l_MeanValue, l_SDValue)
            Case DistributionType.Pearson5
                l_VeryBasicDef.SetParameterValues(2, l_Scaler)
            Case DistributionType.Pearson6
                l_VeryBasicDef.SetParameterValues(2, 2, l_Scaler)
            Case DistributionType.Pert
                l_VeryBasicDef.SetParameterValues(l_MinValue, l_MeanValue, l_MaxValue)
            Case DistributionType.Rayleigh
                l_VeryBasicDef.SetParameterValues(l_Scaler)
            Case DistributionType.Triang
                l_VeryBasicDef.SetParameterValues(l_MinValue, l_MeanValue, l_MaxValue)
            Case DistributionType.Trigen
                l_VeryBasicDef.SetParameterValues(l_MinValue, l_MeanValue, l_MaxValue, 10, 90)
            Case DistributionType.Uniform
                l_VeryBasicDef.SetParameterValues(l_MinValue, l_MaxValue)
            Case DistributionType.Weibull
                l_VeryBasicDef.SetParameterValues(2, l_Scaler)
            Case DistributionType.CumulD
                l_VeryBasicDef.SetParameterValues(l_MinValue, l_MaxValue, l_XArrayParam, TableArrayString(0.9, 0.8, 0.7, 0.3))
            Case DistributionType.Kumaraswamy
                l_VeryBasicDef.SetParameterValues(2, 2, l_MinValue, l_MaxValue)
            Case DistributionType.JohnsonSU
                l_VeryBasicDef.SetParameterValues(2, 2, l_MeanValue, l_SDValue)
            Case DistributionType.JohnsonMoments
                l_VeryBasicDef.SetParameterValues(l_MeanValue, l_SDValue, 0, 4)
            Case DistributionType.DoubleTriang
                l_VeryBasicDef.SetParameterValues(l_MinValue, l_MeanValue, l_MaxValue, 0.4)
            Case DistributionType.ExtValueMin
                l_VeryBasicDef.SetParameterValues(l_MeanValue, l_SDValue)
            Case DistributionType.Laplace
                l_VeryBasicDef.SetParameterValues(l_MeanValue, l_SDValue)
            Case DistributionType.Cauchy
                l_VeryBasicDef.SetParameterValues(l_MeanValue, l_SDValue)
            Case DistributionType.Levy
                l_VeryBasicDef.SetParameterValues(l_MeanValue, l_SDValue)
            Case DistributionType.Dagum
                l_VeryBasicDef.SetParameterValues(l_MinValue, l_SDValue, 2, 2)
            Case DistributionType.Burr12
                l_VeryBasicDef.SetParameterValues(l_MinValue, l_SDValue, 2, 2)
            Case DistributionType.JohnsonSB
                l_VeryBasicDef.SetParameterValues(2, 2, l_MinValue, l_MaxValue)
            Case DistributionType.HypSecant
                l_VeryBasicDef.SetParameterValues(l_MeanValue, l_SDValue)
            Case DistributionType.Frechet
                l_VeryBasicDef.SetParameterValues(l_MinValue, l_SDValue, 2)
            Case DistributionType.GenLogistic
                l_VeryBasicDef.SetParameterValues(l_MinValue, l_SDValue, 2)
            Case DistributionType.Vary
                ' The tripled quotes make the last argument the quoted text "Uniform", so it
                ' reaches FlexibleValue as a string literal and not as a reference.
                l_VeryBasicDef.SetParameterValues(l_MeanValue, -10, 10, If(l_DateMode, 1, 0), 5, """Uniform""")
            Case DistributionType.Compound
                ' The second argument embeds this distribution's own display formula, so the
                ' current distribution is kept inside the compound.
                l_VeryBasicDef.SetParameterValues(String.Format("RiskGeomet({0})", 0.5), DisplayFunction)
            Case Else

                ' Any type without a case throws, unless it is a date type needing a shift.
                ' Match catches the throw and falls back to default-filled parameters.
                If l_DateMode And p_Parameterization.ShiftRequired Then
                    ' Date distributions requiring a shift use the default replacement for the date.
                    Dim l_ReplacementString As String = RiskDistributionDefaults.ReplacementForDate(
                        Context, p_Parameterization.FunctionName, Today, True, Nothing)
                    l_VeryBasicDef = New RiskDistributionDefinition(Context, Cell, l_ReplacementString, False, Nothing, False)
                Else
                    ' Distribution type that cannot be matched.
                    Throw New InvalidOperationException()
                End If

        End Select

        ' Carefully deal with the shift parameter in case it was set to zero and unset by the
        ' previous message.
        If p_Parameterization.ShiftRequired Then
            ' A required shift is always set to the minimum value, overriding whatever the
            ' default construction left there.
            l_VeryBasicDef.ShiftParameter.Value = l_MinValue
        End If
        Return l_VeryBasicDef
    End Function

    ''' <summary>
    ''' Splits the range into five equal steps and returns the four inner points. With min 0 and
    ''' max 10 the step is 2, giving {2,4,6,8} with the locale's column separator.
    ''' </summary>
    Private Function ConstructXArrayMatchingArgumentString(ByVal p_MinValue As Double, ByVal p_MaxValue As Double) As String
        Dim l_Size As Double = (p_MaxValue - p_MinValue) / 5
        Dim l_Separator As String = Context.ExcelLocalization.ArrayColumnSeparator
        Dim l_Result As String = "{"

        For l_ctr As Integer = 1 To 4
            Dim l_Value As Double = p_MinValue + l_ctr * l_Size
            If l_ctr > 1 Then l_Result &= l_Separator
            l_Result &= l_Value
        Next

        l_Result &= "}"

        Return l_Result
    End Function

    ''' <summary>
    ''' An existing value wins. Without one, date mode yields a date only for a valid date
    ''' serial, and otherwise falls back to a plain number.
    ''' </summary>
    Private Function ConstructStandardMatchingParameterValue(ByVal p_ExistingParameter As RiskDistributionParameter, ByVal p_DateMode As Boolean, ByVal p_DefaultValue As Double) As FlexibleValue

        Dim l_Value As FlexibleValue = Nothing
        If p_ExistingParameter IsNot Nothing Then
            l_Value = p_ExistingParameter.Value
        End If
        If l_Value Is Nothing Then
            If p_DateMode Then
                If DateUtil.IsValidDateSerial(p_DefaultValue) Then
                    l_Value = New FlexibleValue(Context, DateTime.FromOADate(p_DefaultValue), Nothing)
                Else
                    l_Value = New FlexibleValue(Context, p_DefaultValue, False, Nothing)
                End If
            Else
                l_Value = New FlexibleValue(Context, p_DefaultValue, False, Nothing)
            End If
        End If
        Return l_Value
    End Function

    ''' <summary>
    ''' Builds a constant array in the locale's format: (1, 4, 3, 2) gives {1,4,3,2} when the
    ''' separator is a comma.
    ''' </summary>
    Private Function TableArrayString(ByVal ParamArray p_Values() As Double) As String
        Dim sb As String = "{"
        Dim separator As String = Context.ExcelLocalization.ArrayColumnSeparator
        For i As Integer = 0 To UBound(p_Values)
            If i > 0 Then
                sb &= separator
            End If
            sb &= p_Values(i)
        Next
        sb &= "}"
        Return sb
    End Function

#End Region

#Region "Property Replacement/Reparameterization"

    Public ReadOnly Property AutoTruncation() As DistributionTruncation
        Get
            Return m_AutoTruncation
        End Get
    End Property

    Public ReadOnly Property AutoShiftFactor() As Boolean
        Get
            Return m_AutoShiftFactor
        End Get
    End Property

    ''' <summary>
    ''' Truncate distribution or include shift factor 
    ''' </summary>
    ''' <param name="p_TruncationType"></param>
    ''' <param name="p_ShiftFactor"></param>
    ''' <returns></returns>
    ''' <remarks> Note if the calling code needs these auto functions throughout the session
    ''' which it probably should then code should copy the Auto truncation and Shift Factor
    ''' flags into the wrapper object generated in the managed code.  </remarks>
    Public Function ReparameterizeForAutoParameters(ByVal p_TruncationType As DistributionTruncation, ByVal p_ShiftFactor As Boolean) As RiskDistributionDefinition

        ' Each step may return Me or a new definition, so the result can be this same
        ' instance.
        Dim l_FixedDef As RiskDistributionDefinition = Me

        ' Add in truncation type if it is of the correct type and value missing
        If Parameterization.DistributionType = DistributionType.MakeInput Then

            ' MakeInput never keeps truncation, whatever truncation was requested.
            l_FixedDef = l_FixedDef.ReparameterizeTruncation(DistributionTruncation.None)

        ElseIf p_TruncationType <> DistributionTruncation.None And
               Parameterization.TruncationType = DistributionTruncation.None Then

            l_FixedDef = l_FixedDef.ReparameterizeTruncation(p_TruncationType)

        End If

        ' This only ever adds a shift. When a shift exists and the request is False,
        ' ReparameterizeShiftFactor(True) returns the definition unchanged.
        If p_ShiftFactor <> Parameterization.ShiftExists And ShiftMissingOrBlank Then

            l_FixedDef = l_FixedDef.ReparameterizeShiftFactor(True)

        End If

        ' When neither step produced a new definition, l_FixedDef is Me, and these flags are
        ' written on this instance without the IsReadOnly check.
        l_FixedDef.m_AutoTruncation = p_TruncationType
        l_FixedDef.m_AutoShiftFactor = p_ShiftFactor

        Return l_FixedDef

    End Function

    Public Function ReparameterizeDateMode(ByVal p_NewDateMode As Boolean) As RiskDistributionDefinition

        ' Same date mode returns this instance, not a copy.
        If Parameterization.DateMode = p_NewDateMode Then
            ' Requested parameterization is the same as current
            Return Me
        End If

        ' Get new parameterization. If changing FROM date-mode to non-date-mode for a shifted
        ' distribution, we remove the shift factor.
        Dim l_NewParam As New RiskDistributionParameterization(Parameterization, p_NewDateMode,
                                                               Parameterization.DateMode And Parameterization.ShiftRequired)

        ' Handle blank default constructor problems.
        Dim l_NewDef As RiskDistributionDefinition
        Try
            ' Parameters are copied by index, which relies on the date-mode change keeping
            ' parameter positions. Any exception in this block discards all values and falls
            ' back to defaults.
            l_NewDef = New RiskDistributionDefinition(l_NewParam, Me, False)

            ' Translate date constants (not dependent on info DateMode / level)
            For l_Param As Integer = 0 To Parameters.Count - 1
                Dim l_Value As FlexibleValue = Parameters(l_Param).Value
                Dim l_NewDefParam As RiskDistributionParameter = l_NewDef.Parameters(l_Param)

                ' Only constant values are converted. Formulas and references are copied as
                ' they are.
                If l_Value IsNot Nothing AndAlso l_Value.Source = FlexibleValueSource.Value Then

                    If l_NewDefParam.ParameterDefinition.DateUsage = ArgumentDateUsage.DateValue And l_Value.Type = BasicValueType.Number Then
                        ' We're changing from non-date-mode to date-mode.
                        ' Convert any constant date values set as Numeric to Dates..
                        If Not DateUtil.IsValidDateSerial(l_Value.ValueAsDouble) Then
                            ' A numeric constant that is not a valid date serial aborts the
                            ' conversion, and the Catch below rebuilds with defaults.
                            Throw New Exception()
                        End If
                        ' Convert date from OLE serial format double value to DateTime value
                        l_Value = New FlexibleValue(Context, DateTime.FromOADate(l_Value.ValueAsDouble), Nothing)

                    ElseIf l_NewDefParam.ParameterDefinition.DateUsage = ArgumentDateUsage.Numeric And l_Value.Type = BasicValueType.Date Then
                        ' We're changing from date-mode to non-date-mode.
                        ' Parameter value is DateAndTime but non-date mode - convert it to (undated) 
                        ' "serial format" decimal value. 
                        ' (We do not explicitly warn the user about these conversions because they are
                        ' inclusive in the overall warning about losing date information.)
                        l_Value = New FlexibleValue(Context, l_Value.ValueAsDate.ToOADate, False, Nothing)

                    End If

                End If

                l_NewDef.Parameters(l_Param).Value = l_Value
            Next

            ' ShiftIsBlankZeroOrInvalidDate tests this instance's shift, not the new one. A
            ' blank, zero or invalid shift becomes today's date.
            If l_NewParam.ShiftRequired AndAlso ShiftIsBlankZeroOrInvalidDate Then
                l_NewDef.ShiftParameter.Value = New FlexibleValue(Context, Today, Nothing)
            End If

        Catch
            ' Dump bad values in this case (shouldn't happen anyway).
            l_NewDef = New RiskDistributionDefinition(l_NewParam, Me, True)
        End Try

        Return l_NewDef
    End Function

    Public Function ReparameterizeShiftFactor(ByVal p_IncludeShiftFactor As Boolean) As RiskDistributionDefinition

        ' Same shift setting returns this instance.
        If Parameterization.ShiftExists = p_IncludeShiftFactor Then
            ' Requested shift factor, is the same as current
            Return Me
        End If
        ' A required shift cannot be removed. The throw carries the localized
        ' ShiftFactorRequired message.
        If Parameterization.ShiftRequired And Not p_IncludeShiftFactor Then
            ' Trying remove a shift factor that must be included
            ' this can case invalid parameter ranges. Exit just constructing
            ' a plain vanilla function and log / report an error.
            ' This should never actually occur, so this message should never
            ' get displayed.
            Throw New Exception(Context.ResourceString(LocalizedStringCategory.WarningMessage, "Distribution_Message_ShiftFactorRequired", Nothing, Nothing, Nothing, Nothing))
        End If

        Dim l_NewParam As New RiskDistributionParameterization(Parameterization, Parameterization.TruncationType, p_IncludeShiftFactor)
        Dim l_NewDef As New RiskDistributionDefinition(l_NewParam, Me, False)

        ' The shift is not copied, so a newly added shift starts blank unless the branch below
        ' fills it.
        l_NewDef.CopyCompatibleParameters(Me, True, False, True)

        ' A date-usage shift is seeded with today's date so the date distribution has a valid
        ' origin.
        If p_IncludeShiftFactor AndAlso l_NewDef.ShiftParameter.ParameterDefinition.DateUsage = ArgumentDateUsage.DateValue Then
            l_NewDef.ShiftParameter.Value = New FlexibleValue(Context, Today, Nothing)
        End If

        Return l_NewDef

    End Function

    Public Function ReparameterizeTruncation(ByVal p_TruncationType As DistributionTruncation) As RiskDistributionDefinition

        ' Same truncation type returns this instance.
        If Parameterization.TruncationType = p_TruncationType Then
            ' Requested truncation type is the same as current
            Return Me
        End If

        Dim l_NewParam As New RiskDistributionParameterization(Parameterization, p_TruncationType, Parameterization.ShiftExists)

        Dim l_NewDef As New RiskDistributionDefinition(l_NewParam, Me, False)

        ' Truncation is excluded here because CopyCompatibleParameters only copies between
        ' equal truncation types.
        l_NewDef.CopyCompatibleParameters(Me, True, True, False)

        ' Bounds carry over only between Value and ValuePS, which both hold values;
        ' RiskTruncate(0,10) becomes RiskTruncate2(0,10). Percentile bounds never carry over
        ' into value bounds or the reverse.
        If Parameterization.TruncationType = DistributionTruncation.Value OrElse
                Parameterization.TruncationType = DistributionTruncation.ValuePS Then
            If p_TruncationType = DistributionTruncation.Value OrElse p_TruncationType = DistributionTruncation.ValuePS Then
                l_NewDef.TruncationMinParameter.Value = TruncationMinParameter.Value
                l_NewDef.TruncationMaxParameter.Value = TruncationMaxParameter.Value
            End If
        End If

        Return l_NewDef

    End Function

    ' This function is shared between the MakeFlexibleMethod and reparameterizing with precalculated
    ' values (see next function).
    Public Function ReparameterizeAltParameters(ByVal p_NewParameterization As RiskDistributionParameterization) As RiskDistributionDefinition

        ' Reference equality: an equivalent but distinct parameterization object still goes
        ' through the full conversion.
        If p_NewParameterization Is Parameterization Then
            Return Me
        End If

        ' Various safety checks.
        If p_NewParameterization.DateMode <> Parameterization.DateMode Then
            ' Date modes don't match up - throw error.
            Throw New InvalidOperationException("ReparameterizeAltParameters requires matching date modes.")
        End If
        ' Only the basic parameters change here. Date mode and truncation must already match,
        ' so truncation bounds can be copied unchanged.
        If p_NewParameterization.TruncationType <> Parameterization.TruncationType Then
            ' Truncation modes don't match up - throw error.
            Throw New InvalidOperationException("ReparameterizeAltParameters requires matching truncation types.")
        End If

        ' Now just match parameters.
        Dim l_NewState As New RiskDistributionDefinition(p_NewParameterization, Me, False)

        ' Basic parameters - match those which can be matched mathematically first.
        Dim l_IsUnresolvedAltParam As Boolean = False
        ' Each current basic parameter is copied to its mathematical equivalent in the new
        ' parameterization. Any without an equivalent marks the result as needing PDF-derived
        ' values.
        For l_ParamPos As Integer = 0 To Parameterization.BasicParameterDefinitions.Count - 1
            Dim l_BasicNewParamDef As RiskDistributionParameterDefinition = Parameterization.BasicParameterDefinitions(l_ParamPos)
            Dim l_BasicNewResolvedParamDef As RiskDistributionParameterDefinition =
                    l_NewState.Parameterization.FindMathematicalEquivalentBasicParameterDefinition(l_BasicNewParamDef)

            If l_BasicNewResolvedParamDef IsNot Nothing Then
                l_NewState.Parameters(l_BasicNewResolvedParamDef.Position).Value = Parameters(l_BasicNewParamDef.Position).Value
            Else
                l_IsUnresolvedAltParam = True
            End If
        Next
        ' Truncation is copied; basic parameters and shift are not.
        l_NewState.CopyCompatibleParameters(Me, False, False, True)

        ' Now deal with parameters that cannot be matched mathematically.
        If l_IsUnresolvedAltParam Then

            ' Get the PDF.
            Dim l_Dist As Distribution = PDF(True)
            ' If the PDF cannot be built, unresolved parameters stay blank.
            If l_Dist IsNot Nothing Then
                ' Calculate unresolve values from PDF.
                For Each l_Param As RiskDistributionParameter In l_NewState.Parameters
                    Dim l_ParamDef As RiskDistributionParameterDefinition = l_Param.ParameterDefinition
                    ' Only blank, non-truncation parameters are filled, so values copied above
                    ' are never overwritten.
                    If l_NewState.Parameters(l_ParamDef.Position).Value Is Nothing _
                    And Not TypeOf l_ParamDef Is RiskDistributionTruncationParameterDefinition Then

                        Dim v As Double = CalculateParameterValueFromPDF(l_ParamDef, l_Dist)
                        ' A NaN result leaves the parameter blank.
                        If Not Double.IsNaN(v) Then

                            ' Set FlexibleValue.
                            Dim l_Value As FlexibleValue
                            ' PDF values are OLE date serials, so date-usage parameters become
                            ' DateTime values through FromOADate.
                            If l_ParamDef.DateUsage = ArgumentDateUsage.DateValue Then
                                ' We've specified that this is a date property in the definitions (for instance Normal mean).
                                ' Since the dist parameters in raw "PDF format" are always Numerics rather than integers
                                ' we need to handle date properties (which are numeric) in the "date space" (ie just PDF dates
                                ' from OLE serial dates) rather than the internal representation
                                ' NB Distribution shifts will automatically be taken care of in the "date space"
                                l_Value = New FlexibleValue(Context, DateTime.FromOADate(v), Nothing)
                            Else
                                l_Value = New FlexibleValue(Context, v, False, Nothing)
                            End If
                            l_Param.Value = l_Value
                        End If
                    End If
                Next
            End If

        End If

        Return l_NewState

    End Function

    ''' <summary>
    ''' Returns NaN when no value can be derived. Callers treat NaN as "leave the parameter
    ''' blank".
    ''' </summary>
    Private Function CalculateParameterValueFromPDF(ByVal p_ParamDefinition As RiskDistributionParameterDefinition, ByVal p_PDF As Distribution) As Double

        ' We could also determine is a unclear parameter is a date - if so we would return the
        ' answer in a date friendly format.

        Dim l_Value As Double = Double.NaN
        Dim l_IsQuantity As Boolean = False

        If TypeOf p_ParamDefinition Is RiskDistributionStandardParameterDefinition Then

            ' Get the raw PDF parameter of the standard parameter in question before it was
            ' rounded on conversion from XLUtil->FitLib->PDF
            Dim l_Position As Integer = p_ParamDefinition.Position
            ' This is the raw argument at the same position in the PDF, read before any
            ' rounding. It assumes the standard parameter order matches the PDF argument
            ' order.
            l_Value = FitLib.DistGetArg(p_PDF.Handle, l_Position)

            ' Test if this parameter is defined as a quantity in which case it needs to be
            ' rounded for visual consistency and to avoid potential rounding errors
            l_IsQuantity =
                FitLib.PDFGetArgRoundingMode(p_ParamDefinition.Parameterization.DistributionType, l_Position) =
                    ArgumentRoundingMode.IntegerValues

        ElseIf TypeOf p_ParamDefinition Is RiskDistributionAlternateParameterDefinition Then

            Select Case CType(p_ParamDefinition, RiskDistributionAlternateParameterDefinition).AltParameterType

                Case AlternateParameterType.Location
                    l_Value = p_PDF.PToX(0)
                    l_IsQuantity = True

                Case AlternateParameterType.Percentile
                    Dim l_Val As Double = CType(p_ParamDefinition, RiskDistributionAlternateParameterDefinition).Percentile
                    If Double.IsNaN(l_Val) Then
                        Return Double.NaN
                    End If
                    ' In FirstAlternate mode the stored percentile counts from the other end,
                    ' so it is flipped before PToX: 0.05 becomes 0.95.
                    If p_ParamDefinition.Parameterization.AlternateParameterMode = AlternateParameterMode.CumDesPercentiles Then
                        l_Val = 1.0 - l_Val
                    End If
                    l_Value = p_PDF.PToX(l_Val)
                    l_IsQuantity = True

                ' Select Case takes the first matching branch, so Min and Max are handled
                ' above. Any other non-negative alternate type is used directly as the PDF
                ' argument index. Types matching no branch leave the result NaN.
                Case Is >= 0
                    Dim l_Index As Integer = CType(p_ParamDefinition, RiskDistributionAlternateParameterDefinition).AltParameterType
                    l_Value = FitLib.DistGetArg(p_PDF.Handle, l_Index)
                    l_IsQuantity = FitLib.PDFGetArgRoundingMode(p_ParamDefinition.Parameterization.DistributionType, l_Index) =
                        ArgumentRoundingMode.IntegerValues

            End Select

        ElseIf TypeOf p_ParamDefinition Is RiskDistributionShiftParameterDefinition Then

            l_Value = p_PDF.PToX(0)
            l_IsQuantity = True

        End If

        If Double.IsNaN(l_Value) Then
            Return l_Value
        End If

        ' Round to a fixed number of significant digits.
        Dim l_SignificantDigits As Integer = 10
        ' Digits are kept to 10 significant figures: decimals = 10 - OrderOfMagnitude when
        ' that is positive, else 0, capped at 15 because Math.Round accepts at most 15
        ' decimals. If OrderOfMagnitude gives 3 for 1234.56789, 7 decimals are kept. If it
        ' gives 12 for a value near 1e12, 0 decimals are kept. If it gives -8 for a value near
        ' 1e-8, the 18 decimals are capped to 15.
        Dim l_Decimals As Integer = 0 - Math.Min(DoubleUtil.OrderOfMagnitude(l_Value) - l_SignificantDigits, 0)
        If l_Decimals > 15 Then
            l_Decimals = 15
        End If
        l_Value = Math.Round(l_Value, l_Decimals)

        ' Quantities that are negligible relative to the range of the distribution are set to zero.
        If l_IsQuantity Then
            Dim l_Range As Double = p_PDF.AsymptoticRange
            ' Only quantities are zeroed, and only relative to the asymptotic range. With a
            ' range of 100, a value of 5e-9 gives a ratio of 5e-11, below 1e-10, so it becomes
            ' 0. The same value with a range of 1e-8 is kept.
            If Math.Abs(l_Value / l_Range) < 0.0000000001 Then
                l_Value = 0
            End If
        End If

        Return l_Value

    End Function

#End Region

    ''' <summary>
    ''' Diagnostic listing: one line per parameter, then each property, with unset values shown
    ''' as "Null".
    ''' </summary>
    Public Overrides Function ToString() As String
        Dim s As String = ""
        s &= Parameterization.ToString()

        For Each l_Param As RiskDistributionParameter In m_Parameters
            s &= l_Param.ParameterDefinition.DisplayText & " = "
            s &= If(l_Param.Value Is Nothing, "Null", l_Param.Value.ToString) & vbCrLf
        Next

        s &= "RiskName = " & If(m_Name Is Nothing, "Null", m_Name.ToString) & vbCrLf
        s &= "RiskUnits = " & If(m_Units Is Nothing, "Null", m_Units.ToString) & vbCrLf
        s &= "RiskCategory = " & If(m_Category Is Nothing, "Null", m_Category.ToString) & vbCrLf
        s &= "RiskStatic = " & If(m_StaticValue Is Nothing, "Null", m_StaticValue.ToString) & vbCrLf
        s &= "RiskLock = " & m_Lock & vbCrLf
        s &= "RiskCollect = " & m_Collect & vbCrLf
        s &= "RiskSeed = " & If(m_Seed Is Nothing, "Null", m_Seed.ToString) & vbCrLf

        Dim l_unparseditems As String = ""
        For Each l_unparsed As String In m_UnparsedPropertyFunctions
            l_unparseditems &= vbCrLf & "  " & l_unparsed
        Next
        ' An empty unparsed list is shown as "<None>".
        If String.IsNullOrEmpty(l_unparseditems) Then
            l_unparseditems = "<None>" & vbCrLf
        End If
        s &= "Unparsed Properties = " & l_unparseditems

        Return s
    End Function

End Class
