' Lets the user choose whether an Excel export goes to a new workbook or to the active workbook,
' shown as a two-item radio group. SetDialogState and GetDialogState convert between that choice
' and the radio group's selected index, so they rely on the item order set in the constructor.
Imports Galvator.Risk.Main
Imports Galvator.Risk.MainUI
Imports DevExpress.XtraEditors

Public Class ReportPlacementOptionsDialog
    Inherits DT.CoreUI.GalvatorDialog
    Implements IReportPlacementOptionsDialog

#Region " Constructors "

    Sub New(ByVal p_Context As Main.RiskContext)
        MyBase.New(p_Context)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        Text = "Excel Export Options"
        Me.HelpButtonVisible = False
        If Localizer IsNot Nothing Then
            Localizer.SetWindowCaption()
            ' NewWorkbook must stay at index 0 and ActiveWorkbook at index 1, because
            ' SetDialogState and GetDialogState hard-code that mapping.
            Localizer.SetRadioButtonItems(PalRadioGroupLocation, New String() {"NewWorkbook", "ActiveWorkbook"})
        End If

    End Sub

    ''' <summary>
    ''' For several reports at once the caption is its "MultipleReports" variant.
    ''' </summary>
    Sub New(ByVal p_Context As Main.RiskContext, ByVal p_MultipleReports As Boolean)
        ' Chaining to the single-argument constructor runs the default caption setup first, so the
        ' "MultipleReports" caption then replaces it.
        Me.New(p_Context)
        If p_MultipleReports AndAlso Localizer IsNot Nothing Then Localizer.SetWindowCaption("MultipleReports")
    End Sub
#End Region

#Region " Public interface "
    Public Sub SetDialogState(p_Location As DT.Reporting.ReportExcelWorkbookType) _
        Implements IReportPlacementOptionsDialog.SetDialogState

        ' Any value other than NewWorkbook selects index 1, which reads back as ActiveWorkbook.
        PalRadioGroupLocation.SelectedIndex = If(p_Location = DT.Reporting.ReportExcelWorkbookType.NewWorkbook, 0, 1)

    End Sub

    Public Sub GetDialogState(ByRef p_Location As DT.Reporting.ReportExcelWorkbookType) _
        Implements IReportPlacementOptionsDialog.GetDialogState
        p_Location = If(PalRadioGroupLocation.SelectedIndex = 0, DT.Reporting.ReportExcelWorkbookType.NewWorkbook,
                        DT.Reporting.ReportExcelWorkbookType.ActiveWorkbook)

    End Sub
#End Region
    Protected Overrides Sub OnOKClick(ByVal sender As Object, ByVal e As System.EventArgs)
        MyBase.OnOKClick(sender, e)
        ' The result is set without any validation, so OK always closes the dialog.
        DialogResult = DialogResult.OK
    End Sub
End Class
