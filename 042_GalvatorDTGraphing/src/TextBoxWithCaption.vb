' User control that pairs a caption label with a text box. The caption's text, font and size are
' kept in fields, and each property setter pushes them to the label through UpdateControl. The
' text box resizes to its measured text, keeps that text centered, selects everything when
' clicked, and passes its TextChanged and KeyPress events on under its own event names.
Imports System.Runtime.InteropServices
<ComVisible(False)> _
Public Class TextBoxWithCaption

  Public Sub New()

    ' This call is required by the designer.
    InitializeComponent()

    ' Add any initialization after the InitializeComponent() call.
    m_CaptionFont = lblCaption.Font
    ' Font and size start from the designer's label, so the properties match the designer layout
    ' until they are set.
    m_CaptionSize = lblCaption.Size
    ' Applies the default caption text to the label.
    UpdateControl()
    SetStyle(ControlStyles.SupportsTransparentBackColor, True)
    tlpMain.BackColor = Color.Transparent

  End Sub

#Region "Events Definitions"

  Public Event TextChanged_TextBox(ByVal sender As Object, ByVal e As EventArgs)

  Public Event KeyPress_TextBox(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)

#End Region

#Region "Properties"

  <System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Visible), _
  System.ComponentModel.Description("A caption text."), _
  System.ComponentModel.Browsable(True)> _
  Public Property CaptionText() As String
    Get
      Return m_CaptionText
    End Get
    Set(ByVal value As String)
      m_CaptionText = value
      UpdateControl()
    End Set
  End Property
  Private m_CaptionText As String = "Caption"

  <System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Content), _
  System.ComponentModel.Description("A caption font."), _
  System.ComponentModel.Browsable(True)> _
  Public Property CaptionFont() As Font
    Get
      Return m_CaptionFont
    End Get
    Set(ByVal value As Font)
      m_CaptionFont = value
      UpdateControl()
    End Set
  End Property

  <System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Content), _
  System.ComponentModel.Description("A Size of the internal label control used for drawing the caption."), _
  System.ComponentModel.Browsable(True)> _
  Public Property CaptionSize() As Size
    Get
      Return m_CaptionSize
    End Get
    Set(ByVal value As Size)
      m_CaptionSize = value
      UpdateControl()
    End Set
  End Property

#End Region

#Region "Private Methods"

  ''' <summary>
  ''' Copies all three caption fields at once, so changing any one property also reapplies the other
  ''' two.
  ''' </summary>
  Friend Sub UpdateControl()
    lblCaption.Text = m_CaptionText
    lblCaption.Font = m_CaptionFont
    lblCaption.Size = m_CaptionSize
  End Sub

  Private Sub TextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles TextBox.TextChanged
    ' Measured in the text box's own font, so the box grows or shrinks to fit exactly the text
    ' typed.
    Dim szText As Size = TextRenderer.MeasureText(TextBox.Text, TextBox.Font)
    If Not TextBox.Text Is String.Empty Then
      TextBox.Width = szText.Width
      TextBox.Height = szText.Height
    End If
    TextBox.TextAlign = HorizontalAlignment.Center
    ' Passes on the original sender, which is the inner text box and not this control.
    RaiseEvent TextChanged_TextBox(sender, e)
  End Sub

  Private Sub TextBox_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox.KeyPress
    RaiseEvent KeyPress_TextBox(sender, e)
  End Sub

  Private Sub TextBox_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles TextBox.MouseClick
    ' Selecting all on click means the next keystroke replaces the whole value.
    TextBox.SelectAll()
  End Sub

#End Region

#Region "Private Members"

  Private m_CaptionFont As Font
  Private m_CaptionSize As Size

#End Region

End Class
