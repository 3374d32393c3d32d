' The status codes the EvLib calls return; 0 is success (the callers log any other code as an EvLib error).
Public Enum StatusCode
    StatusCode_Good = 0
End Enum
