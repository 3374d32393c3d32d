Imports Galvator.DT.XLUtil

''' <summary>
''' Base of the Risk dialog controllers: ties the dialog (its view, a GalvatorForm) to the add-in's context, so
''' g_Context.DisplayModalDialog(Me) shows it, and lets a controller hide the dialog for a moment (range selection,
''' a nested dialog) and show it again.
''' </summary>
Friend Class DialogController
    Inherits AddinModalDialogController

    Public Sub New(ByVal p_View As Object)
        MyBase.New(g_Context, p_View)
        AddHandler Form.Load, Sub() OnFormLoad()
        AddHandler Form.FormClosed, Sub() OnFormClosed()
    End Sub

    ''' <summary>Hides the dialog while the user selects a range in Excel, then shows it again.</summary>
    Protected Sub CloseTemporarilyToDisplayRangeSelector(ByVal p_Args As ExcelRangeSelectorEventArgs)
        CloseTemporarily(AddressOf p_Args.Invoke)
    End Sub

    Protected Overridable Sub OnFormLoad()
    End Sub

    Protected Overridable Sub OnFormClosed()
    End Sub

    ''' <summary>Ends the modal dialog with the given result (what DisplayModalDialog returns).</summary>
    Protected Sub Close(ByVal p_Result As DialogResult)
        Form.DialogResult = p_Result
        If Form.Visible AndAlso Not Form.Modal Then Form.Close()
    End Sub

    ''' <summary>Redraws the dialog after its data changed.</summary>
    Public Overridable Sub UpdateWindow()
        Form.Refresh()
    End Sub

End Class
