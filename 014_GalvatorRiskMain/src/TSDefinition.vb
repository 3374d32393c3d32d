' Builds and maintains the settings of one time series model taken from a worksheet formula, and
' turns them back into formula text or native transformation data. A definition is created either
' from a model ID with defaults or a source definition, or by DefinitionFromFormula, which fills
' the model arguments and then runs one Get*FromFormula parser per supported property function.
' The stored values are FlexibleValue objects that may be literals or cell references. The
' GetResolved* methods turn them into numbers on demand and throw localized messages on failure.
' GetTransformationNative, GenerateStatistics and ExcelFunction consume those resolved or raw
' values, and GenerateStatistics caches forecasts per resolved input.
Imports System.Reflection
Imports System.Resources
Imports Microsoft.Office.Interop.Excel
Imports Galvator.DT.Core
Imports Galvator.DT.ParseExcelFormula
Imports Galvator.DT.TimeSeries
Imports Galvator.DT.XLUtil
Imports Native = Galvator.DT.Native

''' <summary>TimeSeries definition corresponding to a calling formula</summary>
Public Class TSDefinition
    ''' <summary>
    ''' Raw transformation type behind Func. The getter ignores it for log-return models, so
    ''' CopyAdditionalFields copies this field directly to carry the source's own setting.
    ''' </summary>
    Private m_Func As Native.TimesSeries.FunctionalType
    ''' <summary>
    ''' Raw integration order behind IntegrationOrder. Like m_Func, it is bypassed by the getter for
    ''' log-return models and copied directly between definitions.
    ''' </summary>
    Private m_IntegrationOrder As Integer
    ''' <summary>
    ''' Set only while parsing a Lock property function. It is exposed read-only through Lock and is
    ''' never written back into formula text by this class.
    ''' </summary>
    Private m_Lock As Boolean
    ''' <summary>
    ''' Set only while parsing a Collect property function. It is true only for the form with no
    ''' arguments.
    ''' </summary>
    Private m_Collect As Boolean
    ''' <summary>
    ''' Forecasts already produced by GenerateStatistics, keyed by a string built from the request
    ''' and from every resolved input. Nothing in the class removes entries.
    ''' </summary>
    Private m_CachedData As New Dictionary(Of String, Object)

    ''' <summary>
    ''' Supplies the language, the Excel list and array separators and the string server. Every
    ''' FlexibleValue this class creates is bound to it.
    ''' </summary>
    Private Property Context As AddinContext
    ''' <summary>
    ''' Source of the localized messages used in the exceptions thrown by the GetResolved* methods.
    ''' </summary>
    Private Property StringServer As StringServer

