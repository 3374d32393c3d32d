Option Explicit On
Option Strict On

Imports Galvator.DT.Core
Imports Galvator.DT.Reporting
Imports Galvator.DT.XLUtil

''' <summary>
''' Holds the two arguments of a RiskSeed property function, a generator and a seed value, as
''' FlexibleValues tied to a parent distribution definition. One constructor reads them from a
''' parsed Excel formula and rejects either one that is not a static number. The other builds them
''' from an enum member and an integer, storing the generator as its enum value plus one.
''' ExcelLocalFunction writes the pair back as a localized RiskSeed call, and DisplayText turns them
''' into readable text by undoing that offset. The parent supplies the context and cell used by
''' every member, so it is needed from construction onward.
''' </summary>
Public Class RiskSeedDefinition

    Private _Parent As RiskDistributionDefinition
    Private _IsReadOnly As Boolean

    Public ReadOnly Property Parent() As RiskDistributionDefinition
        Get
            Return _Parent
        End Get
    End Property

    Public ReadOnly Property IsReadOnly() As Boolean
        Get
            Return _IsReadOnly
        End Get
    End Property


    ''' <summary>
    ''' Arguments(0) and Arguments(1) are read without a count check, so the parsed function is
    ''' expected to carry at least two arguments.
    ''' </summary>
    Public Sub New(ByVal p_Parent As RiskDistributionDefinition, ByVal p_PropFunction As Galvator.DT.ParseExcelFormula.ParsedExcelFormula.RiskPropertyFunction, ByVal p_IsReadOnly As Boolean)
        _Parent = p_Parent
        _IsReadOnly = p_IsReadOnly

        'first arg
        m_Generator = FlexibleValue.CreateFromExcelLocalFunctionArgument(Parent.Context, Parent.Cell, p_PropFunction.Arguments(0).Text, FlexibleValueAllowedType.StaticNumber)
        ' A Nothing result means the first argument could not be read as a number, so the whole
        ' RiskSeed call is rejected.
        If m_Generator Is Nothing Then
            Throw New FunctionParsingException(Parent.Context, FunctionParsingStatus.BadFunctionString, FunctionParsingErrorCategory.InvalidValue)
        End If

        'second arg
        m_SeedValue = FlexibleValue.CreateFromExcelLocalFunctionArgument(Parent.Context, Parent.Cell, p_PropFunction.Arguments(1).Text, FlexibleValueAllowedType.StaticNumber)
        If m_SeedValue Is Nothing Then
            Throw New FunctionParsingException(Parent.Context, FunctionParsingStatus.BadFunctionString, FunctionParsingErrorCategory.InvalidValue)
        End If
    End Sub

    ''' <summary>
    ''' Builds both values directly from typed input, with no parsing. For example, the enum member
    ''' with value 0 is stored as generator number 1, the same numbering the formula text uses.
    ''' </summary>
    Public Sub New(ByVal p_Parent As RiskDistributionDefinition, ByVal p_Generator As RandomNumberGenerator, ByVal p_SeedValue As Integer, ByVal p_IsReadOnly As Boolean)
        _Parent = p_Parent
        _IsReadOnly = p_IsReadOnly

        'first arg
        m_Generator = New FlexibleValue(p_Parent.Context, CInt(p_Generator) + 1, False, Nothing)
        m_SeedValue = New FlexibleValue(p_Parent.Context, CDbl(p_SeedValue), False, Nothing)
    End Sub

    ''' <summary>
    ''' Arguments are rendered relative to the parent's cell in the order generator, then seed,
    ''' which matches the order the parsing constructor reads them.
    ''' </summary>
    Public Function ExcelLocalFunction() As String
        Dim cell As Microsoft.Office.Interop.Excel.Range = Parent.Cell
        Dim args As New List(Of String)()
        args.Add(m_Generator.ExcelLocalArgument(cell, True))
        args.Add(m_SeedValue.ExcelLocalArgument(cell, True))

        Return FormulaUtil.ConstructLocalFunction(Parent.Context, "RiskSeed", args, True)
    End Function

    ''' <summary>
    ''' These fields are set by both constructors, and the setters below can replace them unless the
    ''' object is read-only. A Nothing value is shown as #N/A by DisplayText.
    ''' </summary>
    Private m_Generator As FlexibleValue
    Private m_SeedValue As FlexibleValue

    Public Property Generator() As FlexibleValue
        Get
            Return m_Generator
        End Get
        Set(value As FlexibleValue)
            ' The constructors assign the fields directly, so read-only only blocks changes made
            ' after construction.
            If IsReadOnly Then
                Throw New InvalidOperationException("Object is read-only.")
            End If
            m_Generator = value
        End Set
    End Property
    Public Property SeedValue() As FlexibleValue
        Get
            Return m_SeedValue
        End Get
        Set(value As FlexibleValue)
            If IsReadOnly Then
                Throw New InvalidOperationException("Object is read-only.")
            End If
            m_SeedValue = value
        End Set
    End Property
    Public ReadOnly Property DisplayText() As String
        Get
            ' This lookup sits outside the Try, so a failure here is not caught by the handler
            ' below.
            Dim NA_string As String = Parent.Context.ExcelLocalization.NAErrorText
            Try
                ' Handle missing data
                If m_Generator Is Nothing Or m_SeedValue Is Nothing Then
                    Return NA_string
                End If

                Dim generatorNumber As Integer

                ' Reference
                If m_Generator.Source <> FlexibleValueSource.Value Then
                    Return Parent.Context.ResourceString(LocalizedStringCategory.Risk, "SeedDefinition_Reference", Nothing, Nothing, Nothing, Nothing)
                End If

                ' Must be a numeric constant
                If m_Generator.Type <> BasicValueType.Number Then
                    Return NA_string
                End If
                Dim dvalue As Double = m_Generator.ValueAsDouble
                ' A non-integer generator such as 2.5 matches no generator and shows as #N/A
                ' rather than being rounded.
                If Fix(dvalue) <> dvalue Then
                    Return NA_string
                End If
                ' This reverses the +1 offset from the constructor: a formula value of 3 maps to
                ' enum value 2.
                generatorNumber = CInt(dvalue) - 1
                ' Numbers outside the enum fall back to #N/A; for example, a formula value of 0
                ' gives -1 here.
                If Not [Enum].IsDefined(GetType(RandomNumberGenerator), generatorNumber) Then
                    Return NA_string
                End If

                ' The result is the localized generator name followed by the seed argument in
                ' parentheses, as it would appear in the formula.
                Return EnumText.RandomNumberGenerator(Me.Parent.Context, CType(generatorNumber, RandomNumberGenerator)) & "(" & Me.m_SeedValue.ExcelLocalArgument(Parent.Cell, True) & ")"

            Catch ex As Exception
                Return NA_string
            End Try
        End Get

    End Property

    ''' <summary>
    ''' Gives plain, unlocalized text from each value's own ToString output. It has no Nothing
    ''' checks, unlike DisplayText.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return ("Gen " & m_Generator.ToString() & ", Value " & m_SeedValue.ToString())
    End Function


End Class
