' Loads a PredefinedDistribution into the dialog and writes the edits back into the same object.
Option Explicit On
Option Strict On

Imports Galvator.Risk.Main

Public Interface IPredefinedDistributionDialog

#Region "Method Interface"

    Sub SetDialogState(ByVal p_Item As PredefinedDistribution)

    Sub GetDialogState(ByVal p_Item As PredefinedDistribution)

#End Region

End Interface
