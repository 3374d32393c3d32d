Namespace Global.Galvator.DT.Core

  ''' <summary>
  ''' The kind of value a DisplayTextManager reads and writes; the Configure methods set it.
  ''' </summary>
  Public Enum BasicValueType
    Type_Unknown
    Type_String
    Type_Double
    Type_Date
    Type_Boolean
  End Enum

End Namespace
