''' <summary>
''' Bits the model scan sets in the token types of a correlation position or instance argument
''' (CorrelationAttachmentInput.TokenTypeOfPositionParameter/TokenTypeOfInstanceParameter). The
''' instance bit is the text-token bit; the two position bits lie above the parser's token bits.
''' </summary>
<Flags()>
Public Enum RiskProgramTokenType
    CorrelationInstanceName = &H1
    CorrelationPercentileBased = &H1000000
    CorrelationModeIndex = &H2000000
End Enum
