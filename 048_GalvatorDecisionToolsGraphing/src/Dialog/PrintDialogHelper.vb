' Shows a standard print dialog for a graph's PrintDocument by passing DisplayDialog_Threadable to
' the host control's StartModalDialog. The chosen result comes back through the m_DialogResult
' field. In the worker, the Finally block disposes the dialog and calls StopModalDialog whether
' ShowDialog succeeds or throws, and any exception is reported as Cancel.
Option Explicit On
Option Strict On

Imports System.Drawing.Printing
Imports System.Threading
Imports System.Windows.Forms

Namespace Dialog

    Friend Class PrintDialogHelper

        Private m_Graph As Graph
        Private m_Owner As IWin32Window
        Private m_PrintDocument As PrintDocument
        Private m_DialogResult As DialogResult

        Public Sub New(ByVal p_Graph As Graph)
            m_Graph = p_Graph
            If m_Graph.ControlHost IsNot Nothing Then
                m_Owner = m_Graph.ControlHost.OwnerWindow
            End If
        End Sub

        Public Function DisplayDialog(ByVal p_PrintDocument As PrintDocument) As DialogResult
            m_PrintDocument = p_PrintDocument
            ' The value returned on the next line is whatever DisplayDialog_Threadable stored in
            ' m_DialogResult by the time StartModalDialog returns.
            m_Graph.ControlHost.StartModalDialog(New ThreadStart(AddressOf Me.DisplayDialog_Threadable))
            Return m_DialogResult
        End Function

        Private Sub DisplayDialog_Threadable()

            Dim myPrintDialog As New PrintDialog
            Try
                With myPrintDialog
                    .Document = m_PrintDocument
                    m_DialogResult = .ShowDialog(m_Owner)
                End With
            Catch theEx As System.Exception
                m_DialogResult = DialogResult.Cancel
            Finally
                myPrintDialog.Dispose()
                m_Graph.ControlHost.StopModalDialog()
            End Try
        End Sub

    End Class

End Namespace
