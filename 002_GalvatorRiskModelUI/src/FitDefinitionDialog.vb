' Holds the designer-side part of a dialog that implements the fit-definition dialog interface:
' its private state fields, four interface events and the disposal of designer components.
#Region " Imports "

Imports Galvator.Risk.Main

#End Region

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class FitDefinitionDialog
    Inherits Global.Galvator.DT.CoreUI.GalvatorDialog
    Implements MainUI.IFitDefinitionDialog

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

#Region " Private data "

    Private m_Context As RiskContext
    Private m_Configuration As MainUI.FitDefinitionDialogConfiguration
    Private m_PreventEvents As Boolean
    Private m_PredefinedDistributionDataSource As List(Of PredefinedFit)
    Private m_FitSelections As Dictionary(Of String, FitSelectionRecord)
    Private m_FixedParameters() As Double
    Private m_ChiSqCustomBinDataSource() As ChiSqCustomBinRecord
    Private m_ValidatedFitInput As FitInput

#End Region

#Region " Events and Delegates "

    ''' <summary>
    ''' These events are Private, yet they still implement the interface events, so handlers can
    ''' attach only through a reference typed as the interface.
    ''' </summary>
    Private Event DeleteFit As MainUI.IFitDefinitionDialog.DeleteFitEventHandler _
        Implements MainUI.IFitDefinitionDialog.DeleteFit
    Private Event DisplayExcelRangeSelector As MainUI.IFitDefinitionDialog.DisplayExcelRangeSelectorEventHandler _
        Implements MainUI.IFitDefinitionDialog.DisplayExcelRangeSelector
    Private Event SetAsDefaults As MainUI.IFitDefinitionDialog.SetAsDefaultsEventHandler _
        Implements MainUI.IFitDefinitionDialog.SetAsDefaults
    Private Event ResetToDefaults As MainUI.IFitDefinitionDialog.ResetToDefaultsEventHandler _
        Implements MainUI.IFitDefinitionDialog.ResetToDefaults

#End Region

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Managed components are disposed only on an explicit Dispose call, not during
        ' finalization, and only when the designer created a container.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        ' The base dialog is disposed in every case, so it can release its own resources.
        MyBase.Dispose(disposing)
    End Sub

End Class 'FitDefinitionDialog
