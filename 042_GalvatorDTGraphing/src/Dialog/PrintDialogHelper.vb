' Shows the standard print dialog for a PrintDocument inside the graph's modal-dialog handling.
' DisplayDialog stores the document and hands DisplayDialog_Threadable to
' ControlHost.StartModalDialog. It then returns whatever result that method left in
' m_DialogResult.
Option Strict On
Option Explicit On

Imports System.Windows.Forms
Imports System.ComponentModel.Design
Imports System.Drawing.Printing

Namespace Dialog
    Friend Class PrintDialogHelper

        Function DisplayDialog(p_PrintDocument As PrintDocument) As DialogResult
            m_PrintDocument = p_PrintDocument
            m_Graph.ControlHost.StartModalDialog(AddressOf DisplayDialog_Threadable)
            Return m_DialogResult
        End Function

        Private Sub DisplayDialog_Threadable()
            Dim d As New PrintDialog()
            Try
                With d
                    .Document = m_PrintDocument
                    m_DialogResult = .ShowDialog(m_Owner)
                End With
            Catch ex As Exception
            Finally
                ' The Finally block disposes the dialog and calls StopModalDialog even if showing
                ' the dialog throws.
                d.Dispose()
                m_Graph.ControlHost.StopModalDialog()
            End Try
        End Sub

        Public Sub New(p_Graph As Graph)
            m_Graph = p_Graph
            ' Without a host, m_Owner stays Nothing and the dialog has no owner window.
            If m_Graph.ControlHost IsNot Nothing Then
                m_Owner = m_Graph.ControlHost.OwnerWindow
            End If
        End Sub

        Private m_Graph As Graph
        Private m_Owner As IWin32Window
        Private m_PrintDocument As PrintDocument
        Private m_DialogResult As DialogResult
    End Class
End Namespace
