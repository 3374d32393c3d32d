''' <summary>
''' State of Excel.  Note that a bitwise-OR (something requiring an [Flags()] enumeration) is used when the paused
''' state is used.
''' </summary>
<Flags()>
Public Enum PauseState
    ''' <summary>
    ''' None is zero, so test single flags with And, not equality.
    ''' </summary>
    None = 0
    StandardPause = 1
    ''' <summary>
    ''' Each value is a separate bit, so StandardPause Or MinimizeExcel gives 3.
    ''' </summary>
    MinimizeExcel = 2
    UnminimizeExcel = 4
End Enum ' PauseState
