Imports Microsoft.VisualBasic.Strings
Imports Galvator.DT.Core
Imports Galvator.DT.Core.FitLib
Imports Galvator.DT.XLUtil
Imports Galvator.DT.ParseExcelFormula
Imports O = Microsoft.Office.Interop.Excel

''' <summary>
''' Defines one parameter of a <see cref="RiskDistributionParameterization">RiskDistributionParameterization</see>,
''' holding its value together with the <see cref="RiskDistributionParameterDefinition">definition</see>
''' that describes what the parameter represents.
''' </summary>
Partial Public Class RiskDistributionParameter
    Private m_Value As FlexibleValue
    ''' <summary>
    ''' Initializes a new instance of the <see cref="RiskDistributionParameter" /> class.
    ''' </summary>
    ''' <param name="p_ParameterDefinition">The <see cref="RiskDistributionParameterDefinition">parameter definition</see> that defines what this parameter represents.</param>
    ''' <param name="p_IsReadOnly">If set to <c>true</c> the parameter value on this parameter is immutable.</param>
    ''' <param name="p_FormulaArgumentText">The initial value, expressed as formula text in argument form (i.e. with standard-format decimal points and commas
    ''' as list separators); optional, defaults to a null value.</param>
    Public Sub New(p_ParameterDefinition As RiskDistributionParameterDefinition, p_IsReadOnly As Boolean, Optional p_FormulaArgumentText As String = Nothing)
        ' This must be set before the checks below, because Context and ContextCell both read
        ' through ParameterDefinition.
        _ParameterDefinition = p_ParameterDefinition
        _IsReadOnly = p_IsReadOnly

        ' Trimming first makes whitespace-only text count as empty, so it is stored as a null
        ' value too.
        If (Not p_FormulaArgumentText Is Nothing) Then p_FormulaArgumentText = p_FormulaArgumentText.Trim()

        If (String.IsNullOrEmpty(p_FormulaArgumentText)) Then
            m_Value = Nothing
        ElseIf (StrComp(p_FormulaArgumentText, Context.ExcelLocalization.NAErrorText) = 0) Then
            ' The localized #N/A error text is stored as null, the same as blank input, so
            ' FunctionText returns "" for it rather than the braced display text.
            m_Value = Nothing
        Else
            ' Any other text is parsed using the local argument conventions of the context cell,
            ' and every value type is accepted.
            m_Value =
                FlexibleValue.CreateFromExcelLocalFunctionArgument(
                    CType(ParameterDefinition.Context, Galvator.DT.XLUtil.AddinContext), ParameterDefinition.ContextCell,
                    p_FormulaArgumentText,
                    FlexibleValueAllowedType.All)

        End If
    End Sub

    ''' <summary>
    ''' The parameterDefinition that describes what this parameter represents in the function.
    ''' </summary>
    Public ReadOnly Property ParameterDefinition As RiskDistributionParameterDefinition

    ''' <summary>
    ''' Indicates whether this parameter may be modified.
    ''' </summary>
    Public ReadOnly Property IsReadOnly As Boolean

    ''' <summary>
    ''' The context in which the parameterization in which this parameter is defined is interpreted.
    ''' This is expected to be a <see cref="RiskContext">RiskContext</see>.
    ''' </summary>
    Public ReadOnly Property Context As RiskContext
        Get
            Return ParameterDefinition.Parameterization.Context
        End Get
    End Property

    ''' <summary>
    ''' The cell in which the parameterization in which this parameter is used is placed.
    ''' </summary>
    Public ReadOnly Property ContextCell As O.Range
        Get
            Return ParameterDefinition.Parameterization.ContextCell
        End Get
    End Property

    ''' <summary>
    ''' The value of the parameter, expressed in formulaic text form. If the p_DisplayFormat 
    ''' parameter is set to <c>true</c> the value for date/time values is given
    ''' in clock form and a 'NA' value is given as the parameter's display text in braces;
    ''' otherwise the argument text is used. If the underlying value is
    ''' a null value, the empty string is returned.
    ''' </summary>
    Default Public ReadOnly Property FunctionText(p_DisplayFormat As Boolean) As String
        Get
            ' A null value gives "" in both display and argument form.
            If (m_Value Is Nothing) Then
                Return ""
            ElseIf (p_DisplayFormat) Then
                Select Case CType(m_Value.Type, BasicValueType)
                    Case BasicValueType.Date
                        ' CStr formats the date with the current culture's settings, so this
                        ' display text can differ between machines.
                        Return CStr(m_Value.ValueAsDate)
                    Case BasicValueType.Unknown
                        ' With the base DisplayText this gives "{DistParam}".
                        Return "{" & ParameterDefinition.DisplayText & "}"
                    Case Else
                        Return m_Value.ExcelLocalArgument(Me.ContextCell, True)
                End Select
            Else
                Return m_Value.ExcelLocalArgument(Me.ContextCell, True)
            End If
        End Get
    End Property

    Public Property Value As FlexibleValue
        Get
            Return m_Value
        End Get
        Set(p_Val As FlexibleValue)
            ' Only this setter checks IsReadOnly; the constructor writes m_Value directly, so a
            ' read-only parameter still receives its initial value.
            If (IsReadOnly) Then Throw New InvalidOperationException("Value is read-only.")
            m_Value = p_Val
        End Set
    End Property

    ''' <summary>
    ''' Returns the display text of this distribution parameter.
    ''' </summary>
    ''' <returns>A string that represents the current object.</returns>
    Public Overrides Function ToString() As String
        ' A null value shows as "NULL", for example "DistParam: NULL" with the base DisplayText.
        Return ParameterDefinition.ToString() & ": " & If(m_Value Is Nothing, "NULL", m_Value.ToString())
    End Function

End Class
