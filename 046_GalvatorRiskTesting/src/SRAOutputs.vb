''' <summary>
''' Positions of a schedule's summary outputs among the simulated outputs of an SRA model: the
''' project start, finish and duration come first, in that order.
''' </summary>
Public Enum SRAOutputs
    Start = 0
    Finish = 1
    Duration = 2
End Enum
