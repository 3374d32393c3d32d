' Implements a dialog that previews an SVG image as DevExpress buttons at a chosen base size and
' at 100, 150, 200 and 250 percent scale. The user picks either a built-in button image or, at
' combo index 0, an image loaded from disk, which is the Heart image until a file is opened. Every
' control change funnels into UpdateWindow, which redraws all the previews. The m_PreventEvents
' flag suppresses the change handlers while code sets controls itself, so refreshes do not run
' halfway through a setup.
Imports System.IO
Imports DevExpress.Utils
Imports DevExpress.Utils.Svg
Imports DevExpress.XtraEditors

Public Class SVGPreviewDialog
    Inherits GalvatorDialog


    Private m_Context As WinFormsProductContext
    Private m_LoadedSVGImage As SvgImage
    Private m_DisplayedSVGImage As SvgImage

    ''' <summary>
    ''' While True, the two SelectedIndexChanged handlers return without refreshing.
    ''' </summary>
    Private m_PreventEvents As Boolean = False
    Private m_ParentWindow As IWin32Window

    Public Enum BaseImageSize
        Base16x16
        Base32x32
        Base32x48
    End Enum


    Public Sub New(p_Context As WinFormsProductContext, p_ParentWindow As IWin32Window)
        MyBase.New(p_Context)

        m_Context = p_Context
        m_ParentWindow = p_ParentWindow

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        m_PreventEvents = True

        ' Setting the size raises the radio's change event, which is suppressed here because no
        ' image has been assigned yet.
        BaseSize = BaseImageSize.Base32x32
        m_LoadedSVGImage = SVGImages.GetButtonImage(SVGButtonImage.Heart)

        m_PreventEvents = False

        'Make the 32x32 and 32x48 images overlay the top of the 16x16:
        DXPanel32x32.Location = DXPanel16x16.Location
        DXPanel32x48.Location = DXPanel16x16.Location


        ' The combo's item order is the enum's value order, because UpdateWindow converts the
        ' selected index straight back to the enum.
        Dim l_AllSVGImages = [Enum].GetValues(GetType(SVGButtonImage))
        For Each l_SVG As SVGButtonImage In l_AllSVGImages
            DXComboSVGs.Properties.Items.Add(l_SVG.ToString)
        Next
        DXComboSVGs.SelectedIndex = 0

        ' This explicit refresh makes sure the previews are drawn even if the combo assignment
        ' above raised no event.
        UpdateWindow()

    End Sub

    Private Sub UpdateWindow()
        m_PreventEvents = True

        Dim l_Index As Integer = DXComboSVGs.SelectedIndex
        ' The index is converted directly to the enum, so index 0 always means the loaded image,
        ' not that enum member's fixed image.
        Dim l_SVGImage As SVGButtonImage = l_Index

        If l_SVGImage = 0 Then
            'Use the temp loaded image:
            m_DisplayedSVGImage = m_LoadedSVGImage
        Else
            'Use the fixed image:
            m_DisplayedSVGImage = SVGImages.GetButtonImage(l_SVGImage)
        End If


        Dim l_ImageSize As BaseImageSize = Me.BaseSize
        ' The three panels share one location, so exactly one of them shows.
        DXPanel16x16.Visible = (l_ImageSize = BaseImageSize.Base16x16)
        DXPanel32x32.Visible = (l_ImageSize = BaseImageSize.Base32x32)
        DXPanel32x48.Visible = (l_ImageSize = BaseImageSize.Base32x48)

        PictureEdit1.SvgImage = m_DisplayedSVGImage

        Select Case l_ImageSize
            Case BaseImageSize.Base16x16
                PictureEdit1.SvgImageSize = New Size(16, 16)

                ' Sizes are the base size times 1, 1.5, 2 and 2.5. For example, 16 becomes 16, 24,
                ' 32 and 40.
                ConfigureButton(DXButton16BaseDPI100, 16, 16)
                ConfigureButton(DXButton16BaseDPI150, 24, 24)
                ConfigureButton(DXButton16BaseDPI200, 32, 32)
                ConfigureButton(DXButton16BaseDPI250, 40, 40)

            Case BaseImageSize.Base32x32
                PictureEdit1.SvgImageSize = New Size(32, 32)
                ConfigureButton(DXButton32BaseDPI100, 32, 32)
                ConfigureButton(DXButton32BaseDPI150, 48, 48)
                ConfigureButton(DXButton32BaseDPI200, 64, 64)
                ConfigureButton(DXButton32BaseDPI250, 80, 80)

            Case BaseImageSize.Base32x48
                PictureEdit1.SvgImageSize = New Size(48, 48)

                ' The base size is 32 wide by 48 tall, so 150 percent gives 48 by 72.
                ConfigureButton(DXButtonXBaseDPI100, 32, 48)
                ConfigureButton(DXButtonXBaseDPI150, 48, 72)
                ConfigureButton(DXButtonXBaseDPI200, 64, 96)
                ConfigureButton(DXButtonXBaseDPI250, 80, 120)

        End Select


        m_PreventEvents = False

    End Sub

    Private Sub ConfigureButton(p_Button As SimpleButton, p_XSize As Integer, p_YSize As Integer)
        p_Button.ImageOptions.SvgImageColorizationMode = SvgImageColorizationMode.Full
        p_Button.ImageOptions.SvgImage = m_DisplayedSVGImage
        p_Button.ImageOptions.SvgImageSize = New Size(p_XSize, p_YSize)
        p_Button.ImageOptions.Location = ImageLocation.MiddleCenter
    End Sub

    Private Sub RadioBaseImageSize_SelectedIndexChanged(sender As Object, e As EventArgs) Handles RadioBaseImageSize.SelectedIndexChanged
        If m_PreventEvents Then
            Exit Sub
        End If

        UpdateWindow()
    End Sub

    Public Property BaseSize As BaseImageSize
        Get
            ' The radio items must be ordered 16x16, 32x32, 32x48 to match the enum values.
            Return RadioBaseImageSize.SelectedIndex
        End Get
        Set(value As BaseImageSize)
            RadioBaseImageSize.SelectedIndex = value
        End Set
    End Property

    Private Sub LoadSVGFromDisk_Click(sender As Object, e As EventArgs) Handles LoadSVGFromDisk.Click
        ' This blocks the combo handler when index 0 is set below, so one refresh runs at the end
        ' with the new image.
        m_PreventEvents = True

        Try

            Dim l_FileName As String
            Using l_Dialog = New OpenFileDialog

                l_Dialog.Title = "Open SVG File for Preview"
                l_Dialog.AddExtension = True
                l_Dialog.Filter = "SVG File|*.SVG"

                ' Exit Sub still runs the Finally block, but it skips the final refresh, so a
                ' cancel leaves the display unchanged.
                If l_Dialog.ShowDialog(m_ParentWindow) <> DialogResult.OK Then
                    'Bail, the user hit cancel.
                    Exit Sub
                End If

                l_FileName = l_Dialog.FileName
            End Using

            ' If loading throws, the previous loaded image is kept and the refresh below redraws
            ' it.
            m_LoadedSVGImage = SvgImage.FromFile(l_FileName)
            DXComboSVGs.SelectedIndex = 0


        Catch l_Exception As Exception
            m_Context.DisplayAppException(l_Exception, "Unable to open SVG file.", False)
        Finally
            m_PreventEvents = False
        End Try


        UpdateWindow()

    End Sub

    Private Sub DXComboSVGs_SelectedIndexChanged(sender As Object, e As EventArgs) Handles DXComboSVGs.SelectedIndexChanged
        If m_PreventEvents Then
            Exit Sub
        End If

        UpdateWindow()

    End Sub
End Class
