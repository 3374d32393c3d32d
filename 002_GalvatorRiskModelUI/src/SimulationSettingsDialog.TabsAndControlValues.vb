' Holds part of the simulation settings dialog: the identifiers for its tabs, a lookup for the
' checked VBA macro option, and two properties that turn the convergence combo boxes' percentage
' text into fractions. The getters read free text and return NaN when it is not a number. The
' setters write the value back as a percentage string.
Imports DevExpress.Utils.Menu
Imports DevExpress.Utils.Localization
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraTreeList
Imports DevExpress.XtraTreeList.Columns
Imports DevExpress.XtraTreeList.Nodes

Imports Galvator.DT.Core.PalMath
Imports Galvator.DT.Core.StringUtil
Imports Galvator.DT.CoreUI
Imports Galvator.Risk.Main
Imports Galvator.Risk.MainUI
Imports Galvator.Risk.ResultsUI

Imports Galvator.DT.Simulation

Imports Galvator.DT.ParseExcelFormula
Imports Galvator.DT.Core
Imports Galvator.DT.XLUtil
Imports Galvator.DT.CoreUI.DXControlUtil

Partial Public Class SimulationSettingsDialog
    Inherits GalvatorDialog
    Implements ISimulationSettingsDialog

    Friend Enum DialogTabs
        GeneralTab
        ViewTab
        SamplingTab
        MacrosTab
        ConvergenceTab
    End Enum

    Private Function SelectedVBAMacroCheckEdit() As Control
        ' Only the per-iteration macro mode counts. The checks run in a fixed order, so the first
        ' checked box wins, and Nothing comes back when none is checked or the mode differs.
        If OptionGroupMacroMode_Value = MacroMode.EachIteration Then
            If PalTLPCheckMacroBeforeSimulation.CheckState = CheckState.Checked Then Return PalTLPCheckMacroBeforeSimulation
            If PalTLPCheckMacroBeforeRecalc.CheckState = CheckState.Checked Then Return PalTLPCheckMacroBeforeRecalc
            If PalTLPCheckMacroAfterRecalc.CheckState = CheckState.Checked Then Return PalTLPCheckMacroAfterRecalc
            If PalTLPCheckMacroAfterSimulation.CheckState = CheckState.Checked Then Return PalTLPCheckMacroAfterSimulation
        End If
        Return Nothing
    End Function

#Region "Helpers to translate control text to numeric values of RISK properties"

    Private Property DXComboConvergenceConfidenceLevel_Value As Double
        Get
            Dim l_Value As String
            ' Example: " 95% " trims to "95%", drops the trailing "%" to "95" and returns 0.95.
            ' Plain "95" gives the same result, because the value is always divided by 100.
            l_Value = Trim(DXComboConvergenceConfidenceLevel.Text)
            l_Value = Trim(StringUtil.RemoveTrailingString(l_Value, "%"))
            If Not IsNumeric(l_Value) Then
                Return Double.NaN 'If we were unable to parse a number, return NaN.
            Else
                'If a percentage value, divide by 100 to get a decimal percentage
                Return CDbl(l_Value) / 100.0
            End If
        End Get
        Set(ByVal value As Double)
            ' Inverse of the getter: 0.95 is written as "95%", which reads back as 0.95.
            DXComboConvergenceConfidenceLevel.Text = CStr(value * 100) & "%"
        End Set
    End Property

    Private Property DXComboConvergencePercentile_Value As Double
        Get
            Dim l_Value As String
            l_Value = Trim(DXComboConvergencePercentile.Text)
            ' Same parsing as the confidence level: "90%" becomes 0.9, and text that is not
            ' numeric, such as an empty box, returns NaN.
            l_Value = Trim(StringUtil.RemoveTrailingString(l_Value, "%"))
            If Not IsNumeric(l_Value) Then
                Return Double.NaN 'If we were unable to parse a number, return NaN.
            Else
                'If a percentage value, divide by 100 to get a decimal percentage
                Return CDbl(l_Value) / 100.0
            End If
        End Get
        Set(ByVal value As Double)
            DXComboConvergencePercentile.Text = CStr(value * 100) & "%"
        End Set
    End Property

#End Region

End Class
