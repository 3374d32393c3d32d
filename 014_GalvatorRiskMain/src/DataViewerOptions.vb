' Bundles the Excel range and parsing choices for a data viewer dialog: variable layout, whether
' the first cells hold names, data exclusion mode and correlation method. The constructor copies
' each argument into a settable property without checking it, so a Nothing range or any enum value
' is stored as given.
Imports Microsoft.Office.Interop
Imports Galvator.DT

''' <summary>
''' represents the dialog options
''' </summary>
Public Class DataViewerOptions
    ''' <summary>
    ''' Initializes a new instance of the <see cref="T:DataViewerOptions"/> class.
    ''' </summary>
    Public Sub New(ByVal p_ExcelRange As Excel.Range, ByVal p_VariableLayout As XLUtil.ExcelVariableLayout, _
        ByVal p_NamesInFirstCells As Boolean, ByVal p_DataExclusionMode As XLUtil.DataExclusionMode, _
        ByVal p_CorrelationCalculationMethod As XLUtil.CorrelationCalculationMethod)

        Me.ExcelRange = p_ExcelRange
        Me.VariableLayout = p_VariableLayout
        Me.NamesInFirstCells = p_NamesInFirstCells
        Me.DataExclusionMode = p_DataExclusionMode
        Me.CorrelationCalculationMethod = p_CorrelationCalculationMethod

    End Sub

    ''' <summary>
    ''' The properties stay writable after construction, so callers can adjust single options
    ''' without building a new instance.
    ''' </summary>
    Public Property ExcelRange As Excel.Range
    Public Property VariableLayout As XLUtil.ExcelVariableLayout
    Public Property NamesInFirstCells As Boolean
    Public Property DataExclusionMode As XLUtil.DataExclusionMode
    Public Property CorrelationCalculationMethod As XLUtil.CorrelationCalculationMethod
End Class
