Imports Microsoft.Office.Interop
Imports Galvator.DT.XLUtil

''' <summary>
''' Holds the result of a range query in Excel
'''   1. Range property holds the actual range
'''   2. DefiningText holds the text that defined the range
''' </summary>
Public Class RangeQueryResult

    Private _Range As Microsoft.Office.Interop.Excel.Range
    Public ReadOnly Property Range() As Microsoft.Office.Interop.Excel.Range
        Get
            Return _Range
        End Get
    End Property

    Private _DefiningText As String
    Public ReadOnly Property DefiningText() As String
        Get
            Return _DefiningText
        End Get
    End Property

    ''' <summary>
    ''' Only this assembly can create results, and neither argument is checked, so Nothing is stored
    ''' as given.
    ''' </summary>
    Friend Sub New(ByVal p_Range As Microsoft.Office.Interop.Excel.Range, ByVal p_DefiningText As String)
        _Range = p_Range
        _DefiningText = p_DefiningText
    End Sub

    ''' <summary>
    ''' This is a *Best Effort* to convert a Range to a FlexibleValue. 
    '''   Generally it is best for the range to be an INPUT or OUTPUT cell
    ''' </summary>
    Public Overloads Function ToFlexibleValue(ByVal p_AddinContext As AddinContext, Optional ByVal p_ReferenceWorksheet As Microsoft.Office.Interop.Excel.Worksheet = Nothing) As FlexibleValue

        ''We initialize with defaults of the active worksheet for both where-to-look and starting cell
        If p_ReferenceWorksheet Is Nothing Then
            ' A chart sheet that is active is not a Worksheet, so this cast throws rather than
            ' falling back to a default.
            p_ReferenceWorksheet = CType(p_AddinContext.ExcelApplication.ActiveSheet, Microsoft.Office.Interop.Excel.Worksheet)
        End If
        ' The anchor is always cell A1 of the reference sheet, whichever sheet Me.Range lies on.
        Return New FlexibleValue(p_AddinContext, Me.Range, Me.DefiningText, p_ReferenceWorksheet.Cells(1, 1), True)

    End Function

End Class
