' User control pairing a check state with a drop-down button: clicking the button toggles the
' state, and while checked the button's image is redrawn over a filled background. Both Image and
' Checked feed UpdateImage, which builds a composite bitmap from the stored image and the current
' state. The drop-down shows a DXPopupMenu exposed through DropDownMenu, and the control relays
' drop-down and check changes as its own events with itself as sender.
Imports DevExpress.Utils.DPI
Imports DevExpress.Utils.Menu
Imports DevExpress.XtraEditors

Public Class PalSplitCheckButton

    Public Event CheckedChanged(ByVal sender As Object, ByVal e As EventArgs)

    Public Event ShowDropDownControl(ByVal sender As Object, ByVal e As EventArgs)

    Private m_PopupMenu As DXPopupMenu

    Private m_Checked As Boolean

    Public Sub New()
        'This call is needed for the designer
        InitializeComponent()

        'populate the dropdown menu //
        If Not Me.DesignMode Then
            ' The popup menu is only created outside design mode, so DropDownMenu returns Nothing
            ' in the designer.
            m_PopupMenu = New DXPopupMenu()
            DDButton.DropDownControl = m_PopupMenu
        End If
    End Sub

#Region "Properties"

    Private m_Image As Image
    Private m_ColoredImage As Image
    Public Property Image As Image
        Get
            Return m_Image
        End Get
        Set(value As Image)
            m_Image = value
            UpdateImage()
        End Set
    End Property

    ''' <summary>
    ''' Does nothing while no image is set. Otherwise the new composite is assigned to the button
    ''' before the previous one is disposed, so the button is never left holding a disposed image.
    ''' </summary>
    Private Sub UpdateImage()
        If m_Image IsNot Nothing Then
            Dim coloredImage As New Bitmap(m_Image.Width, m_Image.Height)
            Using g As Graphics = Graphics.FromImage(coloredImage)
                Using greenBrush As New SolidBrush(Color.FromArgb(161, 208, 247))
                    Dim r = New Rectangle(0, 0, m_Image.Width, m_Image.Height)
                    If m_Checked Then
                        g.FillRectangle(greenBrush, r)
                    End If
                    g.DrawImage(m_Image, r)
                End Using
            End Using
            Dim previousImage As Image = m_ColoredImage
            m_ColoredImage = coloredImage
            Me.DDButton.ImageOptions.Image = coloredImage
            If previousImage IsNot Nothing Then previousImage.Dispose()
        End If
    End Sub

    Public Property [Checked] As Boolean
        Get
            Return m_Checked
        End Get
        Set(value As Boolean)
            ' Setting the same value again redraws nothing and raises no event.
            If value <> m_Checked Then
                m_Checked = value
                UpdateImage()
                RaiseEvent CheckedChanged(Me, New EventArgs())
            End If
        End Set
    End Property

    Public ReadOnly Property DropDownMenu As DXPopupMenu
        Get
            Return m_PopupMenu
        End Get
    End Property

#End Region

    Private Sub CheckButton_CheckedChanged(sender As Object, e As EventArgs) Handles CheckButton.CheckedChanged
        RaiseEvent CheckedChanged(Me, e)
    End Sub

    Private Sub DDButton_Click(sender As Object, e As EventArgs) Handles DDButton.ShowDropDownControl
        RaiseEvent ShowDropDownControl(Me, e)
    End Sub

    ''' <summary>
    ''' A click toggles the field directly, so CheckedChanged is raised on every click without the
    ''' equality check used by the Checked setter.
    ''' </summary>
    Private Sub DDButton_Click_1(sender As Object, e As EventArgs) Handles DDButton.Click
        m_Checked = Not m_Checked
        UpdateImage()
        RaiseEvent CheckedChanged(Me, e)
    End Sub

    Private Sub DDButton_KeyPress(sender As Object, e As KeyPressEventArgs) Handles DDButton.KeyPress
        ' Pressing Space opens the drop-down menu.
        If e.KeyChar = Chr(Keys.Space) Then
            DDButton.ShowDropDown()
        End If
    End Sub
End Class
