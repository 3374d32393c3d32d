''' <summary>
''' Inside-border choices, numbered implicitly from None at 0 to Ignore at 4.
''' </summary>
Public Enum InsideBorderType
    None
    Horizontal
    Vertical
    HorizontalAndVertical
    Ignore
End Enum
