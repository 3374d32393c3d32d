''' <summary>
''' Texts the RISKOptimizer hidden sheet returns in place of a value it cannot read.
''' </summary>
Friend Module msg
    Friend Const STR_WB_GA_OPERATORS_CANNOT_BE_ACCESSED As String = "The genetic algorithm operators stored in the workbook cannot be accessed."
End Module
