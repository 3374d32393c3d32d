Imports System.ComponentModel

''' <summary>
''' The check box the forms place in TableLayoutPanel cells.
''' </summary>
<ToolboxItem(True)> _
Public Class PalTLPCheckEdit
  Inherits DevExpress.XtraEditors.CheckEdit
End Class