#Region "Constructors"

    ''' <summary>Creates a TimeSeries definition from input parameters (used when runing Joint and Custom models or dialog)</summary>
    ''' <param name="Context">The context in which the definition is to be created</param>
    ''' <param name="ModelId">The ID of the TimeSeries model (GBM, GBMJD, MR, ...)</param>
    ''' <param name="ModelDisplayName">The display name of the model (if missing, default name is taken)(not necessary)</param>
    ''' <param name="SourceDefinition">Additional settings from another <see cref="TSDefinition"/> (not necessary)</param>
    ''' <param name="ParametersInfo">If set, use these parameter info instead of the default model parameters (not necessary)</param>
    ''' <param name="Parameters">The parameters for the model (not necessary - RiskInput will be used)</param>
    Public Sub New(
        ByVal p_Context As AddinContext, ByVal p_ModelId As String, Optional ByVal p_ModelDisplayName As String = Nothing,
        Optional ByVal p_SourceDefinition As TSDefinition = Nothing,
        Optional ByVal p_ParametersInfo As DT.TimeSeries.ParameterInfo() = Nothing, Optional ByVal p_Parameters As FlexibleValue() = Nothing)
        ' Context must be set before InitializeStringServer, because the string server is created
        ' from it.
        Context = p_Context
        InitializeStringServer()

        _ModelId = p_ModelId
        ' _Model must be assigned before the parameter info is read, because
        ' Model.AtRiskParametersInfo goes through the Model property backed by this field.
        _Model = Model.ModelByFunctionName(p_ModelId)
        ' A caller-supplied display name wins. Otherwise the model's own ToString text is used.
        ModelDisplayName = If(p_ModelDisplayName, _Model.ToString())

        If p_ParametersInfo Is Nothing Then
            p_ParametersInfo = Model.AtRiskParametersInfo
            ' Localized names and descriptions are only looked up when the default parameter info
            ' is taken. Caller-supplied info is used exactly as given.
            GetParameterDescriptions(p_ParametersInfo, p_ModelId, p_Context)
        End If
        ' Missing parameters become one literal FlexibleValue per parameter info, holding that
        ' parameter's DefaultValue. Parameters therefore always has the same length as
        ' ParametersInfo.
        If p_Parameters Is Nothing Then p_Parameters = p_ParametersInfo.Select(Function(paramInfo) New FlexibleValue(p_Context, paramInfo.DefaultValue)).ToArray()

        ParametersInfo = p_ParametersInfo
        Parameters = p_Parameters

        If p_SourceDefinition Is Nothing Then
            ' Defaults for a definition with no source: no transformation, zero shift, no
            ' integration with C0 = 1 and C-1 = 0, no seasonality with a placeholder period of 2
            ' and two zero terms, and no synchronization.
            Name = Nothing
            Func = Native.TimesSeries.FunctionalType.None
            Shift = New FlexibleValue(p_Context, 0)
            IntegrationOrder = 0
            ' For GBM and GBMJD the IntegrationOrder setter ignores the 0 assigned just above, and
            ' the getter still reports 1. C0 here is the start value used when integration
            ' applies.
            C0 = New FlexibleValue(p_Context, 1)
            CN1 = New FlexibleValue(p_Context, 0)
            Seasonalize = Native.TimesSeries.SeasonalityType.None
            SeasonalPeriod = New FlexibleValue(p_Context, 2)
            SeasonalTerm = New FlexibleValue(p_Context, New Double(1) {})
            SeasonalIndex = New FlexibleValue(p_Context, 1)
            Synchronization = SynchronizationType.None
            SyncRange = Nothing
            SyncIndex = New FlexibleValue(p_Context, 0)
        Else
            ' All transformation, seasonality, synchronization, correlation, name, category and
            ' extra property-function settings come from the source definition instead of the
            ' defaults.
            CopyAdditionalFields(p_SourceDefinition)
        End If
    End Sub
    ''' <summary>Creates a TimeSeries definition from model ID</summary>
    ''' <param name="Context">The context in which the definition is to be created</param>
    ''' <param name="ModelId">The ID of the TimeSeries model (GBM, GBMJD, MR, ...)</param>
    Private Sub New(ByVal p_Context As AddinContext, ByVal p_ModelId As String)
        ' Used only by DefinitionFromFormula. It leaves every transformation and property setting
        ' unset, because the parsers called right after creation fill each of them.
        Context = p_Context
        InitializeStringServer()

        _ModelId = p_ModelId
        _Model = Model.ModelByFunctionName(p_ModelId)
        ModelDisplayName = _Model.ToString()

        ParametersInfo = Model.AtRiskParametersInfo
        GetParameterDescriptions(ParametersInfo, p_ModelId, p_Context)
        ' Creates an array of empty slots, one per parameter info. DefinitionFromFormula fills
        ' them from the formula arguments, and a slot can stay Nothing when an argument cannot be
        ' read as a number.
        ReDim Parameters(ParametersInfo.Length - 1)
    End Sub

    Private Sub InitializeStringServer()
        ' Messages are read from the TimeSeries category of localized strings.
        StringServer = Context.CreateStringServer(LocalizedStringCategory.TimeSeries, "TimeSeries")
    End Sub


    ''' <summary>
    ''' Fills the display name, HTML name and description of one parameter. The HTML name key joins
    ''' the model and parameter names, for example "ParameterNameHTML_RiskGBM_" followed by the
    ''' parameter name. The description is looked up by the parameter's position in the distribution
    ''' argument list.
    ''' </summary>
    Private Shared Sub GetParameterDescription(ByRef p_Parameter As DT.TimeSeries.ParameterInfo, ByVal p_Model As String, ByVal p_Context As AddinContext, ByVal p_HtmlNamesManager As ResourceManager, p_ParameterIndex As Integer)
        p_Parameter.DisplayName = p_Parameter.Name
        p_Parameter.DisplayNameHTML = p_HtmlNamesManager.GetString("ParameterNameHTML_Risk" & p_Model & "_" & p_Parameter.Name)
        p_Parameter.Description = PdfLib.pdfGetDistributionArgDescription(p_Context.Language, "Risk" & p_Model, p_ParameterIndex)
    End Sub
    Private Shared Sub GetParameterDescriptions(ByVal p_Parameters As DT.TimeSeries.ParameterInfo(), ByVal p_Model As String, ByVal p_Context As AddinContext)
        ' One resource manager is created per call and shared by every parameter of the model,
        ' instead of one per parameter.
        Dim HtmlNamesManager As ResourceManager = New ResourceManager("Galvator.Risk.Main.StringResources_TimeSeries", System.Reflection.Assembly.GetExecutingAssembly())
        For i As Integer = 0 To p_Parameters.Length - 1
            GetParameterDescription(p_Parameters(i), p_Model, p_Context, HtmlNamesManager, i)
        Next

    End Sub

    ''' <summary>Creates a TimeSeries definition from a RiskFormula</summary>
    ''' <param name="Context">The context in which the definition is to be created</param>
    ''' <param name="ContextCell">The context cell used to resolve the parameters</param>
    ''' <param name="Function">The formula</param>
    ''' <remarks>Returns nothing if number of parameters is incorrect</remarks>
    Public Shared Function DefinitionFromFormula(ByVal p_Context As AddinContext,
                                    ByVal p_ContextCell As Microsoft.Office.Interop.Excel.Range,
                                    ByVal p_Function As ParsedExcelFormula.RiskFunction) As TSDefinition

        ' The formula's function name loses its leading "Risk" to become the model ID, so a
        ' formula function named RiskGBM selects model "GBM".
        Dim Definition As New TSDefinition(p_Context, RemoveLeadingString(p_Function.Name, "Risk"))
        'make sure number of parameters is correct
        If ParsedExcelFormulaHelper.NumberOfStandardArgumentsBeforeFirstPropertyFunction(p_Function) <> Definition.ParametersInfo.Length Then
            Return Nothing
        End If

        ' get standard parameters
        For i As Integer = 0 To Definition.ParametersInfo.Length - 1
            ' Each model argument is kept unresolved. A cell reference stays a reference, numeric
            ' text becomes a number, and an array keeps only its first element, as decided in
            ' NumericArgumentFromFormula.
            Definition.Parameters(i) = NumericArgumentFromFormula(p_Context, p_ContextCell, p_Function.Arguments, i)
        Next

        'get other parameters
        Definition.GetFunctionFromFormula(p_Context, p_ContextCell, p_Function)
        Definition.GetIntegrationFromFormula(p_Context, p_ContextCell, p_Function)
        Definition.GetSeasonalityFromFormula(p_Context, p_ContextCell, p_Function)
        Definition.GetSynchronizationFromFormula(p_Context, p_ContextCell, p_Function)
        Definition.GetCategoryFromFormula(p_Context, p_ContextCell, p_Function)
        Definition.GetNameFromFormula(p_Context, p_ContextCell, p_Function)
        Definition.GetCorrelationFromFormula(p_Context, p_ContextCell, p_Function)


        'take all other property functions (to be used for any other property functions)
        For Each propFunc As ParsedExcelFormula.RiskPropertyFunction In p_Function.PropertyFunctions
            ' Property functions without a dedicated parser are kept verbatim so ExcelFunction can
            ' emit them again unchanged. Collect, Lock and Static are kept as text too, and are
            ' additionally read into fields here.
            If Not SupportedPropertyFunction(propFunc.Type) Then
                Definition.AdditionalPropertyFunctions.Add(propFunc.Text)
                Select Case propFunc.Type
                    Case ParsedExcelFormula.RiskPropertyFunction.PropertyFunctionType.Collect
                        Definition.GetCollectFromPropertyFunction(propFunc)
                    Case ParsedExcelFormula.RiskPropertyFunction.PropertyFunctionType.Lock
                        Definition.GetLockFromPropertyFunction(p_Context, p_ContextCell, propFunc)
                    Case ParsedExcelFormula.RiskPropertyFunction.PropertyFunctionType.Static
                        Definition.GetStaticValueFromPropertyFunction(p_Context, p_ContextCell, propFunc)
                End Select
            End If
        Next

        Return Definition
    End Function

    Private Sub GetFunctionFromFormula(ByVal p_Context As AddinContext, ByVal p_ContextCell As Microsoft.Office.Interop.Excel.Range, ByVal p_Function As ParsedExcelFormula.RiskFunction)
        ' Only instances with at most MAX_TRANSFORM_ARGS arguments are considered. An instance
        ' whose type code is missing or not 0, 1 or 2 is skipped, and the next instance is tried.
        For Each propFunc As ParsedExcelFormula.RiskPropertyFunction In p_Function.PropertyFunctionInstances(ParsedExcelFormula.RiskPropertyFunction.PropertyFunctionType.TsTransform)
            If propFunc.Arguments.Length <= MAX_TRANSFORM_ARGS Then
                ' The type argument is resolved to its current value and truncated toward zero, so
                ' a cell holding 1.9 selects type 1.
                Dim Type As Integer? = IntegerArgumentFromFormula(p_Context, p_ContextCell, propFunc.Arguments, 0)
                If Type Is Nothing Then Continue For
                If Type = 0 Then
                    Func = Native.TimesSeries.FunctionalType.None
                ElseIf Type = 1 Then
                    Func = Native.TimesSeries.FunctionalType.ln
                ElseIf Type = 2 Then
                    Func = Native.TimesSeries.FunctionalType.sqrt
                Else
                    Continue For
                End If

                ' The shift is kept unresolved, so a cell reference stays live. A missing second
                ' argument leaves Shift as Nothing.
                Shift = NumericArgumentFromFormula(p_Context, p_ContextCell, propFunc.Arguments, 1)

                Return ' return at first due to "Merge Duplicate Functions Create the Same" in UI
            End If
        Next

        ' Reached when no instance was usable: the transformation falls back to none with a zero
        ' shift.
        Func = Native.TimesSeries.FunctionalType.None
        Shift = New FlexibleValue(p_Context, 0)
    End Sub
    Private Sub GetIntegrationFromFormula(ByVal p_Context As AddinContext, ByVal p_ContextCell As Microsoft.Office.Interop.Excel.Range, ByVal p_Function As ParsedExcelFormula.RiskFunction)
        ' Codes map as 0 = no integration, 1 = first order with C0 from argument 2, and 2 = second
        ' order with C-1 from argument 2 and C0 from argument 3. The formula therefore lists C-1
        ' before C0.
        For Each propFunc As ParsedExcelFormula.RiskPropertyFunction In p_Function.PropertyFunctionInstances(ParsedExcelFormula.RiskPropertyFunction.PropertyFunctionType.TsIntegrate)
            If propFunc.Arguments.Length <= MAX_INTEGRATE_ARGS Then
                Dim Type As Integer? = IntegerArgumentFromFormula(p_Context, p_ContextCell, propFunc.Arguments, 0)
                ' When the type cannot be read, Type is Nothing, so each comparison below is not
                ' true and the instance is skipped through the Else branch.
                If Type = 0 Then
                    IntegrationOrder = 0
                    C0 = New FlexibleValue(p_Context, 1)
                    CN1 = New FlexibleValue(p_Context, 0)
                ElseIf Type = 1 Then
                    IntegrationOrder = 1
                    C0 = NumericArgumentFromFormula(p_Context, p_ContextCell, propFunc.Arguments, 1)
                    CN1 = New FlexibleValue(p_Context, 0)
                ElseIf Type = 2 Then
                    IntegrationOrder = 2
                    CN1 = NumericArgumentFromFormula(p_Context, p_ContextCell, propFunc.Arguments, 1)
                    C0 = NumericArgumentFromFormula(p_Context, p_ContextCell, propFunc.Arguments, 2)
                Else
                    Continue For
                End If
                Return ' return at first due to "Merge Duplicate Functions Create the Same" in UI
            End If
        Next
        ' Without a usable instance the defaults are restored. For GBM and GBMJD the order
        ' assigned here is ignored by the setter.
        IntegrationOrder = 0
        C0 = New FlexibleValue(p_Context, 1)
        CN1 = New FlexibleValue(p_Context, 0)
    End Sub
    Private Sub GetSeasonalityFromFormula(ByVal p_Context As AddinContext, ByVal p_ContextCell As Microsoft.Office.Interop.Excel.Range, ByVal p_Function As ParsedExcelFormula.RiskFunction)
        ' Codes 0 to 3 map to none, additive, multiplicative and time-variant multiplicative.
        ' Argument 2 is the period, argument 3 the seasonal terms, and argument 4 the start index.
        For Each propFunc As ParsedExcelFormula.RiskPropertyFunction In p_Function.PropertyFunctionInstances(ParsedExcelFormula.RiskPropertyFunction.PropertyFunctionType.TsSeasonality)
            If propFunc.Arguments.Length <= MAX_SEASONALITY_ARGS Then
                Dim Type As Integer? = IntegerArgumentFromFormula(p_Context, p_ContextCell, propFunc.Arguments, 0)
                If Type = 0 Then
                    Seasonalize = Native.TimesSeries.SeasonalityType.None
                ElseIf Type = 1 Then
                    Seasonalize = Native.TimesSeries.SeasonalityType.Additive
                ElseIf Type = 2 Then
                    Seasonalize = Native.TimesSeries.SeasonalityType.Multiplicative
                ElseIf Type = 3 Then
                    Seasonalize = Native.TimesSeries.SeasonalityType.TimeVariantMultiplicative
                Else
                    Continue For
                End If


                SeasonalPeriod = NumericArgumentFromFormula(p_Context, p_ContextCell, propFunc.Arguments, 1)
                Try
                    ' The terms are parsed as a general argument, so a range or a literal array is
                    ' kept unresolved. A parse failure skips this instance, but Seasonalize and
                    ' SeasonalPeriod have already been overwritten from it.
                    SeasonalTerm = FlexibleValue.CreateFromExcelLocalFunctionArgument(p_Context, p_ContextCell, propFunc.Arguments(2).Text, CType(67, FlexibleValueAllowedType))
                Catch ex As Exception
                    Continue For
                End Try

                Dim UsedNan = False
                ' UsedNan is set only when the fourth argument is absent or cannot be created.
                SeasonalIndex = NumericArgumentFromFormula(p_Context, p_ContextCell, propFunc.Arguments, 3, False, UsedNan)
                ' A missing index and an index of 0 both become 1. For example,
                ' RiskTSSeasonality(3,12,A1:A12) ends with SeasonalIndex = 1.
                If UsedNan OrElse (SeasonalIndex IsNot Nothing AndAlso SeasonalIndex.ValueAsDouble = 0) Then
                    SeasonalIndex = New FlexibleValue(p_Context, 1)
                End If

                Return ' return at first due to "Merge Duplicate Functions Create the Same" in UI
            End If
        Next
        ' No usable instance: the same seasonality defaults as the constructor, a period of 2 with
        ' two zero terms and an index of 1.
        Seasonalize = Native.TimesSeries.SeasonalityType.None
        SeasonalPeriod = New FlexibleValue(p_Context, 2)
        SeasonalTerm = New FlexibleValue(p_Context, New Double(1) {})
        SeasonalIndex = New FlexibleValue(p_Context, 1)
    End Sub
    Private Sub GetSynchronizationFromFormula(ByVal p_Context As AddinContext, ByVal p_ContextCell As Microsoft.Office.Interop.Excel.Range, ByVal p_Function As ParsedExcelFormula.RiskFunction)
        ' Codes 0 to 3 map to the first four SynchronizationType members. Argument 2 must be a
        ' cell range, argument 3 is the index, and argument 4 holds the labels.
        For Each propFunc As ParsedExcelFormula.RiskPropertyFunction In p_Function.PropertyFunctionInstances(ParsedExcelFormula.RiskPropertyFunction.PropertyFunctionType.TsSync)
            If propFunc.Arguments.Length <= MAX_SYNC_ARGS Then
                Dim Type As Integer? = IntegerArgumentFromFormula(p_Context, p_ContextCell, propFunc.Arguments, 0)
                ' An instance whose type cannot be read is ignored, and the loop moves on to the
                ' next instance.
                If Type IsNot Nothing Then
                    If Type = 0 Then
                        Synchronization = SynchronizationType.None
                    ElseIf Type = 1 Then
                        Synchronization = SynchronizationType.FirstValue
                    ElseIf Type = 2 Then
                        Synchronization = SynchronizationType.LastValue
                    ElseIf Type = 3 Then
                        Synchronization = SynchronizationType.AnyValue
                    Else
                        Continue For
                    End If

                    SyncRange = RangeArgumentFromFormula(p_Context, p_ContextCell, propFunc.Arguments, 1)
                    ' Any synchronizing type requires a real range reference. A literal array or a
                    ' missing argument rejects the instance. Type 0 is accepted without a range.
                    If Synchronization <> SynchronizationType.None AndAlso SyncRange Is Nothing Then Continue For
                    SyncIndex = NumericArgumentFromFormula(p_Context, p_ContextCell, propFunc.Arguments, 2)

                    ' Only the AnyValue type needs an index. For the other types SyncIndex may
                    ' stay Nothing.
                    If Synchronization = SynchronizationType.AnyValue AndAlso SyncIndex Is Nothing Then Continue For
                    SyncLabels = NumericArgumentFromFormula(p_Context, p_ContextCell, propFunc.Arguments, 3)

                    Return ' return at first due to "Merge Duplicate Functions Create the Same" in UI
                End If
            End If
        Next

        ' Only the type and range are reset. SyncIndex and SyncLabels keep whatever value they
        ' already had.
        Synchronization = SynchronizationType.None
        SyncRange = Nothing
    End Sub
    Private Sub GetCategoryFromFormula(ByVal p_Context As AddinContext, ByVal p_ContextCell As Microsoft.Office.Interop.Excel.Range, ByVal p_Function As ParsedExcelFormula.RiskFunction)
        For Each propFunc As ParsedExcelFormula.RiskPropertyFunction In p_Function.PropertyFunctionInstances(ParsedExcelFormula.RiskPropertyFunction.PropertyFunctionType.Category)
            ' Only single-argument instances count. A blank argument clears the category instead
            ' of storing empty text.
            If propFunc.Arguments.Length = 1 Then
                If String.IsNullOrWhiteSpace(propFunc.Arguments(0).Text) Then
                    Category = Nothing
                Else
                    Dim value As FlexibleValue = FlexibleValue.CreateFromExcelLocalFunctionArgument(p_Context, p_ContextCell, propFunc.Arguments(0).Text)
                    ' A literal value, for example the number 5, is stored as the text "5". A cell
                    ' reference is stored unresolved, and GetResolvedCategory evaluates it later.
                    If value.Source = FlexibleValueSource.Value Then
                        Category = New FlexibleValue(p_Context, CStr(value.ValueAsObject))
                    Else
                        Category = value
                    End If
                End If
                Return  ' return at first due to "Merge Duplicate Functions Create the Same" in UI
            End If
        Next
        Category = Nothing
    End Sub
    Private Sub GetNameFromFormula(ByVal p_Context As AddinContext, ByVal p_ContextCell As Microsoft.Office.Interop.Excel.Range, ByVal p_Function As ParsedExcelFormula.RiskFunction)
        For Each propFunc As ParsedExcelFormula.RiskPropertyFunction In p_Function.PropertyFunctionInstances(ParsedExcelFormula.RiskPropertyFunction.PropertyFunctionType.Name)
            ' Same handling as the category. Exactly one argument is required, a blank argument
            ' clears the name, literals become text and references are kept.
            If propFunc.Arguments.Length = 1 Then
                If String.IsNullOrWhiteSpace(propFunc.Arguments(0).Text) Then
                    Name = Nothing
                Else
                    Dim value As FlexibleValue = FlexibleValue.CreateFromExcelLocalFunctionArgument(p_Context, p_ContextCell, propFunc.Arguments(0).Text)
                    If value.Source = FlexibleValueSource.Value Then
                        Name = New FlexibleValue(p_Context, CStr(value.ValueAsObject))
                    Else
                        Name = value
                    End If
                End If
                Return ' return at first due to "Merge Duplicate Functions Create the Same" in UI
            End If
        Next
        Name = Nothing
    End Sub
    Private Sub GetCorrelationFromFormula(ByVal p_Context As AddinContext, ByVal p_ContextCell As Microsoft.Office.Interop.Excel.Range, ByVal p_Function As ParsedExcelFormula.RiskFunction)
        For Each propFunc As ParsedExcelFormula.RiskPropertyFunction In p_Function.PropertyFunctionInstances(ParsedExcelFormula.RiskPropertyFunction.PropertyFunctionType.Corrmat)
            ' At most three arguments are accepted: a cell range for the matrix, a position, and
            ' an optional instance identifier.
            If propFunc.Arguments.Length <= 3 Then
                CorrelationMatrixRange = RangeArgumentFromFormula(p_Context, p_ContextCell, propFunc.Arguments, 0)
                If CorrelationMatrixRange IsNot Nothing Then
                    ' The position is resolved and truncated toward zero, then stored as a literal
                    ' number. A cell reference used as the position does not stay linked to its
                    ' cell.
                    Dim position As Integer? = IntegerArgumentFromFormula(p_Context, p_ContextCell, propFunc.Arguments, 1)
                    If position IsNot Nothing Then
                        CorrelationPosition = New FlexibleValue(p_Context, CDbl(position.Value))

                        If propFunc.Arguments.Length > 2 Then
                            Try
                                ' A failure to parse the third argument skips to the next
                                ' instance. The range and position taken from this instance stay
                                ' assigned unless a later instance or the reset below replaces
                                ' them.
                                CorrelationInstance = FlexibleValue.CreateFromExcelLocalFunctionArgument(p_Context, p_ContextCell, propFunc.Arguments(2).Text)
                            Catch ex As Exception
                                Continue For
                            End Try
                        End If
                        Return
                    End If
                End If
            End If
        Next
        ' No usable instance: all three correlation fields are cleared, and PropertyRiskCorrmat
        ' emits nothing.
        CorrelationMatrixRange = Nothing
        CorrelationPosition = Nothing
        CorrelationInstance = Nothing
    End Sub
    Private Sub GetStaticValueFromPropertyFunction(ByVal p_Context As AddinContext, ByVal p_ContextCell As Microsoft.Office.Interop.Excel.Range, ByVal prop As ParsedExcelFormula.RiskPropertyFunction)
        ' With no argument the static value is the literal 0, and with one argument that argument
        ' is stored unresolved. Any other argument count leaves StaticValue unchanged.
        Select Case prop.Arguments.Count
            Case 0
                StaticValue = New FlexibleValue(p_Context, 0)
            Case 1
                StaticValue = FlexibleValue.CreateFromExcelLocalFunctionArgument(p_Context, p_ContextCell, prop.Arguments(0).Text, CType(83, FlexibleValueAllowedType))
        End Select
    End Sub
    Private Shared Function IntegerArgumentFromFormula(ByVal p_Context As AddinContext, ByVal p_ContextCell As Microsoft.Office.Interop.Excel.Range, ByVal p_Arguments As ParsedExcelFormula.Function.Argument(), ByVal p_Index As Integer) As Integer?
        ' The argument is resolved to its current value first, so a reference to a cell holding 2
        ' yields 2. A missing or non-numeric argument yields Nothing.
        Dim value As Double? = NumericArgumentFromFormula(p_Context, p_ContextCell, p_Arguments, p_Index, True)?.ValueAsDouble
        If value Is Nothing Then
            Return Nothing
        Else
            ' Truncates toward zero instead of rounding: 2.7 gives 2 and -2.7 gives -2.
            Return If(value.Value >= 0.0, CInt(Math.Floor(value.Value)), CInt(Math.Ceiling(value.Value)))
        End If
    End Function
    ''' <summary>
    ''' Keeps arguments in their defining form where possible. The cases are checked in order:
    ''' missing (Nothing, with p_IsMissing set), any non-literal source returned unchanged, a
    ''' literal number, numeric text converted with CDbl, the first element of a non-empty literal
    ''' array, and Nothing for anything else.
    ''' </summary>
    Private Shared Function NumericArgumentFromFormula(ByVal p_Context As AddinContext, ByVal p_ContextCell As Microsoft.Office.Interop.Excel.Range, ByVal p_Arguments As ParsedExcelFormula.Function.Argument(), ByVal p_Index As Integer, Optional ByVal p_Resolve As Boolean = False, Optional ByRef p_IsMissing As Boolean = False) As FlexibleValue
        Dim arg As FlexibleValue = Nothing
        ' An index past the last argument is treated as missing, which is how optional trailing
        ' arguments are handled.
        If p_Index < p_Arguments.Length Then
            If p_Resolve Then
                arg = FlexibleValue.CreateFromResolvedExcelLocalFunctionArgument(p_Context, p_ContextCell, p_Arguments(p_Index).Text)
            Else
                arg = FlexibleValue.CreateFromExcelLocalFunctionArgument(p_Context, p_ContextCell, p_Arguments(p_Index).Text)
            End If
        End If

        If arg Is Nothing Then
            p_IsMissing = True
            Return arg
        ElseIf arg.Source <> FlexibleValueSource.Value Then
            Return arg
        ElseIf arg.Type = BasicValueType.Number Then
            Return arg
        ElseIf IsNumeric(arg.ValueAsObject) Then
            Return New FlexibleValue(p_Context, CDbl(arg.ValueAsObject))
        ElseIf arg.Type = BasicValueType.Array AndAlso arg.ValueAsArray.Length > 0 Then
            Return New FlexibleValue(p_Context, arg.ValueAsArray(0))
        Else
            ' Non-numeric text and empty arrays return Nothing without setting p_IsMissing, so
            ' callers checking only the flag do not see this case.
            Return Nothing
        End If

    End Function
    Private Shared Function RangeArgumentFromFormula(ByVal p_Context As AddinContext, ByVal p_ContextCell As Microsoft.Office.Interop.Excel.Range, ByVal p_Arguments As ParsedExcelFormula.Function.Argument(), ByVal p_Index As Integer) As FlexibleValue
        Dim arg As FlexibleValue = Nothing
        If p_Index < p_Arguments.Length Then arg = FlexibleValue.CreateFromExcelLocalFunctionArgument(p_Context, p_ContextCell, p_Arguments(p_Index).Text)
        ' Anything that is not a cell reference, including a literal array, counts as absent here.
        If arg Is Nothing OrElse arg.Source <> FlexibleValueSource.Range Then
            Return Nothing
        Else
            Return arg
        End If
    End Function

    ''' <summary>
    ''' These seven types are parsed into dedicated properties and rebuilt by ExcelFunction. Every
    ''' other type is kept as raw text in AdditionalPropertyFunctions.
    ''' </summary>
    Private Shared Function SupportedPropertyFunction(ByVal p_Type As ParsedExcelFormula.RiskPropertyFunction.PropertyFunctionType) As Boolean
        Select Case p_Type
            Case ParsedExcelFormula.RiskPropertyFunction.PropertyFunctionType.Name, ParsedExcelFormula.RiskPropertyFunction.PropertyFunctionType.Corrmat,
            ParsedExcelFormula.RiskPropertyFunction.PropertyFunctionType.Category,
                ParsedExcelFormula.RiskPropertyFunction.PropertyFunctionType.TsTransform, ParsedExcelFormula.RiskPropertyFunction.PropertyFunctionType.TsIntegrate,
                ParsedExcelFormula.RiskPropertyFunction.PropertyFunctionType.TsSeasonality, ParsedExcelFormula.RiskPropertyFunction.PropertyFunctionType.TsSync
                Return True
            Case Else
                Return False
        End Select
    End Function

    Private Sub GetLockFromPropertyFunction(ByVal p_Context As AddinContext, ByVal p_ContextCell As Microsoft.Office.Interop.Excel.Range, ByVal prop As ParsedExcelFormula.RiskPropertyFunction)
        ' A Lock with no argument means locked. Otherwise a boolean value is used as given, a
        ' number or value type 3 means locked, and any other value type means unlocked.
        If prop.Arguments.Length = 0 Then
            m_Lock = True
        Else
            Dim value As FlexibleValue = FlexibleValue.CreateFromExcelLocalFunctionArgument(p_Context, p_ContextCell, prop.Arguments(0).Text, CType(59, FlexibleValueAllowedType)).Resolve(False)
            Select Case value.Type
                Case BasicValueType.Boolean
                    m_Lock = value.ValueAsBoolean
                Case BasicValueType.Number, CType(3, BasicValueType)
                    m_Lock = True
                Case Else
                    m_Lock = False
            End Select
        End If
    End Sub
    Private Sub GetCollectFromPropertyFunction(ByVal prop As ParsedExcelFormula.RiskPropertyFunction)
        ' Any argument at all turns collection off, whatever its value.
        If prop.Arguments.Length = 0 Then
            m_Collect = True
        Else
            m_Collect = False
        End If
    End Sub
#End Region

#Region "Basic Properties"
    ''' <summary>Name of the time series (property function)</summary>
    Public Property Name As FlexibleValue
    ''' <summary>Category of the time series (property function)</summary>
    Public Property Category As FlexibleValue

    ''' <summary>ID of the TimeSeries model (GBM, GBMSJ, MR, ...)</summary>
    Public ReadOnly Property ModelId As String

    ''' <summary>Name of the TimeSeries model (Geomatric Browian Motion, ...)</summary>
    Public Property ModelDisplayName As String

    ''' <summary>Is log return model (GBM or GBMJB)</summary>
    Public ReadOnly Property IsLogReturnRequired As Boolean
        Get
            ' These two model IDs force a ln transformation and first-order integration through
            ' the Func and IntegrationOrder getters, whatever was parsed or assigned.
            Return ModelId = "GBM" OrElse ModelId = "GBMJD"
        End Get
    End Property

    ''' <summary>get model for this definition</summary>
    Public ReadOnly Property Model As Model

    ''' <summary>info about parameters of the TimeSeries model</summary>
    Public Property ParametersInfo As DT.TimeSeries.ParameterInfo()

    ''' <summary>flexible values for parameters</summary>
    Public Property Parameters As FlexibleValue()
    ''' <summary>number of parameters of the Joint model</summary>
    Public ReadOnly Property NumParams As Integer
        Get
            Return ParametersInfo.Length
        End Get
    End Property

    ''' <summary>TimeSeries transformation</summary>
    Public Property Func As Native.TimesSeries.FunctionalType
        Get
            ' The setter below drops any assignment for log-return models, so reads are always ln
            ' for them and ExcelFunction always emits RiskTSTransform(1,...) for them.
            If IsLogReturnRequired Then
                Return Native.TimesSeries.FunctionalType.ln
            Else
                Return m_Func
            End If
        End Get
        Set(ByVal value As Native.TimesSeries.FunctionalType)
            If Not IsLogReturnRequired Then m_Func = value
        End Set
    End Property
    ''' <summary>transformation shift</summary>
    Public Property Shift As FlexibleValue

    ''' <summary>integration order</summary>
    Public Property IntegrationOrder As Integer
        Get
            ' Log-return models report order 1, so C0 is always used as their start value and
            ' RiskTSIntegrate is always emitted for them.
            If IsLogReturnRequired Then
                Return 1
            Else
                Return m_IntegrationOrder
            End If
        End Get
        Set(ByVal value As Integer)
            If Not IsLogReturnRequired Then m_IntegrationOrder = value
        End Set
    End Property

    ''' <summary>C0 constant</summary>
    Public Property C0 As FlexibleValue
    ''' <summary>C-1 constant</summary>
    Public Property CN1 As FlexibleValue

    ''' <summary>seasonality type</summary>
    Public Property Seasonalize As Native.TimesSeries.SeasonalityType
    ''' <summary>seasonality period</summary>
    Public Property SeasonalPeriod As FlexibleValue
    ''' <summary>seasonal terms</summary>
    Public Property SeasonalTerm As FlexibleValue
    ''' <summary>seasonal index</summary>
    Public Property SeasonalIndex As FlexibleValue

    ''' <summary>
    ''' Parsing and formula output in this class only use the codes 0 to 3 for the first four
    ''' members.
    ''' </summary>
    Public Enum SynchronizationType
        None
        FirstValue
        LastValue
        AnyValue
        Sequential
        Range
    End Enum
    ''' <summary>synchronization type</summary>
    Public Property Synchronization As SynchronizationType
    ''' <summary>range for synchronization</summary>
    Public Property SyncRange As FlexibleValue
    ''' <summary>synchronization labels</summary>
    Public Property SyncLabels As FlexibleValue
    ''' <summary>synchronization index</summary>
    Public Property SyncIndex As FlexibleValue

    ''' <summary>correlation matrix range</summary>
    Public Property CorrelationMatrixRange As FlexibleValue
    ''' <summary>correlation position</summary>
    Public Property CorrelationPosition As FlexibleValue
    ''' <summary>correlation instance</summary>
    Public Property CorrelationInstance As FlexibleValue

    ''' <summary>other property functions that are not binded in this object</summary>
    Public ReadOnly Property AdditionalPropertyFunctions As New List(Of String)

    Private Property StaticValue As FlexibleValue
#End Region

#Region "Properties Collected during Edit Time Series Dialog"
    ' This props will not be stored to worksheet - but used during edit time series dialog
    ''' <summary>TimeSeries lock</summary>
    Public ReadOnly Property Lock As Boolean
        Get
            Return m_Lock
        End Get
    End Property
    ''' <summary>TimeSeries collect</summary>
    Public ReadOnly Property Collect As Boolean
        Get
            Return m_Collect
        End Get
    End Property

    ''' <summary>The length of data used to resolve series name, shift and seasonal index in form of native value</summary>
    Public ReadOnly Property LengthOfSynchronization As Integer
        Get
            ' The transformation is built with zeroed start values, so C0 and C-1 do not need to
            ' resolve for this length to be computed.
            Dim trNative = GetTransformationNative(True)
            Dim tran As New Transformation(trNative)
            ' The result is the model's minimum synchronization length plus the number of start
            ' values reported for the built transformation.
            Return Me.Model.MinimumSyncLength + tran.NumberOfStartValues
        End Get
    End Property
