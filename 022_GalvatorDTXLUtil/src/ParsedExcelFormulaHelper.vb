' Helpers that inspect a parsed Excel formula: they look up a risk function's property functions
' and check their argument counts, find tokens by text position, walk token containment to find
' parents and nesting depth, and classify distribution functions by name. The token searches rest
' on TokenHasType and on comparing each token's start and length against a position or a span.
' ParentTokenOfType underlies both TokenHasParentOfType and DepthOfToken. Argument-count problems
' and duplicate property functions raise FunctionParsingException with the caller's context, so
' callers can report them.
Imports Galvator.DT.ParseExcelFormula
Imports Galvator.DT.ParseExcelFormula.ParsedExcelFormula

Public Class ParsedExcelFormulaHelper

   ''' <summary>
   ''' Returns the single property function of the given type, or Nothing if there is none; more
   ''' than one raises DuplicatedPropertyFunction. A negative p_ExpectedNumArguments, which is the
   ''' default of -1, skips the count check; otherwise the count must match exactly, e.g. expecting
   ''' 1 when the instance has 2 arguments raises UnexpectedArgument.
   ''' </summary>
   Public Shared Function GetPropertyFunction(ByVal p_Context As AddinContext,
                                               ByVal p_RiskFunction As RiskFunction,
                                               ByVal p_Type As RiskPropertyFunction.PropertyFunctionType,
                                               Optional ByVal p_ExpectedNumArguments As Integer = -1) As RiskPropertyFunction

      Dim Instances As RiskPropertyFunction()
      Dim Instance As RiskPropertyFunction
      Dim NumArguments As Integer

      Instances = p_RiskFunction.PropertyFunctionInstances(p_Type)
      If Instances.Length > 1 Then
         Throw New FunctionParsingException(p_Context, FunctionParsingStatus.DuplicatedPropertyFunction, FunctionParsingErrorCategory.Invalid)
      ElseIf Instances.Length = 0 Then
         Return Nothing
      End If

      Instance = Instances(0)
      If p_ExpectedNumArguments >= 0 Then
         NumArguments = Instance.Arguments.Length
         If NumArguments < p_ExpectedNumArguments Then
            Throw New FunctionParsingException(p_Context, FunctionParsingStatus.MissingArgument, FunctionParsingErrorCategory.Invalid)
         ElseIf NumArguments > p_ExpectedNumArguments Then
            Throw New FunctionParsingException(p_Context, FunctionParsingStatus.UnexpectedArgument, FunctionParsingErrorCategory.Invalid)
         End If
      End If

      Return Instance

   End Function

   ''' <summary>
   ''' Passes -1 so the duplicate check still runs but the exact-count check does not, then applies
   ''' an inclusive range: with min 1 and max 3, 0 arguments raise MissingArgument and 4 raise
   ''' UnexpectedArgument.
   ''' </summary>
   Public Shared Function GetPropertyFunction(ByVal p_Context As AddinContext,
                                               ByVal p_RiskFunction As RiskFunction,
                                               ByVal p_Type As RiskPropertyFunction.PropertyFunctionType,
                                               ByVal p_ExpectedMinNumArguments As Integer,
                                               ByVal p_ExpectedMaxNumArguments As Integer) As RiskPropertyFunction

      Dim Instance As RiskPropertyFunction
      Dim NumArguments As Integer

      Instance = GetPropertyFunction(p_Context, p_RiskFunction, p_Type, -1)

      If Instance Is Nothing Then
         Return Nothing
      End If

      NumArguments = Instance.Arguments.Length
      If NumArguments < p_ExpectedMinNumArguments Then
         Throw New FunctionParsingException(p_Context, FunctionParsingStatus.MissingArgument, FunctionParsingErrorCategory.Invalid)
      ElseIf NumArguments > p_ExpectedMaxNumArguments Then
         Throw New FunctionParsingException(p_Context, FunctionParsingStatus.UnexpectedArgument, FunctionParsingErrorCategory.Invalid)
      End If

      Return Instance

   End Function

   ''' <summary>
   ''' A token encloses the position only strictly: a token starting at 3 with length 5 matches
   ''' positions 4 to 7 but not 3 or 8. The scan runs from the last token backwards, so among
   ''' several matches the one with the highest index is returned.
   ''' </summary>
   Public Shared Function FindEncompassingToken(ByVal p_ParsedFormula As ParsedExcelFormula,
                                                 ByVal p_Position As Integer,
                                                 ByVal p_AllowedTokenType As Token.TokenTypes) As Token

      Dim Tokens As Token()
      Dim TokenIdx As Integer
      Dim Token As Token

      Tokens = p_ParsedFormula.Tokens
      For TokenIdx = Tokens.Length - 1 To 0 Step -1
         Token = Tokens(TokenIdx)
         If TokenHasType(Token, p_AllowedTokenType) AndAlso
            Token.Position.Start < p_Position AndAlso
            Token.Position.Start + Token.Length > p_Position Then
            Return Token
         End If
      Next

      Return Nothing

   End Function

   Public Shared Function FindEncompassingToken(ByVal p_ParsedFormula As ParsedExcelFormula,
                                                 ByVal p_TextSegment As TextSegment,
                                                 ByVal p_AllowedTokenType As Token.TokenTypes) As Token

      Dim Tokens As Token()
      Dim TokenIdx As Integer
      Dim Token As Token

      ' A zero-length segment has no span to contain, so it falls back to the strict position
      ' search at its start.
      If p_TextSegment.Length = 0 Then
         Return FindEncompassingToken(p_ParsedFormula, p_TextSegment.Start, p_AllowedTokenType)
      End If

      Tokens = p_ParsedFormula.Tokens
      For TokenIdx = Tokens.Length - 1 To 0 Step -1
         Token = Tokens(TokenIdx)
         ' Bounds here are inclusive, so a token exactly covering the segment matches: a token
         ' starting at 3 with length 5 contains the segment starting at 3 with length 5, ending at
         ' 8.
         If TokenHasType(Token, p_AllowedTokenType) AndAlso
            Token.Position.Start <= p_TextSegment.Start AndAlso
           Token.Position.Start + Token.Length >= p_TextSegment.Finish Then
            Return Token
         End If
      Next

      Return Nothing

   End Function

   Public Shared Function TokenHasParentOfType(ByVal p_ParsedFormula As ParsedExcelFormula,
                                                ByVal p_ChildToken As Token,
                                                ByVal p_ParentTokenType As Token.TokenTypes) As Boolean

      Return (ParentTokenOfType(p_ParsedFormula, p_ChildToken, p_ParentTokenType) IsNot Nothing)

   End Function

   ''' <summary>
   ''' Returns the highest-indexed token of the wanted type whose span strictly encloses the child's
   ''' span on both sides. A token therefore never counts as its own parent, and neither does a
   ''' token that shares the child's start.
   ''' </summary>
   Public Shared Function ParentTokenOfType(ByVal p_ParsedFormula As ParsedExcelFormula,
                                             ByVal p_ChildToken As Token,
                                             ByVal p_ParentTokenType As Token.TokenTypes) As Token

      Dim Tokens As Token()
      Dim TokenIdx As Integer
      Dim Token As Token

      Tokens = p_ParsedFormula.Tokens

      For TokenIdx = Tokens.Length - 1 To 0 Step -1
         Token = Tokens(TokenIdx)
         If TokenHasType(Token, p_ParentTokenType) AndAlso
                  (Token.Position.Start < p_ChildToken.Position.Start) AndAlso
                  (Token.Position.Start + Token.Length > p_ChildToken.Position.Start + p_ChildToken.Length) Then
            Return Token
         End If

      Next

      Return Nothing

   End Function

   Public Shared Function DepthOfToken(ByVal p_ParsedFormula As ParsedExcelFormula,
                                        ByVal p_ChildToken As Token,
                                        ByVal p_ParentTokenType As Token.TokenTypes) As Integer

      Dim Depth As Integer

      Depth = 0
      ' Each step climbs to a token with a strictly larger span, so the loop ends once no
      ' enclosing token of the type remains. A child nested in two such tokens gives a depth of 2,
      ' and a top-level token gives 0.
      Do
         p_ChildToken = ParentTokenOfType(p_ParsedFormula, p_ChildToken, p_ParentTokenType)
         If p_ChildToken Is Nothing Then
            Exit Do
         End If

         Depth += 1
      Loop

      Return Depth

   End Function

   Public Shared Function TokenHasType(ByVal p_Token As Token, ByVal p_Type As Token.TokenTypes) As Boolean

      ' Types is a bit-flag set and p_Type may combine several flags, so the check passes if any
      ' one bit is shared.
      Return ((p_Token.Types And p_Type) <> 0)

   End Function

   Public Shared Function NumberOfStandardArgumentsBeforeFirstPropertyFunction(ByVal p_RiskFunction As RiskFunction) As Integer

      Dim ArgIndex As Integer

      ' This needs the token type to equal RiskPropertyFunction exactly, unlike TokenHasType; if
      ' no argument matches, the whole argument count is returned.
      For ArgIndex = 0 To p_RiskFunction.Arguments.Length - 1
         If (p_RiskFunction.Arguments(ArgIndex).Token.Types = Token.TokenTypes.RiskPropertyFunction) Then
            Return ArgIndex
         End If
      Next

      Return p_RiskFunction.Arguments.Length

   End Function

   Public Shared Function InputCorrelatable(ByVal p_Input As RiskDistributionFunction) As Boolean

      ' Uppercasing makes the name match case-insensitive; every name not listed here counts as
      ' correlatable.
      Select Case p_Input.Name.ToUpper()
         Case "RISKSIMTABLE"
            Return False
         Case "RISKMAKEINPUT"
            'we can't correlate the output of RiskMakeInput since we don't know its distribution
            Return False
         Case "RISKCOMPOUND"
            'we can't correlate the output of RiskCompound since we don't know its distribution
            Return False
         Case "RISKRESAMPLE"
            'We don't know the distribution of the resampled data, so we can't correlate the output 
            Return False

         Case Else
            Return True
      End Select

   End Function

   Public Shared Function InputIsRiskCompound(ByVal p_Input As RiskDistributionFunction) As Boolean

      ' The third argument True makes the comparison ignore case, so "RiskCompound" and
      ' "RISKCOMPOUND" both match.
      If String.Compare(p_Input.Name, "riskcompound", True) = 0 Then
         Return True
      End If

      Return False

   End Function

   Public Shared Function InputIsRiskSplice(ByVal p_Input As RiskDistributionFunction) As Boolean

      If String.Compare(p_Input.Name, "risksplice", True) = 0 Then
         Return True
      End If

      Return False

   End Function

   Public Shared Function InputIsRiskSimtable(ByVal p_Input As RiskDistributionFunction) As Boolean

      If String.Compare(p_Input.Name, "risksimtable", True) = 0 Then
         Return True
      End If

      Return False

   End Function

   Public Shared Function InputIsRiskFitDistribution(ByVal p_Input As RiskDistributionFunction) As Boolean

      If String.Compare(p_Input.Name, "riskfitdistribution", True) = 0 Then
         Return True
      End If

      Return False

   End Function

   Public Shared Function InputCorrelationName(ByVal p_Input As RiskDistributionFunction) As String

      Dim PropertyFunction As RiskPropertyFunction

      ' The first Corrmat or Name property function in order wins, and its first argument's text
      ' is returned as written. It assumes that property function has at least one argument; an
      ' input with neither gives "".
      For Each PropertyFunction In p_Input.PropertyFunctions
         If ((PropertyFunction.Type = RiskPropertyFunction.PropertyFunctionType.Corrmat) Or
             (PropertyFunction.Type = RiskPropertyFunction.PropertyFunctionType.Name)) Then
            Return PropertyFunction.Arguments(0).Text
         End If
      Next

      Return ""

   End Function

   Public Shared Function TimeSeriesCorrelationName(ByVal p_Input As RiskTimeSeriesFunction) As String

      Dim PropertyFunction As RiskPropertyFunction

      ' Follows the same rule as InputCorrelationName but reads a time series function's property
      ' functions.
      For Each PropertyFunction In p_Input.PropertyFunctions
         If ((PropertyFunction.Type = RiskPropertyFunction.PropertyFunctionType.Corrmat) Or
             (PropertyFunction.Type = RiskPropertyFunction.PropertyFunctionType.Name)) Then
            Return PropertyFunction.Arguments(0).Text
         End If
      Next

      Return ""

   End Function

End Class
