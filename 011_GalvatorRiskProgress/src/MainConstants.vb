''' <summary>
''' Answers the watcher writes back on a watcher-to-Excel query channel. The Excel side waits while the
''' channel holds zero or a positive request and reads -1 as yes; any other negative value is no.
''' </summary>
Friend Module MainConstants
    Public Const WatcherChannel_ResponseErrorCancelOptimization As Integer = -1
    Public Const WatcherChannel_NoResponseUseDefault As Integer = -2
End Module
