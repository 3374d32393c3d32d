''' <summary>
''' Adds a settable Enabled flag to the DevExpress tooltip control info.
''' </summary>
Public Class PalToolTipControlInfo
    Inherits DevExpress.Utils.ToolTipControlInfo

    Public Property Enabled As Boolean

End Class