#End Region

#Region "Get Resolved Parameters"
    ''' <summary>Returns resolved parameters used for filling the model</summary>
    ''' <exception cref="Exception">Thrown if any parameter is invalid</exception>
    Public Function GetResolvedParameters() As Double()
        ' Parameters are resolved in order, so the first invalid one raises the exception and the
        ' ones after it are not evaluated.
        Dim res(Parameters.Length - 1) As Double
        For i = 0 To Parameters.Length - 1
            res(i) = GetResolvedParameter(i)
        Next
        Return res
    End Function
    ''' <summary>Returns resolved value of given parameter</summary>
    ''' <param name="p_Index">Parameter index</param>
    ''' <exception cref="Exception">Thrown if the parameter is invalid</exception>
    Public Function GetResolvedParameter(ByVal p_Index As Integer) As Double
        Dim valid As Boolean
        ' Any failure while resolving the value, such as a bad reference or a non-numeric cell, is
        ' turned into valid = False, and the exception below then names the parameter.
        Dim value As Double = ResolveNumericParameter(Parameters(p_Index), valid)
        If Not valid Then
            Throw New Exception(StringServer.ResourceString("Message_InvalidParameter", ParametersInfo(p_Index).DisplayName))
        Else
            Return value
        End If
    End Function
    ''' <summary>Returns resolved value of the Shift (property function)</summary>
    ''' <exception cref="Exception">Thrown if the parameter is invalid</exception>
    Public Function GetResolvedShift() As Double
        Dim valid As Boolean
        Dim value As Double = ResolveNumericParameter(Shift, valid)
        If Not valid Then
            Throw New Exception(StringServer.ResourceString("Message_InvalidShift"))
        Else
            Return value
        End If
    End Function
    ''' <summary>Returns resolved value of the C0 constant (property function)</summary>
    ''' <exception cref="Exception">Thrown if the parameter is invalid</exception>
    Public Function GetResolvedC0() As Double
        Dim valid As Boolean
        Dim value As Double = ResolveNumericParameter(C0, valid)
        If Not valid Then
            Throw New Exception(StringServer.ResourceString("Message_InvalidIntegrationConstant", "C0"))
        Else
            Return value
        End If
    End Function
    ''' <summary>Returns resolved value of the C-1 constant (property function)</summary>
    ''' <exception cref="Exception">Thrown if the parameter is invalid</exception>
    Public Function GetResolvedCN1() As Double
        Dim valid As Boolean
        Dim value As Double = ResolveNumericParameter(CN1, valid)
        If Not valid Then
            Throw New Exception(StringServer.ResourceString("Message_InvalidIntegrationConstant", "C-1"))
        Else
            Return value
        End If
    End Function
    ''' <summary>Returns resolved value of the SeasonalPeriod (property function)</summary>
    ''' <exception cref="Exception">Thrown if the parameter is invalid</exception>
    Public Function GetResolvedSeasonalPeriod() As Integer
        Dim valid As Boolean
        ' Integer settings resolve through ValueAsInteger. Resolution errors and out-of-range
        ' values give different messages.
        Dim value As Integer = ResolveIntegerParameter(SeasonalPeriod, valid)
        If Not valid Then
            Throw New Exception(StringServer.ResourceString("Message_InvalidSeasonalPeriod"))
        ElseIf value < 2 OrElse value > 250000 Then
            Throw New Exception(StringServer.ResourceString("Message_InvalidSeasonalPeriodLimits", "2", "250000"))
        Else
            Return value
        End If
    End Function
    ''' <summary>Returns resolved value of the SeasonalTerm (property function)</summary>
    ''' <exception cref="Exception">Thrown if the parameter is invalid</exception>
    Public Function GetResolvedSeasonalTerms(Optional ByVal p_UseNansForSingleErrors As Boolean = False,
                                             Optional ByVal p_ExpectedSize As Integer = -1) As Double()
        Dim ok As Boolean = False
        Dim sizeExceeded As Boolean = False
        Dim sizeMissing As Boolean = False
        ' The expected size is passed as both the maximum and the minimum, which demands an exact
        ' count. With an expected size of 12, a 10-cell range fails the minimum and a 13-cell
        ' range fails the maximum. The default of -1 disables both checks.
        Dim value As Double() = ResolveArrayParameter(SeasonalTerm, ok, p_UseNansForSingleErrors,
                                                      p_ExpectedSize, sizeExceeded, p_ExpectedSize, sizeMissing)
        ' A size mismatch is reported before the general invalid message, because ok is also False
        ' in that case.
        If sizeMissing OrElse sizeExceeded Then
            Throw New Exception(StringServer.ResourceString("Message_InvalidSeasonalTermDoesntMatch"))
        End If
        If Not ok Then
            Throw New Exception(StringServer.ResourceString("Message_InvalidSeasonalTerm"))
        End If
        Return value
    End Function
    ''' <summary>Returns resolved value of the SeasonalIndex (property function)</summary>
    ''' <exception cref="Exception">Thrown if the parameter is invalid</exception>
    Public Function GetResolvedSeasonalIndex() As Integer
        Dim valid As Boolean
        Dim value As Integer = ResolveIntegerParameter(SeasonalIndex, valid)
        If Not valid Then
            Throw New Exception(StringServer.ResourceString("Message_InvalidSeasonalIndex"))
        Else
            Return value
        End If
    End Function

    ''' <summary>Returns resolved value of the SyncIndex (property function)</summary>
    ''' <exception cref="Exception">Thrown if the parameter is invalid</exception>
    Public Function GetResolvedSyncIndex(ByVal p_SyncDataLenght As Integer) As Integer
        Dim valid As Boolean
        Dim value As Integer = ResolveIntegerParameter(SyncIndex, valid)
        If Not valid Then
            Throw New Exception(StringServer.ResourceString("Message_InvalidSyncIndex"))
        Else
            Dim resultMessage As String = ""
            ' The index is checked against the synchronization length this definition needs and
            ' the length of the supplied data. The message filled in by that check becomes the
            ' exception text.
            If Not TSUtil.ValidateSynchronizationLimits(value, LengthOfSynchronization, p_SyncDataLenght, resultMessage, Context) Then
                Throw New Exception(resultMessage)
            End If
            Return value
        End If
    End Function

    ''' <summary>Returns resolved values for synchronization</summary>
    ''' <param name="p_UseNansForSingleErrors">Whether to use invalid numbers for cells with resolution error</param>
    ''' <param name="p_MaxNumPointsToGet">Used for performance reasons - we do not want to get the value from a large range</param>
    ''' <param name="p_IgnoreUpperLimit">Ignores limit of the TS syc size</param>
    ''' <exception cref="Exception">Thrown if the parameter is invalid</exception>
    Public Function GetResolvedSyncData(Optional ByVal p_UseNansForSingleErrors As Boolean = False,
                                        Optional ByVal p_MaxNumPointsToGet As Integer = -1,
                                        Optional ByVal p_IgnoreUpperLimit As Boolean = False,
                                        Optional ByRef p_UpperLimitExceeded As Boolean = False) As Double()
        Dim ok As Boolean = False
        Dim upperLimitExceeded As Boolean = False
        Dim value As Double()

        Dim syncRangeCopy = Me.SyncRange
        ' Only a cell-range source is trimmed before reading. A literal array is resolved whole
        ' and cut down afterwards.
        If p_MaxNumPointsToGet > 0 AndAlso Me.SyncRange.Source = FlexibleValueSource.Range Then
            Dim syncCells As Range = Me.SyncRange.ValueAsRange
            If syncCells.Cells.Count > p_MaxNumPointsToGet Then 'we need just subrange
                ' The trimmed block keeps the full width and just enough rows to hold the
                ' requested count. For 10 points over 3 columns, (10 - 1) \ 3 + 1 = 4 rows, so 12
                ' cells are read.
                Dim numRows As Integer = (p_MaxNumPointsToGet - 1) \ syncCells.Columns.Count + 1
                ' For last-value synchronization the block is shifted down to the bottom rows.
                ' With 100 rows and 4 rows kept, the offset is 96 and rows 97 to 100 are read.
                Dim addOffset As Integer = If(Me.Synchronization = SynchronizationType.LastValue, syncCells.Rows.Count - numRows, 0)
                syncCells = XLRange.Resize(syncCells, numRows)
                If addOffset <> 0 Then syncCells = XLRange.Offset(syncCells, addOffset)
                syncRangeCopy = New FlexibleValue(Context, syncCells)
            End If
        End If

        ' The 250000-cell limit applies unless the caller asks to ignore it. Only a maximum is
        ' passed, so a short range is never rejected here.
        Dim maxSize As Integer = If(p_IgnoreUpperLimit, Integer.MaxValue, 250000)
        value = ResolveArrayParameter(syncRangeCopy, ok, p_UseNansForSingleErrors, maxSize, upperLimitExceeded)

        If p_MaxNumPointsToGet > 0 AndAlso value IsNot Nothing Then
            If Me.Synchronization = SynchronizationType.LastValue Then
                ' Removes the surplus left by rounding up to whole rows. With 12 values and 10
                ' wanted, last-value synchronization skips the first 2 and keeps the final 10, and
                ' the other types keep the first 10.
                value = value.Skip(value.Length - p_MaxNumPointsToGet).ToArray
            Else
                value = value.Take(p_MaxNumPointsToGet).ToArray
            End If
        End If

        If upperLimitExceeded Then
            ' The flag is raised before throwing so a caller can tell a size-limit failure apart
            ' from an unreadable range.
            p_UpperLimitExceeded = True
            Throw New Exception(StringServer.ResourceString("Message_InvalidSyncDataUpperLimit", maxSize.ToString()))
        End If

        If Not ok Then
            Throw New Exception(StringServer.ResourceString("Message_InvalidSyncData"))
        End If
        Return value
    End Function
    ''' <summary>Resolves numeric parameter</summary>
    Private Function ResolveNumericParameter(ByVal p_Parameter As FlexibleValue, ByRef p_Valid As Boolean) As Double
        Try
            p_Valid = True
            ' The parameter is resolved to its current value. Any exception, including one from a
            ' Nothing parameter, marks the value invalid and returns NaN.
            Return p_Parameter.Resolve(True).ValueAsDouble
        Catch ex As Exception
            p_Valid = False
            Return Double.NaN
        End Try
    End Function
    ''' <summary>Resolves integer parameter</summary>
    Private Function ResolveIntegerParameter(ByVal p_Parameter As FlexibleValue, ByRef p_Valid As Boolean) As Integer
        Try
            p_Valid = True
            Return p_Parameter.Resolve(True).ValueAsInteger
        Catch ex As Exception
            p_Valid = False
            Return 0
        End Try
    End Function
    ''' <summary>Resolves array parameter</summary>
    ''' <param name="p_Parameter">parameter to resolve</param>
    ''' <param name="p_Valid">so if parameter is valid</param>
    ''' <param name="p_UseNansForSingleErrors">should we use NaNs if only single cannot be resolved?</param>
    ''' <param name="p_MaxSize">is there a max size limit and has it been exceeded?</param>
    Private Function ResolveArrayParameter(ByVal p_Parameter As FlexibleValue, ByRef p_Valid As Boolean,
                                           Optional ByVal p_UseNansForSingleErrors As Boolean = False,
                                           Optional ByVal p_MaxSize As Integer = -1, Optional ByRef p_MaxSizeExceeded As Boolean = False,
                                           Optional ByVal p_MinSize As Integer = -1, Optional ByRef p_MinSizeExceeded As Boolean = False) As Double()
        p_MaxSizeExceeded = False
        p_MinSizeExceeded = False
        ' Range sizes are checked before reading the cells, so an oversized range is rejected
        ' without resolving its contents.
        If p_Parameter.Source = FlexibleValueSource.Range Then
            Dim paramRange As Range = p_Parameter.ValueAsRange
            If p_MaxSize > 0 AndAlso (XLRange.IsLarge(paramRange) OrElse paramRange.Cells.Count > p_MaxSize) Then p_MaxSizeExceeded = True
            If p_MinSize > 0 AndAlso Not XLRange.IsLarge(paramRange) AndAlso paramRange.Cells.Count < p_MinSize Then p_MinSizeExceeded = True
            If p_MaxSizeExceeded Or p_MinSizeExceeded Then
                p_Valid = False
                Return Nothing
            End If
        End If
        Try
            Dim value() As Double = p_Parameter.Resolve(True).ValueAsArray
            ' The count is checked again after resolution, which also covers literal arrays and
            ' non-range references.
            If p_MaxSize > 0 AndAlso value.Count() > p_MaxSize Then p_MaxSizeExceeded = True
            If p_MinSize > 0 AndAlso value.Count() < p_MinSize Then p_MinSizeExceeded = True
            If p_MaxSizeExceeded Or p_MinSizeExceeded Then
                p_Valid = False
                Return Nothing
            End If
            ' Unless NaNs are allowed, a single unreadable cell fails the whole array. The throw
            ' reaches the general catch below, which sets p_Valid to False.
            If Not p_UseNansForSingleErrors AndAlso value.Any(Function(x) Double.IsNaN(x)) Then
                Throw New Exception
            End If
            p_Valid = True
            Return value
        Catch ex As OutOfMemoryException
            ' Out-of-memory errors pass through to the caller instead of being reported as an
            ' invalid parameter.
            Throw
        Catch ex As Exception
            p_Valid = False
            Return Nothing
        End Try
    End Function

    ''' <summary>Returns resolved category (property function)</summary>
    ''' <exception cref="Exception">Thrown if the parameter is invalid</exception>
    Public Function GetResolvedCategory() As String
        Try
            If Category Is Nothing Then
                Return Nothing
            ElseIf Category.Source = FlexibleValueSource.Value Then
                Dim res As String = Category.ValueAsText
                ' A literal category is trimmed, and blank text becomes Nothing. For example, "
                ' Energy " returns "Energy".
                Return If(String.IsNullOrWhiteSpace(res), Nothing, res.Trim())
            Else
                Dim rCat As String = PropertyRiskCategory()
                If rCat Is Nothing Then
                    Return Nothing
                Else
                    ' A referenced category is rebuilt as RiskCategory(...) text and evaluated
                    ' from its defining cell. The wrapper text is then removed and the remaining
                    ' text argument parsed. A parse returning Nothing is treated as an error.
                    Dim res As String = StringUtil.TryParseExcelTextArgument(RemoveTrailingString(RemoveLeadingString(Dtools.ResolveFormulaNet(Category.DefiningContextCell, rCat, True, True, False, False, True), "RiskCategory("), ")"))
                    If res Is Nothing Then Throw New Exception
                    Return res
                End If
            End If
        Catch ex As Exception
            ' Any failure on this path, including one raised inside the evaluation, is reported
            ' with the same localized message.
            Throw New Exception(StringServer.ResourceString("Message_InvalidSeriesName"))
        End Try
    End Function

    Public Function GetResolvedStaticValue() As Double()
        Dim valid As Boolean = False
        ' StaticValue holds something only after a Static property function was parsed with no
        ' argument or one argument.
        Dim resulr As Double() = ResolveArrayParameter(StaticValue, valid)
        If Not valid Then Throw New Exception(StringServer.ResourceString("Message_InvalidStaticValue"))
        Return resulr
    End Function
#End Region

    ''' <summary>Copies additional fields from one (time series) definition to another</summary>
    ''' <param name="p_SourceDefinition">source definition</param>
    Public Sub CopyAdditionalFields(ByVal p_SourceDefinition As TSDefinition)
        ' A Nothing source leaves this definition unchanged. The model, parameters, SyncLabels,
        ' StaticValue, lock and collect settings are not part of the copy.
        If p_SourceDefinition IsNot Nothing Then
            Me.Category = p_SourceDefinition.Category
            Me.Name = p_SourceDefinition.Name
            ' The backing fields are copied instead of the properties so the source's raw settings
            ' carry over. Reading Func or IntegrationOrder on a log-return source would give the
            ' forced values instead.
            Me.m_Func = p_SourceDefinition.m_Func
            Me.Shift = p_SourceDefinition.Shift
            Me.m_IntegrationOrder = p_SourceDefinition.m_IntegrationOrder
            Me.C0 = p_SourceDefinition.C0
            Me.CN1 = p_SourceDefinition.CN1
            Me.Seasonalize = p_SourceDefinition.Seasonalize
            Me.SeasonalPeriod = p_SourceDefinition.SeasonalPeriod
            Me.SeasonalTerm = p_SourceDefinition.SeasonalTerm
            Me.SeasonalIndex = p_SourceDefinition.SeasonalIndex
            Me.Synchronization = p_SourceDefinition.Synchronization
            Me.SyncRange = p_SourceDefinition.SyncRange
            Me.SyncIndex = p_SourceDefinition.SyncIndex
            Me.CorrelationMatrixRange = p_SourceDefinition.CorrelationMatrixRange
            Me.CorrelationPosition = p_SourceDefinition.CorrelationPosition
            Me.CorrelationInstance = p_SourceDefinition.CorrelationInstance
            ' Extra property functions are copied into this instance's own list as a new set of
            ' entries, so later edits to either list do not affect the other.
            Me.AdditionalPropertyFunctions.Clear()
            Me.AdditionalPropertyFunctions.AddRange(p_SourceDefinition.AdditionalPropertyFunctions)
        End If
    End Sub

#Region "Set/Get Transformations"
    ''' <summary>
    ''' Upper bounds on argument counts for the corresponding property functions. A parser skips any
    ''' instance with more arguments than these.
    ''' </summary>
    Public Const MAX_TRANSFORM_ARGS As Integer = 2
    Public Const MAX_INTEGRATE_ARGS As Integer = 3
    Public Const MAX_SEASONALITY_ARGS As Integer = 4
    Public Const MAX_SYNC_ARGS As Integer = 4
    ''' <summary>Creates a transformation from the internal settings of time series definition (used when changing TS settings in UI)</summary>
    ''' <param name="p_SkipStartValues">calculates native transformation from with empty start values (for series length calculation)</param>
    Public Function GetTransformationNative(Optional ByVal p_SkipStartValues As Boolean = False) As Native.TimesSeries.DataTransformations
        ' The shift is resolved only when a transformation is active. An invalid shift does not
        ' matter when Func is None.
        Dim resolvedShift As Double = If(Me.Func = Native.TimesSeries.FunctionalType.None, 0, Me.GetResolvedShift())
        Dim yvalues As Double()
        If p_SkipStartValues Then
            ' Start values are zero placeholders sized to the integration order, for example {0,
            ' 0} for order 2.
            ReDim yvalues(IntegrationOrder - 1)
        Else
            Select Case IntegrationOrder
                Case 1
                    yvalues = {Me.GetResolvedC0()}
                Case 2
                    ' Start values are ordered oldest first: C-1, then C0. SetTransformationNative
                    ' and SetSynchronizedData read them back in the same order.
                    yvalues = {Me.GetResolvedCN1(), Me.GetResolvedC0()}
                Case Else
                    ReDim yvalues(-1)
            End Select
        End If
        ' The start index only matters for time-variant multiplicative seasonality, and the period
        ' is resolved only when some seasonality is active, so unused settings cannot raise
        ' errors.
        Dim resolvedSeasonalIndex As Integer = If(Me.Seasonalize = Native.TimesSeries.SeasonalityType.TimeVariantMultiplicative, Me.GetResolvedSeasonalIndex(), 0)
        Dim resolvedSeasonalPeriod As Integer = If(Me.Seasonalize = Native.TimesSeries.SeasonalityType.None, 0, Me.GetResolvedSeasonalPeriod())
        Dim seasonalTerms As Double()
        Dim literalSeasonalPeriodLength As Integer
        Select Case Me.Seasonalize
            Case Native.TimesSeries.SeasonalityType.Additive
                literalSeasonalPeriodLength = resolvedSeasonalPeriod
                seasonalTerms = If(p_SkipStartValues, New Double(literalSeasonalPeriodLength - 1) {}, Me.GetResolvedSeasonalTerms(False, literalSeasonalPeriodLength))
            Case Native.TimesSeries.SeasonalityType.Multiplicative
                ' Multiplicative seasonality takes twice as many terms as the period, so a period
                ' of 12 needs exactly 24 terms.
                literalSeasonalPeriodLength = resolvedSeasonalPeriod * 2
                seasonalTerms = If(p_SkipStartValues, New Double(literalSeasonalPeriodLength - 1) {}, Me.GetResolvedSeasonalTerms(False, literalSeasonalPeriodLength))
            Case Native.TimesSeries.SeasonalityType.TimeVariantMultiplicative
                literalSeasonalPeriodLength = resolvedSeasonalPeriod
                ' Time-variant terms are always resolved, even when start values are skipped, so
                ' their errors surface here too.
                seasonalTerms = Me.GetResolvedSeasonalTerms(False, literalSeasonalPeriodLength)
            Case Else
                literalSeasonalPeriodLength = 0
                seasonalTerms = New Double(-1) {}
        End Select
        ' The result combines the transformation, shift, start values, seasonality type, start
        ' index and terms in one native object.
        Return New Native.TimesSeries.DataTransformations(Me.Func, resolvedShift, yvalues, Me.Seasonalize, resolvedSeasonalIndex, seasonalTerms)
    End Function
    ''' <summary>If the TimeSeries definition has time transformations (applied to legacy formulas) then set them also to this object</summary>
    ''' <param name="p_TrNative">Native transformation as a source</param>
    Public Sub SetTransformationNative(ByVal p_TrNative As Native.TimesSeries.DataTransformations)
        ' For log-return models the setter ignores this assignment, and the getter returns ln
        ' afterwards.
        Func = p_TrNative.FunctionalType
        ' The shift is only replaced when a transformation is active, so an existing shift
        ' survives a source with no transformation.
        If Func <> Native.TimesSeries.FunctionalType.None Then
            Shift = New FlexibleValue(Context, p_TrNative.FunctionalShift)
        End If

        ' The order comes from the number of start values. Three or more values set the order
        ' without updating C0 or C-1.
        IntegrationOrder = p_TrNative.YValues.Length
        Select Case IntegrationOrder
            Case 1
                C0 = New FlexibleValue(Context, p_TrNative.YValues(0))
            Case 2
                C0 = New FlexibleValue(Context, p_TrNative.YValues(1))
                CN1 = New FlexibleValue(Context, p_TrNative.YValues(0))
        End Select

        Seasonalize = p_TrNative.SeasonalityType

        Select Case Seasonalize
            Case Native.TimesSeries.SeasonalityType.Additive
                SeasonalPeriod = New FlexibleValue(Context, p_TrNative.SeasonalityAdjustments.Length)
                SeasonalTerm = New FlexibleValue(Context, p_TrNative.SeasonalityAdjustments)
            Case Native.TimesSeries.SeasonalityType.Multiplicative
                ' The term count is halved to get the period, so 24 adjustments give a period of
                ' 12.
                SeasonalPeriod = New FlexibleValue(Context, p_TrNative.SeasonalityAdjustments.Length / 2)
                SeasonalTerm = New FlexibleValue(Context, p_TrNative.SeasonalityAdjustments)
            Case Native.TimesSeries.SeasonalityType.TimeVariantMultiplicative
                ' Only the time-variant type carries a start index. With no seasonality the
                ' period, terms and index keep their previous values.
                SeasonalPeriod = New FlexibleValue(Context, p_TrNative.SeasonalityAdjustments.Length)
                SeasonalTerm = New FlexibleValue(Context, p_TrNative.SeasonalityAdjustments)
                SeasonalIndex = New FlexibleValue(Context, p_TrNative.SeasonalityStartIndex)
        End Select
    End Sub
    ''' <summary>Moves all flexible values of this definition to a new context cell</summary>
    ''' <param name="p_ContextCell">the new defining cell</param>
    Public Sub ChangeContextCell(ByVal p_ContextCell As Microsoft.Office.Interop.Excel.Range)
        For i As Integer = 0 To Parameters.Length - 1
            ' Each stored value is re-created against the new cell, so relative references resolve
            ' from it afterwards. Parameters, Shift, C0, CN1 and the three seasonal values are
            ' re-created without a Nothing check.
            Parameters(i) = New FlexibleValue(Parameters(i), p_ContextCell)
        Next
        If Category IsNot Nothing Then Category = New FlexibleValue(Category, p_ContextCell)
        If Name IsNot Nothing Then Name = New FlexibleValue(Name, p_ContextCell)
        Shift = New FlexibleValue(Shift, p_ContextCell)
        C0 = New FlexibleValue(C0, p_ContextCell)
        CN1 = New FlexibleValue(CN1, p_ContextCell)
        SeasonalPeriod = New FlexibleValue(SeasonalPeriod, p_ContextCell)
        SeasonalTerm = New FlexibleValue(SeasonalTerm, p_ContextCell)
        SeasonalIndex = New FlexibleValue(SeasonalIndex, p_ContextCell)
        If SyncRange IsNot Nothing Then SyncRange = New FlexibleValue(SyncRange, p_ContextCell)
        If SyncIndex IsNot Nothing Then SyncIndex = New FlexibleValue(SyncIndex, p_ContextCell)
        If CorrelationMatrixRange IsNot Nothing Then CorrelationMatrixRange = New FlexibleValue(CorrelationMatrixRange, p_ContextCell)
        If CorrelationPosition IsNot Nothing Then CorrelationPosition = New FlexibleValue(CorrelationPosition, p_ContextCell)
        If CorrelationInstance IsNot Nothing Then CorrelationInstance = New FlexibleValue(CorrelationInstance, p_ContextCell)
    End Sub
    ''' <summary>Sets start values, seasonal terms and non-model parameters obtained by synchronization</summary>
    ''' <param name="p_Transformation">synchronized native transformation</param>
    ''' <param name="p_Parameters">synchronized parameters</param>
    Public Sub SetSynchronizedData(ByVal p_Transformation As Native.TimesSeries.DataTransformations, ByVal p_Parameters As Double())
        ' Only the start values of the current integration order are replaced, in the C-1 then C0
        ' order used by GetTransformationNative.
        Select Case IntegrationOrder
            Case 1
                C0 = New FlexibleValue(Context, p_Transformation.YValues(0))
            Case 2
                CN1 = New FlexibleValue(Context, p_Transformation.YValues(0))
                C0 = New FlexibleValue(Context, p_Transformation.YValues(1))
        End Select
        Select Case Seasonalize
            Case Native.TimesSeries.SeasonalityType.Additive, Native.TimesSeries.SeasonalityType.Multiplicative
                ' Synchronization replaces the terms only for additive and multiplicative
                ' seasonality. Time-variant terms are kept as defined.
                SeasonalTerm = New FlexibleValue(Context, p_Transformation.SeasonalityAdjustments)
        End Select
        For i As Integer = 0 To ParametersInfo.Length - 1
            ' Only parameters flagged as non-model are overwritten by synchronized values. Model
            ' parameters keep their current definitions.
            If Not ParametersInfo(i).ModelParameter Then
                Parameters(i) = New FlexibleValue(Context, p_Parameters(i))
            End If
        Next
    End Sub
