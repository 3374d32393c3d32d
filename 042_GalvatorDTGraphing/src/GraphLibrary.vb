' Reference-counts use of the native fitting library. Core.FitLib is initialized only when the
' count goes from 0 to 1, and freed only when it drops back to 0. Each call returns the new count.
' The instance methods ending in COM forward to the shared ones for COM callers, and
' CreateCOMFactory requires at least one outstanding initialization.
Imports System.Runtime.InteropServices
<System.Runtime.InteropServices.ClassInterface(ClassInterfaceType.AutoDual)> Public Class GraphLibrary

  ' Ref-counted initialization.
  Private Shared s_InitializationCount As Integer = 0

  Public Sub Reserved()
    ' Placeholder
    ' This method must not be removed without accounting for its effect on 
    ' the machine-readable layout of the COM interface.  
  End Sub

  Public Shared Function InitializeLibrary() As Integer
    If (s_InitializationCount = 0) Then
      Core.FitLib.InitializeLibrary()
    End If
    s_InitializationCount += 1
    Return s_InitializationCount
  End Function

  Public Function InitializeLibraryCOM() As Integer
    Return InitializeLibrary()
  End Function

  Public Shared Function FreeLibrary() As Integer
    ' Extra FreeLibrary calls return 0 without making the count negative or freeing the library
    ' twice.
    If s_InitializationCount <= 0 Then
      Return 0
    End If
    s_InitializationCount -= 1
    If s_InitializationCount = 0 Then
      Core.FitLib.FreeLibrary()
    End If
    Return s_InitializationCount
  End Function

  Public Shared Sub CheckInitialization()
    If s_InitializationCount <= 0 Then
      Throw New InvalidOperationException("The graphing library has not been initialized.")
    End If
  End Sub

  Public Sub CheckInitializationCOM()
    CheckInitialization()
  End Sub

  Public Function FreeLibraryCOM() As Integer
    Return FreeLibrary()
  End Function

  Public Function CreateCOMFactory() As COMSupport.Factory
    CheckInitialization()
    Return New COMSupport.Factory()
  End Function
End Class
