' Holds one owned Font copy, opens a standard font dialog from the ellipsis button or the space
' key, and shows the font's name and rounded point size as the text. The property's getter and
' setter both clone, so callers never hold the stored instance; it is disposed when replaced and
' when the control is disposed.
Imports System.ComponentModel
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls

Namespace Dialog
	<DefaultProperty("SelectedFont")> _
	Friend Class FontSelector
		Inherits ButtonEdit
		Private m_SelectedFont As Font

		Public Sub New()
			' The hidden text box and ellipsis button are applied only at run time; the designer
			' keeps the default editor.
			If LicenseManager.UsageMode <> LicenseUsageMode.Designtime And DesignMode = False Then
				Me.Properties.TextEditStyle = TextEditStyles.HideTextEditor
				Me.Properties.Buttons(0).Kind = ButtonPredefines.Ellipsis
			End If

			UpdateText()
		End Sub

		Protected Overrides Sub Dispose(ByVal disposing As Boolean)
			If disposing AndAlso m_SelectedFont IsNot Nothing Then
				m_SelectedFont.Dispose()
				m_SelectedFont = Nothing
			End If
			MyBase.Dispose(disposing)
		End Sub

		<Category("Appearance"), Description("The font the user has selected in the control.")> _
		Public Property SelectedFont() As Font
			Get
				If m_SelectedFont Is Nothing Then
					Return Nothing
				Else
					' The caller owns this clone and may dispose it without affecting the control.
					Return CType(m_SelectedFont.Clone(), Font)
				End If
			End Get
			Set(ByVal Value As Font)
				If m_SelectedFont IsNot Nothing Then
					m_SelectedFont.Dispose()
				End If
				If Value Is Nothing Then
					m_SelectedFont = Nothing
				Else
					m_SelectedFont = CType(Value.Clone(), Font)
				End If
				UpdateText()
			End Set
		End Property
		''' <summary>
		''' The designer writes SelectedFont into generated code only while a font is set.
		''' </summary>
		Private Function ShouldSerializeSelectedFont() As Boolean
			Return (m_SelectedFont IsNot Nothing)
		End Function

		Private Sub FontSelector_ButtonClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.ButtonClick
			ShowSupportDialog()
		End Sub

		Private Sub FontSelector_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles MyBase.KeyPress
			If (e.KeyChar = " ") Then
				ShowSupportDialog()
			End If
		End Sub

		Private Sub ShowSupportDialog()
			Dim dlg As New FontDialog()

			dlg.Font = m_SelectedFont
			dlg.ShowColor = False

			If (dlg.ShowDialog(Me.FindForm()) = System.Windows.Forms.DialogResult.OK) Then
				Dim newFont As Font = dlg.Font
				' This identity check stops the code from disposing the very font it is about to
				' store.
				If m_SelectedFont IsNot Nothing AndAlso m_SelectedFont IsNot newFont Then
					m_SelectedFont.Dispose()
				End If
				m_SelectedFont = newFont
				UpdateText()
			End If

			dlg.Dispose()
		End Sub

		Private Sub UpdateText()
			If m_SelectedFont Is Nothing Then
				Me.Text = ""
			Else
				' For example, Arial at 11.75 points shows as "Arial 12 ", with a trailing space.
				Me.Text = m_SelectedFont.Name & " " & CInt(m_SelectedFont.SizeInPoints).ToString() & " "
			End If
		End Sub
	End Class
End Namespace
