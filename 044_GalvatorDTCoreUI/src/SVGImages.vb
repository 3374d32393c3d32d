' Loads SVG icons embedded in this assembly by the name of an SVGButtonImage member and applies
' them to DevExpress label, button, grid column, group caption and picture edit image options. It
' can also render the icons to bitmaps and image files. Each Apply method sets the image, full
' colorization and a square size, and the button and group caption versions also set where the
' image sits. ConvertToImage and SaveAsImage each accept either an SvgImage or an enum member, and
' the enum versions go through GetButtonImage.
Imports DevExpress.Utils
Imports DevExpress.Utils.Design
Imports DevExpress.Utils.Svg
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Columns
Imports System.Drawing

Public Class SVGImages
  Public Shared Function GetButtonImage(p_Item As SVGButtonImage) As SvgImage
    ' The resource name is built from the enum member's name. A member named X loads
    ' "Galvator.DT.CoreUI.X.svg", so renaming either the member or the file breaks the lookup.
    Dim BindingResourceName As String = [Enum].GetName(GetType(SVGButtonImage), p_Item)
    Return SvgImage.FromResources("Galvator.DT.CoreUI." & BindingResourceName & ".svg", GetType(SVGImages).Assembly)
  End Function

  ''' <summary>
  ''' The size is one side length at 100% scaling, 16 by default, used for both width and height, so
  ''' 24 gives a 24 by 24 image.
  ''' </summary>
  Public Shared Sub ApplySVGLabelImage(p_ImageOptions As LabelControlImageOptions, p_WhichImage As SVGButtonImage, Optional p_BaseSizeAt100DPI As Integer = 16)
    p_ImageOptions.SvgImage = GetButtonImage(p_WhichImage)
    ' Full mode lets the skin colorize the whole image rather than only some of its elements.
    p_ImageOptions.SvgImageColorizationMode = DevExpress.Utils.SvgImageColorizationMode.Full
    p_ImageOptions.SvgImageSize = New Size(p_BaseSizeAt100DPI, p_BaseSizeAt100DPI)
  End Sub

  Public Shared Sub ApplySVGButtonImage(p_ImageOptions As SimpleButtonImageOptions, p_WhichImage As SVGButtonImage, Optional p_BaseSizeAt100DPI As Integer = 16)
    p_ImageOptions.SvgImage = GetButtonImage(p_WhichImage)
    p_ImageOptions.SvgImageColorizationMode = DevExpress.Utils.SvgImageColorizationMode.Full
    p_ImageOptions.SvgImageSize = New Size(p_BaseSizeAt100DPI, p_BaseSizeAt100DPI)
    p_ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
  End Sub

  Public Shared Sub ApplySVGColumnImage(p_ImageOptions As GridColumnImageOptions, p_WhichImage As SVGButtonImage, Optional p_BaseSizeAt100DPI As Integer = 16)
    p_ImageOptions.SvgImage = GetButtonImage(p_WhichImage)
    p_ImageOptions.SvgImageColorizationMode = DevExpress.Utils.SvgImageColorizationMode.Full
    p_ImageOptions.SvgImageSize = New Size(p_BaseSizeAt100DPI, p_BaseSizeAt100DPI)
  End Sub

  Public Shared Sub ApplySVGGroupCaptionImage(p_ImageOptions As DevExpress.XtraEditors.GroupCaptionImageOptions, p_WhichImage As SVGButtonImage, Optional p_BaseSizeAt100DPI As Integer = 16)
    p_ImageOptions.SvgImage = GetButtonImage(p_WhichImage)
    p_ImageOptions.SvgImageColorizationMode = DevExpress.Utils.SvgImageColorizationMode.Full
    p_ImageOptions.SvgImageSize = New Size(p_BaseSizeAt100DPI, p_BaseSizeAt100DPI)
    p_ImageOptions.Location = DevExpress.Utils.GroupElementLocation.AfterText
  End Sub

  Public Shared Sub ApplySVGPictureEditImage(p_ImageOptions As PictureEdit, p_WhichImage As SVGButtonImage, Optional p_BaseSizeAt100DPI As Integer = 16)
    p_ImageOptions.SvgImage = GetButtonImage(p_WhichImage)
    p_ImageOptions.SvgImageColorizationMode = DevExpress.Utils.SvgImageColorizationMode.Full
    p_ImageOptions.SvgImageSize = New Size(p_BaseSizeAt100DPI, p_BaseSizeAt100DPI)
  End Sub

  Public Shared Function ConvertToImage(p_SvgImage As SvgImage, p_Size As Size) As Image
    ' Each call renders a new Image that the caller owns and should dispose, as SaveAsImage does
    ' through Using.
    Dim bmp As SvgBitmap = New SvgBitmap(p_SvgImage)
    Return bmp.Render(p_Size, Nothing, DefaultBoolean.Default, DefaultBoolean.Default)
  End Function

  Public Shared Function ConvertToImage(p_Item As SVGButtonImage, p_Size As Size) As Image
    Return ConvertToImage(GetButtonImage(p_Item), p_Size)
  End Function

  Public Shared Sub SaveAsImage(p_SvgImage As SvgImage, p_FilePath As String, p_Size As Size)
    Using img As Image = ConvertToImage(p_SvgImage, p_Size)
      img.Save(p_FilePath)
    End Using
  End Sub

  Public Shared Sub SaveAsImage(p_Item As SVGButtonImage, p_FilePath As String, p_Size As Size)
    SaveAsImage(GetButtonImage(p_Item), p_FilePath, p_Size)
  End Sub
End Class
