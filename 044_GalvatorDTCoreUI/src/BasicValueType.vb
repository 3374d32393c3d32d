Namespace Global.Galvator.DT.Core

  ''' <summary>
  ''' The kind of value a DisplayTextManager reads and writes; the Configure methods set it.
  ''' </summary>
  Public Enum BasicValueType
    Unknown
    Text
    [Double]
    [Date]
    [Boolean]
    Number
    Array
    Formula
    DateTime
  End Enum

End Namespace
