Imports Galvator.Risk.MainUI

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class WhatIfAnalysisSettingsDialog
    Inherits Galvator.DT.CoreUI.GalvatorDialog
    Implements IWhatIfAnalysisSettingsDialog

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            ' disposing is False when called from the finalizer, and then other managed objects
            ' must not be touched. components stays Nothing unless some designer component needs
            ' the container, so it is checked first.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            ' In Finally so the base dialog still releases its handle and controls even if
            ' disposing the container throws.
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents PalTLPLabelInputsChangeThreshold As DT.CoreUI.PalTLPLabel
    Friend WithEvents PalTLPCheckEditSelectOnlyInputsOverThreshold As DT.CoreUI.PalTLPCheckEdit
    Friend WithEvents PalTextEditInputsChangeThreshold As DT.CoreUI.PalTextEdit
    Friend WithEvents PalTextEditMaxInputsPerGraph As DT.CoreUI.PalTextEdit
    Friend WithEvents TLPanelSelection As TableLayoutPanel
    Friend WithEvents PalRadioGroupSelectAllOutputs As DT.CoreUI.PalTLPCheckEdit
    Friend WithEvents PalRadioGroupSelectedOutputs As DT.CoreUI.PalTLPCheckEdit
    Friend WithEvents DXTabPageView As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents TLPView As TableLayoutPanel
    Friend WithEvents PalGroupControlViewOptions As DT.CoreUI.PalGroupControl
    Friend WithEvents TableLayoutPanel5 As TableLayoutPanel
    Friend WithEvents PalTLPCheckEditPauseOnOutputErrors As DT.CoreUI.PalTLPCheckEdit
    Friend WithEvents PalTLPCheckEditShowExcelRecalculations As DT.CoreUI.PalTLPCheckEdit
    Friend WithEvents PalTLPCheckEditShowProgress As DT.CoreUI.PalTLPCheckEdit
    Friend WithEvents PalTLPCheckEditShowStatusDialog As DT.CoreUI.PalTLPCheckEdit
    Friend WithEvents DXButtonSearchRanges As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents PalTLPLabelSearchRanges As DT.CoreUI.PalTLPLabel

#Region "Private Members"

    ''' <summary>
    ''' Kept per instance, so each open dialog has its own flag.
    ''' </summary>
    Private m_PreventEvents As Boolean
    ''' <summary>
    ''' when user invoke the Excel range selector, we add a reference
    ''' to the control that will receive the address of the selected linkaged
    ''' in this member variable.  Then when the new address is sent, we will know
    ''' which control it goes to.  Anytime that we use the range selector we will
    ''' save the reference, in this variable.
    ''' </summary>
    ''' <remarks></remarks>
    Private m_ControlToReceiveCellAddress As Object
    Private m_ExcelRangeSelectorValidationCallback As DT.XLUtil.ExcelRangeSelectorValidationCallback
#End Region

#Region "Events"
    ''' <summary>
    ''' The event is Private and exposed only through IWhatIfAnalysisSettingsDialog. Listeners must
    ''' attach through an interface reference, and only this class can raise it.
    ''' </summary>
    Private Event DisplayExcelRangeSelector As IWhatIfAnalysisSettingsDialog.DisplayExcelRangeSelectorEventHandler Implements IWhatIfAnalysisSettingsDialog.DisplayExcelRangeSelector

    ''' <summary>
    ''' Reachable only through the interface, like the other events here. A handler attached through
    ''' the interface is raised by this dialog, so the listener stays coupled to the interface and
    ''' not to this form.
    ''' </summary>
    Private Event DisplaySearchRangesDialog As IWhatIfAnalysisSettingsDialog.DisplaySearchRangesDialogEventHandler Implements IWhatIfAnalysisSettingsDialog.DisplaySearchRangesDialog
    ''' <summary>
    ''' Raised from inside the dialog only. Handlers attach through the interface, as with the
    ''' range-selector event.
    ''' </summary>
    Private Event SetAsDefaults As IWhatIfAnalysisSettingsDialog.SetAsDefaultsEventHandler Implements IWhatIfAnalysisSettingsDialog.SetAsDefaults

    ''' <summary>
    ''' Private like the others. A listener holding the concrete form type cannot see it without
    ''' casting to the interface.
    ''' </summary>
    Private Event ResetToDefaults As IWhatIfAnalysisSettingsDialog.ResetToDefaultsEventHandler Implements IWhatIfAnalysisSettingsDialog.ResetToDefaults

#End Region

End Class
