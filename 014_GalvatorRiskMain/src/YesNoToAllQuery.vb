''' <summary>
'''   options available when querying
''' </summary>
Public Enum YesNoToAllQuery
	''' <summary>
	''' NoToAll is 0; the rest count up to Cancel at 4.
	''' </summary>
	NoToAll = 0
	No
	Yes
	YesToAll
	Cancel
End Enum
