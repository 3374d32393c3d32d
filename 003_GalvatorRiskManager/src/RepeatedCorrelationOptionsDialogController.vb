' Shows a modal dialog that lets the user lay out repeated correlation instances over an Excel
' range and returns the new attachment lists it builds. Display creates the form with the maximum
' inputs per instance, the correlation method and the instance names already in use. It wraps the
' form in a controller and disposes the form once DisplayDialog returns. DisplayDialog fills the
' view, shows it modally, and on OK reads the layout, the naming option and the names back through
' the ByRef parameters.
Imports Galvator.DT.Core
Imports Galvator.DT.CoreUI
Imports Galvator.DT.XLUtil
Imports Galvator.Risk.Main
Imports Galvator.Risk.MainUI

Imports XL = Microsoft.Office.Interop.Excel

Friend Class RepeatedCorrelationOptionsDialogController
    Inherits DialogController

    Private WithEvents m_View As IRepeatedCorrelationOptionsDialog

    ' ctor
    Private Sub New(p_Dialog As ModelUI.RepeatedCorrelationOptionsDialog)
        MyBase.New(p_Dialog)
        m_View = p_Dialog
    End Sub

    Public Shared Function Display(
        p_Range As XL.Range, p_MaxInputsPerInstance As Integer, p_DialogCorrelationMethod As CorrelationMethod, p_InstanceNamesInUse As List(Of String),
        ByRef p_InRowsOrColumnsOut As RepeatedCorrelationLayout,
        ByRef p_InstanceNameOption As RepeatedCorrelationInstanceNames, ByRef p_InstanceNames As List(Of String)) _
        As List(Of List(Of CorrelationAttachmentInput))

        Using theForm As New ModelUI.RepeatedCorrelationOptionsDialog(g_Context,
                            p_MaxInputsPerInstance, p_DialogCorrelationMethod, p_InstanceNamesInUse)

            Dim controller As New RepeatedCorrelationOptionsDialogController(theForm)
            Return controller.DisplayDialog(p_Range,
                                            p_InRowsOrColumnsOut,
                                            p_InstanceNameOption, p_InstanceNames)
        End Using
    End Function

    Private Function DisplayDialog(
        p_Range As XL.Range, ByRef p_InRowsOrColumnsOut As RepeatedCorrelationLayout,
        ByRef p_InstanceNameOption As RepeatedCorrelationInstanceNames, ByRef p_InstanceNames As List(Of String)) _
        As List(Of List(Of CorrelationAttachmentInput))

        ' The dialog always opens with instances in rows, whatever value the caller passed in
        ' p_InRowsOrColumnsOut.
        m_View.SetDialogState(p_Range, RepeatedCorrelationLayout.InstancesInRows)

        Dim result As DialogResult = g_Context.DisplayModalDialog(Me)
        Select Case result
            Case Windows.Forms.DialogResult.OK
                ' The ByRef outputs are written only on OK; on Cancel they keep the caller's
                ' values and Nothing is returned, so callers must test for Nothing.
                m_View.GetDialogState(p_InRowsOrColumnsOut, p_InstanceNameOption, p_InstanceNames)
                Return m_View.NewAttachmentLists

            Case Windows.Forms.DialogResult.Cancel
                Return Nothing

            ' Any result other than OK or Cancel raises an exception instead of being treated as a
            ' cancel.
            Case Else
                Throw New ArgumentOutOfRangeException("RepeatedCorrelationOptionsDialog return mode")
        End Select
    End Function
End Class
