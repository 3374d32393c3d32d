' Exception whose message is either passed in directly or looked up by numeric ID from the native
' add-in library. The 32-bit or 64-bit library is chosen to match the running process.
Imports System.Runtime.InteropServices

Public Class DtoolsException
    Inherits Galvator.DT.Core.PalDisplayableException

#Disable Warning BC42105
#Disable Warning BC42106
#Disable Warning BC42353
	''' <summary>
	''' Both declarations bind the same export in two differently built libraries. Each is resolved
	''' only when called, so only the library matching the process bitness is loaded.
	''' </summary>
	Private Declare Unicode Function GetExceptionInfoWVB86 Lib "DTOOLS8_x86.XLL" Alias "GetExceptionInfoWVB" _
			(ByVal exceptionId As Integer, <MarshalAs(UnmanagedType.BStr)> ByRef exceptionName As String, <MarshalAs(UnmanagedType.BStr)> ByRef methodName As String, <MarshalAs(UnmanagedType.BStr)> ByRef message As String) As Integer
	Private Declare Unicode Function GetExceptionInfoWVB64 Lib "DTOOLS8_x64.XLL" Alias "GetExceptionInfoWVB" _
			(ByVal exceptionId As Integer, <MarshalAs(UnmanagedType.BStr)> ByRef exceptionName As String, <MarshalAs(UnmanagedType.BStr)> ByRef methodName As String, <MarshalAs(UnmanagedType.BStr)> ByRef message As String) As Integer
#Enable Warning BC42105
#Enable Warning BC42106
#Enable Warning BC42353

	''' <summary>
	''' A zero return from the native call is treated as failure and replaced by fixed fallback
	''' text. Otherwise the message out-parameter is returned, and the exception and method names
	''' are discarded.
	''' </summary>
	Private Shared Function DetermineExceptionMessage(p_ExceptionID As Integer) As String
		Dim t_ExceptionName As String = Nothing
		Dim t_MethodName As String = Nothing
		Dim t_Message As String = Nothing
		Dim t_Result As Integer
		If Environment.Is64BitProcess Then
			t_Result = GetExceptionInfoWVB64(p_ExceptionID, t_ExceptionName, t_MethodName, t_Message)
		Else
			t_Result = GetExceptionInfoWVB86(p_ExceptionID, t_ExceptionName, t_MethodName, t_Message)
		End If
		If t_Result = 0 Then
			t_Message = "A DecisionTools Exception Occurred"
		End If
		Return t_Message
	End Function

	Public Sub New(p_Message As String)
		MyBase.New(p_Message)
	End Sub

	Public Sub New(p_RawExceptionID As Integer)
		MyBase.New(DetermineExceptionMessage(p_RawExceptionID))
	End Sub
End Class
