''' <summary>
''' Enumerations for a field's data type, horizontal alignment and sort order; brackets let Visual
''' Basic keywords serve as member names.
''' </summary>
Public Enum PalFieldDataType
	None = 0
	[Integer] = 1
	[Decimal] = 2
	DateTime = 3
	[String] = 4
	[Boolean] = 5
	[Object] = 6
End Enum

Public Enum PalFieldHorzAlignment
	[Default] = 0
	Near = 1
	Center = 2
	Far = 3
End Enum

Public Enum PalFieldSortOrder
	None = 0
	Ascending = 1
	Descending = 2
End Enum