#End Region

#Region "Excel Property Function"
    ''' <summary>Returns formula in EXCEL syntax (like "=RiskTS(...)")</summary>
    Public Overloads Function ExcelFunction(Optional ByVal p_SkipPropertyFunctions As Boolean = False, Optional ByVal p_RoundNumbers As Boolean = False) As String
        ' The function name is rebuilt from the model ID, the reverse of the prefix removal in
        ' DefinitionFromFormula.
        Dim formulaName As String = "Risk" + Me.ModelId
        Dim propFunctionOrdering As List(Of String)

        ' A parameter slot holding Nothing becomes an empty argument, which keeps the positions of
        ' the remaining arguments.
        propFunctionOrdering = New List(Of String)(Me.Parameters.Select(
                                                 Function(param) If(param Is Nothing, "", Me.FormatExcelArgument(param, p_RoundNumbers))))
        If Not p_SkipPropertyFunctions Then
            'add property functions
            Dim propf As String = PropertyRiskTSTransform(p_RoundNumbers)
            If propf IsNot Nothing Then propFunctionOrdering.Add(propf)
            propf = PropertyRiskTSIntegrate(p_RoundNumbers)
            If propf IsNot Nothing Then propFunctionOrdering.Add(propf)
            propf = PropertyRiskTSSeasonality(p_RoundNumbers)
            If propf IsNot Nothing Then propFunctionOrdering.Add(propf)
            propf = PropertyRiskCategory()
            If propf IsNot Nothing Then propFunctionOrdering.Add(propf)
            propf = PropertyRiskName()
            If propf IsNot Nothing Then propFunctionOrdering.Add(propf)
            propf = PropertyRiskTSSync()
            If propf IsNot Nothing Then propFunctionOrdering.Add(propf)
            propf = PropertyRiskCorrmat()
            If propf IsNot Nothing Then propFunctionOrdering.Add(propf)

            propFunctionOrdering.AddRange(Me.AdditionalPropertyFunctions)
        End If
        Return FormatExcelFunction(formulaName, propFunctionOrdering)
    End Function
    Private Function PropertyRiskTSTransform(ByVal p_RoundNumbers As Boolean) As String
        Dim args As New List(Of String)
        ' The type codes written here are the ones GetFunctionFromFormula reads back: 1 for ln and
        ' 2 for sqrt.
        Select Case Func
            Case Native.TimesSeries.FunctionalType.None
                Return Nothing
            Case Native.TimesSeries.FunctionalType.ln
                args.Add("1")
            Case Native.TimesSeries.FunctionalType.sqrt
                args.Add("2")
        End Select
        args.Add(FormatExcelArgument(Shift, p_RoundNumbers))
        Return FormatExcelFunction("RiskTSTransform", args)
    End Function
    Private Function PropertyRiskTSIntegrate(ByVal p_RoundNumbers As Boolean) As String
        Dim args As New List(Of String)
        Select Case IntegrationOrder
            Case 0
                Return Nothing
            Case 1
                args.AddRange({"1", FormatExcelArgument(C0, p_RoundNumbers)})
            Case 2
                ' C-1 is written before C0, matching the argument order GetIntegrationFromFormula
                ' expects.
                args.AddRange({"2", FormatExcelArgument(CN1, p_RoundNumbers), FormatExcelArgument(C0, p_RoundNumbers)})
        End Select
        Return FormatExcelFunction("RiskTSIntegrate", args)
    End Function
    Private Function PropertyRiskTSSeasonality(ByVal p_RoundNumbers As Boolean) As String
        Dim args As New List(Of String)
        Select Case Seasonalize
            Case Native.TimesSeries.SeasonalityType.None
                Return Nothing
            Case Native.TimesSeries.SeasonalityType.Additive
                args.Add("1")
            Case Native.TimesSeries.SeasonalityType.Multiplicative
                args.Add("2")
            Case Native.TimesSeries.SeasonalityType.TimeVariantMultiplicative
                args.Add("3")
        End Select
        args.Add(FormatExcelArgument(SeasonalPeriod, p_RoundNumbers))
        args.Add(FormatExcelArgument(SeasonalTerm, p_RoundNumbers))
        ' The start index is written only for the time-variant type, which is the only type whose
        ' index is used.
        If Seasonalize = Native.TimesSeries.SeasonalityType.TimeVariantMultiplicative Then
            args.Add(FormatExcelArgument(SeasonalIndex, p_RoundNumbers))
        End If
        Return FormatExcelFunction("RiskTSSeasonality", args)
    End Function
    Private Function PropertyRiskTSSync() As String
        Dim args As New List(Of String)
        Select Case Synchronization
            Case SynchronizationType.None
                Return Nothing
            Case SynchronizationType.FirstValue
                args.Add("1")
            Case SynchronizationType.LastValue
                args.Add("2")
            Case SynchronizationType.AnyValue
                args.Add("3")
        End Select

        ' Without a range nothing is emitted, even when a synchronization type is set.
        If SyncRange Is Nothing Then Return Nothing
        args.Add(FormatExcelArgument(SyncRange, False))
        If Synchronization = SynchronizationType.AnyValue AndAlso SyncIndex IsNot Nothing Then
            ' The index is always formatted with rounding enabled, unlike the range and labels.
            args.Add(FormatExcelArgument(SyncIndex, True))
        End If
        If SyncLabels IsNot Nothing Then
            ' With labels but no index, an empty placeholder keeps the labels in the fourth
            ' position, where GetSynchronizationFromFormula looks for them.
            If args.Count = 2 Then args.Add("")
            args.Add(FormatExcelArgument(SyncLabels, False))
        End If
        Return FormatExcelFunction("RiskTSSync", args)
    End Function
    Private Function PropertyRiskName() As String
        ' A blank text name is treated as no name, which matches the parser turning a blank
        ' argument into Nothing.
        If Name Is Nothing OrElse (Name.Type = BasicValueType.Text AndAlso String.IsNullOrWhiteSpace(Name.ValueAsText)) Then
            Return Nothing
        Else
            Dim args As New List(Of String) From {FormatExcelArgument(Name, False)}
            Return FormatExcelFunction("RiskName", args)
        End If
    End Function
    Private Function PropertyRiskCategory() As String
        If Category Is Nothing OrElse (Category.Type = BasicValueType.Text AndAlso String.IsNullOrWhiteSpace(Category.ValueAsText)) Then
            Return Nothing
        Else
            Dim args As New List(Of String) From {FormatExcelArgument(Category, False)}
            Return FormatExcelFunction("RiskCategory", args)
        End If
    End Function
    Private Function PropertyRiskCorrmat() As String
        If CorrelationMatrixRange Is Nothing Then
            Return Nothing
        Else
            Dim args As New List(Of String)
            args.Add(FormatExcelArgument(CorrelationMatrixRange, False))
            args.Add(FormatExcelArgument(CorrelationPosition, False))
            If CorrelationInstance IsNot Nothing Then args.Add(FormatExcelArgument(CorrelationInstance, False))
            Return FormatExcelFunction("RiskCorrmat", args)
        End If
    End Function
    Private Function FormatExcelFunction(ByVal p_FunctionName As String, ByVal p_Arguments As IEnumerable(Of String)) As String
        ' Arguments are joined with the locale's list separator, so the text matches the separator
        ' of the active Excel locale.
        Return p_FunctionName + "(" + String.Join(Context.ExcelLocalization.ListSeparator, p_Arguments) + ")"
    End Function
    Private Function FormatExcelArgument(ByVal p_Argument As FlexibleValue, ByVal p_RoundNumbers As Boolean) As String
        ' Rounding applies only to literal numbers and arrays. References and other values are
        ' written relative to their own defining cell.
        If p_RoundNumbers AndAlso p_Argument.Source = FlexibleValueSource.Value Then
            Select Case p_Argument.Type
                Case BasicValueType.Number
                    Return FormatRoundedNumeric(p_Argument.ValueAsDouble)
                Case BasicValueType.Array
                    Return FormatRoundedArray(p_Argument.ValueAsArray)
            End Select
        End If
        Return p_Argument.ExcelLocalArgument(p_Argument.DefiningContextCell, True)
    End Function

    Private Shared Function FormatRoundedNumeric(ByVal p_Number As Double) As String
        ' Five significant digits in the invariant English format, so 0.123456 is written as
        ' 0.12346.
        Return FormatUtil.FormatSimpleValue(p_Number, False, Language.English, "G5", False, False)  'defualt globalization
    End Function
    Private Function FormatRoundedArray(ByVal p_Array As Double()) As String
        ' Array literals use the locale's braces and column separator, so they form a single row.
        Return Context.ExcelLocalization.ArrayOpenBrace +
                String.Join(Context.ExcelLocalization.ArrayColumnSeparator, p_Array.Select(Function(x) FormatRoundedNumeric(x))) +
               Context.ExcelLocalization.ArrayCloseBrace
    End Function
#End Region

#Region "Set/Get Correlation Matrix"
    ''' <summary>Set correlation matrix for this TrSettins</summary>
    ''' <param name="p_ContextCell">the defining cell (used to provide context for this object)</param>
    ''' <param name="p_MatrixRange">correlation matrix range (to resolve the parameters)</param>
    ''' <param name="p_Position">the position in the correlation matrix</param>
    ''' <param name="p_UseFullyQualifiedAddress">If the INDIRECT function is used</param>
    Public Sub SetCorrelationMatrix(ByVal p_ContextCell As Microsoft.Office.Interop.Excel.Range,
                                           ByVal p_MatrixRange As Microsoft.Office.Interop.Excel.Range,
                                           ByVal p_Position As Integer, Optional ByVal p_UseFullyQualifiedAddress As Boolean = False)
        ' The fully qualified form is absolute and includes the workbook and sheet. Otherwise the
        ' qualification is dropped, relative to the defining cell's worksheet.
        Dim adress As String = If(p_UseFullyQualifiedAddress,
                                  p_MatrixRange.AddressLocal(True, True, XlReferenceStyle.xlA1, True),
                                  XLRange.DequalifiedAddress(p_MatrixRange, p_ContextCell.Worksheet))
        Me.CorrelationMatrixRange = New FlexibleValue(Context, p_MatrixRange, adress, p_ContextCell)
        Me.CorrelationPosition = New FlexibleValue(Context, p_Position)
        ' Any earlier instance identifier is cleared, so only the range and position are written
        ' in RiskCorrmat.
        Me.CorrelationInstance = Nothing
    End Sub
