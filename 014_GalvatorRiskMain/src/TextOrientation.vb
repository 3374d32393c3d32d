''' <summary>
'''   Enumerates the types of orientation texts.
''' </summary>
Public Enum TextOrientation
	''' <summary>
	''' Horizontal is 0, so it is the type's default value.
	''' </summary>
	Horizontal
	Vertical
End Enum
