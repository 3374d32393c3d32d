' Scales button images on a WinForms form for high-DPI displays and wraps a raw window handle as
' an IWin32Window. DPIScaleFactor reads the form's device DPI relative to 96.
' ScaleControlsForHighDPI rounds that factor down to half steps, walks the control tree, and
' replaces each ButtonBase image with a stretched copy, disposing the original.
Imports System.Runtime.InteropServices
Imports System.Drawing.Drawing2D

Public Class WinFormUtil
    '********************************************
    ' Per-monitor DPI stuff & image upscaling
    '********************************************

    <DllImport("gdi32.dll")> Private Shared Function GetDeviceCaps(hdc As IntPtr, nIndex As Integer) As Integer
    End Function

    Public Shared Function DPIScaleFactor(p_Form As Windows.Forms.Form) As Double

        Dim graphics As Graphics = p_Form.CreateGraphics
        Dim hdc As IntPtr = graphics.GetHdc
        ' GDI index 88 is LOGPIXELSX, horizontal pixels per logical inch. For example, 144 dpi
        ' gives 144 / 96 = 1.5.
        Dim dpi As Integer = GetDeviceCaps(hdc, 88)
        Dim scalingFactor As Double = dpi / 96
        graphics.ReleaseHdc(hdc)
        graphics.Dispose()

        Return scalingFactor
    End Function

    Public Shared Sub ScaleControlsForHighDPI(p_Form As Windows.Forms.Form)
        'scale images inside ButtonBase controls (includes radio- & checkboxes as well as push buttons)
        Dim scalingFactor As Double = Math.Floor(DPIScaleFactor(p_Form) * 2) / 2
        If scalingFactor <= 1 Then Exit Sub
        For Each componentControl As Control In p_Form.Controls
            ScaleControlsForHighDPI_Recursive(componentControl, scalingFactor)
        Next
    End Sub

    Private Shared Sub ScaleControlsForHighDPI_Recursive(p_Control As Control, p_ScalingFactor As Double)
        ' Buttons are not searched for child controls; only non-button controls with children are
        ' recursed into.
        If TypeOf p_Control Is Windows.Forms.ButtonBase Then
            Dim buttonControl As Windows.Forms.ButtonBase = DirectCast(p_Control, Windows.Forms.ButtonBase)
            If buttonControl.Image IsNot Nothing Then
                buttonControl.Image = GetImageStretchedDPI(buttonControl.Image, p_ScalingFactor)
            End If
        ElseIf p_Control.HasChildren Then
            For Each componentControl As Control In p_Control.Controls
                ScaleControlsForHighDPI_Recursive(componentControl, p_ScalingFactor)
            Next
        End If
    End Sub

    Private Shared Function GetImageStretchedDPI(p_Image As Image, p_ScalingFactor As Double) As Image
        ' CInt rounds, so a 16-pixel image at 1.5 becomes 24 pixels.
        Dim stretchedImageWidth As Integer = CInt(p_Image.Width * p_ScalingFactor)
        Dim stretchedImageHeight As Integer = CInt(p_Image.Height * p_ScalingFactor)
        Dim stretchedImage As Bitmap = New Bitmap(stretchedImageWidth, stretchedImageHeight)

        Using bmpgraphics As Graphics = Graphics.FromImage(stretchedImage)
            ' Nearest-neighbor sampling at 2x and above keeps pixel edges sharp, while the 1.5
            ' step needs bicubic smoothing.
            If p_ScalingFactor >= 2 Then
                bmpgraphics.InterpolationMode = InterpolationMode.NearestNeighbor
            Else
                bmpgraphics.InterpolationMode = InterpolationMode.HighQualityBicubic
            End If
            bmpgraphics.DrawImage(p_Image, New Rectangle(0, 0, stretchedImageWidth, stretchedImageHeight))
        End Using

        ' The caller's image is disposed, so it must not be used again. Scaling the same form
        ' twice stretches again, for example 16 -> 24 -> 36 at 1.5.
        p_Image.Dispose()
        Return stretchedImage
    End Function
End Class

''' <summary>
''' Lets a bare window handle serve wherever WinForms expects an IWin32Window, such as a dialog
''' owner.
''' </summary>
Public Class WinWrapperX
    Implements System.Windows.Forms.IWin32Window
    Private m_Hwnd As IntPtr

    Public Sub New(p_Hwnd As IntPtr)
        m_Hwnd = p_Hwnd
    End Sub

    Public ReadOnly Property Handle() As IntPtr Implements System.Windows.Forms.IWin32Window.Handle
        Get
            Return m_Hwnd
        End Get
    End Property
End Class
