' Adapts the WinForms product context for the updater. The constructor fixes build 0, an enabled
' debug log and the application startup path. Both display overrides apply an optional
' FormPosition before showing the form.
Imports System.Windows.Forms
Imports Galvator.DT.Core
Imports Galvator.DT.CoreUI

Friend Class SoftwareUpdaterUIContext
    Inherits WinFormsProductContext

#Region "Construction"

    Public Sub New(p_Product As Product, p_Version As String, p_LogFileName As String)

        MyBase.New(p_Product, New ProductVersion(p_Version, 0), New DebugLog(p_LogFileName, LogEnabledState.Enabled), System.Windows.Forms.Application.StartupPath)

    End Sub

#End Region

#Region "Public Interface"

    ''' <summary>
    ''' p_ParentForm is ignored. Without a position, Windows picks the location, and Show returns at
    ''' once.
    ''' </summary>
    Public Overrides Sub DisplayModelessWindow(p_Form As System.Windows.Forms.Form, Optional p_ParentForm As System.Windows.Forms.Form = Nothing, Optional p_Position As FormPosition = Nothing)

        If (p_Position IsNot Nothing) Then
            p_Position.ApplyToForm(p_Form)
        Else
            p_Form.StartPosition = FormStartPosition.WindowsDefaultLocation
        End If

        p_Form.Show()

    End Sub

    Public Overrides Function DisplayModalDialog(p_Form As System.Windows.Forms.Form, Optional p_ParentForm As System.Windows.Forms.Form = Nothing, Optional p_Position As FormPosition = Nothing) As Global.System.Windows.Forms.DialogResult

        If (p_Position IsNot Nothing) Then
            p_Position.ApplyToForm(p_Form)
        Else
            p_Form.StartPosition = FormStartPosition.WindowsDefaultLocation
        End If

        ' With no parent form, the dialog is owned by the host window in g_ParentHwnd, so
        ' InitializeLibrary must have set it first.
        If (p_ParentForm Is Nothing) Then
            p_Form.ShowDialog(New HwndWrapper(g_ParentHwnd))
        Else
            p_Form.ShowDialog(New HwndWrapper(p_ParentForm))
        End If

        Return p_Form.DialogResult

    End Function

#End Region

End Class
