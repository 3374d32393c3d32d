''' <summary>Languages the products are localized to; values are the Windows primary language identifiers the native libraries take.</summary>
Public Enum Language
    None = 0
    Chinese = 4
    German = 7
    English = 9
    Spanish = 10
    French = 12
    Japanese = 17
    Polish = 21
    Portuguese = 22
    Russian = 25
    Custom = -1
    Current = -2
End Enum
