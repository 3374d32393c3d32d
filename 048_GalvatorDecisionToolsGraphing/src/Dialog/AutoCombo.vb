' A combo box that holds free-typed values plus one localized "automatic" entry at the top of its
' list. SetState must run before IsAutomatic or GetState give a useful answer, because SetState
' fetches that entry's text from the graph and inserts it.
#Region " Imports "

Imports System.ComponentModel
Imports System.Windows.Forms
Imports System.Math
Imports Galvator.DecisionTools.Graphing.Dialog

#End Region

Namespace Dialog

    Friend Class AutoCombo
        Inherits System.Windows.Forms.ComboBox

        Public Sub New()
            If LicenseManager.UsageMode <> LicenseUsageMode.Designtime And _
               Not Me.DesignMode Then
                Me.Items.Clear()
            End If
        End Sub

        Private m_AutoText As String = ""

        Public Sub SetState(ByVal p_Graph As Graph, ByVal stateIsAutomatic As Boolean, ByVal nonAutomaticValue As String)
            ' The automatic text is fetched and inserted only on the first call, so repeated calls
            ' do not stack duplicate entries.
            If m_AutoText = "" Then
                m_AutoText = p_Graph.GetString("ComboItem_Automatic")
                Me.Items.Insert(0, m_AutoText)
            End If

            If stateIsAutomatic Then
                Me.Text = m_AutoText
            Else
                Me.Text = nonAutomaticValue
            End If
        End Sub
        Public Sub GetState(ByRef stateIsAutomatic As Boolean, ByRef nonAutomaticValue As String)
            stateIsAutomatic = Me.IsAutomatic()
            ' When automatic, nonAutomaticValue is left as the caller passed it in.
            If Not stateIsAutomatic Then
                nonAutomaticValue = Me.Text
            End If
        End Sub
        <Browsable(False)> _
        Public Function IsAutomatic() As Boolean
            ' The comparison ignores case, so the automatic text typed in any case still counts as
            ' automatic.
            Return (StrComp(Me.Text, m_AutoText, CompareMethod.Text) = 0)
        End Function
    End Class

End Namespace
