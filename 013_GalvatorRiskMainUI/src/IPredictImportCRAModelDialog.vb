' SetDialogState fills the import dialog with folders, units and a file path. GetDialogState
' returns all three through ByRef parameters, so the caller may receive replaced objects.
Option Explicit On
Option Strict On

Imports Galvator.Risk.Main
Imports Galvator.Risk.Main.PredictJSON

Public Interface IPredictImportCRAModelDialog

#Region "Properties"

    ReadOnly Property DialogConfiguration() As PredictImportCRAModelDialogConfiguration

#End Region

#Region "Method Interface Functions"

    Sub SetDialogState(p_Folders As Folders, p_Units As Units, p_FilePath As String)

    Sub GetDialogState(ByRef p_Folders As Folders, ByRef p_Units As Units, ByRef p_FilePath As String)

#End Region

End Interface
