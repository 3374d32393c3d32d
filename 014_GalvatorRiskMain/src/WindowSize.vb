''' <summary>
'''   Specify the possible sizes for a window: Small, Medium, Large.
''' </summary>
Public Enum WindowSize
	''' <summary>
	'''   The command window size option in the settings has been set to small.
	''' </summary>
	Small
	''' <summary>
	'''   The command window size option in the settings has been set to medium.
	''' </summary>
	Medium
	''' <summary>
	'''   The command window size option in the settings has been set to large.
	''' </summary>
	Large
End Enum
