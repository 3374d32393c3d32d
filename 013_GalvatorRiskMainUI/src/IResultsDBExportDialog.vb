' SetDialogState takes no input, and GetDialogState hands export settings back through a ByRef
' parameter.
Option Explicit On
Option Strict On

Imports Galvator.Risk.Main
Imports Galvator.DT.Reporting

Public Interface IResultsDBExportDialog

#Region "MethodInterface"

    Sub SetDialogState()


    Sub GetDialogState(ByRef p_ExportResultsSettings As ResultsDBModel.ExportResultsSettings)

#End Region

End Interface