#End Region

#Region "Get TimeSeries"
    ''' <summary>Generates the TimeSeries forecast (statistics and scenarios) and caches it</summary>
    ''' <param name="p_PathLength">Required length of the path (number of scenarios)</param>
    ''' <param name="p_XValues">X values for conditional statistics</param>
    ''' <param name="p_PValues">P values for conditional statistics</param>
    Public Function GenerateStatistics(ByVal p_PathLength As Integer, Optional ByVal p_PValues As Double() = Nothing, Optional ByVal p_XValues As Double() = Nothing) As Forecast
        ' The key starts with the method name and path length. For a path length of 100 with P
        ' values 0.05 and 0.95, the key begins "GenerateStatistics_100_0.05|0.95".
        Dim cacheID As String = MethodBase.GetCurrentMethod().Name & "_" & p_PathLength
        If p_PValues IsNot Nothing Then
            cacheID &= "_" & String.Join("|", p_PValues)
        End If
        If p_XValues IsNot Nothing Then
            cacheID &= "_" & String.Join("|", p_XValues)
        End If

        ' The key also holds the resolved parameters and transformation, so a change in parameters
        ' or settings produces a fresh forecast.
        Dim resolvedParameters As Double() = GetResolvedParameters()
        ' Resolution errors in parameters or settings are thrown here, before the cache is
        ' checked, so an invalid definition is never served a cached forecast.
        Dim trNative As Native.TimesSeries.DataTransformations = Me.GetTransformationNative()
        cacheID &= "_" & String.Join("|", resolvedParameters) &
            "_" & CInt(trNative.FunctionalType) & "|" & trNative.FunctionalShift &
            "_" & String.Join("|", trNative.YValues) &
            "_" & CInt(trNative.SeasonalityType) & "|" & trNative.SeasonalityStartIndex &
            "_" & String.Join("|", trNative.SeasonalityAdjustments)
        If m_CachedData.ContainsKey(cacheID) Then
            Return DirectCast(m_CachedData.Item(cacheID), Forecast)
        Else
            ' Only the first item of the returned pair is cached and returned.
            Dim result = TimeSeries.GenerateTimeSeriesWithAtRiskParameters(Me.Model, resolvedParameters, trNative, p_PathLength, p_PValues, p_XValues)
            m_CachedData.Add(cacheID, result.Item1)
            Return result.Item1
        End If

    End Function

    ''' <summary>Returns Title of the time series (including category)</summary>
    ''' <param name="p_WithModelName">Whether to include model name in the category</param>
    Public ReadOnly Property GraphTitle(Optional ByVal p_WithModelName As Boolean = True) As String
        Get
            ' Category resolution errors are not caught here and pass through to whoever reads the
            ' title.
            Dim res As String = Me.GetResolvedCategory
            res = If(res, "")
            ' With category "Energy" the title is "Energy: " plus the model display name. Without
            ' a category it is just the display name, and without the model name it is the
            ' category or an empty string.
            If p_WithModelName Then
                If String.IsNullOrWhiteSpace(res) Then
                    res = Me.ModelDisplayName
                Else
                    res &= ": " & Me.ModelDisplayName
                End If
            End If
            Return res
        End Get
    End Property

#End Region

End Class
