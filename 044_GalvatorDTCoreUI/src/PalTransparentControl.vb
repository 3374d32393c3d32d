' A control that lets what lies behind it show through by skipping background painting and filling
' only its clip area with BackColor, which starts out transparent.
Option Strict On

Public Class PalTransparentControl    
    Inherits Control

    Public Sub New()       
        SetStyle(ControlStyles.SupportsTransparentBackColor, True)
        BackColor = Color.Transparent
    End Sub

    Protected Overrides ReadOnly Property CreateParams() As CreateParams
        Get
            Dim t_CreateParams As CreateParams = MyBase.CreateParams
            ' &H20 is WS_EX_TRANSPARENT, so windows beneath this control are painted before it.
            t_CreateParams.ExStyle = t_CreateParams.ExStyle Or &H20
            Return t_CreateParams
        End Get
    End Property

    Protected Overrides Sub OnPaintBackground(pevent As PaintEventArgs)
        'do not paint
    End Sub

    Protected Overrides Sub OnPaint(e As PaintEventArgs)
        Using g As New SolidBrush(Me.BackColor)
            e.Graphics.FillRectangle(g, e.ClipRectangle)
        End Using
        MyBase.OnPaint(e)
    End Sub

End Class
