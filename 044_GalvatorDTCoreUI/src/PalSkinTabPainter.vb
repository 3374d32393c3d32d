' Skin tab painter that draws extra content on top of the standard tab header when its owner is a
' PalTabControl. After the base header is painted, it draws the owner's HeaderText right-aligned
' and raises the owner's minimum width to fit that text plus every visible tab header. It then
' walks the owner's WarningTooltips and, for each enabled entry, pads the page title and paints a
' DPI-scaled warning icon at the right edge of that tab's header.
Imports DevExpress.XtraTab
Imports DevExpress.XtraTab.ViewInfo
Imports DevExpress.XtraTab.Drawing
Imports DevExpress.Utils.Drawing

Friend Class PalSkinTabPainter : Inherits SkinTabPainter
    Public Sub New(ByVal tabControl As DevExpress.XtraTab.IXtraTab)
        MyBase.New(tabControl)
    End Sub

    Protected Overrides Sub DrawHeader(e As DevExpress.XtraTab.Drawing.TabDrawArgs)
        MyBase.DrawHeader(e)
        With e.ViewInfo
            Dim owner As PalTabControl = TryCast(.TabControl.OwnerControl, PalTabControl)
            If owner IsNot Nothing Then
                ' Add header text to the right of tabs header //
                If Not String.IsNullOrEmpty(owner.HeaderText) Then
                    Dim headerText As String = owner.HeaderText
                    Dim headerTextSize As SizeF = e.Graphics.MeasureString(headerText, .PaintAppearance.Font)
                    Dim textWidth As Integer = CInt(headerTextSize.Width)
                    ' Right-aligns the text to the owner's width, 3 pixels down; for an owner 500
                    ' pixels wide and text 60 wide, drawing starts at x = 440.
                    Dim pointF As New PointF(owner.Bounds.Width - textWidth, 3)
                    e.Graphics.TextRenderingHint = System.Drawing.Text.TextRenderingHint.ClearTypeGridFit
                    e.Graphics.DrawString(headerText, .PaintAppearance.Font, .PaintAppearance.GetForeBrush(e.Cache), pointF)

                    ' Take the full width of the tab panel into account when setting the minimal size
                    Dim totalWidth As Integer = textWidth + owner.Margin.All
                    For i As Integer = 0 To .HeaderInfo.AllPages.Count - 1
                        With .HeaderInfo.AllPages(i)
                            ' Pages with a negative VisibleIndex are not shown and add no width.
                            If .VisibleIndex >= 0 Then
                                totalWidth += .Bounds.Width
                            End If
                        End With
                    Next i
                    owner.MinimumSize = New Size(totalWidth, owner.MinimumSize.Height)
                End If

                ' Apply warning icon for tab pages that have an active warning state.
                For Each item As KeyValuePair(Of IXtraTabPage, PalToolTipControlInfo) In owner.WarningTooltips
                    Dim itemPage As XtraTabPage = DirectCast(item.Key, XtraTabPage)
                    If item.Value.Enabled Then
                        Dim titleSpacer As String = "    "
                        ' Trailing spaces are trimmed before four are appended, so the title keeps
                        ' the same length on every repaint while leaving blank room for the icon.
                        itemPage.Text = itemPage.Text.TrimEnd() & titleSpacer
                        Dim vi As BaseTabPageViewInfo = .HeaderInfo.AllPages(DirectCast(itemPage, IXtraTabPage))
                        Dim imgSz As Size = New Size(16 * CInt(e.Cache.Graphics.DpiX) \ 96, 16 * CInt(e.Cache.Graphics.DpiX) \ 96)
                        Dim pad As Padding = New Padding(4 * CInt(e.Cache.Graphics.DpiX) \ 96)
                        ' Icon size and padding scale from 96 DPI: at 144 DPI the icon is 24 by 24
                        ' and the pad is 6, so for a tab header at X 100 with width 80 the icon
                        ' starts at 100 + 80 - 24 - 6 = 150.
                        Dim iconBounds As Rectangle = New Rectangle(vi.Bounds.X + vi.Bounds.Width - imgSz.Width - pad.Right, vi.Bounds.Y + pad.Top, imgSz.Width, imgSz.Height)

                        Dim warningImage As DevExpress.Utils.Svg.SvgImage = SVGImages.GetButtonImage(SVGButtonImage.Warning)
                        Dim iconImage As Image = New DevExpress.Utils.Svg.SvgBitmap(warningImage).Render(imgSz, Nothing, DevExpress.Utils.DefaultBoolean.Default, DevExpress.Utils.DefaultBoolean.Default)
                        e.Graphics.DrawImage(iconImage, iconBounds)
                        ' The bitmap is rendered anew on every paint and disposed right after
                        ' drawing.
                        iconImage.Dispose()
                    End If
                Next
            End If
        End With
    End Sub
End Class
