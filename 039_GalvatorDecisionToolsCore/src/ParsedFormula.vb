''' <summary>
''' Object views over an Excel formula that a native library has parsed. ParsedExcelFormula sends
''' the formula text to the library and keeps the handle it returns. It then asks the library for
''' token and argument positions filtered by a TokenMask bit set. Each position is wrapped as a
''' ParsedFormulaElement or one of its subclasses, and the wrapper reads its text as a substring of
''' the original formula. Function lists, argument lists and property-function lists are built the
''' first time they are read and then cached on the object. Later reads therefore return the same
''' List instances, and any caller changes to those lists persist.
''' </summary>
Public Class ParsedFormulaElement
    Private m_Source As ParsedExcelFormula
    Private m_TokenPosition As ParsedExcelFormula.TokenPosition

    Friend Sub New(ByVal p_Source As ParsedExcelFormula, _
                   ByVal p_TokenPosition As ParsedExcelFormula.TokenPosition)
        m_Source = p_Source
        m_TokenPosition = p_TokenPosition
    End Sub

    Public ReadOnly Property Source() As ParsedExcelFormula
        Get
            Return m_Source
        End Get
    End Property

    ''' <summary>
    ''' Zero-based index into the original formula text, because GetTokenText passes it to
    ''' Substring.
    ''' </summary>
    Public ReadOnly Property StartPosition() As Integer
        Get
            Return m_TokenPosition.Start
        End Get
    End Property

    Public ReadOnly Property Length() As Integer
        Get
            Return m_TokenPosition.Length
        End Get
    End Property

    Public ReadOnly Property Text() As String
        Get
            Return m_Source.GetTokenText(m_TokenPosition)
        End Get
    End Property
End Class

''' <summary>
''' A function-call token whose text covers the name and its parenthesized arguments.
''' </summary>
Public Class ParsedFunction
    Inherits ParsedFormulaElement
    Private m_FunctionName As String = Nothing
    Private m_Arguments As List(Of ParsedFormulaElement) = Nothing

    Friend Sub New(ByVal p_Source As ParsedExcelFormula, _
                   ByVal p_TokenPosition As ParsedExcelFormula.TokenPosition)
        MyBase.New(p_Source, p_TokenPosition)
    End Sub

    ''' <summary>
    ''' The name is the text before the first "(". For example, "RiskNormal(10,2)" gives
    ''' "RiskNormal", and text with no parenthesis gives "".
    ''' </summary>
    Public ReadOnly Property FunctionName() As String
        Get
            Dim formulaText As String = Me.Text
            Dim parenIndex As Integer = formulaText.IndexOf("(")
            If (parenIndex < 0) Then
                Return ""
            Else
                Return formulaText.Substring(0, parenIndex)
            End If
        End Get
    End Property

    ''' <summary>
    ''' On the first read, this asks the native parser for every argument of the call that starts at
    ''' StartPosition, then caches the result.
    ''' </summary>
    Public ReadOnly Property Arguments() As List(Of ParsedFormulaElement)
        Get
            If (m_Arguments IsNot Nothing) Then Return m_Arguments

            Dim l_ArgumentPositions() As ParsedExcelFormula.TokenPosition
            l_ArgumentPositions = Source.GetFunctionArgumentPositions(ParsedExcelFormula.TokenMask.TMAll, StartPosition)

            Dim numArguments As Integer = l_ArgumentPositions.Length()

            m_Arguments = New List(Of ParsedFormulaElement)

            Dim j As Integer
            For j = 0 To numArguments - 1
                m_Arguments.Add(New ParsedFormulaElement(Source, l_ArgumentPositions(j)))
            Next

            Return m_Arguments
        End Get
    End Property
End Class

