' Saves an Image as a JPEG file at a caller-chosen quality by finding the GDI+ JPEG encoder by its
' MIME type and passing a single quality parameter.
Option Explicit On


Imports System.Drawing.Imaging
Imports System.Runtime.CompilerServices
Friend Module Support_JPG

#Region "GDI+ Support Routines for Encoding Images as JPG and setting quality"

  Public Sub SaveJPG(ByVal theImage As System.Drawing.Image, ByVal destFileName As String, ByVal QualityIndex As Integer)

  Dim IC As ImageCodecInfo = GetEncoderInfo("image/jpeg")
  Dim Enc As Encoder = Encoder.Quality
  Dim Params As New EncoderParameters(1)
  ' The quality is converted to Long because the GDI+ quality parameter is a 64-bit integer value;
  ' GDI+ interprets JPEG quality on a 0 to 100 scale.
  Dim P As EncoderParameter = New EncoderParameter(Enc, CLng(QualityIndex))

    Params.Param(0) = P
    theImage.Save(destFileName, IC, Params)

  End Sub

  '-----------------------------------------------------------------------------------------------------------------------
  '-----------------------------------------------------------------------------------------------------------------------
  Private Function GetEncoderInfo(ByVal mimeType As String) As System.Drawing.Imaging.ImageCodecInfo

  Dim Infos() As ImageCodecInfo = ImageCodecInfo.GetImageEncoders()
  Dim i As Integer

    ' Returns the first encoder whose MIME type matches exactly, or Nothing when none does.
    For i = 0 To Infos.Length - 1
      If (Infos(i).MimeType = mimeType) Then
        Return Infos(i)
      End If
    Next i
    Return Nothing

  End Function

#End Region

End Module
