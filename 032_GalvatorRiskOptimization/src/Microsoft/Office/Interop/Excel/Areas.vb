' Declares a COM interop interface, dispatched through IDispatch, for Excel's collection of
' ranges: Count reports how many there are and the default indexed property returns each Range.
Imports Galvator.Risk.Optimization
Imports System.Runtime.InteropServices

Namespace Global.Microsoft.Office.Interop.Excel
	<ComImport(),Guid("00020860-0000-0000-C000-000000000046"),InterfaceType(ComInterfaceType.InterfaceIsIDispatch),TypeIdentifier()>  _
	Public Interface Areas
		Inherits System.Collections.IEnumerable
		<DispId(118)>  _
ReadOnly Property Count() As Integer
		<DispId(0)>  _
Default ReadOnly Property _Default(<[In]()> ByVal Index As Integer) As <MarshalAs(UnmanagedType.Interface)> Microsoft.Office.Interop.Excel.Range
	End Interface
End Namespace
