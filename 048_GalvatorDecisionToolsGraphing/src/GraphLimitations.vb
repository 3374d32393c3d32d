''' <summary>
''' Holds two shared integer limits for graph string lengths, long and short.
''' </summary>
Friend Module GraphLimitations
    Public Const MAX_GRAPH_LONG_STRING_LENGTH As Integer = 256
    Public Const MAX_GRAPH_SHORT_STRING_LENGTH As Integer = 64
End Module
