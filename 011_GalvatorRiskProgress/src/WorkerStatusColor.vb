''' <summary>
''' The CPU-iteration ratio determines if an engine is processor shared in a PHP job.
''' Normally, the CPU to engine ratio is 1.0.  If it falls below 50%, it is deemed ill.  
''' </summary>
Friend Enum WorkerStatusColor
    ''' <summary>
    ''' Values start at 1, so a zero value, the default, matches no color.
    ''' </summary>
    Red = 1
    Yellow = 2
    Green = 3
End Enum ' WorkerStatusColor
