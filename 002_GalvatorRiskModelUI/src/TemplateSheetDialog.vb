' Lets the user choose whether a template sheet is sent to the active workbook or to a new one.
' SetDialogState and GetDialogState copy that choice between TemplateSheetSettings and the combo
' box by item position. OK and "Set as Defaults" both run Validate, which requires at least one
' known template sheet. The defaults dropdown only raises events, so saving or restoring the
' settings is left to the event handlers. When shown, the form grows or shrinks to fit its main
' panel.
Imports Galvator.DT.CoreUI
Imports Galvator.DT.Reporting
Imports Galvator.Risk.Main
Imports Galvator.Risk.MainUI
Imports DevExpress.Utils.Menu
Imports DevExpress.XtraEditors

Public Class TemplateSheetDialog
    Inherits GalvatorDialog
    Implements ITemplateSheetDialog

    Public Event SetAsDefaults As ITemplateSheetDialog.SetAsDefaultsEventHandler Implements ITemplateSheetDialog.SetAsDefaults
    Public Event ResetToDefaults As ITemplateSheetDialog.ResetToDefaultsEventHandler Implements ITemplateSheetDialog.ResetToDefaults

    Public Sub New(p_Context As RiskContext)
        MyBase.New(p_Context)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        _Context = p_Context

        Localizer.SetWindowCaption(Nothing)
        Localizer.SetControlText(DXLabelPrompt)
        Localizer.SetControlText(DXGroupDestination)
        Localizer.SetControlText(DXLabelApplicationType)
        ' Item order matters: index 0 is ActiveWorkbook and index 1 is NewWorkbook, matching both
        ' state methods below.
        Localizer.AddComboBoxItems(DXComboExcelWorkbookType, {"ActiveWorkbook", "NewWorkbook"})

        'Add the "Set as Defaults" Dropdown MenuItem
        Dim dropDownMenu As DXPopupMenu = New DXPopupMenu
        With dropDownMenu
            .Items.Clear()

            ' Menu captions are looked up by key against the dropdown button, so both items share
            ' its localization entries.
            Dim getText As Func(Of String, String) = Function(p_Key As String) Localizer.MenuItemText(Me.DXDropDownButtonDefaults, p_Key)

            .Items.Add(
            New DXMenuItem(
                getText("SetAsDefaults"),
                AddressOf Me.DXMenuItemSetDefaults_Click
            )
        )

            .Items.Add(
            New DXMenuItem(
                getText("ResetToDefaults"),
                AddressOf Me.DXMenuItemResetDefaults_Click
            )
        )
        End With

        'Add the default button and dropdown menu to the user interface
        InitializeStandardDropDownButton(
            Me.DXDropDownButtonDefaults,
            StandardDropDownButton.Settings,
            dropDownMenu
        )
    End Sub

    Public ReadOnly Property Context As RiskContext _
    Implements ITemplateSheetDialog.Context

    Public Sub SetDialogState(p_Settings As TemplateSheetSettings) _
    Implements ITemplateSheetDialog.SetDialogState
        ' Any other enum value leaves the current selection unchanged.
        Select Case p_Settings.ExcelWorkbookType
            Case ReportExcelWorkbookType.ActiveWorkbook
                DXComboExcelWorkbookType.SelectedIndex = 0
            Case ReportExcelWorkbookType.NewWorkbook
                DXComboExcelWorkbookType.SelectedIndex = 1
        End Select

    End Sub

    Public Sub GetDialogState(ByRef p_Settings As TemplateSheetSettings) _
    Implements ITemplateSheetDialog.GetDialogState
        With p_Settings
            ' If nothing is selected (index -1), the caller's existing ExcelWorkbookType is kept.
            Select Case DXComboExcelWorkbookType.SelectedIndex
                Case 0 : .ExcelWorkbookType = ReportExcelWorkbookType.ActiveWorkbook
                Case 1 : .ExcelWorkbookType = ReportExcelWorkbookType.NewWorkbook
            End Select
        End With
    End Sub

    Private Function Validate() As Boolean
        ' Validate fails only when the known workbooks hold no template sheets, and it shows the
        ' error over this dialog.
        If Me.Context.KnownWorkbooks.NumTemplateSheets = 0 Then
            Context.DisplayFormError(
                Me,
                Localizer.Message("ThereIsNoTemplateSheetAvailable")
            )
            Return False
        Else
            Return True
        End If
    End Function

    Protected Overrides Sub OnHelpClick(sender As Object, e As EventArgs)
        MyBase.OnHelpClick(sender, e)
        Context.DisplayHelp(HelpContext.PSIAP_SendToTemplateDlg)
    End Sub

    Protected Overrides Sub OnOKClick(sender As Object, e As EventArgs)
        MyBase.OnOKClick(sender, e)
        ' Setting DialogResult.None after a failed check keeps the dialog open, so the user can
        ' cancel or fix the problem.
        Me.DialogResult = If(Me.Validate, DialogResult.OK, DialogResult.None)
    End Sub

    Private Sub DXMenuItemSetDefaults_Click(sender As Object, e As EventArgs)
        ' Saving defaults needs the same template-sheet check as OK, but resetting does not.
        If Me.Validate Then RaiseEvent SetAsDefaults()
    End Sub

    Private Sub DXMenuItemResetDefaults_Click(sender As Object, e As EventArgs)
        RaiseEvent ResetToDefaults()
    End Sub

    Protected Overrides Sub OnShown(e As EventArgs)
        MyBase.OnShown(e)
        ' For example, a preferred height of 240 and a current height of 200 gives a difference of
        ' 40, so the form grows by 40; a negative difference shrinks it.
        Dim heightDifference As Integer = Me.DXPanelMain.PreferredSize.Height - Me.DXPanelMain.Height
        Me.Height += heightDifference
    End Sub

End Class
