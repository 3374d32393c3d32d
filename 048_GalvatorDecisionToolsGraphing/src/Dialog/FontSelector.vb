' Shows a font as its name and whole point size in the TextBoxFont box, with ButtonForDialog, or
' space in the box, opening the standard font dialog. The control keeps its own Font in
' m_SelectedFont. The property setter stores a clone and disposes the previous font, and the
' getter hands out a new clone, so callers never hold the stored instance. After every change
' UpdateText rewrites the box.
Imports System.ComponentModel

Namespace Dialog
<DefaultProperty("SelectedFont")> _
Partial Friend Class FontSelector

#Region " Construction "
    'Construction

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        Me.UpdateText()
    End Sub

#End Region
#Region " Public Interface "
    'Public interface

    <DescriptionAttribute("The font the user has selected in the control.")> _
    <CategoryAttribute("Appearance")> _
    Public Property SelectedFont() As System.Drawing.Font
        Get
            If m_SelectedFont Is Nothing Then
                Return Nothing
            Else
                ' The caller receives its own copy and is responsible for disposing it.
                Return CType(m_SelectedFont.Clone(), System.Drawing.Font)
            End If
        End Get
        Set(ByVal Value As System.Drawing.Font)
            ' Dispose of existing font if it exists
            If m_SelectedFont IsNot Nothing Then
                m_SelectedFont.Dispose()
            End If

            ' Set new font
            If Value Is Nothing Then
                m_SelectedFont = Nothing
            Else
                ' The clone keeps the stored font valid even if the caller later disposes the Font
                ' it passed in.
                m_SelectedFont = CType(Value.Clone(), System.Drawing.Font)
            End If

            ' Update the displayed text
            UpdateText()
        End Set
    End Property
    Private Function ShouldSerializeSelectedFont() As Boolean
        Return (Me.m_SelectedFont IsNot Nothing)
    End Function
#End Region
#Region " Private Variables "
    'Private variables

    Private m_SelectedFont As System.Drawing.Font = Nothing
#End Region
#Region " helper methods "
    'Private helper methods

    Private Sub UpdateText()
        If m_SelectedFont Is Nothing Then
            Me.TextBoxFont.Text = ""
        Else
            ' CInt rounds half to even, so Arial at 10.5 points shows as "Arial 10 ", with a
            ' trailing space.
            Me.TextBoxFont.Text = Me.m_SelectedFont.Name & " " & CInt(Me.m_SelectedFont.SizeInPoints()).ToString() & " "
        End If
    End Sub

#End Region
#Region " Event handlers "
    ' Event handlers

    Private Sub ButtonForDialog_Click(ByVal sender As Object, ByVal e As EventArgs) Handles _
        ButtonForDialog.Click
        Me.ShowSupportDialog()
    End Sub

    Private Sub ColorCombo_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles _
        TextBoxFont.KeyPress
        If e.KeyChar = " " Then
            Me.ShowSupportDialog()
        End If
    End Sub
#End Region
#Region " Font dialog "
    ' Font dialog

    Private Sub ShowSupportDialog()
        Dim FontDialog As System.Windows.Forms.FontDialog
        FontDialog = New System.Windows.Forms.FontDialog
        ' The dialog opens on the current font; when that is Nothing, the dialog starts from its
        ' own default.
        FontDialog.Font = Me.m_SelectedFont
        FontDialog.ShowColor = False

        If (FontDialog.ShowDialog(Me.ParentForm()) = DialogResult.OK) Then
            ' The old font is disposed unless the dialog returned that very instance. The dialog's
            ' font is then kept as it is, without cloning.
            If m_SelectedFont IsNot Nothing AndAlso m_SelectedFont IsNot FontDialog.Font Then
                m_SelectedFont.Dispose()
            End If
            Me.m_SelectedFont = FontDialog.Font
            Me.UpdateText()
        End If

        FontDialog.Dispose()
    End Sub
#End Region
End Class
End Namespace
