' A combo box that offers a localized "automatic" entry alongside ordinary values. SetState adds
' that entry at the top on its first call and then shows either it or a given value. GetState and
' IsAutomatic read the choice back, so SetState should run before them.
Option Explicit On
Option Strict On

Imports System.ComponentModel
Imports Galvator.DT.CoreUI

Namespace Dialog
    Friend Class AutoCombo
        Inherits PalComboEdit

        Private m_AutoText As String = ""

        Public Sub New()
            MyBase.New()
            If Not (LicenseManager.UsageMode = LicenseUsageMode.Designtime) And Not DesignMode Then
                Properties.Items.Clear()
            End If
        End Sub

        Public Sub SetState(
                        p_Graph As Graph,
                       stateIsAutomatic As Boolean,
                       nonAutomaticValue As String)
            ' The entry is fetched and inserted only once; later calls reuse it.
            If m_AutoText = "" Then
                m_AutoText = p_Graph.GetString("ComboItem_Automatic")
                Me.Properties.Items.Insert(0, m_AutoText)
            End If
            If stateIsAutomatic Then
                Me.Text = m_AutoText
            Else
                Me.Text = nonAutomaticValue
            End If
        End Sub

        Public Sub GetState(ByRef stateIsAutomatic As Boolean,
                            ByRef nonAutomaticValue As String)
            stateIsAutomatic = Me.IsAutomatic
            ' When the choice is automatic, nonAutomaticValue keeps whatever the caller passed in.
            If stateIsAutomatic = False Then nonAutomaticValue = Me.Text
        End Sub

        <Browsable(False)>
        Public Function IsAutomatic() As Boolean
            Return (StrComp(Me.Text, m_AutoText, CompareMethod.Text) = 0)
        End Function
    End Class
End Namespace
