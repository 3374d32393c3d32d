' Plain containers for exporting simulation trials: each TrialsData row holds one trial's elapsed
' time, result and statistics, plus a list of AdjustableCellData entries.
Imports Galvator.Risk.MainUI
Imports Galvator.Risk.Model
Imports Galvator.Risk.UI
Imports System.Collections.Generic
Imports System.Drawing

#Region "Export Data Classes"
Friend Class TrialsData
    Public Property Trial As Integer
    Public Property TimeElapsed As TimeSpan
    Public Property Result As Double
    Public Property StatMean As Double
    Public Property StatStdDev As Double
    Public Property StatMin As Double
    Public Property StatMax As Double
    Public Property AdjustableCells As List(Of AdjustableCellData)
End Class
Friend Class AdjustableCellData
    Public Property CellRef As String
    ''' <summary>
    ''' Format string in Excel's number format syntax, held as text alongside CellRef.
    ''' </summary>
    Public Property ExcelNumberFormat As String
    Public Property Value As Double ' the actual value for the trial
End Class

#End Region
