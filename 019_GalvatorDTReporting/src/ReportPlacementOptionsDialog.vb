Imports DevExpress.XtraEditors

Imports Galvator.DT.CoreUI
Imports Galvator.DT.XLUtil

Public Class ReportPlacementOptionsDialog
    Inherits GalvatorDialog

    ''' <summary>
    ''' p_Location is overwritten even on cancel, so callers must check the returned Boolean before
    ''' using it.
    ''' </summary>
    Public Shared Function DisplayDialog( _
                            ByVal p_Context As AddinContext, _
                            ByVal p_Owner As System.Windows.Forms.Form, _
                            ByRef p_Location As ReportExcelWorkbookType _
                            ) As Boolean

        ' The state is read back before the Using block disposes the dialog.
        Using dialog As New ReportPlacementOptionsDialog(p_Context)
            dialog.SetDialogState(p_Location)

            ' True only for an OK result, which OnOKClick sets.
            Dim result As Boolean = (p_Context.DisplayModalDialog(dialog, p_Owner, Nothing) = Windows.Forms.DialogResult.OK)

            dialog.GetDialogState(p_Location)
            Return result
        End Using
    End Function

    Public Sub New(ByVal p_Context As AddinContext)
        MyBase.New(p_Context)

        'This call is required by the Windows Form Designer.
        Me.InitializeComponent()

        'Add any initialization after the InitializeComponent() call

        Me.Text = "Excel Export Options"
        Me.HelpButtonVisible = False

        ' With no localizer, the caption and the designer's item texts stay as set.
        If Me.Localizer IsNot Nothing Then
            Me.Localizer.SetWindowCaption(Nothing, Nothing, Nothing, Nothing)

            ' The key order must match the designer items: index 0 New, index 1 Active.
            Me.Localizer.SetRadioButtonItems(Me.PalRadioGroupLocation, _
                                        New String() {"NewWorkbook", "ActiveWorkbook"})
        End If
    End Sub

    ''' <summary>
    ''' Initialize the state of user interface elements using when the dialog is created
    ''' </summary>
    Public Sub SetDialogState(ByVal p_Location As ReportExcelWorkbookType)
        Using Tracer.TraceMethod("ReportPlacementOptionsDialog.SetDialogState")
            ' Any value but NewWorkbook, including None, selects Active Workbook (index 1).
            Me.PalRadioGroupLocation.SelectedIndex = If(p_Location = ReportExcelWorkbookType.NewWorkbook, 0, 1)
        End Using

    End Sub

    ''' <summary>
    ''' Read the state of this dialog's UI elements back into the selected location
    ''' </summary>
    Public Sub GetDialogState(ByRef p_Location As ReportExcelWorkbookType)
        Using Tracer.TraceMethod("ReportPlacementOptionsDialog.GetDialogState")
            ' Index 0 gives NewWorkbook and any other index, even -1 for no selection, gives
            ' ActiveWorkbook, so None is never returned.
            p_Location = If(Me.PalRadioGroupLocation.SelectedIndex = 0, ReportExcelWorkbookType.NewWorkbook, ReportExcelWorkbookType.ActiveWorkbook)
        End Using

    End Sub

    '' set the result of the dialog to ok in response to clicking the ok button
    Protected Overrides Sub OnOKClick(ByVal sender As Object, ByVal e As System.EventArgs)
        MyBase.OnOKClick(sender, e)
        ' Set after the base handler so DisplayDialog reads OK.
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub

End Class
