Option Strict On
Option Explicit On

Namespace My.Resources

    ''' <summary>The project's images (Resources.resx), read through one resource manager.</summary>
    <Global.Microsoft.VisualBasic.HideModuleName()>
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then
                    resourceMan = New Global.System.Resources.ResourceManager("Galvator.Risk.ModelUI.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property customizegrid_16x16() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("customizegrid_16x16"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property gridverticallines_16x16() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("gridverticallines_16x16"), Global.System.Drawing.Bitmap)
            End Get
        End Property

    End Module

End Namespace
