' Partial form class for an optimization settings dialog: it derives from GalvatorDialog, holds
' the editor controls as fields, and exposes three events required by IOptimizationSettingsDialog.
' Its Dispose override releases the component container before handing off to the base form.
Option Explicit On
Option Infer Off
Option Strict On
Imports Galvator.Evolver.Main
Imports Galvator.Evolver.MainUI
Imports Galvator.DT.CoreUI

<Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class OptimizationSettingsDialog
    Inherits GalvatorDialog
    Implements IOptimizationSettingsDialog

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Declaring the controls WithEvents lets members of this class bind to their events with
    ''' Handles clauses; Friend scope makes them reachable from the other parts of this partial
    ''' class and the assembly.
    ''' </summary>
    Friend WithEvents PalTLPLabelGAPopulationSize As Galvator.DT.CoreUI.PalTLPLabel
    Friend WithEvents PalTextEditGAPopulationSize As Galvator.DT.CoreUI.PalTextEdit
    Friend WithEvents TableLayoutPanelRuntime As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents PalGroupControlStandardOptimization As Galvator.DT.CoreUI.PalGroupControl
    Friend WithEvents PalTextEditFormula As Galvator.DT.CoreUI.PalTextEdit
    Friend WithEvents PalGroupControlEFOptimization As Galvator.DT.CoreUI.PalGroupControl
    Friend WithEvents PalTLPLabelOptimizationEngine As Galvator.DT.CoreUI.PalTLPLabel
    Friend WithEvents PalEnumComboOptimizationEngine As Galvator.DT.CoreUI.PalEnumCombo
    Friend WithEvents PalEnumComboProgressMaxChange As Galvator.DT.CoreUI.PalEnumCombo
    Friend WithEvents PalEnumComboEFProgressMaxChange As Galvator.DT.CoreUI.PalEnumCombo
    Friend WithEvents PalTLPCheckEditShowExcelRecalculation As Galvator.DT.CoreUI.PalTLPCheckEdit
    Friend WithEvents PalTLPCheckEditAfterRecalculationTrial As Galvator.DT.CoreUI.PalTLPCheckEdit
    Friend WithEvents PalTLPCheckEditBeforeRecalculationTrial As Galvator.DT.CoreUI.PalTLPCheckEdit
    Friend WithEvents PalTextEditBeforeRecalculationTrialMacroName As Galvator.DT.CoreUI.PalTextEdit
    Friend WithEvents PalTextEditAfterRecalculationTrialMacroName As Galvator.DT.CoreUI.PalTextEdit
    Friend WithEvents PalComboEditRandomInitialSeed As Galvator.DT.CoreUI.PalComboEdit
    Friend WithEvents PalTLPLabelRandomInitialSeed As Galvator.DT.CoreUI.PalTLPLabel

    Private m_EvolverContext As EvolverContext
    Private m_PreventEvents As Boolean

    ''' <summary>
    ''' Each event takes its delegate type from the interface and is bound to it with Implements, so
    ''' code that holds only an IOptimizationSettingsDialog reference can subscribe.
    ''' </summary>
    Public Event SaveAsDefaults As IOptimizationSettingsDialog.SaveAsDefaultsEventHandler Implements IOptimizationSettingsDialog.SaveAsDefaults
    Public Event ResetToDefaults As IOptimizationSettingsDialog.ResetToDefaultsEventHandler Implements IOptimizationSettingsDialog.ResetToDefaults
    Public Event DefineExcelFormula As IOptimizationSettingsDialog.DefineExcelFormulaEventHandler Implements IOptimizationSettingsDialog.DefineExcelFormula

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Try/Finally makes sure the base Dispose still runs if disposing the container throws.
        Try
            ' Only the explicit Dispose path (disposing True) touches managed objects, since they
            ' may already be finalized; components stays Nothing when no container-held component
            ' was created.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            ' The base call releases the form's own resources.
            MyBase.Dispose(disposing)
        End Try
    End Sub

End Class
