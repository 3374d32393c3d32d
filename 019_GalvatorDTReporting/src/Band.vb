Imports DevExpress.Utils.Drawing
Imports DevExpress.XtraPrinting
Imports DevExpress.XtraReports.UI

''---------------------------------------------------------------------------------------------------------------
''' <summary>
''' Enum that controls the height of reports.
''' </summary>
''' <remarks>
''' Not currently used anywhere.  In future if the reporting classes
''' need to be changed this will allow uniformity
''' </remarks>
''' ''------------------------------------------------------------------------------------------------------------
Public Enum ReportItemHeight
    FullHeight
    HalfHeight
    ThirdHeight
End Enum

''---------------------------------------------------------------------------------------------------------------
''' <summary>
''' Enum that controls the width of reports.
''' </summary>
''' <remarks>
''' Not currently used anywhere.  In future if the reporting classes
''' need to be changed this will allow uniformity
''' </remarks>
''' ''------------------------------------------------------------------------------------------------------------
Public Enum ReportItemWidth
    FullWidth
    HalfWidth
    ThirdWidth
End Enum

''---------------------------------------------------------------------------------------------------------------
''' <summary>
''' Class that controls the available page width and height for a graph
''' </summary>
''' <remarks>
''' Not currently used anywhere.  In future if the reporting classes
''' need to be changed this will allow uniformity
''' </remarks>
''' ''------------------------------------------------------------------------------------------------------------
Public Class ItemSize
    Private m_Height As ReportItemHeight
    Private m_Width As ReportItemWidth

    Public Sub New()
        m_Height = ReportItemHeight.ThirdHeight
        m_Width = ReportItemWidth.HalfWidth
    End Sub

    Public Property PageHeight() As ReportItemHeight
        Get
            Return m_Height
        End Get
        Set(ByVal Value As ReportItemHeight)
            m_Height = Value
        End Set
    End Property

    Public Property PageWidth() As ReportItemWidth
        Get
            Return m_Width
        End Get
        Set(ByVal Value As ReportItemWidth)
            m_Width = Value
        End Set
    End Property

End Class
