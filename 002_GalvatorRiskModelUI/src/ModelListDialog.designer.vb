Imports System.ComponentModel
Imports System.Windows.Forms
Imports DevExpress.Utils
Imports DevExpress.XtraBars
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraTab
Imports DevExpress.XtraTreeList
Imports Galvator.DT.CoreUI
Imports Galvator.DT.CoreUI.DXGridUtil
Imports Galvator.Risk.Main
Imports Galvator.Risk.MainUI

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class ModelListDialog
    Inherits GalvatorWindow
    Implements IModelListDialog

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As IContainer

    Friend WithEvents DXTabMain As PalTabControl
    Friend WithEvents DXTabInputs As XtraTabPage
    Friend WithEvents DXGridInputs As GridControl
    Friend WithEvents DXGridViewInputs As GridView
    Friend WithEvents DXTabOutputs As XtraTabPage
    Friend WithEvents DXGridOutputs As GridControl
    Friend WithEvents DXGridViewOutputs As GridView
    Friend WithEvents DXTabStatisticFunctions As XtraTabPage
    Friend WithEvents DXGridStatisticFunctions As GridControl
    Friend WithEvents DXGridViewStatisticFunctions As GridView
    Friend WithEvents DXTabCorrelations As XtraTabPage
    Friend WithEvents DXGridCorrelations As GridControl
    Friend WithEvents DXGridViewCorrelations As GridView
    Friend WithEvents DXDropDownButtonEdit As DropDownButton
    Friend WithEvents DXGridViewCorrelationDetails As GridView
    Friend WithEvents DXCheckButtonIssuesView As CheckButton

    Private m_PreventEvents As Boolean
    Private m_InputsSelectionHelper As CellMergeSelectionHelper
    Private m_OutputsSelectionHelper As CellMergeSelectionHelper
    Private m_StatFuncsSelectionHelper As CellMergeSelectionHelper
    Private m_CorrelationsSelectionHelper As CellMergeSelectionHelper
    Private m_FocusedInputIndex As Integer
    Private m_FocusedOutputIndex As Integer
    Private m_FocusedStatFunctionIndex As Integer
    Private m_FocusedCorrInstanceIndex As Integer

    Public Event DisplayModeChanged As IModelListDialog.DisplayModeChangedEventHandler Implements IModelListDialog.DisplayModeChanged
    Public Event GenerateReportRequested As IModelListDialog.GenerateReportRequestedEventHandler Implements IModelListDialog.GenerateReportRequested
    Public Event FocusInputChanged As IModelListDialog.FocusInputChangedEventHandler Implements IModelListDialog.FocusInputChanged
    Public Event FocusOutputChanged As IModelListDialog.FocusOutputChangedEventHandler Implements IModelListDialog.FocusOutputChanged
    Public Event FocusCorrInstanceChanged As IModelListDialog.FocusCorrInstanceChangedEventHandler Implements IModelListDialog.FocusCorrInstanceChanged
    Public Event FocusStatFunctionChanged As IModelListDialog.FocusStatFunctionChangedEventHandler Implements IModelListDialog.FocusStatFunctionChanged
    Public Event EditModeEntered As IModelListDialog.EditModeEnteredEventHandler Implements IModelListDialog.EditModeEntered
    Public Event LockInputsRequested As IModelListDialog.LockInputsRequestedEventHandler Implements IModelListDialog.LockInputsRequested
    Public Event CollectInputsRequested As IModelListDialog.CollectInputsRequestedEventHandler Implements IModelListDialog.CollectInputsRequested
    Public Event CorrelateInputsRequested As IModelListDialog.CorrelateInputsRequestedEventHandler Implements IModelListDialog.CorrelateInputsRequested
    Public Event DeleteRequested As IModelListDialog.DeleteRequestedEventHandler Implements IModelListDialog.DeleteRequested
    Public Event EditFunctionRequested As IModelListDialog.EditFunctionRequestedEventHandler Implements IModelListDialog.EditFunctionRequested
    Public Event DisplayTableSettingsDialog As IModelListDialog.DisplayTableSettingsDialogEventHandler Implements IModelListDialog.DisplayTableSettingsDialog
    Public Event UncorrelateInputsRequested As IModelListDialog.UncorrelateInputsRequestedEventHandler Implements IModelListDialog.UncorrelateInputsRequested
    Public Event DefaultInputCategoryTypeChanged As IModelListDialog.DefaultInputCategoryTypeChangedEventHandler Implements IModelListDialog.DefaultInputCategoryTypeChanged
    Public Event DefaultOutputRangeTypeChanged As IModelListDialog.DefaultOutputRangeTypeChangedEventHandler Implements IModelListDialog.DefaultOutputRangeTypeChanged
    Public Event CategorizeInputsRequested As IModelListDialog.CategorizeInputsRequestedEventHandler Implements IModelListDialog.CategorizeInputsRequested
    Public Event IssuesViewChanged As IModelListDialog.IssuesViewChangedEventHandler Implements IModelListDialog.IssuesViewChanged
    Public Event MultiWayInputsRequested As IModelListDialog.MultiWayInputsRequestedEventHandler Implements IModelListDialog.MultiWayInputsRequested

    Private _DialogConfiguration As ModelListDialogConfiguration
    Private _Context As RiskContext
End Class
