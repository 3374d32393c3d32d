Imports Galvator.DT.Core
Imports Galvator.DT.XLUtil
Imports Galvator.Risk.Main
Imports Galvator.Risk.MainUI

''' <summary>
''' Adds a simulation output to a cell, or renames or removes one. The name may be text, a cell reference or a
''' formula; while it is the automatic name (taken from the labels next to the cell) the output keeps no name.
''' </summary>
Public Class AddOutputSimpleDialog
    Inherits DT.CoreUI.GalvatorDialog
    Implements IAddOutputSimpleDialog

    Private m_Context As RiskContext
    Private m_AutomaticName As String
    Private m_HadName As Boolean
    Private m_Loading As Boolean

    Public Event DisplayExcelRangeSelector(p_Args As ExcelRangeSelectorEventArgs) Implements IAddOutputSimpleDialog.DisplayExcelRangeSelector
    Public Event RemoveOutput() Implements IAddOutputSimpleDialog.RemoveOutput
    Public Event DisplayAdvancedDialog() Implements IAddOutputSimpleDialog.DisplayAdvancedDialog
    Public Event AutomaticNameRemoved() Implements IAddOutputSimpleDialog.AutomaticNameRemoved

    Public Sub New(ByVal p_Context As RiskContext, ByVal p_OutputExistsAlready As Boolean)
        MyBase.New(p_Context)
        m_Context = p_Context
        InitializeComponent()
        DXButtonRemove.Visible = p_OutputExistsAlready
        ExcelTextName.Manager.ConfigureTextField(p_Context, PalTLPLabelName, True)
        If p_OutputExistsAlready Then Text = Localizer.Message("EditOutputCaption")
    End Sub

    Public Sub SetDialogState(p_Settings As RiskOutputDefinition, p_AutomaticName As String) Implements IAddOutputSimpleDialog.SetDialogState
        m_Loading = True
        PalTLPLabelCell.Text = Localizer.Message("OutputCell", p_Settings.Cell.Address(False, False))
        OutputNameText.Configure(m_Context, ExcelTextName, PalTLPLabelName, p_Settings.Cell)
        m_AutomaticName = p_AutomaticName
        m_HadName = p_Settings.Name IsNot Nothing
        OutputNameText.Write(ExcelTextName, p_Settings.Name, p_AutomaticName)
        m_Loading = False
    End Sub

    Public Sub GetDialogState(p_Settings As RiskOutputDefinition) Implements IAddOutputSimpleDialog.GetDialogState
        p_Settings.Name = OutputNameText.Read(ExcelTextName, m_HadName, m_AutomaticName)
    End Sub

    Protected Overrides Sub OnOKClick(sender As Object, e As EventArgs)
        MyBase.OnOKClick(sender, e)
        DialogResult = If(NameIsUsable(), DialogResult.OK, DialogResult.None)
    End Sub

    ''' <summary>A blank name leaves the output unnamed; any other must be usable text, a reference or a formula.</summary>
    Private Function NameIsUsable() As Boolean
        Return ExcelTextName.Text.Trim() = "" OrElse ExcelTextName.Manager.ValidateInteractive()
    End Function

    Private Sub ExcelTextName_TextChanged(sender As Object, e As EventArgs) Handles ExcelTextName.TextChanged
        If Not m_Loading AndAlso OutputNameText.AutomaticNameErased(ExcelTextName, m_AutomaticName) Then
            m_AutomaticName = Nothing
            RaiseEvent AutomaticNameRemoved()
        End If
    End Sub

    Private Sub ExcelTextName_Click(sender As Object, e As EventArgs) Handles ExcelTextName.Click
        RaiseEvent DisplayExcelRangeSelector(New ExcelRangeSelectorEventArgs(m_Context, ExcelTextName.Manager, m_Context.CommonString(CommonString.RangeSelectorDialogTitle)))
    End Sub

    Private Sub DXButtonRemove_Click(sender As Object, e As EventArgs) Handles DXButtonRemove.Click
        RaiseEvent RemoveOutput()
    End Sub

    ''' <summary>The name must be usable before the advanced dialog takes it over.</summary>
    Private Sub DXButtonAdvanced_Click(sender As Object, e As EventArgs) Handles DXButtonAdvanced.Click
        If NameIsUsable() Then RaiseEvent DisplayAdvancedDialog()
    End Sub

End Class

''' <summary>The output name field shared by the output dialogs: automatic name shown until replaced.</summary>
Friend Module OutputNameText

    Public Sub Configure(p_Context As RiskContext, p_Edit As ExcelTextEdit, p_Label As Control, p_Cell As Microsoft.Office.Interop.Excel.Range)
        p_Edit.Manager.ConfigureForExcelRangeSupport(p_Context, p_Label, False, True, True, False, 1, Integer.MaxValue)
        p_Edit.Manager.ConfigureForExcelFormulaSupport(p_Context, p_Cell)
    End Sub

    Public Sub Write(p_Edit As ExcelTextEdit, p_Name As FlexibleValue, p_AutomaticName As String)
        If p_Name Is Nothing Then
            p_Edit.Text = If(p_AutomaticName, "")
        Else
            p_Edit.Manager.WriteFlexibleValueToControl(p_Name)
        End If
    End Sub

    ''' <summary>An output that had no name keeps none while the field still shows the automatic name.</summary>
    Public Function Read(p_Edit As ExcelTextEdit, p_HadName As Boolean, p_AutomaticName As String) As FlexibleValue
        If Not p_HadName AndAlso Not String.IsNullOrEmpty(p_AutomaticName) AndAlso p_Edit.Text.Trim() = p_AutomaticName.Trim() Then Return Nothing
        Return p_Edit.Manager.ReadFlexibleValueFromControl()
    End Function

    Public Function AutomaticNameErased(p_Edit As ExcelTextEdit, p_AutomaticName As String) As Boolean
        Return Not String.IsNullOrEmpty(p_AutomaticName) AndAlso p_Edit.Text.Trim() = ""
    End Function

End Module
