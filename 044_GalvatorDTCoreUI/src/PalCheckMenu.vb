' Provides a drop-down menu button that shows a toggle-style check button while Checked is true
' and a plain button otherwise. UpdateControl keeps exactly one of the two visible. The image, SVG
' image and tooltip properties write to both buttons, so switching between them keeps the same
' look. A click on either button first raises ShowDropDownControl, which lets handlers fill
' DropDownMenu. It then opens that menu under the clicked button if the menu has items.
Imports System.ComponentModel
Imports DevExpress.XtraEditors

Public Class PalCheckMenu

#Region " Member Data "
  Private m_PopupMenu As DevExpress.Utils.Menu.DXPopupMenu
  Private m_Checked As Boolean
  Private m_PreventEvents As Boolean = False
  Private m_SVGButtonImage As SVGButtonImage = SVGButtonImage.None
#End Region

#Region " Public Interface "

  Public Event ShowDropDownControl(ByVal sender As Object, ByVal e As EventArgs)

  Sub New()

    ' This call is required by the Windows Form Designer.
    InitializeComponent()

    ' In the designer the popup menu is never created, so DropDownMenu stays Nothing there.
    If LicenseManager.UsageMode = LicenseUsageMode.Designtime _
        Or Me.DesignMode Then Exit Sub

    m_PopupMenu = New DevExpress.Utils.Menu.DXPopupMenu()

    UpdateControl()

  End Sub

  ''' <summary>
  ''' The getter reads only the check button. The setter clears both SVG images so an earlier
  ''' SVGButtonImage does not apply alongside the new bitmap.
  ''' </summary>
  Public Overloads Property Image() As System.Drawing.Image
    Get
      Return DXCheckButton.ImageOptions.Image
    End Get
    Set(ByVal value As System.Drawing.Image)
      DXCheckButton.ImageOptions.SvgImage = Nothing
      DXSimpleButton.ImageOptions.SvgImage = Nothing

      DXCheckButton.ImageOptions.Image = value
      DXSimpleButton.ImageOptions.Image = value
    End Set
  End Property

  Public Property SVGButtonImage As SVGButtonImage
    Get
      Return m_SVGButtonImage
    End Get
    Set(value As SVGButtonImage)
      m_SVGButtonImage = value
      SVGImages.ApplySVGButtonImage(DXCheckButton.ImageOptions, m_SVGButtonImage, 16)
      SVGImages.ApplySVGButtonImage(DXSimpleButton.ImageOptions, m_SVGButtonImage, 16)
    End Set
  End Property

  Public Property [Checked]() As Boolean
    Get
      Return m_Checked
    End Get
    Set(ByVal value As Boolean)
      ' Only a real change refreshes the buttons.
      If value <> m_Checked Then
        m_Checked = value
        UpdateControl()
      End If
    End Set
  End Property

  Public Property Tooltip() As String
    Get
      Return DXSimpleButton.ToolTip
    End Get
    Set(ByVal value As String)
      DXSimpleButton.ToolTip = value
      DXCheckButton.ToolTip = value
    End Set
  End Property

  Public ReadOnly Property DropDownMenu() As DevExpress.Utils.Menu.DXPopupMenu
    Get
      Return m_PopupMenu
    End Get
  End Property

  Public Sub UpdateControl()
    Try
      m_PreventEvents = True

      DXCheckButton.Visible = m_Checked
      DXSimpleButton.Visible = Not m_Checked

      ' The check button's own state mirrors m_Checked so it draws pressed while it is shown.
      DXCheckButton.Checked = m_Checked
    Finally
      m_PreventEvents = False
    End Try

  End Sub

#End Region

#Region " Private Interface "

  Private Sub ButtonClick(ByVal sender As Object, ByVal e As EventArgs) Handles DXCheckButton.Click, DXSimpleButton.Click
    m_PreventEvents = True

    Try
      ' The event is raised before the item count is checked, so subscribers can populate
      ' DropDownMenu just in time for this click.
      RaiseEvent ShowDropDownControl(Me, New System.EventArgs)

      Dim c As System.Windows.Forms.Control = CType(sender, System.Windows.Forms.Control)

      If m_PopupMenu.Items.Count > 0 Then
        ' The point is relative to the clicked button, so the menu's top-left corner sits at the
        ' button's bottom-left edge.
        m_PopupMenu.ShowPopup(c, New System.Drawing.Point(0, c.Height))
      End If
    Finally
      m_PreventEvents = False
    End Try
  End Sub

  ''' <summary>
  ''' Reverts the toggle a click would cause, so the check button's state changes only through the
  ''' Checked property.
  ''' </summary>
  Private Sub DXCheckButton_CheckedChanged(sender As Object, e As EventArgs) Handles DXCheckButton.CheckedChanged
    m_PreventEvents = False
    DXCheckButton.Checked = m_Checked
    m_PreventEvents = True
  End Sub

#End Region

End Class
