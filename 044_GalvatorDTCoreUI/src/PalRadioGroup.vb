Imports System.ComponentModel

''' <summary>
''' The option group the forms place in TableLayoutPanel cells.
''' </summary>
<ToolboxItem(True)> _
Public Class PalRadioGroup
  Inherits DevExpress.XtraEditors.RadioGroup
End Class