''' <summary>
''' A function found in an argument of a risk input, classified by name without regard to case.
''' </summary>
Public Class ParsedPropertyFunction
    Inherits ParsedFunction

    Public Enum RiskPropertyFunctionType
        Corrmat
        Copula
        Other
    End Enum

    Friend Sub New(ByVal p_Source As ParsedExcelFormula, _
                   ByVal p_TokenPosition As ParsedExcelFormula.TokenPosition)
        MyBase.New(p_Source, p_TokenPosition)
    End Sub

    Public ReadOnly Property FunctionType() As RiskPropertyFunctionType
        Get
            Select Case UCase(FunctionName)
                Case "RISKCOPULA" : Return RiskPropertyFunctionType.Copula
                Case "RISKCORRMAT" : Return RiskPropertyFunctionType.Corrmat
                Case Else : Return RiskPropertyFunctionType.Other
            End Select
        End Get
    End Property
End Class

''' <summary>
''' A distribution-function token, with its ordinal among the distribution tokens of the same
''' formula.
''' </summary>
Public Class ParsedRiskInput
    Inherits ParsedFunction

    ''' <summary>
    ''' Position in RiskInputFunctions. The first distribution in the formula gets 0.
    ''' </summary>
    Private m_InputIndex As Integer
    Private m_PropertyFunctions As List(Of ParsedPropertyFunction) = Nothing

    Friend Sub New(ByVal p_Source As ParsedExcelFormula, _
                   ByVal p_TokenPosition As ParsedExcelFormula.TokenPosition, _
                   ByVal p_InputIndex As Integer)
        MyBase.New(p_Source, p_TokenPosition)
        m_InputIndex = p_InputIndex
    End Sub

    Public ReadOnly Property InputIndex() As Integer
        Get
            Return m_InputIndex
        End Get
    End Property

    ''' <summary>
    ''' Only arguments that the parser marks as property functions are kept. They are wrapped in
    ''' order and cached.
    ''' </summary>
    Public ReadOnly Property PropertyFunctions() As List(Of ParsedPropertyFunction)
        Get
            If (m_PropertyFunctions IsNot Nothing) Then Return m_PropertyFunctions

            Dim l_ArgumentPositions() As ParsedExcelFormula.TokenPosition

            l_ArgumentPositions = Source.GetFunctionArgumentPositions(ParsedExcelFormula.TokenMask.TMRiskPropertyFunction, StartPosition)

            Dim numArguments As Integer = l_ArgumentPositions.Length()

            m_PropertyFunctions = New List(Of ParsedPropertyFunction)

            Dim j As Integer
            For j = 0 To numArguments - 1
                m_PropertyFunctions.Add(New ParsedPropertyFunction(Source, l_ArgumentPositions(j)))
            Next

            Return m_PropertyFunctions
        End Get
    End Property

    ''' <summary>
    ''' Returns the first argument text of the first copula or correlation-matrix property function,
    ''' or "" when there is none.
    ''' </summary>
    Public ReadOnly Property CorrelationName() As String
        Get
            For Each propFunc As ParsedPropertyFunction In PropertyFunctions
                If propFunc.FunctionType = ParsedPropertyFunction.RiskPropertyFunctionType.Copula _
                  Or propFunc.FunctionType = ParsedPropertyFunction.RiskPropertyFunctionType.Corrmat Then
                    Return propFunc.Arguments(0).Text
                End If
            Next

            Return ""
        End Get
    End Property

    ''' <summary>
    ''' Applies the same test as CorrelationName, but returns only whether a match exists.
    ''' </summary>
    Public ReadOnly Property HasCorrelationPropertyFunction() As Boolean
        Get
            For Each propFunc As ParsedPropertyFunction In PropertyFunctions
                If propFunc.FunctionType = ParsedPropertyFunction.RiskPropertyFunctionType.Copula _
                  Or propFunc.FunctionType = ParsedPropertyFunction.RiskPropertyFunctionType.Corrmat Then
                    Return True
                End If
            Next

            Return False
        End Get
    End Property

    ''' <summary>
    ''' Returns False for RiskSimtable and RiskMakeInput (matched without regard to case) and True
    ''' for every other distribution name.
    ''' </summary>
    Public ReadOnly Property Correlatable() As Boolean
        Get
            Select Case FunctionName.ToUpper()
                Case "RISKSIMTABLE" : Return False
                Case "RISKMAKEINPUT" : Return False
                Case Else : Return True
            End Select
        End Get
    End Property
End Class

''' <summary>
''' Owns the native parse handle and the formula text that all token positions index into.
''' </summary>
Public Class ParsedExcelFormula

