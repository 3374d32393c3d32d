' Extends the result grid window settings with three field collections: general, output and input
' fields.
Imports Galvator.Risk.Main

Public Class WhatIfAnalysisDataMultiWindowConfiguration
    Inherits ResultGridWindowConfiguration
    Public Property GeneralFields As RiskFieldInfoCollection
    Public Property OutputFields As RiskFieldInfoCollection
    Public Property InputFields As RiskFieldInfoCollection
End Class
