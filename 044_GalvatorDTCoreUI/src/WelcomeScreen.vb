' Builds and runs a startup dialog with recent-file links, resource links, a "show at startup"
' check box, and banner images for the current product and language. The constructor gets bundled
' images and their link URLs from the Get* helpers and tests whether a host can be reached. It
' then either fills the image slider with the bundled banners, or shows a loading image while an
' embedded browser loads online content. The host fills the dialog through UpdateDialogState and
' hears about user actions only through the ShowAtStartupChecked and SelectedLinkClick events. The
' shared m_PreventEvents flag stops those events and the slider/pager cross-updates while the code
' itself is changing control state.
Imports DevExpress.Utils
Imports DevExpress.Utils.Svg
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports Galvator.DT.Core
Imports System.IO
Imports System.Net

Public Class WelcomeScreen
    Inherits Galvator.DT.CoreUI.GalvatorForm
    Implements IWelcomeScreen

    ''' <summary>
    ''' Upper bounds of the per-index loops in UpdateDialogState; each must match the count of
    ''' designer labels named DXHLabelRecentFileN or DXHLabelResourceN.
    ''' </summary>
    Public Const MAX_RECENT_FILES As Integer = 5
    Public Const MAX_RESOURCES As Integer = 3
    ''' <summary>
    ''' Pairs a banner bitmap with the URL that a click on it should raise; the slider and picture
    ''' edits keep the URL in their Tag.
    ''' </summary>
    Private Structure ImageURLPair
        Public Sub New(p_Image As Bitmap, p_URL As String)
            _Image = p_Image
            _URL = p_URL
        End Sub
        Private _Image As Bitmap
        Private _URL As String
        Public ReadOnly Property Image As Bitmap
            Get
                Return _Image
            End Get
        End Property
        Public ReadOnly Property URL As String
            Get
                Return _URL
            End Get
        End Property
    End Structure
    Public Event ShowAtStartupChecked As IWelcomeScreen.ShowAtStartupCheckedEventHandler Implements IWelcomeScreen.ShowAtStartupChecked
    Public Event SelectedLinkClick As IWelcomeScreen.SelectedLinkClickEventHandler Implements IWelcomeScreen.SelectedLinkClick
    ''' <summary>
    ''' Set while the code itself changes the check box, the pager or the slider. While set,
    ''' UpdateDialogState does nothing, the check-box handler does not raise ShowAtStartupChecked,
    ''' and the pager handler does not move the slider back.
    ''' </summary>
    Private m_PreventEvents As Boolean = False
    Public Sub New()
        MyBase.New()
        '
        'This call is required by the Windows Form Designer.
        '
        InitializeComponent()
    End Sub
    ''' <summary>
    ''' The order matters: InitializeComponent must run before any designer control is touched, and
    ''' the image/URL pairs are computed before the online/offline branch. That way the offline
    ''' banners are always available as fallbacks.
    ''' </summary>
    Public Sub New(p_Context As WinFormsProductContext)
        MyBase.New(p_Context)
        InitializeComponent()

        Dim language As Galvator.DT.Core.Language = Context.Language
        Dim product As Galvator.DT.Core.Product = Context.Product

        Dim testNews As Boolean = Context.UseTestNews

        Dim l_LogoImg As SvgImage = GetLogoImage(product)
        Dim l_ImgURLPairTopBanner = GetTopBannerImageUrl(product, language)
        Dim l_SliderImgUrlList = GetSliderImageUrlList(product, language)
        Dim l_ImgURLPairLeftOffline = GetLeftOfflineImageUrl(product, language)
        Dim l_ImgURLPairRightOffline = GetRightOfflineImageUrl(product, language)

        ' The WelcomeBannerImage template takes the lowercased product name as {0} and a side
        ' index as {1}: "1" for the left image, "2" for the right.
        Dim l_Online_lImgURLPairLeft As String = String.Format(WebUtil.GetHTTP(Core.GalvatorHTTP.WelcomeBannerImage, language, testNews), product.ToString.ToLower, "1")
        Dim l_Online_lImgURLPairRight As String = String.Format(WebUtil.GetHTTP(Core.GalvatorHTTP.WelcomeBannerImage, language, testNews), product.ToString.ToLower, "2")
        ' Both HTML templates take the lowercased product name and the major part of
        ' Context.Version. Only the _OnLine variant is used below, for the browser and again in
        ' DocumentCompleted.
        Dim l_WebBrowserHTTP = String.Format(WebUtil.GetHTTP(Core.GalvatorHTTP.WelcomeScreenHTML, language, testNews), product.ToString.ToLower, Context.Version.Major.ToString())
        Dim l_WebBrowserHTTP_OnLine = String.Format(WebUtil.GetHTTP(Core.GalvatorHTTP.WelcomeScreenHTML_OnLine, language, testNews), product.ToString.ToLower, Context.Version.Major.ToString())
        ' Reachability probe target; it is given a 1000 ms timeout in the check below.
        Dim l_testIP = "http://8.8.8.8"

        ' These offline link URLs are handed on as the "online image link" arguments, so that the
        ' Bitmap overload of ApplyDefaultsToPictureEdit sees both optional values as non-null and
        ' sets an error image.
        Dim l_OfflineImageLinkLeft = l_ImgURLPairLeftOffline.URL
        Dim l_OfflineImageLinkRight = l_ImgURLPairRightOffline.URL

        ' Fixed, non-resizable dialog whose window icon is the product logo from GetLogoImage.
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.MinimizeBox = False
        Me.MaximizeBox = False
        Me.IconOptions.SvgImage = l_LogoImg
        Me.AutoApplyAcceleratorKeyToControls = False

        ' Wires every recent-file and resource label once, here. UpdateDialogState only changes
        ' their text and visibility later, so the click handler is never attached twice.
        ApplyDefaultsToHyperlinkLabelControl(DXHLabelRecentFile1)
        ApplyDefaultsToHyperlinkLabelControl(DXHLabelRecentFile2)
        ApplyDefaultsToHyperlinkLabelControl(DXHLabelRecentFile3)
        ApplyDefaultsToHyperlinkLabelControl(DXHLabelRecentFile4)
        ApplyDefaultsToHyperlinkLabelControl(DXHLabelRecentFile5)
        ApplyDefaultsToHyperlinkLabelControl(DXHLabelResource1)
        ApplyDefaultsToHyperlinkLabelControl(DXHLabelResource2)
        ApplyDefaultsToHyperlinkLabelControl(DXHLabelResource3)

        ' On Windows Server skip WebBrowserDynamicContent
        If Not OSUtil.IsWindowsServer AndAlso WebUtil.IsReachableWebHost(l_testIP, 1000) Then
            'with connection to internet

            l_SliderImgUrlList = GetSliderImageUrlList(product, language, True)
            ' Count is read once when the loop starts, and each pass removes index 0, so the loop
            ' empties the pager. In online mode the slider holds only the loading image, so the
            ' pager has nothing to page.
            For i As Integer = 1 To DXRadioGroupSliderPager.Properties.Items.Count
                DXRadioGroupSliderPager.Properties.Items.RemoveAt(0)
            Next
            ' Setting Url starts navigation. When loading finishes,
            ' WebBrowserDynamicContent_DocumentCompleted swaps the browser in for the slider
            ' panel.
            WebBrowserDynamicContent.Url = New Uri(l_WebBrowserHTTP_OnLine)

        End If
        ' Gets either the four bundled banners or, in online mode, the single loading image chosen
        ' above.
        ApplyDefaultsToImageSlider(DXImageSliderBanner, l_SliderImgUrlList)

        ' The top banner comes from an SvgImage, so this call resolves to the SvgImage overload,
        ' which has no error-image handling.
        ApplyDefaultsToPictureEdit(DXPictureEditLogo, PictureSizeMode.Stretch, l_ImgURLPairTopBanner.Image, l_ImgURLPairTopBanner.URL)
        ' The left and right pictures use the Bitmap overload with both optional arguments, so
        ' their bundled offline bitmap also becomes the error image.
        ApplyDefaultsToPictureEdit(DXPictureEditLeft, PictureSizeMode.Stretch, l_ImgURLPairLeftOffline.Image, l_ImgURLPairLeftOffline.URL, l_Online_lImgURLPairLeft, l_OfflineImageLinkLeft)
        ApplyDefaultsToPictureEdit(DXPictureEditRight, PictureSizeMode.Stretch, l_ImgURLPairRightOffline.Image, l_ImgURLPairRightOffline.URL, l_Online_lImgURLPairRight, l_OfflineImageLinkRight)

        ' Unchecked at construction; the real value comes later through UpdateDialogState, which
        ' holds m_PreventEvents so that this handler stays silent.
        With DXCheckShowAtStartUp
            .Checked = False
            ' Passes the new checked state to the host on each user toggle, but not while the code
            ' itself sets Checked.
            AddHandler .CheckedChanged, Sub(s, e)
                                            If Not m_PreventEvents Then
                                                RaiseEvent ShowAtStartupChecked(.Checked)
                                            End If
                                        End Sub
        End With

        ' Skinned with a transparent background so it can sit over the slider panel; the timer
        ' below shows it only while the mouse is over that panel.
        With DXRadioGroupSliderPager
            .LookAndFeel.UseDefaultLookAndFeel = False
            .LookAndFeel.Style = DevExpress.LookAndFeel.LookAndFeelStyle.Skin
            .LookAndFeel.SetSkinStyle(DevExpress.LookAndFeel.SkinStyle.Office2016Colorful)
            .Properties.Appearance.BackColor = Color.Transparent
            .Properties.Appearance.BackColor2 = Color.Transparent
            .Properties.Appearance.Options.UseBackColor = True
            ' Pager to slider: jumps to the selected image without animation. The reverse
            ' direction is set in the slider's CurrentImageIndexChanged handler under
            ' m_PreventEvents, so the two handlers do not call each other in a loop.
            AddHandler .SelectedIndexChanged, Sub(s, e)
                                                  If Not m_PreventEvents Then
                                                      DXImageSliderBanner.SetCurrentImageIndex(.SelectedIndex, False)
                                                  End If
                                              End Sub
        End With

        ' Polls every 500 ms instead of relying on mouse enter/leave events, because child
        ' controls covering the panel would hide those events from it.
        With TimerImageSlider
            .Interval = 500
            .Enabled = True
            AddHandler .Tick, Sub(s, e)
                                  ' Converts the screen cursor position into panel coordinates and
                                  ' tests it against the panel's client area. A cursor over a
                                  ' child of the panel still counts as inside.
                                  Dim l_IsMouseOverPanel As Boolean = PanelImageSlider.ClientRectangle.Contains(PanelImageSlider.PointToClient(Cursor.Position))
                                  DXRadioGroupSliderPager.Visible = l_IsMouseOverPanel
                                  ' Stops auto-sliding while hovering so the user can page by
                                  ' hand, and resumes forward sliding when the cursor leaves.
                                  DXImageSliderBanner.AutoSlide = If(l_IsMouseOverPanel, AutoSlide.None, AutoSlide.Forward)
                              End Sub
            .Start()
        End With

        Me.Text = Localizer.WindowCaption(Nothing, Nothing, Nothing, Nothing)
        Localizer.SetControlText(DXLabelRecentFiles, Nothing, Nothing, Nothing, Nothing, Nothing)
        Localizer.SetControlText(DXLabelResources, Nothing, Nothing, Nothing, Nothing, Nothing)
        Localizer.SetControlText(DXCheckShowAtStartUp, Nothing, Nothing, Nothing, Nothing, Nothing)

    End Sub

    ''' <summary>
    ''' Reads and writes the recent-files header text directly. A blank title keeps the header
    ''' hidden in UpdateDialogState even when there are files.
    ''' </summary>
    Public Property RecentFilesTitle As String Implements IWelcomeScreen.RecentFilesTitle
        Get
            Return DXLabelRecentFiles.Text
        End Get
        Set(value As String)
            DXLabelRecentFiles.Text = value
        End Set
    End Property

    ''' <summary>
    ''' Same as RecentFilesTitle, for the resources header label.
    ''' </summary>
    Public Property ResourcesTitle As String Implements IWelcomeScreen.ResourcesTitle
        Get
            Return DXLabelResources.Text
        End Get
        Set(value As String)
            DXLabelResources.Text = value
        End Set
    End Property

    ''' <summary>
    ''' Rebuilds the visible lists from the host's data. Recent files go in the first
    ''' MAX_RECENT_FILES labels and resources in the first MAX_RESOURCES labels; extra items are
    ''' ignored and unused labels are hidden. For example, 2 recent files leave labels 1 and 2
    ''' visible and labels 3 to 5 hidden. Null or empty sequences hide every label of that group.
    ''' </summary>
    Public Sub UpdateDialogState(p_RecentFiles As IEnumerable(Of String), p_Resources As IEnumerable(Of String), p_ShowAtStartup As Boolean) Implements IWelcomeScreen.UpdateDialogState
        ' Skipped entirely if it is called again while a state change of this class is already in
        ' progress. Finally clears the flag even if a label lookup or cast throws.
        If Not m_PreventEvents Then
            Try
                m_PreventEvents = True
                Dim l_HasRecentFiles As Boolean = (p_RecentFiles IsNot Nothing AndAlso p_RecentFiles.Count > 0)
                ' The header shows only when it has non-blank text and at least one item follows
                ' it.
                DXLabelRecentFiles.Visible = If(String.IsNullOrWhiteSpace(DXLabelRecentFiles.Text), False, l_HasRecentFiles)
                For l_Index As Integer = 0 To WelcomeScreen.MAX_RECENT_FILES - 1
                    ' Finds the label by designer name: 1-based suffix, searching all child
                    ' controls of TLPMenu. Renaming a label in the designer breaks this lookup.
                    Dim l_FileControls = TLPMenu.Controls.Find("DXHLabelRecentFile" & (l_Index + 1), True)
                    If l_FileControls IsNot Nothing Then
                        ' The index is checked against the item count, so this is false for every
                        ' slot past the last file.
                        Dim l_ShowFile As Boolean = (l_HasRecentFiles AndAlso l_Index < p_RecentFiles.Count)
                        ' Hidden slots still get text: ElementAtOrDefault gives Nothing beyond the
                        ' end, and Path.GetFileName(Nothing) returns Nothing, so the label gets an
                        ' href with nothing in it.
                        Dim l_FilePath As String = If(l_HasRecentFiles, p_RecentFiles.ElementAtOrDefault(l_Index), Nothing)
                        Dim l_FileName As String = Path.GetFileName(l_FilePath)
                        With DirectCast(l_FileControls(0), HyperlinkLabelControl)
                            .Visible = l_ShowFile
                            ' The href holds the full path and the visible text holds only the
                            ' file name. A click reports the href value through HyperlinkClick,
                            ' which the handler from ApplyDefaultsToHyperlinkLabelControl raises
                            ' as SelectedLinkClick.
                            .Text = $"<href={l_FilePath}>{l_FileName}</href>"
                            .ToolTip = l_FilePath
                            ' A new scaled bitmap of the embedded Excel resource is assigned on
                            ' every call, for every slot, visible or not.
                            .Appearance.Image = DPICorrectedBitmap(My.Resources.Excel.ToBitmap, 0, 0)
                            .ImageAlignToText = ImageAlignToText.LeftCenter
                        End With
                    End If
                Next
                ' Same scheme as the recent files, but a resource string is used as both the link
                ' and the visible text.
                Dim l_HasResources As Boolean = (p_Resources IsNot Nothing AndAlso p_Resources.Count > 0)
                DXLabelResources.Visible = If(String.IsNullOrWhiteSpace(DXLabelResources.Text), False, l_HasResources)
                For l_Index As Integer = 0 To WelcomeScreen.MAX_RESOURCES - 1
                    Dim l_ResControls = TLPMenu.Controls.Find("DXHLabelResource" & (l_Index + 1), True)
                    If l_ResControls IsNot Nothing Then
                        Dim l_ShowRes As Boolean = (l_HasResources AndAlso l_Index < p_Resources.Count)
                        Dim l_Res As String = If(l_HasResources, p_Resources.ElementAtOrDefault(l_Index), Nothing)
                        With DirectCast(l_ResControls(0), HyperlinkLabelControl)
                            .Visible = l_ShowRes
                            ' A resource shows its full text with no tooltip, unlike the recent
                            ' files, which show the path only in the tooltip.
                            .Text = $"<href={l_Res}>{l_Res}</href>"
                            .ShowToolTips = False
                        End With
                    End If
                Next
                ' Set while m_PreventEvents is still true, so the host's own value is not echoed
                ' back through ShowAtStartupChecked.
                DXCheckShowAtStartUp.Checked = p_ShowAtStartup
            Finally
                m_PreventEvents = False
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Shared setup for every recent-file and resource label: fill the cell, grow horizontally, cut
    ''' long text with an ellipsis, and wrap. UseMnemonic False keeps an ampersand in a file name
    ''' from turning into an access key.
    ''' </summary>
    Private Sub ApplyDefaultsToHyperlinkLabelControl(p_HLinkLabel As HyperlinkLabelControl)
        With p_HLinkLabel
            .Dock = DockStyle.Fill
            .AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
            .AutoEllipsis = True
            .LinkBehavior = LinkBehavior.HoverUnderline
            .LinkVisited = False
            .UseMnemonic = False
            With .Appearance
                .BeginUpdate()
                .Options.UseTextOptions = True
                .TextOptions.WordWrap = WordWrap.Wrap
                .EndUpdate()
            End With
            ' Raises SelectedLinkClick with the href target from the label markup, which is the
            ' full path or resource string set in UpdateDialogState.
            AddHandler .HyperlinkClick, Sub(sender As Object, e As HyperlinkClickEventArgs)
                                            RaiseEvent SelectedLinkClick(e.Link)
                                        End Sub
        End With
    End Sub

    ''' <summary>
    ''' Bitmap overload. The link lives in Tag and is read again at click time, so a later Tag
    ''' change would change the click target.
    ''' </summary>
    Private Sub ApplyDefaultsToPictureEdit(p_PicEdit As PictureEdit, p_SizeMode As PictureSizeMode, p_Image As Image, p_ImageLink As String, Optional p_OnlineImageURL As String = Nothing, Optional p_OnlineImageLink As String = Nothing)
        With p_PicEdit
            .Tag = p_ImageLink
            .BorderStyle = BorderStyles.NoBorder
            .BackColor = Color.Transparent
            .Cursor = Cursors.Hand
            .Image = p_Image
            .Properties.SizeMode = p_SizeMode
            .Properties.PictureAlignment = ContentAlignment.TopLeft
            .Properties.PictureInterpolationMode = Drawing2D.InterpolationMode.High
            AddHandler .Click, Sub(sender As Object, e As EventArgs)
                                   If .Tag IsNot Nothing Then
                                       Dim link As String = .Tag.ToString

                                       ' Only absolute, well-formed URIs are passed on. Anything
                                       ' else in Tag is ignored on click.
                                       If Uri.IsWellFormedUriString(link, UriKind.Absolute) Then
                                           RaiseEvent SelectedLinkClick(link)
                                       End If
                                   End If
                               End Sub
            ' True only when both optional arguments are non-null. Then a failed image load shows
            ' the given bitmap instead of the control's default error image.
            If (p_OnlineImageURL Is Nothing Or p_OnlineImageLink Is Nothing) = False Then
                .Properties.ErrorImage = p_Image
            End If
        End With
    End Sub

    ''' <summary>
    ''' SvgImage overload, used for the top banner. Tag and click handling are the same as in the
    ''' Bitmap overload, with no error image.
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
            AddHandler .Click, Sub(sender As Object, e As EventArgs)
                                   If .Tag IsNot Nothing Then
                                       Dim link As String = .Tag.ToString
                                       If Uri.IsWellFormedUriString(link, UriKind.Absolute) Then
                                           RaiseEvent SelectedLinkClick(link)
                                       End If
                                   End If
                               End Sub
        End With
    End Sub

    ''' <summary>
    ''' Fills the slider from the pairs in list order, with looping forward auto-slide every 4000 ms
    ''' and a 1000 ms transition. The pairs list is kept by the handler below so that each image
    ''' index can be mapped back to its URL.
    ''' </summary>
    Private Sub ApplyDefaultsToImageSlider(p_ImageSlider As ImageSlider, p_ImageUrlList As IEnumerable(Of ImageURLPair))
        With p_ImageSlider
            .AllowLooping = True
            .AutoSlide = AutoSlide.Forward
            .AutoSlideInterval = 4000
            For Each l_ImageUrlPair In p_ImageUrlList
                .Images.Add(l_ImageUrlPair.Image)
            Next
            .Cursor = Cursors.Hand
            .ScrollButtonVisibility = DevExpress.Utils.DefaultBoolean.False
            .AnimationTime = 1000
            .LayoutMode = DevExpress.Utils.Drawing.ImageLayoutMode.Stretch
            ' The index is set to 1 here and to 0 only after both handlers are attached, so the
            ' move to the first image can run the index-changed handler that fills Tag, the panel
            ' background and the pager.
            .CurrentImageIndex = 1
            ' Keeps three things in step with the current image. Tag gets that image's URL for the
            ' click handler. The panel background mirrors the image. The pager selection follows,
            ' under m_PreventEvents so that the pager handler does not send the slider back.
            AddHandler .CurrentImageIndexChanged, Sub(s, e)
                                                      m_PreventEvents = True
                                                      ' The index into the image list also indexes the
                                                      ' pairs list, because images were added in the same
                                                      ' order as the pairs.
                                                      .Tag = p_ImageUrlList.ElementAtOrDefault(e.CurrentIndex).URL
                                                      PanelImageSlider.BackgroundImage = .Images(e.CurrentIndex)
                                                      PanelImageSlider.BackgroundImageLayout = ImageLayout.Stretch
                                                      DXRadioGroupSliderPager.SelectedIndex = e.CurrentIndex
                                                      m_PreventEvents = False
                                                  End Sub
            ' A click opens the URL of the image shown at that moment, taken from the Tag kept
            ' current by the handler above, if it is an absolute well-formed URI.
            AddHandler .Click, Sub(s, e)
                                   If .Tag IsNot Nothing Then
                                       Dim link As String = .Tag.ToString

                                       If Uri.IsWellFormedUriString(link, UriKind.Absolute) Then
                                           RaiseEvent SelectedLinkClick(link)
                                       End If
                                   End If
                               End Sub
            ' Start slider
            .CurrentImageIndex = 0
        End With
    End Sub

    ''' <summary>
    ''' Returns four image/link pairs per supported product and language in a fixed order: the first
    ''' links to the product's learn-more page, the other three to the carousel pages. With
    ''' p_LoadingOnly it returns a single loading image. Any other product or language throws
    ''' NotImplementedException.
    ''' </summary>
    Private Function GetSliderImageUrlList(p_Product As Galvator.DT.Core.Product, p_Language As Core.Language, Optional p_LoadingOnly As Boolean = False) As IEnumerable(Of ImageURLPair)
        Dim l_ImageSliderList As New List(Of ImageURLPair)
        With l_ImageSliderList
            ' Online mode: one entry only, so the slider shows the loading image until the browser
            ' replaces the panel.
            If p_LoadingOnly Then
                .Add(New ImageURLPair(DPICorrectedBitmap(My.Resources.WelcomeDialogLoading, 0, 0), ""))
            Else
                ' Each URL is built with the test-content flag False, unlike the constructor's
                ' online URLs, which follow Context.UseTestNews.
                Select Case p_Product
                    Case Core.Product.Risk
                        Select Case p_Language
                            Case Core.Language.English
                                .Add(New ImageURLPair(DPICorrectedBitmap(My.Resources.WelcomeDialogAtRiskBanner1, 0, 0), Galvator.DT.Core.WebUtil.GetHTTP(Core.GalvatorHTTP.LearnMoreAtRisk, p_Language, False)))
                                .Add(New ImageURLPair(DPICorrectedBitmap(My.Resources.WelcomeDialogAtRiskBanner2, 0, 0), Galvator.DT.Core.WebUtil.GetHTTP(Core.GalvatorHTTP.WelcomeCarousel2, p_Language, False)))
                                .Add(New ImageURLPair(DPICorrectedBitmap(My.Resources.WelcomeDialogAtRiskBanner3, 0, 0), Galvator.DT.Core.WebUtil.GetHTTP(Core.GalvatorHTTP.WelcomeCarousel3, p_Language, False)))
                                .Add(New ImageURLPair(DPICorrectedBitmap(My.Resources.WelcomeDialogAtRiskBanner4, 0, 0), Galvator.DT.Core.WebUtil.GetHTTP(Core.GalvatorHTTP.WelcomeCarousel4, p_Language, False)))
                            Case Core.Language.Spanish
                                .Add(New ImageURLPair(DPICorrectedBitmap(My.Resources.WelcomeDialogAtRiskBanner1_ES, 0, 0), Galvator.DT.Core.WebUtil.GetHTTP(Core.GalvatorHTTP.LearnMoreAtRisk, p_Language, False)))
                                .Add(New ImageURLPair(DPICorrectedBitmap(My.Resources.WelcomeDialogAtRiskBanner2_ES, 0, 0), Galvator.DT.Core.WebUtil.GetHTTP(Core.GalvatorHTTP.WelcomeCarousel2, p_Language, False)))
                                .Add(New ImageURLPair(DPICorrectedBitmap(My.Resources.WelcomeDialogAtRiskBanner3_ES, 0, 0), Galvator.DT.Core.WebUtil.GetHTTP(Core.GalvatorHTTP.WelcomeCarousel3, p_Language, False)))
                                .Add(New ImageURLPair(DPICorrectedBitmap(My.Resources.WelcomeDialogAtRiskBanner4_ES, 0, 0), Galvator.DT.Core.WebUtil.GetHTTP(Core.GalvatorHTTP.WelcomeCarousel4, p_Language, False)))
                            Case Else
                                ' An unsupported language is an error here, not a fallback to
                                ' English, so adding a language needs a branch in each Get*
                                ' helper.
                                Throw New NotImplementedException(NameOf(Core.Language))
                        End Select
                    Case Core.Product.Evolver
                        Select Case p_Language
                            Case Core.Language.English
                                .Add(New ImageURLPair(DPICorrectedBitmap(My.Resources.WelcomeDialogEvolverBanner1, 0, 0), Galvator.DT.Core.WebUtil.GetHTTP(Core.GalvatorHTTP.LearnMoreEvolver, p_Language, False)))
                                .Add(New ImageURLPair(DPICorrectedBitmap(My.Resources.WelcomeDialogEvolverBanner2, 0, 0), Galvator.DT.Core.WebUtil.GetHTTP(Core.GalvatorHTTP.WelcomeCarouselEvolver2, p_Language, False)))
                                .Add(New ImageURLPair(DPICorrectedBitmap(My.Resources.WelcomeDialogEvolverBanner3, 0, 0), Galvator.DT.Core.WebUtil.GetHTTP(Core.GalvatorHTTP.WelcomeCarouselEvolver3, p_Language, False)))
                                .Add(New ImageURLPair(DPICorrectedBitmap(My.Resources.WelcomeDialogEvolverBanner4, 0, 0), Galvator.DT.Core.WebUtil.GetHTTP(Core.GalvatorHTTP.WelcomeCarouselEvolver4, p_Language, False)))
                            Case Core.Language.Spanish
                                .Add(New ImageURLPair(DPICorrectedBitmap(My.Resources.WelcomeDialogEvolverBanner1_es, 0, 0), Galvator.DT.Core.WebUtil.GetHTTP(Core.GalvatorHTTP.LearnMoreEvolver, p_Language, False)))
                                .Add(New ImageURLPair(DPICorrectedBitmap(My.Resources.WelcomeDialogEvolverBanner2_es, 0, 0), Galvator.DT.Core.WebUtil.GetHTTP(Core.GalvatorHTTP.WelcomeCarouselEvolver2, p_Language, False)))
                                .Add(New ImageURLPair(DPICorrectedBitmap(My.Resources.WelcomeDialogEvolverBanner3_es, 0, 0), Galvator.DT.Core.WebUtil.GetHTTP(Core.GalvatorHTTP.WelcomeCarouselEvolver3, p_Language, False)))
                                .Add(New ImageURLPair(DPICorrectedBitmap(My.Resources.WelcomeDialogEvolverBanner4_es, 0, 0), Galvator.DT.Core.WebUtil.GetHTTP(Core.GalvatorHTTP.WelcomeCarouselEvolver4, p_Language, False)))
                            Case Else
                                Throw New NotImplementedException(NameOf(Core.Language))
                        End Select
                    Case Else
                        Throw New NotImplementedException(NameOf(Core.Product))
                End Select
            End If
        End With
        Return l_ImageSliderList
    End Function

    ''' <summary>
    ''' Picks the header banner and its learn-more link for the product and language. The link is
    ''' the same in both languages; only the bitmap differs.
    ''' </summary>
    Private Function GetTopBannerImageUrl(p_Product As Galvator.DT.Core.Product, p_Language As Core.Language) As ImageURLPair
        Select Case p_Product
            Case Core.Product.Risk
                Select Case p_Language
                    Case Core.Language.English
                        Return New ImageURLPair(DPICorrectedBitmap(My.Resources.WelcomeDialogRiskBanner, 0, 0), Galvator.DT.Core.WebUtil.GetHTTP(Core.GalvatorHTTP.LearnMoreAtRisk, p_Language, False))
                    Case Core.Language.Spanish
                        Return New ImageURLPair(DPICorrectedBitmap(My.Resources.WelcomeDialogRiskBanner_ES, 0, 0), Galvator.DT.Core.WebUtil.GetHTTP(Core.GalvatorHTTP.LearnMoreAtRisk, p_Language, False))
                    Case Else
                        Throw New NotImplementedException(NameOf(Core.Language))
                End Select
            Case Core.Product.Evolver
                Select Case p_Language
                    Case Core.Language.English
                        Return New ImageURLPair(DPICorrectedBitmap(My.Resources.WelcomeDialogEvolverBanner, 0, 0), Galvator.DT.Core.WebUtil.GetHTTP(Core.GalvatorHTTP.LearnMoreEvolver, p_Language, False))
                    Case Core.Language.Spanish
                        Return New ImageURLPair(DPICorrectedBitmap(My.Resources.WelcomeDialogEvolverBanner_ES, 0, 0), Galvator.DT.Core.WebUtil.GetHTTP(Core.GalvatorHTTP.LearnMoreEvolver, p_Language, False))
                    Case Else
                        Throw New NotImplementedException(NameOf(Core.Language))
                End Select
            Case Else
                Throw New NotImplementedException(NameOf(Core.Product))
        End Select
    End Function

    ''' <summary>
    ''' Picks the left offline banner. Every supported case links to WelcomeLeftBanner, so only the
    ''' bitmap depends on product and language.
    ''' </summary>
    Private Function GetLeftOfflineImageUrl(p_Product As Galvator.DT.Core.Product, p_Language As Core.Language) As ImageURLPair
        Select Case p_Product
            Case Core.Product.Risk
                Select Case p_Language
                    Case Core.Language.English
                        Return New ImageURLPair(DPICorrectedBitmap(My.Resources.WelcomeDialogAtRiskOffline1, 0, 0), Galvator.DT.Core.WebUtil.GetHTTP(Core.GalvatorHTTP.WelcomeLeftBanner, p_Language, False))
                    Case Core.Language.Spanish
                        Return New ImageURLPair(DPICorrectedBitmap(My.Resources.WelcomeDialogAtRiskOffline1_ES, 0, 0), Galvator.DT.Core.WebUtil.GetHTTP(Core.GalvatorHTTP.WelcomeLeftBanner, p_Language, False))
                    Case Else
                        Throw New NotImplementedException(NameOf(Core.Language))
                End Select
            Case Core.Product.Evolver
                Select Case p_Language
                    Case Core.Language.English
                        Return New ImageURLPair(DPICorrectedBitmap(My.Resources.WelcomeDialogEvolverOffline1, 0, 0), Galvator.DT.Core.WebUtil.GetHTTP(Core.GalvatorHTTP.WelcomeLeftBanner, p_Language, False))
                    Case Core.Language.Spanish
                        Return New ImageURLPair(DPICorrectedBitmap(My.Resources.WelcomeDialogEvolverOffline1_ES, 0, 0), Galvator.DT.Core.WebUtil.GetHTTP(Core.GalvatorHTTP.WelcomeLeftBanner, p_Language, False))
                    Case Else
                        Throw New NotImplementedException(NameOf(Core.Language))
                End Select
            Case Else
                Throw New NotImplementedException(NameOf(Core.Product))
        End Select
    End Function

    ''' <summary>
    ''' The right-side twin of GetLeftOfflineImageUrl, always linked to WelcomeRightBanner.
    ''' </summary>
    Private Function GetRightOfflineImageUrl(p_Product As Galvator.DT.Core.Product, p_Language As Core.Language) As ImageURLPair
        Select Case p_Product
            Case Core.Product.Risk
                Select Case p_Language
                    Case Core.Language.English
                        Return New ImageURLPair(DPICorrectedBitmap(My.Resources.WelcomeDialogAtRiskOffline2, 0, 0), Galvator.DT.Core.WebUtil.GetHTTP(Core.GalvatorHTTP.WelcomeRightBanner, p_Language, False))
                    Case Core.Language.Spanish
                        Return New ImageURLPair(DPICorrectedBitmap(My.Resources.WelcomeDialogAtRiskOffline2_ES, 0, 0), Galvator.DT.Core.WebUtil.GetHTTP(Core.GalvatorHTTP.WelcomeRightBanner, p_Language, False))
                    Case Else
                        Throw New NotImplementedException(NameOf(Core.Language))
                End Select
            Case Core.Product.Evolver
                Select Case p_Language
                    Case Core.Language.English
                        Return New ImageURLPair(DPICorrectedBitmap(My.Resources.WelcomeDialogEvolverOffline2, 0, 0), Galvator.DT.Core.WebUtil.GetHTTP(Core.GalvatorHTTP.WelcomeRightBanner, p_Language, False))
                    Case Core.Language.Spanish
                        Return New ImageURLPair(DPICorrectedBitmap(My.Resources.WelcomeDialogEvolverOffline2_ES, 0, 0), Galvator.DT.Core.WebUtil.GetHTTP(Core.GalvatorHTTP.WelcomeRightBanner, p_Language, False))
                    Case Else
                        Throw New NotImplementedException(NameOf(Core.Language))
                End Select
            Case Else
                Throw New NotImplementedException(NameOf(Core.Product))
        End Select
    End Function

    ''' <summary>
    ''' Gives the window icon: each product handled here has its own logo, and any other product
    ''' throws NotImplementedException.
    ''' </summary>
    Private Function GetLogoImage(p_Product As Galvator.DT.Core.Product) As SvgImage
        Select Case p_Product
            Case Core.Product.Risk
                Return SVGImages.GetButtonImage(SVGButtonImage.LogoAtRiskSmall)
            Case Core.Product.Evolver
                Return SVGImages.GetButtonImage(SVGButtonImage.LogoEvolverLarge)
            Case Else
                Throw New NotImplementedException(NameOf(Core.Product))
        End Select
    End Function
    ''' <summary>
    ''' Callback for the asynchronous content fetch in DocumentCompleted. When the fetch succeeded,
    ''' it stores the FileVersion element of the fetched XML under the current-user registry value
    ''' "Welcome Screen Content Version". Nothing is written on failure.
    ''' </summary>
    Private Sub DisableNotification(p_status As Boolean, p_XMLContent As String)
        If p_status Then
            RegistryUtil.WriteValue(Context.RootRegistryKey(Core.RegistryBranch.CurrentUser), "Welcome Screen Content Version", XMLUtil.GetElement(p_XMLContent, "FileVersion"))
        End If
    End Sub

    ''' <summary>
    ''' Runs only in online mode. It stops the hover timer and puts the browser in column 0, row 2
    ''' of TLPMain, spanning four rows. The slider panel is hidden and removed, so the online page
    ''' takes the banner area.
    ''' </summary>
    Private Sub WebBrowserDynamicContent_DocumentCompleted(sender As Object, e As WebBrowserDocumentCompletedEventArgs) Handles WebBrowserDynamicContent.DocumentCompleted
        TimerImageSlider.Stop()
        TLPMain.Controls.Add(Me.WebBrowserDynamicContent, 0, 2)
        TLPMain.SetRowSpan(Me.WebBrowserDynamicContent, 4)
        Me.WebBrowserDynamicContent.Visible = True
        PanelImageSlider.Visible = False
        TLPMain.Controls.Remove(PanelImageSlider)

        Dim l_WebBrowserHTTP As String = Context.Product.ToString.ToLower
        ' Fetches the same online URL again, on TLS 1.2 with a 60000 ms timeout, and passes the
        ' result to DisableNotification.
        WebUtil.TryGetWebContentAsync(String.Format(WebUtil.GetHTTP(Core.GalvatorHTTP.WelcomeScreenHTML_OnLine, Context.Language, Context.UseTestNews), l_WebBrowserHTTP, Context.Version.Major), AddressOf DisableNotification, SecurityProtocolType.Tls12, 60000)
    End Sub


    ''' <summary>
    ''' Keeps the embedded browser on its welcome page. Any navigation whose URL does not contain
    ''' "welcome2.html" is cancelled in the control.
    ''' </summary>
    Private Sub WebBrowserDynamicContent_Navigating(sender As Object, e As WebBrowserNavigatingEventArgs) Handles WebBrowserDynamicContent.Navigating
        If e.Url.ToString.ToLower.Contains("welcome2.html") = False Then
            e.Cancel = True
            ' A cancelled link with an http, https or mailto scheme is handed to the operating
            ' system through Process.Start, so it opens in the default browser or mail client.
            ' Other schemes are just dropped.
            If e.Url.Scheme = Uri.UriSchemeHttp OrElse e.Url.Scheme = Uri.UriSchemeHttps OrElse e.Url.Scheme = Uri.UriSchemeMailto Then
                Process.Start(e.Url.ToString)
            End If
        End If
    End Sub
End Class
