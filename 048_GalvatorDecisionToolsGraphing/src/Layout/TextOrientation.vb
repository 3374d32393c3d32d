' Names two text orientations; Horizontal is zero, so it is the enum's default value.
Namespace Layout

    Public Enum TextOrientation
        Horizontal = 0
        VerticalUp
    End Enum

End Namespace
