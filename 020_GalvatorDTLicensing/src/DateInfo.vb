' COM-visible value type holding a calendar date as three Short fields, filled from a Date and
' printed as year-month-day without zero padding.
Option Strict On
Option Explicit On
Imports Galvator

<Runtime.InteropServices.ComVisible(True)>
Public Structure DateInfo
    Public Year As Short
    Public Month As Short
    Public Day As Short

    Friend Sub New(ByVal p_Date As Date)
        ' Runs the default structure initializer, which zeroes all fields, before the three are
        ' assigned.
        Me.New
        Year = CShort(p_Date.Year)
        Month = CShort(p_Date.Month)
        Day = CShort(p_Date.Day)
    End Sub
    Public Overrides Function ToString() As String
        Return Year & "-" & Month & "-" & Day
    End Function
End Structure
