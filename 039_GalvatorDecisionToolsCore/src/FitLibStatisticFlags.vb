''' <summary>
''' Short-sized bit flags: OK is zero, and the other four bits combine by Or.
''' </summary>
<Flags()> _
Public Enum FitLibStatisticFlags As Short
    OK = 0
    Estimated = 1
    DoesNotExist = 2
    NotUnique = 4
    CalculationError = 8
End Enum
