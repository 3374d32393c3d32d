Imports System.Reflection
Imports System.Runtime.InteropServices

''' <summary>
''' This wrapper allows .NET programs to communicate with the unmanaged FitLib API. 
''' This class is responsible for checking the FitLib API return code and throwing an 
''' appropriate exception if needed. 
''' </summary>
Public Class FitLibProgressMonitor

#Region "Member Variables"

    ''' <summary>
    ''' Written by ProgressMonitorNew through its ByRef argument, then passed to every later native
    ''' call.
    ''' </summary>
    Private m_Handle As IntPtr 'Pointer to FitLib's progress monitor opaque structure.

#End Region

#Region "Public Methods"

    ''' <summary>
    ''' Picks the DLL that matches the process bitness, because a process can only load a native DLL
    ''' of its own bitness. The return code is checked by FitLib.HandleException.
    ''' </summary>
    Public Sub New()
        Dim retCode As Integer

        If Environment.Is64BitProcess Then
            retCode = ProgressMonitorNew64(m_Handle)
        Else
            retCode = ProgressMonitorNew86(m_Handle)
        End If

        Call FitLib.HandleException(retCode, Nothing)
    End Sub

    ''' <summary>
    ''' Raw native pointer for passing to other FitLib calls that take a progress monitor.
    ''' </summary>
    Public ReadOnly Property Handle As IntPtr
        Get
            Return m_Handle
        End Get
    End Property

    ''' <summary>
    ''' Requests that the FitLib API cancel the current operation.
    ''' </summary>
    Public Sub RequestCancel()
        Dim retCode As Integer

        ' Uses the same bitness choice as the constructor, so the handle goes back to the DLL that
        ' created it.
        If Environment.Is64BitProcess Then
            retCode = ProgressMonitorRequestCancel64(m_Handle)
        Else
            retCode = ProgressMonitorRequestCancel86(m_Handle)
        End If

        Call FitLib.HandleException(retCode, Nothing)
    End Sub

    ''' <summary>
    ''' Retrieves the fractional progress of an API operation expressed ranging from 0.0 to 1.0.
    ''' </summary>
    ''' <returns>Fraction completed of an API operation. A value of 0.5 would be returned if a 
    ''' lengthy operation is considered 50% progressed towards completion.</returns>
    Public Function FractionCompleted() As Double
        Dim fraction As Double
        Dim retCode As Integer

        If Environment.Is64BitProcess Then
            retCode = ProgressMonitorFractionCompleted64(m_Handle, fraction)
        Else
            retCode = ProgressMonitorFractionCompleted86(m_Handle, fraction)
        End If

        ' The fraction is returned only after the return code has been checked.
        Call FitLib.HandleException(retCode, Nothing)
        Return fraction
    End Function

#End Region

#Region "Imports"

#Region "32-bit"

    ''' <summary>
    ''' Each 32-bit import has a 64-bit twin with the same entry point and signature. ExactSpelling
    ''' stops the marshaller from searching for A or W suffixed names. SetLastError lets
    ''' Marshal.GetLastWin32Error read the native error after a call.
    ''' </summary>
    <DllImport("FitLib8_x86.dll", EntryPoint:="ProgressMonitorFree", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)>
    Public Shared Function ProgressMonitorFree86(ByVal p_Handle As IntPtr) As Integer
    End Function

    ''' <summary>
    ''' ByRef lets the native side write the new handle back into the caller's IntPtr.
    ''' </summary>
    <DllImport("FitLib8_x86.dll", EntryPoint:="ProgressMonitorNew", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)>
    Public Shared Function ProgressMonitorNew86(ByRef p_Handle As IntPtr) As Integer
    End Function

    <DllImport("FitLib8_x86.dll", EntryPoint:="ProgressMonitorRequestCancel", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)>
    Public Shared Function ProgressMonitorRequestCancel86(ByVal p_Handle As IntPtr) As Integer
    End Function

    ''' <summary>
    ''' ByRef Double receives the fraction, expected to range from 0.0 to 1.0.
    ''' </summary>
    <DllImport("FitLib8_x86.dll", EntryPoint:="ProgressMonitorFractionCompleted", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)>
    Public Shared Function ProgressMonitorFractionCompleted86(ByVal p_Handle As IntPtr, ByRef p_Fraction As Double) As Integer
    End Function

#End Region

#Region "64-bit"

    ''' <summary>
    ''' Keep these signatures identical to the 32-bit ones; the wrapper methods call both sets the
    ''' same way.
    ''' </summary>
    <DllImport("FitLib8_x64.dll", EntryPoint:="ProgressMonitorFree", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)>
    Public Shared Function ProgressMonitorFree64(ByVal p_Handle As IntPtr) As Integer
    End Function

    <DllImport("FitLib8_x64.dll", EntryPoint:="ProgressMonitorNew", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)>
    Public Shared Function ProgressMonitorNew64(ByRef p_Handle As IntPtr) As Integer
    End Function

    <DllImport("FitLib8_x64.dll", EntryPoint:="ProgressMonitorRequestCancel", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)>
    Public Shared Function ProgressMonitorRequestCancel64(ByVal p_Handle As IntPtr) As Integer
    End Function

    <DllImport("FitLib8_x64.dll", EntryPoint:="ProgressMonitorFractionCompleted", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)>
    Public Shared Function ProgressMonitorFractionCompleted64(ByVal p_Handle As IntPtr, ByRef p_Fraction As Double) As Integer
    End Function

#End Region

#End Region

End Class
