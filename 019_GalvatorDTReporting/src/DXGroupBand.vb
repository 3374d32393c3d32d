''---------------------------------------------------------------------------------------------------------------
''' <summary>
''' DX Groups are used to group important reportobjects within the document. It is a form of band with components
''' positioned inside it. We can add XrCells to Group here as accepted by DX documentation.
''' </summary>
''' ''------------------------------------------------------------------------------------------------------------
Public Class DXGroupBand

    'group bands inherit from group header band as that is the lowest level band we can add to a report
    Inherits DevExpress.XtraReports.UI.GroupHeaderBand

    ''---------------------------------------------------------------------------------------------------------------
    ''' <summary>
    ''' DX Groups are used to group important reportobjects within the document. It is a form of band with components
    ''' positioned inside it. We can add XrCells to Group here as accepted by DX documentation.
    ''' </summary>
    ''' ''------------------------------------------------------------------------------------------------------------
    Public Sub New()
        MyBase.New()

    End Sub

End Class
