' Declares Excel's workbook and worksheet COM interfaces in the Excel interop namespace, for the
' graphing code that places charts in Excel. ComImport with a fixed Guid and TypeIdentifier makes
' each one a type-equivalent local interface, matched to Excel's interface by its GUID. Each
' member keeps its COM dispatch id through DispId.
Imports Galvator.DT.Graphing
Imports System.Runtime.InteropServices
Imports System.Runtime.InteropServices.Marshal

Namespace Global.Microsoft.Office.Interop.Excel
    ''' <summary>
    ''' FROM EXCEL protypes --- we'd like to get rid of these but that would involve work arounds
    ''' </summary>
    ''' <remarks>DELETE THESE IF WE JETTISON EXCEL</remarks>
    <ComImportAttribute(), GuidAttribute("000208DA-0000-0000-C000-000000000046"), TypeIdentifierAttribute()> Public Interface _Workbook
        ''' <summary>
        ''' LCIDConversion(0) has the runtime pass the locale id as the first unmanaged argument,
        ''' since Activate has no parameters of its own.
        ''' </summary>
        <DispIdAttribute(304), LCIDConversionAttribute(0)> Sub Activate()

        ''' <summary>
        ''' All three Object parameters marshal as VARIANTs (UnmanagedType.Struct), and
        ''' LCIDConversion(3) has the runtime insert the locale id after them.
        ''' </summary>
        <DispIdAttribute(277), LCIDConversionAttribute(3)> Sub Close(<OptionalAttribute(), [InAttribute](), MarshalAsAttribute(UnmanagedType.Struct)> ByVal SaveChanges As Object, <OptionalAttribute(), [InAttribute](), MarshalAsAttribute(UnmanagedType.Struct)> ByVal Filename As Object, <OptionalAttribute(), [InAttribute](), MarshalAsAttribute(UnmanagedType.Struct)> ByVal RouteWorkbook As Object)

        <DispIdAttribute(110)> ReadOnly Property Name() As String

        <DispIdAttribute(588)> ReadOnly Property ProtectStructure() As Boolean
        <DispIdAttribute(430)> ReadOnly Property Windows() As Windows

        <DispIdAttribute(494)> ReadOnly Property Worksheets() As Sheets

        ''' <summary>
        ''' Name marshals as a BSTR, and Type takes an XlLinkType value.
        ''' </summary>
        <DispIdAttribute(2047)> Sub BreakLink(<InAttribute(), MarshalAsAttribute(UnmanagedType.BStr)> ByVal Name As String, <InAttribute()> ByVal [Type] As XlLinkType)
    End Interface

    ''' <summary>
    ''' FROM EXCEL protypes --- we'd like to get rid of these but that would involve work arounds
    ''' </summary>
    ''' <remarks>DELETE THESE IF WE JETTISON EXCEL</remarks>
    <ComImportAttribute(), GuidAttribute("000208D8-0000-0000-C000-000000000046"), TypeIdentifierAttribute()> Public Interface _Worksheet
        <DispIdAttribute(1377)> ReadOnly Property Shapes() As Shapes
        <DispIdAttribute(238)> ReadOnly Property Cells() As [Range]

        ''' <summary>
        ''' Index is an optional VARIANT, the locale id goes in after it, and the result comes back
        ''' as a late-bound IDispatch Object.
        ''' </summary>
        <DispIdAttribute(1060), LCIDConversionAttribute(1)> Function ChartObjects(<OptionalAttribute(), [InAttribute](), MarshalAsAttribute(UnmanagedType.Struct)> ByVal Index As Object) As <MarshalAsAttribute(UnmanagedType.IDispatch)> Object


        <DispIdAttribute(211), LCIDConversionAttribute(2)> Sub Paste(<OptionalAttribute(), [InAttribute](), MarshalAsAttribute(UnmanagedType.Struct)> ByVal Destination As Object, <OptionalAttribute(), [InAttribute](), MarshalAsAttribute(UnmanagedType.Struct)> ByVal Link As Object)

        ''' <summary>
        ''' Cell1 is required and Cell2 optional, both marshalled as VARIANTs.
        ''' </summary>
        <DispIdAttribute(197)> ReadOnly Property Range(<InAttribute(), MarshalAsAttribute(UnmanagedType.Struct)> ByVal Cell1 As Object, <OptionalAttribute(), [InAttribute](), MarshalAsAttribute(UnmanagedType.Struct)> ByVal Cell2 As Object) As [Range]
    End Interface
End Namespace
