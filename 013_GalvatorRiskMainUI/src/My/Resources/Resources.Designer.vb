Option Strict On
Option Explicit On

Namespace My.Resources

    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Private resourceCulture As Global.System.Globalization.CultureInfo

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then
                    resourceMan = New Global.System.Resources.ResourceManager("Galvator.Risk.MainUI.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Public ReadOnly Property Ellipsis() As System.Drawing.Icon
            Get
                Return CType(ResourceManager.GetObject("Ellipsis", resourceCulture), System.Drawing.Icon)
            End Get
        End Property

        Public ReadOnly Property Excel() As System.Drawing.Icon
            Get
                Return CType(ResourceManager.GetObject("Excel", resourceCulture), System.Drawing.Icon)
            End Get
        End Property

        Public ReadOnly Property SpreadSheet() As System.Drawing.Icon
            Get
                Return CType(ResourceManager.GetObject("SpreadSheet", resourceCulture), System.Drawing.Icon)
            End Get
        End Property

    End Module
End Namespace
