''' <summary>
''' Table shapes numbered implicitly from None at 0 to WideAndTall at 4.
''' </summary>
Public Enum ReportTableFormat
    None
    Small
    Wide
    Tall
    WideAndTall
End Enum
