''' <summary>Summary statistics returned by RSK5_GetStat().</summary>
<System.Runtime.InteropServices.StructLayout(System.Runtime.InteropServices.LayoutKind.Sequential)> _
Public Structure RSK5_STATS
    ''' <summary>
    ''' Sequential layout makes field order the memory layout, so these four Integer counts must
    ''' stay first and in this order.
    ''' </summary>
    Public NumTotalData As Integer
    Public NumUsedData As Integer
    Public NumErrs As Integer
    Public NumFiltered As Integer
    ''' <summary>
    ''' Seven Doubles follow the counts in this fixed order.
    ''' </summary>
    Public Min As Double
    Public Max As Double
    Public Mean As Double
    Public Sd As Double
    Public Var As Double
    Public Skewness As Double
    Public Kurtosis As Double
End Structure
