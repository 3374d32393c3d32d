''' <summary>
''' This structure is passed byval as a memory location to receive the value and flag from Get0dStatistic in FittingLibrary.
''' </summary>
<System.Runtime.InteropServices.StructLayout(System.Runtime.InteropServices.LayoutKind.Sequential)> _
Public Structure FitLibStatistic
    ' The value of this statistic.
    Public Value As Double
    ' The various possible flags.
    Public Flags As FitLibStatisticFlags
End Structure