#Region "DLL Import declarations"

    ''' <summary>
    ''' Each entry point is declared twice, once per DLL bitness. Callers pick one at run time with
    ''' Environment.Is64BitProcess.
    ''' </summary>
    Private Declare Function RSK4_GetParsedExcelFormulaTokenPositionsW86 Lib "RskLib7_x86.dll" Alias "RSK4_GetParsedExcelFormulaTokenPositionsW" _
        (ByVal p_ParsedHandle As IntPtr, ByVal p_TokenMask As Integer, ByVal p_PositionInfo() As Integer) As Integer

    Private Declare Unicode Function RSK4_ParseExcelFormulaW86 Lib "RskLib7_x86.dll" Alias "RSK4_ParseExcelFormulaW" _
        (ByVal p_HVars As Integer, ByVal p_FormulaIsLocal As Int16, ByVal p_Formula As String, ByRef p_ParsedHandle As IntPtr) As Int16

    Private Declare Sub RSK4_FreeParsedExcelFormulaW86 Lib "RskLib7_x86.dll" Alias "RSK4_FreeParsedExcelFormulaW" (ByVal p_ParsedHandle As IntPtr)

    Private Declare Function RSK4_GetParsedExcelFormulaFunctionArgumentPositionsW86 Lib "RskLib7_x86.dll" Alias "RSK4_GetParsedExcelFormulaFunctionArgumentPositionsW" _
        (ByVal p_ParsedHandle As IntPtr, ByVal p_FunctionStartPosition As Integer, ByVal p_ArgMask As Integer, _
         ByVal p_PositionInfo() As Integer) As Integer

    Private Declare Function RSK4_GetParsedExcelFormulaTokenPositionsW64 Lib "RskLib7_x64.dll" Alias "RSK4_GetParsedExcelFormulaTokenPositionsW" _
        (ByVal p_ParsedHandle As IntPtr, ByVal p_TokenMask As Integer, ByVal p_PositionInfo() As Integer) As Integer

    Private Declare Unicode Function RSK4_ParseExcelFormulaW64 Lib "RskLib7_x64.dll" Alias "RSK4_ParseExcelFormulaW" _
        (ByVal p_HVars As Integer, ByVal p_FormulaIsLocal As Int16, ByVal p_Formula As String, ByRef p_ParsedHandle As IntPtr) As Int16

    Private Declare Sub RSK4_FreeParsedExcelFormulaW64 Lib "RskLib7_x64.dll" Alias "RSK4_FreeParsedExcelFormulaW" (ByVal p_ParsedHandle As IntPtr)

    Private Declare Function RSK4_GetParsedExcelFormulaFunctionArgumentPositionsW64 Lib "RskLib7_x64.dll" Alias "RSK4_GetParsedExcelFormulaFunctionArgumentPositionsW" _
        (ByVal p_ParsedHandle As IntPtr, ByVal p_FunctionStartPosition As Integer, ByVal p_ArgMask As Integer, _
         ByVal p_PositionInfo() As Integer) As Integer

