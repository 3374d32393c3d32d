Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Repository
Imports Galvator.Risk.Main

<Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class OptimizationModelDialog

    Inherits DT.CoreUI.GalvatorDialog

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'Constants for accessing column keys for 'Adjustable Cell Ranges' grid
    Private Const ACGColumnKeyGroupIndex As String = "ACGColumnKeyChromosomeIndex"
    ''' <summary>
    ''' These key strings identify the grid columns and also serve as keys of the visible-column
    ''' dictionary. Their values must stay distinct, or a second Add with the same key throws.
    ''' </summary>
    Private Const ACGColumnKeyEnabled As String = "ACGColumnKeyEnabled"
    Private Const ACGColumnKeyMinimum As String = "ACGColumnKeyMinimum"
    Private Const ACGColumnKeyExcludeMinimum As String = "ACGColumnKeyExcludeMinimum"
    Private Const ACGColumnKeyAdjustableCells As String = "ACGColumnKeyAdjustableCells"
    Private Const ACGColumnKeyMaximum As String = "ACGColumnKeyMaximum"
    Private Const ACGColumnKeyExcludeMaximum As String = "ACGColumnKeyExcludeMaximum"
    Private Const ACGColumnKeyValues As String = "ACGColumnKeyValues"

    'List of columns visible in the Adjustable Cell Ranges grid

    'Constants for accessing column keys for 'Constraints' grid
    Private Const CTGColumnKeyEnabled As String = "CTGColumnKeyEnabled"
    Private Const CTGColumnKeyDescription As String = "CTGColumnKeyDescription"
    Private Const CTGColumnKeyFormula As String = "CTGColumnKeyFormula"
    Private Const CTGColumnKeyType As String = "CTGColumnKeyType"

    'Default widths for columns that do not change over time in the Adjustable Cell Ranges grid
    Private Const ENABLED_COLUMN_WIDTH As Integer = 20
    Private Const MIN_COLUMN_WIDTH As Integer = 60
    Private Const ACG_OPERATOR_COLUMN_WIDTH As Integer = 40
    Private Const ACG_VALUES_COLUMN_WIDTH As Integer = 70

    Private m_RiskContext As Main.RiskContext

    'Variable storing the flag indicating whether events should be processed 
    Private m_PreventEvents As Boolean

    'The following holds information on which Constraints the user is Adding/Editing
    Private m_Constraints As OptConstraintsInMemory

    'Popup container edit used for displaying the value grid in 'Adjustable Cell Ranges' grid
    Private m_ValueColumnRIPopupContainerEdit As RepositoryItemPopupContainerEdit

    'Control used for popup when values need to be selected
    Private m_ValuesPopupControl As PalOptimizationValuesPopupControl

    'AdjustableCellRange and column name for which ExcelRange is being selected
    Private m_RangeForWhichExcelRangeIsBeingSelected As OptAdjustableCellRangeInMemory
    ''' <summary>
    ''' This column name and the range field above it hold one pending selection together. Only one
    ''' range can be waiting for an Excel selection at a time, so set and clear both together.
    ''' </summary>
    Private m_NameOfColumnForWhichExcelRangeIsBeingSelected As String

    'Reference to the help context (topic) info.

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' A finalizer call passes False, and then other managed objects must not be touched. The
        ' check for Nothing covers a form whose designer created no components.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        ' The base dialog is released on both paths, whether disposing is True or False, so its
        ' own handles and resources are freed either way.
        MyBase.Dispose(disposing)
    End Sub

End Class
