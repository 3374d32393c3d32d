''' <summary>
''' The OptQuest variable kind OptQuestSettings records for each gene.
''' </summary>
Public Enum OQVariableType
    Continuous
    Discrete
    IntegerType
    Permutation
    Design
End Enum