#End Region

    ''' <summary>
    ''' A zero p_HVars means use Dtools.HVars. The locale flag is passed as 1 or 0. The handle comes
    ''' back through a ByRef argument. Any nonzero native result throws, so a constructed object
    ''' always holds a parse handle.
    ''' </summary>
    Public Sub New(ByVal p_FormulaText As String, ByVal p_FormulaIsInUserLocale As Boolean, Optional ByVal p_HVars As Integer = 0)
        If (p_HVars = 0) Then
            p_HVars = Dtools.HVars
        End If
        m_FormulaText = p_FormulaText

        Dim retVal As Int16

        If Environment.Is64BitProcess Then
            retVal = RSK4_ParseExcelFormulaW64(p_HVars, CType(If(p_FormulaIsInUserLocale = True, 1, 0), Int16), p_FormulaText, m_ParsedHandle)
        Else
            retVal = RSK4_ParseExcelFormulaW86(p_HVars, CType(If(p_FormulaIsInUserLocale = True, 1, 0), Int16), p_FormulaText, m_ParsedHandle)
        End If

        If retVal <> 0 Then Throw New InvalidOperationException("Unable to parse Excel formula.")
    End Sub

    ''' <summary>
    ''' Bit flags for filtering tokens. Masks can be combined with Or, as TMRiskFunction and
    ''' TMFunction are.
    ''' </summary>
    <Flags()> _
    Friend Enum TokenMask As Integer

        ''' <summary>
        ''' In VB, &amp;HFFFFFFFF as an Integer is -1, so every bit is set and every token type
        ''' matches.
        ''' </summary>
        TMAll = &HFFFFFFFF

        TMNonRiskFunction = &H100
        TMRiskDistributionFunction = &H200
        TMRiskOutputFunction = &H400
        TMRiskPropertyFunction = &H800
        TMRiskStatisticsFunction = &H1000
        TMRiskOtherFunction = &H2000
        TMRiskTheoStatisticsFunction = &H8000
        TMRiskSixSigmaFunction = &H10000
        TMRiskResultsGraphFunction = &H20000
        TMRiskTimeSeriesFunction = &H40000
        TMRiskProjectFunction = &H80000

        TMRiskFunction = TMRiskDistributionFunction Or TMRiskOutputFunction Or TMRiskPropertyFunction Or TMRiskStatisticsFunction Or _
            TMRiskOtherFunction Or TMRiskTheoStatisticsFunction Or TMRiskSixSigmaFunction Or TMRiskResultsGraphFunction Or TMRiskTimeSeriesFunction Or TMRiskProjectFunction
        TMFunction = TMNonRiskFunction Or TMRiskFunction
    End Enum

    ''' <summary>
    ''' Start is a zero-based offset and Length is a character count, so Start + Length is the end
    ''' of the token.
    ''' </summary>
    Friend Structure TokenPosition
        Dim Start As Integer
        Dim Length As Integer
        Dim TokenType As TokenMask
    End Structure

    Private m_ParsedHandle As IntPtr
    Private m_FormulaText As String
    Private m_ParsedFunctions As List(Of ParsedFunction) = Nothing
    Private m_ParsedInputFunctions As List(Of ParsedRiskInput) = Nothing

    ''' <summary>
    ''' Lists every function token, both risk and non-risk, in the order the parser returns them.
    ''' The list is built once.
    ''' </summary>
    Public ReadOnly Property Functions() As List(Of ParsedFunction)
        Get
            If (m_ParsedFunctions IsNot Nothing) Then Return m_ParsedFunctions

            Dim l_FuncPositions() As TokenPosition

            l_FuncPositions = GetTokenPositions(TokenMask.TMFunction)
            Dim numFuncs As Integer = l_FuncPositions.Length

            m_ParsedFunctions = New List(Of ParsedFunction)

            Dim j As Integer
            For j = 0 To numFuncs - 1
                m_ParsedFunctions.Add(New ParsedFunction(Me, l_FuncPositions(j)))
            Next

            Return m_ParsedFunctions
        End Get
    End Property

    ''' <summary>
    ''' Only distribution-function tokens are included, and each one's list index becomes its
    ''' InputIndex.
    ''' </summary>
    Public ReadOnly Property RiskInputFunctions() As List(Of ParsedRiskInput)
        Get
            If (m_ParsedInputFunctions IsNot Nothing) Then Return m_ParsedInputFunctions

            Dim l_FuncPositions() As TokenPosition

            l_FuncPositions = GetTokenPositions(TokenMask.TMRiskDistributionFunction)
            Dim numFuncs As Integer = l_FuncPositions.Length

            m_ParsedInputFunctions = New List(Of ParsedRiskInput)

            Dim j As Integer
            For j = 0 To numFuncs - 1
                m_ParsedInputFunctions.Add(New ParsedRiskInput(Me, l_FuncPositions(j), j))
            Next

            Return m_ParsedInputFunctions
        End Get
    End Property

    ''' <summary>
    ''' The native call fills a flat buffer of (start, end, type) triples and returns how many
    ''' triples it wrote. A return of 0 gives an empty array.
    ''' </summary>
    Friend Function GetTokenPositions(ByVal p_Mask As TokenMask) As TokenPosition()
        ' 765 slots, which hold 255 triples.
        Dim positionInfo(764) As Integer
        Dim retVal As Integer

        If Environment.Is64BitProcess Then
            retVal = RSK4_GetParsedExcelFormulaTokenPositionsW64(m_ParsedHandle, CType(p_Mask, Integer), positionInfo)
        Else
            retVal = RSK4_GetParsedExcelFormulaTokenPositionsW86(m_ParsedHandle, CType(p_Mask, Integer), positionInfo)
        End If

        Dim positions(retVal - 1) As TokenPosition
        Dim i As Integer
        For i = 0 To retVal - 1
            With positions(i)
                .Start = positionInfo(3 * i)
                ' The second value of each triple is an end offset. For example, start 4 and end
                ' 10 give a length of 6.
                .Length = positionInfo(3 * i + 1) - .Start
                .TokenType = positionInfo(3 * i + 2)
            End With
        Next

        Return positions
    End Function

    ''' <summary>
    ''' Works like GetTokenPositions, but limited to the arguments of the function that begins at
    ''' p_FunctionStartPosition. Note that the native call takes the start position before the mask.
    ''' </summary>
    Friend Function GetFunctionArgumentPositions(ByVal p_Mask As TokenMask, ByVal p_FunctionStartPosition As Integer) As TokenPosition()
        Dim positionInfo(764) As Integer
        Dim retVal As Integer

        If Environment.Is64BitProcess Then
            retVal = RSK4_GetParsedExcelFormulaFunctionArgumentPositionsW64(m_ParsedHandle, p_FunctionStartPosition, CType(p_Mask, Integer), positionInfo)
        Else
            retVal = RSK4_GetParsedExcelFormulaFunctionArgumentPositionsW86(m_ParsedHandle, p_FunctionStartPosition, CType(p_Mask, Integer), positionInfo)
        End If

        Dim positions(retVal - 1) As TokenPosition
        Dim i As Integer
        For i = 0 To retVal - 1
            With positions(i)
                .Start = positionInfo(3 * i)
                .Length = positionInfo(3 * i + 1) - .Start
                .TokenType = positionInfo(3 * i + 2)
            End With
        Next

        Return positions
    End Function

    ''' <summary>
    ''' Cuts the token out of the stored formula text. No native call is made.
    ''' </summary>
    Friend Function GetTokenText(ByVal p_TokenPosition As TokenPosition) As String
        Return m_FormulaText.Substring(p_TokenPosition.Start, p_TokenPosition.Length)
    End Function
End Class
