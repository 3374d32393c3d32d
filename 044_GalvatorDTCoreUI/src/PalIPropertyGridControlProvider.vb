''' <summary>
''' Implemented by objects shown in a VGridControl, so callers can check for an open edit and ask
''' for a redraw.
''' </summary>
Public Interface PalIPropertyGridControlProvider
' We use this to query the control being used to display this object to see whether anything is being edited
  Function GridControl() As DevExpress.XtraVerticalGrid.VGridControl
  Sub RefreshDisplay() ' Get the display to refresh
End Interface
