' Adds a simulation count, input and output fields, a default heading type and data indices to
' result grid window settings.
Imports Galvator.Risk.Main

Public Class WhatIfAnalysisDataWindowConfiguration
    Inherits ResultGridWindowConfiguration
    Public Property NumSimulations As Integer
    Public Property InputFields As RiskFieldInfoCollection
    Public Property OutputFields As RiskFieldInfoCollection
    Public Property DefaultCategoriesOrRanges As Main.HeadingType
    Public Property DataIndices As IEnumerable(Of Main.WhatIfAnalysisDataIndex)
End Class
