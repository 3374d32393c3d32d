' Report sub-band whose control name comes from the constructor argument.
Imports DevExpress.XtraReports.UI

Public Class DXSubBand
    Inherits DevExpress.XtraReports.UI.SubBand

    Private m_Name As String

    Public Sub New(ByVal p_Name As String)

        m_Name = p_Name
        Me.Name = m_Name

    End Sub

End Class
