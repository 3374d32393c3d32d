Imports System.ComponentModel
Imports DevExpress.XtraEditors
Imports DevExpress.Utils.Svg
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraTab
Imports DevExpress.Utils
Imports Galvator.DT.Core
Public Class AboutDialog
    Inherits GalvatorForm

    ''' <summary>
    ''' Runs only the designer setup, so every label keeps its designer text; the product-driven
    ''' filling happens only in the other constructor.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub


    Public Sub New(p_Context As WinFormsProductContext)
        ' The base form gets the context first; everything below reads product, version and
        ' license through the inherited Context.
        MyBase.New(p_Context)

        InitializeComponent()

        ' Localize the title
        Text = Localizer.WindowCaption(Nothing, Nothing, Nothing, Nothing)

        ' A fixed size with no minimize, maximize or close box leaves the two buttons as the
        ' intended ways to dismiss the dialog.
        FormBorderStyle = FormBorderStyle.FixedSingle
        MinimizeBox = False
        MaximizeBox = False
        CloseBox = False
        ' Buttons
        AcceptButton = ButtonOK
        ' With ButtonOK as both accept and cancel button, Enter and Esc both run ButtonOK_Click,
        ' which records DialogClosed.
        CancelButton = ButtonOK

        ' Slap the background on the TLP
        TLPMain.BackColor = Color.Transparent

        ' Scale the table layout panel for high DPI settings so that its place in its parent container is correct.
        CorrectTableLayoutPanelforDPIScaling(TLPMain)

        ' Find gradient colors on DXRootPanel Guide
        ' https://documentation.devexpress.com/WindowsForms/17333/Visual-Elements/DXRootPanel/Guide

        ' Add a gradient to the otherwise flat white background
        With DXPanelMain
            .Appearance.BackColor = Color.White
            ' The vertical gradient runs from white at the top to this second color at the bottom.
            .Appearance.BackColor2 = Color.FromArgb(37, 169, 224)
            .Appearance.GradientMode = Drawing2D.LinearGradientMode.Vertical
            ' Without UseBackColor the appearance colors set above would not be applied.
            .Appearance.Options.UseBackColor = True
        End With

        ' Grab information to fill in the dialog
        ' Version string of major.minor.revision
        Dim ProductName As Product = Context.Product
        Dim l As Language = Context.Language
        Dim Version As ProductVersion = Context.Version
        ' Major 8, Minor 2, Revision 1 gives "8.2.1"; the build number is not part of it and is
        ' added separately below.
        Dim VersionString As String = String.Format("{0}.{1}.{2}", Version.Major, Version.Minor, Version.Revision)
        Dim ProductLicense As ProductLicense = Context.License
        ' Both plain trials and book trials count as trial, so they share the trial layout.
        Dim IsTrialLicense As Boolean = ProductLicense.LicenseType = ProductLicenseType.Trial Or ProductLicense.LicenseType = ProductLicenseType.BookTrial
        Dim IsStudentLicense As Boolean = ProductLicense.LicenseType = ProductLicenseType.StudentPaid

        ' Background image
        TLPMain.BackgroundImage = GetBackgroundImage(ProductName)
        ' For a product with no background resource, GetBackgroundImage returns Nothing and no
        ' image is drawn.
        TLPMain.BackgroundImageLayout = ImageLayout.Stretch

        ' Text
        PalTLPLabelProductName.Text = Context.FullProductName(ProductLicense.Edition)
        PalTLPLabelProductDescription.Text = ProductInfo.ProductDescription(Context.Product, l)

        Dim BuildString As String = Version.Build.ToString
        ' Build 1234 with branch "beta" gives "1234, beta"; a blank or whitespace branch leaves
        ' just "1234".
        If Not String.IsNullOrWhiteSpace(Version.Branch) Then
            BuildString &= ", " & Version.Branch
        End If
        PalTLPLabelProductVersion.Text = Localizer.ControlText(PalTLPLabelProductVersion, Nothing, VersionString, BuildString, Nothing, Nothing)

        Select Case ProductLicense.Edition
            Case ProductEdition.PrisalinEduFaculty, ProductEdition.PrisalinEduAcademic, ProductEdition.PrisalinEduStudent
                PalTLPLabelProductEditionOrCopyrightNote.Text = p_Context.Copyright
                PalTLPLabelCopyrightNote.Text = ""
            Case Else
                PalTLPLabelProductEditionOrCopyrightNote.Text = ProductInfo.EditionName(ProductLicense.Edition, l)
                PalTLPLabelCopyrightNote.Text = p_Context.Copyright
        End Select

        PalTLPLabelLicenseRegisteredUser.Text = Context.RegisteredUser
        PalTLPLabelLicenseRegisteredCompany.Text = Context.RegisteredCompany
        PalTextLicenseSN.Text = ProductLicense.SerialNumber
        ' Only Cryptlex licenses count as floating, and that only changes which serial-number
        ' caption is used.
        Dim IsFloatingLicense As Boolean = (ProductLicense.System = LicenseSystem.Cryptlex)

        ' Hide certain fields when in trial
        PalTLPLabelLicenseRegisteredUserCaption.Visible = Not IsTrialLicense
        PalTLPLabelLicenseRegisteredUser.Visible = Not IsTrialLicense
        PalTLPLabelLicenseRegisteredCompanyCaption.Visible = Not IsTrialLicense
        PalTLPLabelLicenseRegisteredCompany.Visible = Not IsTrialLicense
        PalTLPLabelLicenseSNCaption.Visible = Not IsTrialLicense
        PalTextLicenseSN.Visible = Not IsTrialLicense
        PalTLPLabelTrialMessage.Visible = IsTrialLicense
        PalTLPLabelDaysUntilExpirationCaption.Visible = IsTrialLicense
        PalTLPLabelDaysUntilExpiration.Visible = IsTrialLicense

        ' Localize the UI, if required.
        Localizer.SetControlText(PalTLPLabelLicenseRegisteredUserCaption, Nothing, Nothing, Nothing, Nothing, Nothing)
        Localizer.SetControlText(PalTLPLabelLicenseRegisteredCompanyCaption, Nothing, Nothing, Nothing, Nothing, Nothing)
        Localizer.SetControlText(PalTLPLabelLicenseSNCaption, If(IsFloatingLicense, "Cryptlex", Nothing), Nothing, Nothing, Nothing, Nothing)
        Localizer.SetControlText(PalTLPLabelDaysUntilExpirationCaption, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' N0 formats the day count with group separators and no decimals. The text is set even
        ' when the label is hidden.
        Localizer.SetControlText(PalTLPLabelDaysUntilExpiration, Nothing, ProductLicense.DaysUntilLicenseExpiration.ToString("N0"), Nothing, Nothing, Nothing)
        Localizer.SetControlText(ButtonLicenseManager, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Format the Trial Message with the customized book name
        PalTLPLabelTrialMessage.Text = GetTrialMessage(ProductName, ProductLicense)

        ' The header and the OK button take the "Trial" or "Paid" variant of their localized text.
        If IsTrialLicense Then
            Localizer.SetControlText(PalTLPLabelLicenseHeader, "Trial", Nothing, Nothing, Nothing, Nothing)
            Localizer.SetControlText(ButtonOK, "Trial", Nothing, Nothing, Nothing, Nothing)
        Else
            Localizer.SetControlText(PalTLPLabelLicenseHeader, "Paid", Nothing, Nothing, Nothing, Nothing)
            Localizer.SetControlText(ButtonOK, "Paid", Nothing, Nothing, Nothing, Nothing)
        End If

        ' Only StudentPaid licenses get the "Student" warning text; every other type, trials
        ' included, gets "NonStudent".
        If IsStudentLicense Then
            Localizer.SetControlText(PalTLPLabelCopyrightWarning, "Student", Nothing, Nothing, Nothing, Nothing)
        Else
            Localizer.SetControlText(PalTLPLabelCopyrightWarning, "NonStudent", Nothing, Nothing, Nothing, Nothing)
        End If

    End Sub

    ''' <summary>
    ''' Picks the localized trial message by license type and then by product; book trials also pass
    ''' the license's customized name into the text.
    ''' </summary>
    Private Function GetTrialMessage(p_Product As Product, p_ProductLicense As ProductLicense) As String
        Select Case p_ProductLicense.LicenseType
            Case ProductLicenseType.Trial
                Select Case p_Product
                    Case Product.Risk : Return Localizer.ControlText(PalTLPLabelTrialMessage, "AtRISKTrial", Nothing, Nothing, Nothing, Nothing)
                    Case Product.Evolver : Return Localizer.ControlText(PalTLPLabelTrialMessage, "Evolver", Nothing, Nothing, Nothing, Nothing)
                    Case Else : Throw New NotImplementedException("Product")
                End Select
            Case ProductLicenseType.BookTrial
                Select Case p_Product
                    Case Product.Risk : Return Localizer.ControlText(PalTLPLabelTrialMessage, "AtRISKBook", p_ProductLicense.CustomizedName, Nothing, Nothing, Nothing)
                    Case Product.Evolver : Return Localizer.ControlText(PalTLPLabelTrialMessage, "EvolverBook", p_ProductLicense.CustomizedName, Nothing, Nothing, Nothing)
                    Case Else : Throw New NotImplementedException("Product")
                End Select
        End Select
        ' Non-trial license types reach this line and get Nothing; the label is hidden for them
        ' anyway.
        Return Nothing
    End Function


    ''' <summary>
    ''' Maps the product to its about-box background resource; any other product gets Nothing.
    ''' </summary>
    Private Function GetBackgroundImage(ByVal p_Product As Product) As Image
        ' Configure the background image based on the p_Product
        Select Case p_Product
            Case Product.Risk : Return My.Resources.AboutAtRiskBackground
            Case Product.Evolver : Return My.Resources.AboutEvolverBackground
            Case Else : Return Nothing
        End Select
    End Function

    ''' <summary>
    ''' Turns a picture edit into a clickable image link whose address is kept in Tag, so the shared
    ''' click handler can read it from the sender.
    ''' </summary>
    Private Sub ApplyDefaultsToPictureEdit(p_PicEdit As PictureEdit, p_SizeMode As PictureSizeMode, p_Image As SvgImage, p_ImageLink As String)
        With p_PicEdit
            .Tag = p_ImageLink
            .BorderStyle = BorderStyles.NoBorder
            .BackColor = Color.Transparent
            .Cursor = Cursors.Hand
            .SvgImage = p_Image
            .Properties.SizeMode = p_SizeMode
            .Properties.PictureAlignment = ContentAlignment.TopLeft
            .Properties.PictureInterpolationMode = Drawing2D.InterpolationMode.High
            ' The size is scaled from its current value, so 32x32 at a factor of 1.5 becomes
            ' 48x48; calling this twice on one control scales it twice.
            .Size = New Size(CInt(.Width * DPIScaleFactor), CInt(.Height * DPIScaleFactor))
            AddHandler .Click, Sub(sender As Object, e As EventArgs)
                                   Dim pic As PictureEdit = DirectCast(sender, PictureEdit)
                                   ' With no Tag, a default address from WebUtil.GetHTTP is used.
                                   ' Anything that is not a well-formed absolute URI is silently
                                   ' ignored instead of being opened.
                                   Dim webToLoad As String = If(pic.Tag Is Nothing, WebUtil.GetHTTP(GalvatorHTTP.None, Language.None, False), pic.Tag.ToString())
                                   If Uri.IsWellFormedUriString(webToLoad, UriKind.Absolute) Then
                                       System.Diagnostics.Process.Start(webToLoad)
                                   End If
                               End Sub
        End With
    End Sub
    Public Function DisplayDialog() As AboutDialogResult
        Dim ContainingForm As Form = Me
        ' Before we display a modal dialog, scale it for any high-dpi monitor settings.
        WinFormUtil.ScaleControlsForHighDPI(ContainingForm, DPIScaleFactor)
        Context.DisplayModalDialog(Me, Nothing, Nothing)

        ' If the form closes without either button, m_CloseResult still holds the enum's default
        ' value.
        Return m_CloseResult
    End Function

    ''' <summary>
    ''' Set by the button handlers just before Close, and read by DisplayDialog after the modal call
    ''' returns.
    ''' </summary>
    Private m_CloseResult As AboutDialogResult
    Private Sub ButtonOK_Click(sender As Object, e As EventArgs) Handles ButtonOK.Click
        m_CloseResult = AboutDialogResult.DialogClosed
        Close()
    End Sub

    Private Sub ButtonLicenseManager_Click(sender As Object, e As EventArgs) Handles ButtonLicenseManager.Click
        m_CloseResult = AboutDialogResult.DisplayLicenseManager
        Close()
    End Sub

    Protected Overrides Sub OnShown(e As EventArgs)
        MyBase.OnShown(e)

        ' Fix constant form size
        Dim dHeight As Integer = DXPanelMain.PreferredSize.Height - DXPanelMain.Height
        If dHeight > 0 Then
            Height += dHeight
        End If
    End Sub
End Class
