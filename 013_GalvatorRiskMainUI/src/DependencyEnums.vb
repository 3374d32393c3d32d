''' <summary>
''' Naming and row-or-column layout choices for repeated correlation instances.
''' </summary>
Public Enum RepeatedCorrelationInstanceNames
    Integers
    FromRange
End Enum

Public Enum RepeatedCorrelationLayout
	InstancesInRows
	InstancesInColumns
End Enum
