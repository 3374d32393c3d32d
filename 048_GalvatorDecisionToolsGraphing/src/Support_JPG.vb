' Saves an image as JPEG at a chosen quality. SaveJPG looks up the installed JPEG encoder by MIME
' type and passes it one Quality parameter. Also defines PointD, a double-precision point that
' sorts by X only and can check an array for NaN coordinates.
Option Explicit On
Option Strict On

Imports System.Drawing
Imports System.Drawing.Imaging

Friend Module Support_JPG

    Public Sub SaveJPG(ByVal theImage As Image, _
                       ByVal destFileName As String, _
                       ByVal QualityIndex As Integer)


        ' GetEncoderInfo returns Nothing when no installed encoder reports this MIME type.
        Dim jgpEncoder As ImageCodecInfo = GetEncoderInfo("image/jpeg")

        ' An EncoderParameter for the Quality.
        Dim myEncoderQuality As System.Drawing.Imaging.Encoder = System.Drawing.Imaging.Encoder.Quality

        ' Create an EncoderParameters collection.
        Dim myEncoderParameters As New EncoderParameters(1)

        ' Set the Quality.
        Dim myEncoderParameter As New EncoderParameter(myEncoderQuality, _
                                                       CLng(QualityIndex))

        myEncoderParameters.Param(0) = myEncoderParameter

        ' Save the image 
        theImage.Save(destFileName, jgpEncoder, myEncoderParameters)

    End Sub

    Private Function GetEncoderInfo(ByVal mimeType As String) As ImageCodecInfo
        Dim j As Integer
        Dim encoders As ImageCodecInfo()
        encoders = ImageCodecInfo.GetImageEncoders()
        ' Linear search that returns the first encoder whose MimeType matches exactly.
        For j = 0 To encoders.Length - 1
            If encoders(j).MimeType = mimeType Then
                Return encoders(j)
            End If
        Next j
        Return Nothing

    End Function

End Module

''' <summary>
''' Ordering looks only at X, so points with equal X compare as equal. Their order after Array.Sort
''' is therefore not fixed.
''' </summary>
Friend Structure PointD
    Implements IComparable

    Public X As Double
    Public Y As Double

    Public Shared Function ContainsNaNs(ByVal ptArray As PointD()) As Boolean

        Dim pt As PointD
        ' Returns True on the first point with a NaN in either coordinate and False for an empty
        ' array.
        For Each pt In ptArray
            If Double.IsNaN(pt.X) Or Double.IsNaN(pt.Y) Then Return True
        Next
        Return False

    End Function

    Public Function CompareTo(ByVal obj As Object) _
               As Integer Implements System.IComparable.CompareTo

        ' A boxed value of another type throws InvalidCastException, while Nothing converts to a
        ' default point at X = 0.
        Dim otherPoint As PointD = CType(obj, PointD)
        ' If either X is NaN, both comparisons are false and the points compare as equal.
        If X < otherPoint.X Then
            Return -1
        ElseIf X > otherPoint.X Then
            Return 1
        Else
            ' can't sort on the Y axis
            Return 0
        End If

    End Function

    Public Sub New(ByVal p_X As Double, ByVal p_Y As Double)
        X = p_X
        Y = p_Y
    End Sub

    Public Overrides Function ToString() As String
        Dim returnVal As String
        ' Concatenation formats the doubles with the current culture, so the decimal separator can
        ' vary.
        returnVal = "X = " & X & ", Y = " & Y
        Return returnVal

    End Function

End Structure
