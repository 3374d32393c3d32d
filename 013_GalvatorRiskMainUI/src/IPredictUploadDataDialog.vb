' Loads CostAnalysisData and returns it ByRef, so the implementer can hand back a different
' object.
Option Explicit On
Option Strict On

Imports Galvator.Risk.Main
Imports Galvator.Risk.Main.PredictJSON

Public Interface IPredictUploadDataDialog

    Sub SetDialogState(p_AnalysisData As CostAnalysisData)

    Sub GetDialogState(ByRef p_AnalysisData As CostAnalysisData)

End Interface
