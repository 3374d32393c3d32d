Imports System.ComponentModel

''' <summary>
''' The label the forms place in TableLayoutPanel cells; layout comes from the cell and the
''' designer's AutoSizeMode.
''' </summary>
<ToolboxItem(True)> _
Public Class PalTLPLabel
  Inherits DevExpress.XtraEditors.LabelControl
End Class
