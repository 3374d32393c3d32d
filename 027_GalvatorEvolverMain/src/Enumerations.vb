Public Enum OptimizerSavedRecalcStatus
    None
    [Partial]
    Full
    Stale
End Enum

''' <summary>
''' ToString of these names gives the field Name and the keys Table_FieldCaption_ and
''' Table_FieldDescription_, so renaming a value changes those lookups.
''' </summary>
Public Enum EvolverFieldCommonType

    None
    SolverInfo_min
    SolverInfo_max
    Status
    DataType
    Name
    Workbook
    Worksheet
    Category
    Cell
    [Function]

End Enum

Public Enum EvolverTableStatusItemType

    '  ItemType properties are used to determine which status item to
    '  display given a specific item on the tree.
    '  NOTE: If you add a new enum here, and you want it to have a tool-tip
    '  you must add the corresponding string in the ResourceDictionary
    '  file in /Resources/Strings/en-us.
    [Default]
    Lock
    [Error]
    Warning

End Enum

''' <summary>
''' The status item constructor places Error on the Left, Warning in the Center and Lock on the
''' Right.
''' </summary>
Public Enum EvolverTableStatusLocation

    Left
    Center
    Right

End Enum
