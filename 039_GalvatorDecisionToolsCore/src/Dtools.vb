' Exposes a native Excel add-in library to .NET through paired P/Invoke declarations, one bound to
' the 32-bit XLL and one to the 64-bit XLL, with the same entry point in each. Every public
' wrapper chooses between the pair with Environment.Is64BitProcess at call time, so a process only
' resolves the library that matches its bitness. InitializeWrapper caches the native instance id
' exposed by HVars and sets the flag that FreeDataProxy checks. Data proxies are opaque native
' handles: MakeDataProxy or MakeDataProxyFromMatrix creates one, the getters query it by variable
' index, and FreeDataProxy releases it. Native status codes and cancel flags are turned into .NET
' exceptions by the wrappers that check them.
Option Explicit On

Imports System
Imports System.Threading
Imports System.Runtime.InteropServices
Imports Excel = Microsoft.Office.Interop.Excel

Public Class Dtools
	''' <summary>
	''' Instance id returned by the native library in InitializeWrapper; it is zero until then and
	''' is read through HVars.
	''' </summary>
	Private Shared s_DtoolsHVars As Integer

	''' <summary>
	''' Each native export is declared twice, differing only in the library name; these Private
	''' declarations are reached only through the bitness-switching wrappers in the region below.
	''' </summary>
	<DllImport("DTOOLS7_x86.XLL", CharSet:=CharSet.Ansi, EntryPoint:="FreeDataProxy", ExactSpelling:=True, SetLastError:=True)> _
	Private Shared Sub FreeDataProxy86(ByVal dataProxy As IntPtr)
	End Sub
	<DllImport("DTOOLS7_x64.XLL", CharSet:=CharSet.Ansi, EntryPoint:="FreeDataProxy", ExactSpelling:=True, SetLastError:=True)> _
	Private Shared Sub FreeDataProxy64(ByVal dataProxy As IntPtr)
	End Sub
	<DllImport("DTOOLS7_x86.XLL", CharSet:=CharSet.Ansi, EntryPoint:="GetDataProxyCorrelationCoefficient", ExactSpelling:=True, SetLastError:=True)> _
	Private Shared Function GetDataProxyCorrelationCoefficient86(ByVal dataProxy As IntPtr, ByVal i As Integer, ByVal j As Integer) As Double
	End Function
	<DllImport("DTOOLS7_x64.XLL", CharSet:=CharSet.Ansi, EntryPoint:="GetDataProxyCorrelationCoefficient", ExactSpelling:=True, SetLastError:=True)> _
	Private Shared Function GetDataProxyCorrelationCoefficient64(ByVal dataProxy As IntPtr, ByVal i As Integer, ByVal j As Integer) As Double
	End Function
	''' <summary>
	''' The snapshot handle comes back as a 64-bit integer in both bitnesses; ExcelDataSet treats
	''' zero as failure.
	''' </summary>
	<DllImport("DTOOLS7_x86.XLL", CharSet:=CharSet.Ansi, EntryPoint:="GetDataProxySnapshot", ExactSpelling:=True, SetLastError:=True)> _
	Private Shared Function GetDataProxySnapshot86(ByVal dataProxy As IntPtr, ByVal index As Integer) As Long
	End Function
	<DllImport("DTOOLS7_x64.XLL", CharSet:=CharSet.Ansi, EntryPoint:="GetDataProxySnapshot", ExactSpelling:=True, SetLastError:=True)> _
	Private Shared Function GetDataProxySnapshot64(ByVal dataProxy As IntPtr, ByVal index As Integer) As Long
	End Function
	<DllImport("DTOOLS7_x86.XLL", CharSet:=CharSet.Ansi, EntryPoint:="GetDataProxyVariableHasData", ExactSpelling:=True, SetLastError:=True)> _
	Private Shared Function GetDataProxyVariableHasData86(ByVal dataProxy As IntPtr, ByVal index As Integer) As Boolean
	End Function
	<DllImport("DTOOLS7_x64.XLL", CharSet:=CharSet.Ansi, EntryPoint:="GetDataProxyVariableHasData", ExactSpelling:=True, SetLastError:=True)> _
	Private Shared Function GetDataProxyVariableHasData64(ByVal dataProxy As IntPtr, ByVal index As Integer) As Boolean
	End Function
	<DllImport("DTOOLS7_x86.XLL", CharSet:=CharSet.Ansi, EntryPoint:="GetDtoolsInstanceId", ExactSpelling:=True, SetLastError:=True)> _
	Private Shared Function GetDtoolsInstanceId86() As Integer
	End Function
	<DllImport("DTOOLS7_x64.XLL", CharSet:=CharSet.Ansi, EntryPoint:="GetDtoolsInstanceId", ExactSpelling:=True, SetLastError:=True)> _
	Private Shared Function GetDtoolsInstanceId64() As Integer
	End Function
	''' <summary>
	''' VBByRefStr passes the address as a mutable ANSI buffer by reference, so changes the native
	''' side makes are copied back into the managed string; the three enum arguments arrive as their
	''' integer values.
	''' </summary>
	<DllImport("DTOOLS7_x86.XLL", CharSet:=CharSet.Ansi, EntryPoint:="MakeDataProxy", ExactSpelling:=True, SetLastError:=True)> _
	Private Shared Function MakeDataProxy86(<MarshalAs(UnmanagedType.VBByRefStr)> ByRef dataRange As String _
	, ByVal dataLayout As Integer _
	, ByVal exclusionMode As Integer _
	, ByVal pearsonOrSpearman As Integer _
	) As IntPtr
	End Function
	<DllImport("DTOOLS7_x64.XLL", CharSet:=CharSet.Ansi, EntryPoint:="MakeDataProxy", ExactSpelling:=True, SetLastError:=True)> _
	Private Shared Function MakeDataProxy64(<MarshalAs(UnmanagedType.VBByRefStr)> ByRef dataRange As String _
	, ByVal dataLayout As Integer _
	, ByVal exclusionMode As Integer _
	, ByVal pearsonOrSpearman As Integer _
	) As IntPtr
	End Function

	''' <summary>
	''' The data travel as a SAFEARRAY of doubles instead of a range address, so a proxy can be
	''' built from values already in memory.
	''' </summary>
	<DllImport("DTOOLS7_x86.XLL", CharSet:=CharSet.Ansi, EntryPoint:="MakeDataProxyFromMatrix", ExactSpelling:=True, SetLastError:=True)> _
	Private Shared Function MakeDataProxyFromMatrix86 _
		(<MarshalAs(UnmanagedType.SafeArray)> ByRef p_Data As Double(,) _
		, ByVal dataLayout As Integer _
		, ByVal exclusionMode As Integer _
		, ByVal pearsonOrSpearman As Integer _
		) As IntPtr
	End Function

	<DllImport("DTOOLS7_x64.XLL", CharSet:=CharSet.Ansi, EntryPoint:="MakeDataProxyFromMatrix", ExactSpelling:=True, SetLastError:=True)> _
	Private Shared Function MakeDataProxyFromMatrix64 _
		(<MarshalAs(UnmanagedType.SafeArray)> ByRef p_Data As Double(,) _
		, ByVal dataLayout As Integer _
		, ByVal exclusionMode As Integer _
		, ByVal pearsonOrSpearman As Integer _
		) As IntPtr
	End Function

	''' <summary>
	''' The formula goes in and comes back through the same by-reference ANSI BSTR; the two Short
	''' flags carry 1 or 0, and ResolveFormula treats any nonzero result as failure.
	''' </summary>
	<DllImport("DTOOLS7_x86.XLL", CharSet:=CharSet.Ansi, EntryPoint:="ResolveFormulaVB", ExactSpelling:=True, SetLastError:=True)> _
	Private Shared Function ResolveFormulaVB86 _
		(p_Range As Excel.Range, <MarshalAs(UnmanagedType.AnsiBStr)> ByRef p_Formula As String, p_RemovePropertyFunctions As Short, p_FormulaIsInLocalLanguage As Short) _
		As Integer
	End Function
	<DllImport("DTOOLS7_x64.XLL", CharSet:=CharSet.Ansi, EntryPoint:="ResolveFormulaVB", ExactSpelling:=True, SetLastError:=True)> _
	Private Shared Function ResolveFormulaVB64 _
		(p_Range As Excel.Range, <MarshalAs(UnmanagedType.AnsiBStr)> ByRef p_Formula As String, p_RemovePropertyFunctions As Short, p_FormulaIsInLocalLanguage As Short) _
		As Integer
	End Function

	''' <summary>
	''' Declared Unicode; the returned SAFEARRAY of strings is converted by the marshaler into a
	''' .NET String array.
	''' </summary>
	<DllImport("DTOOLS7_x86.XLL", CharSet:=CharSet.Unicode, EntryPoint:="RiskFindCorrelations", ExactSpelling:=True, SetLastError:=True)>
	Private Shared Function RiskFindCorrelations86() As <MarshalAs(UnmanagedType.SafeArray)> String()
	End Function
	<DllImport("DTOOLS7_x64.XLL", CharSet:=CharSet.Unicode, EntryPoint:="RiskFindCorrelations", ExactSpelling:=True, SetLastError:=True)>
	Private Shared Function RiskFindCorrelations64() As <MarshalAs(UnmanagedType.SafeArray)> String()
	End Function

	''' <summary>
	''' Binds to the export with the 2 suffix; p_WasCanceled is written by the native code and
	''' checked by PerformModelScan separately from the return value.
	''' </summary>
	<DllImport("DTOOLS7_x86.XLL", CharSet:=CharSet.Ansi, EntryPoint:="RiskFindInputsAndOutputs2", ExactSpelling:=True, SetLastError:=True)> _
	Private Shared Function RiskFindInputsAndOutputs86(ByVal p_StartingSimulation As Short, ByVal p_InputSaveMode As Integer, ByRef p_WasCanceled As Integer) As Integer
	End Function
	<DllImport("DTOOLS7_x64.XLL", CharSet:=CharSet.Ansi, EntryPoint:="RiskFindInputsAndOutputs2", ExactSpelling:=True, SetLastError:=True)> _
	Private Shared Function RiskFindInputsAndOutputs64(ByVal p_StartingSimulation As Short, ByVal p_InputSaveMode As Integer, ByRef p_WasCanceled As Integer) As Integer
	End Function
	'the corrections matrix is adjusted for determinant
	<DllImport("DTOOLS7_x86.XLL", CharSet:=CharSet.Ansi, EntryPoint:="RiskCheckCorrelationMatrixNet", ExactSpelling:=True, SetLastError:=True)> _
	Private Shared Function RiskCheckCorrelationMatrixNet86 _
		(<MarshalAs(UnmanagedType.SafeArray)> ByVal matrix As Double(,) _
		, <MarshalAs(UnmanagedType.SafeArray)> ByVal weights As Double(,) _
		) As <MarshalAs(UnmanagedType.SafeArray)> Double(,)
	End Function
	'the corrections matrix is adjusted for determinant
	<DllImport("DTOOLS7_x64.XLL", CharSet:=CharSet.Ansi, EntryPoint:="RiskCheckCorrelationMatrixNet", ExactSpelling:=True, SetLastError:=True)> _
	Private Shared Function RiskCheckCorrelationMatrixNet64 _
		(<MarshalAs(UnmanagedType.SafeArray)> ByVal matrix As Double(,) _
		, <MarshalAs(UnmanagedType.SafeArray)> ByVal weights As Double(,) _
		) As <MarshalAs(UnmanagedType.SafeArray)> Double(,)
	End Function

	''' <summary>
	''' BStr is used in both directions: the address is passed in as a BSTR and the name comes back
	''' as a BSTR that the marshaler converts to a String and then frees.
	''' </summary>
	<DllImport("DTOOLS7_x86.XLL", CharSet:=CharSet.Unicode, EntryPoint:="GetInputNameFromCellAddrAndIndex", ExactSpelling:=True, SetLastError:=True)>
	Private Shared Function GetInputNameFromCellAddrAndIndex86(<MarshalAs(UnmanagedType.BStr)> ByVal p_FQRangeAddress As String, ByVal p_InputIndex As Integer) As <MarshalAs(UnmanagedType.BStr)> String
	End Function

	<DllImport("DTOOLS7_x64.XLL", CharSet:=CharSet.Unicode, EntryPoint:="GetInputNameFromCellAddrAndIndex", ExactSpelling:=True, SetLastError:=True)>
	Private Shared Function GetInputNameFromCellAddrAndIndex64(<MarshalAs(UnmanagedType.BStr)> ByVal p_FQRangeAddress As String, ByVal p_InputIndex As Integer) As <MarshalAs(UnmanagedType.BStr)> String
	End Function

	''' <summary>
	''' These three exports report or change the state of Excel's COM message filter; the wrappers
	''' convert the first result to Boolean and discard the results of the other two.
	''' </summary>
	<DllImport("DTOOLS7_x86.XLL", CharSet:=CharSet.Ansi, EntryPoint:="ExcelCOMMessageFilterIsRemoved", ExactSpelling:=True, SetLastError:=True)> _
	Private Shared Function ExcelCOMMessageFilterIsRemoved86() As Integer
	End Function
	<DllImport("DTOOLS7_x64.XLL", CharSet:=CharSet.Ansi, EntryPoint:="ExcelCOMMessageFilterIsRemoved", ExactSpelling:=True, SetLastError:=True)> _
	Private Shared Function ExcelCOMMessageFilterIsRemoved64() As Integer
	End Function

	<DllImport("DTOOLS7_x86.XLL", CharSet:=CharSet.Ansi, EntryPoint:="RestoreExcelCOMMessageFilter", ExactSpelling:=True, SetLastError:=True)> _
	Private Shared Function RestoreExcelCOMMessageFilter86() As Integer
	End Function
	<DllImport("DTOOLS7_x64.XLL", CharSet:=CharSet.Ansi, EntryPoint:="RestoreExcelCOMMessageFilter", ExactSpelling:=True, SetLastError:=True)> _
	Private Shared Function RestoreExcelCOMMessageFilter64() As Integer
	End Function

	<DllImport("DTOOLS7_x86.XLL", CharSet:=CharSet.Ansi, EntryPoint:="UndoRestoreExcelCOMMessageFilter", ExactSpelling:=True, SetLastError:=True)>
	Private Shared Function UndoRestoreExcelCOMMessageFilter86() As Integer
	End Function
	<DllImport("DTOOLS7_x64.XLL", CharSet:=CharSet.Ansi, EntryPoint:="UndoRestoreExcelCOMMessageFilter", ExactSpelling:=True, SetLastError:=True)>
	Private Shared Function UndoRestoreExcelCOMMessageFilter64() As Integer
	End Function

	''' <summary>
	''' Fills the three by-reference strings for an exception id; HandleException treats a zero
	''' return as no details available.
	''' </summary>
	<DllImport("DTOOLS7_x86.XLL", CharSet:=CharSet.Ansi, EntryPoint:="GetExceptionInfoVB", ExactSpelling:=True, SetLastError:=True)>
	Private Shared Function GetExceptionInfoVB86 _
		(ByVal exceptionId As Integer _
		, <MarshalAs(UnmanagedType.AnsiBStr)> ByRef exceptionName As String _
		, <MarshalAs(UnmanagedType.AnsiBStr)> ByRef methodName As String _
		, <MarshalAs(UnmanagedType.AnsiBStr)> ByRef message As String _
		) As Integer
	End Function
	<DllImport("DTOOLS7_x64.XLL", CharSet:=CharSet.Ansi, EntryPoint:="GetExceptionInfoVB", ExactSpelling:=True, SetLastError:=True)>
	Private Shared Function GetExceptionInfoVB64 _
		(ByVal exceptionId As Integer _
		, <MarshalAs(UnmanagedType.AnsiBStr)> ByRef exceptionName As String _
		, <MarshalAs(UnmanagedType.AnsiBStr)> ByRef methodName As String _
		, <MarshalAs(UnmanagedType.AnsiBStr)> ByRef message As String _
		) As Integer
	End Function

#Region "Wrappers & Public Methods"
	''' <summary>
	''' Set by InitializeWrapper and cleared by FreeWrapper; while it is False, FreeDataProxy does
	''' nothing.
	''' </summary>
	Shared s_Initialized As Boolean = False

	''' <summary>
	''' The class keeps all its state in Shared fields, so instances carry none.
	''' </summary>
	Public Sub New()
	End Sub

	''' <summary>
	''' Call once before using the wrappers; a second call throws unless FreeWrapper ran in between.
	''' The instance id is fetched from whichever library matches the process bitness.
	''' </summary>
	Friend Shared Sub InitializeWrapper()
		If Dtools.s_Initialized Then _
			Throw New InvalidOperationException("Class already initialized.")

		If Environment.Is64BitProcess Then
			s_DtoolsHVars = GetDtoolsInstanceId64()
		Else
			s_DtoolsHVars = GetDtoolsInstanceId86()
		End If

		s_Initialized = True
	End Sub

	''' <summary>
	''' Only clears the flag, so InitializeWrapper may run again; s_DtoolsHVars keeps its last
	''' value.
	''' </summary>
	Friend Shared Sub FreeWrapper()
		s_Initialized = False
	End Sub

	Public Shared ReadOnly Property Initialized() As Boolean
		Get
			Return s_Initialized
		End Get
	End Property

	Public Shared ReadOnly Property HVars() As Integer
		Get
			Return s_DtoolsHVars
		End Get
	End Property

	''' <summary>
	''' Releases a handle made by MakeDataProxy or MakeDataProxyFromMatrix. Before InitializeWrapper
	''' or after FreeWrapper the call returns without reaching the native library.
	''' </summary>
	Public Shared Sub FreeDataProxy(ByVal p_DataProxyHandle As IntPtr)
		If Not s_Initialized Then Exit Sub
		If Environment.Is64BitProcess Then
			FreeDataProxy64(p_DataProxyHandle)
		Else
			FreeDataProxy86(p_DataProxyHandle)
		End If
	End Sub

	''' <summary>
	''' The coefficient is computed natively by the Pearson or Spearman method chosen when the proxy
	''' was made; both indexes are passed through unchanged, and ExcelDataSet uses zero-based ones.
	''' </summary>
	Public Shared Function GetDataProxyCorrelationCoefficient(ByVal p_DataProxyHandle As IntPtr, ByVal p_VariableIndex1 As Integer, ByVal p_VariableIndex2 As Integer) As Double
		If Environment.Is64BitProcess Then
			Return GetDataProxyCorrelationCoefficient64(p_DataProxyHandle, p_VariableIndex1, p_VariableIndex2)
		Else
			Return GetDataProxyCorrelationCoefficient86(p_DataProxyHandle, p_VariableIndex1, p_VariableIndex2)
		End If
	End Function

	''' <summary>
	''' Passes the index straight through; a zero result is the failure case that
	''' ExcelDataSet.MakeDataSnapshot checks for.
	''' </summary>
	Public Shared Function GetDataProxySnapshot(ByVal p_DataProxyHandle As IntPtr, ByVal p_VariableIndex As Integer) As Long
		If Environment.Is64BitProcess Then
			Return GetDataProxySnapshot64(p_DataProxyHandle, p_VariableIndex)
		Else
			Return GetDataProxySnapshot86(p_DataProxyHandle, p_VariableIndex)
		End If
	End Function

	''' <summary>
	''' ExcelDataSet reports a variable as suppressed when this returns False.
	''' </summary>
	Public Shared Function GetDataProxyVariableHasData(ByVal p_DataProxyHandle As IntPtr, ByVal p_VariableIndex As Integer) As Boolean
		If Environment.Is64BitProcess Then
			Return GetDataProxyVariableHasData64(p_DataProxyHandle, p_VariableIndex)
		Else
			Return GetDataProxyVariableHasData86(p_DataProxyHandle, p_VariableIndex)
		End If
	End Function

	''' <summary>
	''' Looks up an input name by a fully qualified range address and an index; the address string
	''' is passed exactly as the caller supplies it.
	''' </summary>
	Public Shared Function GetInputNameFromCellAddrAndIndex(ByVal p_FullyQualifiedRangeAddress As String, ByVal p_FuncIndex As Integer) As String
		If Environment.Is64BitProcess Then
			Return GetInputNameFromCellAddrAndIndex64(p_FullyQualifiedRangeAddress, p_FuncIndex)
		Else
			Return GetInputNameFromCellAddrAndIndex86(p_FullyQualifiedRangeAddress, p_FuncIndex)
		End If
	End Function

	Public Shared Function MakeDataProxy _
	(ByVal p_ExcelRange As Microsoft.Office.Interop.Excel.Range _
	, ByVal p_VariableLayout As ExcelVariableLayout _
	, ByVal p_ExclusionMode As DataExclusionMode _
	, ByVal p_CorrelationCalculationMethod As CorrelationCalculationMethod _
	) As IntPtr

		' The arguments request an absolute, A1-style, external reference, so the localized
		' address carries the workbook and sheet, and the native side can resolve it without the
		' active sheet.
		Dim rangeaddress As String
		If Environment.Is64BitProcess Then
			rangeaddress = p_ExcelRange.AddressLocal(True, True, Excel.XlReferenceStyle.xlA1, True)
			Return MakeDataProxy64(rangeaddress, p_VariableLayout, p_ExclusionMode, p_CorrelationCalculationMethod)
		Else
			rangeaddress = p_ExcelRange.AddressLocal(True, True, Excel.XlReferenceStyle.xlA1, True)
			Return MakeDataProxy86(rangeaddress, p_VariableLayout, p_ExclusionMode, p_CorrelationCalculationMethod)
		End If

	End Function

	''' <summary>
	''' Builds the same kind of proxy handle as MakeDataProxy, but from a matrix; the caller
	''' releases it the same way, with FreeDataProxy.
	''' </summary>
	Public Shared Function MakeDataProxyFromMatrix _
		(p_Data As Double(,) _
		, ByVal p_VariableLayout As ExcelVariableLayout _
		, ByVal p_ExclusionMode As DataExclusionMode _
		, ByVal p_CorrelationCalculationMethod As CorrelationCalculationMethod _
		) As IntPtr
		If Environment.Is64BitProcess Then
			Return MakeDataProxyFromMatrix64(p_Data, p_VariableLayout, p_ExclusionMode, p_CorrelationCalculationMethod)
		Else
			Return MakeDataProxyFromMatrix86(p_Data, p_VariableLayout, p_ExclusionMode, p_CorrelationCalculationMethod)
		End If
	End Function

	''' <summary>
	''' Runs the native check on a square matrix with no weights. The result is True when the native
	''' call returns no corrected matrix; otherwise it is False, and the corrected matrix is handed
	''' back in p_CorrectedMatrix.
	''' </summary>
	Public Shared Function RiskCheckCorrelationMatrix _
		( p_SourceMatrix As Double(,) _
		, Optional ByRef p_CorrectedMatrix As Double(,) = Nothing _
		) As Boolean
		If p_SourceMatrix.Rank <> 2 Then _
			Throw New ArgumentException("SourceMatrix")
		' Only the upper bounds are compared: a 3x3 array (bounds 2 and 2) passes, while a 3x4
		' array (bounds 2 and 3) throws.
		If p_SourceMatrix.GetUpperBound(0) <> p_SourceMatrix.GetUpperBound(1) Then _
			Throw New ArgumentException("SourceMatrix")

		If Environment.Is64BitProcess Then
			p_CorrectedMatrix = RiskCheckCorrelationMatrixNet64(p_SourceMatrix, Nothing)
		Else
			p_CorrectedMatrix = RiskCheckCorrelationMatrixNet86(p_SourceMatrix, Nothing)
		End If

		' A corrected matrix that comes back as Nothing means the check passed, so the caller gets
		' True and p_CorrectedMatrix is left as Nothing.
		Return p_CorrectedMatrix Is Nothing
	End Function

	''' <summary>
	''' Runs the native input and output scan with both mode arguments set to zero.
	''' </summary>
	Public Shared Sub PerformModelScan()
		Dim returnCode As Integer
		Dim canceled As Integer
		If Environment.Is64BitProcess Then
			returnCode = RiskFindInputsAndOutputs64(CShort(0), 0, canceled)
		Else
			returnCode = RiskFindInputsAndOutputs86(CShort(0), 0, canceled)
		End If
		' Cancellation is checked before the return code, so a canceled scan raises
		' OperationCanceledException even when the return code is also nonzero.
		If canceled <> 0 Then _
			Throw New OperationCanceledException
		If returnCode <> 0 Then _
			Throw New OperationFailedException("ModelScan")
	End Sub

	''' <summary>
	''' Resolves a formula against p_Range through the native library. The by-reference native call
	''' rewrites a local copy, and that copy is returned on success.
	''' </summary>
	Public Shared Function ResolveFormula _
		( p_Range As Excel.Range _
		, ByVal p_Formula As String _
		, ByVal p_RemovePropertyFunctions As Boolean _
		, ByVal p_FormulaIsInLocalLanguage As Boolean _
		) As String
		Dim formulaCopy As String = p_Formula
		Dim Ret As Integer
		If Environment.Is64BitProcess Then
			' IIf returns Object, so CShort turns the chosen 1 or 0 into the Short flag; True is
			' sent as 1, not VB's -1.
			Ret = ResolveFormulaVB64(p_Range, formulaCopy, CShort(IIf(p_RemovePropertyFunctions, 1, 0)), CShort(IIf(p_FormulaIsInLocalLanguage, 1, 0)))
		Else
			Ret = ResolveFormulaVB86(p_Range, formulaCopy, CShort(IIf(p_RemovePropertyFunctions, 1, 0)), CShort(IIf(p_FormulaIsInLocalLanguage, 1, 0)))
		End If
		' On any nonzero result the caller gets an exception instead of formula text.
		If Ret <> 0 Then _
			Throw New OperationFailedException("ResolveFormula failed.")
		Return formulaCopy
	End Function

	''' <summary>
	''' Returns whatever string array the native search produces, with no checking.
	''' </summary>
	Public Shared Function RiskFindCorrelations() As String()
		If Environment.Is64BitProcess Then
			Return RiskFindCorrelations64()
		Else
			Return RiskFindCorrelations86()
		End If
	End Function

	''' <summary>
	''' A nonzero native result means the filter is removed.
	''' </summary>
	Public Shared Function ExcelCOMMessageFilterIsRemoved() As Boolean
		If Environment.Is64BitProcess Then
			Return ExcelCOMMessageFilterIsRemoved64() <> 0
		Else
			Return ExcelCOMMessageFilterIsRemoved86() <> 0
		End If
	End Function

	''' <summary>
	''' Waits 10 milliseconds before calling the native restore; the native result is ignored.
	''' </summary>
	Public Shared Sub RestoreExcelCOMMessageFilter()
		Thread.Sleep(10)
		If Environment.Is64BitProcess Then
			RestoreExcelCOMMessageFilter64()
		Else
			RestoreExcelCOMMessageFilter86()
		End If
	End Sub

	''' <summary>
	''' Calls the native undo of RestoreExcelCOMMessageFilter and ignores its result.
	''' </summary>
	Public Shared Sub UndoRestoreExcelCOMMessageFilter()
		If Environment.Is64BitProcess Then
			UndoRestoreExcelCOMMessageFilter64()
		Else
			UndoRestoreExcelCOMMessageFilter86()
		End If
	End Sub


	''' <summary>
	''' Turns a native exception id into an OperationFailedException. An id of zero returns quietly.
	''' Otherwise only the message is kept from the fetched details, and a fixed message is used
	''' when the lookup returns zero.
	''' </summary>
	Private Sub HandleException(ByVal p_ExceptionHandle As Integer)
		If p_ExceptionHandle = 0 Then _
			Exit Sub

		Dim Ret As Integer = 0
		Dim excName As String = ""
		Dim excMethodName As String = ""
		Dim excMessage As String = ""
		If Environment.Is64BitProcess Then
			Ret = GetExceptionInfoVB64(p_ExceptionHandle, excName, excMethodName, excMessage)
		Else
			Ret = GetExceptionInfoVB86(p_ExceptionHandle, excName, excMethodName, excMessage)
		End If

		If Ret = 0 Then _
			excMessage = "A RskLib error occurred."

		Throw New OperationFailedException(excMessage)
	End Sub

#End Region	'Public methods
End Class
