' Wraps a native simulation-results library that ships as separate 32-bit and 64-bit DLLs and
' exposes the same entry points through one set of public shared methods. InitializeWrapper must
' run first: it creates the native context whose handle sits in s_InternalHVars and is returned by
' InternalHVars, and FreeLibrary releases it. Snapshot handles come from the create methods, pass
' through the query methods (statistics, mode, target, counts, source, raw data), and end with the
' delete method. Each public method checks Environment.Is64BitProcess on every call and forwards
' its arguments unchanged to the matching import.
Imports System.Runtime.InteropServices
Imports System.Text

''' <summary>
''' Holds no per-instance state: the native context handle and the initialized flag are shared by
''' every caller in the process.
''' </summary>
Public Class RskLib

    ''' <summary>
    ''' Turns True only after the native init returns a nonzero handle and turns False again inside
    ''' FreeLibrary. FreeLibrary, CheckInitialization and the snapshot delete wrapper read it.
    ''' </summary>
    Private Shared s_Initialized As Boolean 'Init to false

    ''' <summary>
    ''' Native context handle; 0 means no context. Callers pass it as the hVars argument of the
    ''' create methods.
    ''' </summary>
    Private Shared s_InternalHVars As Integer

    ''' <summary>
    ''' Throws if called twice without a FreeLibrary in between, so only one native context exists
    ''' at a time.
    ''' </summary>
    Friend Shared Sub InitializeWrapper()
        If s_Initialized Then Throw New InvalidOperationException("Class already initialized.")
        ' The bitness test picks which DLL gets loaded. DllImport resolves a library on first
        ' call, so the DLL for the other bitness is never touched.
        If Environment.Is64BitProcess Then
            s_InternalHVars = RSK4_Init64(-1)
        Else
            s_InternalHVars = RSK4_Init86(-1)
        End If
        ' A zero handle is treated as failure, and s_Initialized stays False so a later retry is
        ' allowed.
        If s_InternalHVars = 0 Then Throw New InvalidOperationException("RskLib library initialization failed.")
        s_Initialized = True
    End Sub

    ''' <summary>
    ''' After a successful free both fields are back at their start values, so InitializeWrapper can
    ''' run again. A second FreeLibrary in a row throws because the flag is already False.
    ''' </summary>
    Friend Shared Sub FreeLibrary()
        If Not s_Initialized Then Throw New InvalidOperationException("Object wasn't initialized.")
        ' The native free runs only when a handle exists, and the field is cleared right after so
        ' the same handle is never freed twice.
        If Not s_InternalHVars = 0 Then
            If Environment.Is64BitProcess Then
                RSK4_Free64(s_InternalHVars)
            Else
                RSK4_Free86(s_InternalHVars)
            End If
            s_InternalHVars = 0
            s_Initialized = False
        End If
    End Sub

    ''' <summary>
    ''' Guard for callers. Among the wrappers below, only the snapshot delete consults the flag
    ''' itself; the others call native code whatever the state.
    ''' </summary>
    Friend Shared Sub CheckInitialization()
        If Not s_Initialized Then Throw New InvalidOperationException("RskLib library not initialized.")
    End Sub

    ''' <summary>
    ''' Read-only so that only InitializeWrapper and FreeLibrary change the handle.
    ''' </summary>
    Friend Shared ReadOnly Property InternalHVars() As Integer
        Get
            Return s_InternalHVars
        End Get
    End Property

#Region "x86 DllImports Used"

    ''' <summary>
    ''' Init and Free use ExactSpelling, so the runtime looks up the export name exactly with no A/W
    ''' suffix. They keep the default PreserveSig, so the raw native integer comes back as the
    ''' result.
    ''' </summary>
    <DllImport("Rsklib7_x86.DLL", entrypoint:="RSK4_Init", exactspelling:=True, charset:=CharSet.Ansi, SetLastError:=True)> _
Private Shared Function RSK4_Init86(ByVal p_InstanceID As Integer) As Integer
    End Function

    <DllImport("Rsklib7_x86.DLL", entrypoint:="RSK4_Free", exactspelling:=True, charset:=CharSet.Ansi, SetLastError:=True)> _
     Private Shared Function RSK4_Free86(ByVal p_HVars As Integer) As Integer
    End Function

    ''' <summary>
    ''' With PreserveSig:=False the native function returns an HRESULT that the runtime turns into
    ''' an exception on failure. For a Function, the .NET return value maps to the native trailing
    ''' out (retval) parameter.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("Rsklib7_x86.dll", EntryPoint:="RSK5_SimResultsSnapshotCreateFromArrayNet", PreserveSig:=False)> _
   Private Shared Sub RSK5_SimResultsSnapshotCreateFromArrayNet86( _
   ByVal hVars As Integer, _
   ByVal dataSize As Integer, _
   ByVal data As Double(), _
   ByVal isDiscrete As Integer, _
   ByRef handle As Long)
    End Sub

    <System.Runtime.InteropServices.DllImport("Rsklib7_x86.dll", EntryPoint:="RSK5_SimResultsSnapshotDeleteNet", PreserveSig:=False)> _
   Private Shared Sub RSK5_SimResultsSnapshotDeleteNet86(ByVal handle As Long)
    End Sub

    <System.Runtime.InteropServices.DllImport("Rsklib7_x86.dll", EntryPoint:="RSK5_SimResultsSnapshotStatisticsNet", PreserveSig:=False)> _
   Private Shared Sub RSK5_SimResultsSnapshotStatisticsNet86( _
   ByVal handle As Long, _
   ByRef stats As RSK5_STATS)
    End Sub

    <System.Runtime.InteropServices.DllImport("Rsklib7_x86.dll", EntryPoint:="RSK5_SimResultsSnapshotIsDiscreteNet", PreserveSig:=False)> _
   Private Shared Sub RSK5_SimResultsSnapshotIsDiscreteNet86( _
   ByVal handle As Long, _
   ByRef isDiscrete As Integer)
    End Sub

    ''' <summary>
    ''' Boolean marshals by default as a 4-byte Win32 BOOL. Because of PreserveSig:=False it is read
    ''' from the native retval parameter.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("Rsklib7_x86.dll", EntryPoint:="RSK5_SimResultsSnapshotIsFormattedAsDateNet", PreserveSig:=False)> _
   Private Shared Function RSK5_SimResultsSnapshotIsFormattedAsDateNet86(ByVal handle As Long) As Boolean
    End Function

    <System.Runtime.InteropServices.DllImport("Rsklib7_x86.dll", EntryPoint:="RSK5_SimResultsSnapshotModeNet", PreserveSig:=False)> _
   Private Shared Sub RSK5_SimResultsSnapshotModeNet86( _
   ByVal handle As Long, _
   ByRef mode As Double)
    End Sub

    <System.Runtime.InteropServices.DllImport("Rsklib7_x86.dll", EntryPoint:="RSK5_SimResultsSnapshotTargetNet", PreserveSig:=False)> _
   Private Shared Sub RSK5_SimResultsSnapshotTargetNet86( _
   ByVal handle As Long, _
   ByVal xToP_or_pToX As Short, _
   ByVal inputValue As Double, _
   ByRef outputValue As Double)
    End Sub

    <System.Runtime.InteropServices.DllImport("Rsklib7_x86.dll", EntryPoint:="RSK5_SimResultsSnapshotCountOccurrencesNet", PreserveSig:=False)> _
   Private Shared Sub RSK5_SimResultsSnapshotCountOccurrencesNet86( _
   ByVal handle As Long, _
   ByVal value As Double, _
   ByRef count As Integer)
    End Sub

    <System.Runtime.InteropServices.DllImport("Rsklib7_x86.dll", EntryPoint:="RSK5_SimResultsSnapshotGetSourceNet", PreserveSig:=False)> _
   Private Shared Sub RSK5_SimResultsSnapshotGetSourceNet86( _
   ByVal handle As Long, _
   ByRef hVars As Integer, _
   ByRef inputOrOutput As Short, _
   ByRef index As Integer, _
   ByRef simNum As Integer, _
   ByRef firstIter As Integer, _
   ByRef lastIter As Integer)
    End Sub

    ''' <summary>
    ''' includeLow and includeHigh marshal as 4-byte BOOLs. x receives a value through the pointer,
    ''' while the integer result comes back through the retval parameter.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("Rsklib7_x86.dll", EntryPoint:="RSK5_SimResultsSnapshotHighestOccurrenceInRangeNet", PreserveSig:=False)> _
   Private Shared Function RSK5_SimResultsSnapshotHighestOccurrenceInRangeNet86( _
   ByVal handle As Long, _
    ByVal low As Double, _
    ByVal high As Double, _
    ByVal includeLow As Boolean, _
    ByVal includeHigh As Boolean, _
    ByRef x As Double) As Integer
    End Function

    ''' <summary>
    ''' dataArray is a blittable Double() passed by value, so the marshaler pins it and hands native
    ''' code a pointer. Values written natively land in the caller's own array.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("Rsklib7_x86.dll", EntryPoint:="RSK5_SimResultsSnapshotRawDataNet", PreserveSig:=False)> _
   Private Shared Function RSK5_SimResultsSnapshotRawDataNet86( _
      ByVal handle As Long, _
      ByVal startingIter As Integer, _
      ByVal numIters As Integer, _
     ByVal dataArray As Double()) As Integer
    End Function

    ' Tools
    <System.Runtime.InteropServices.DllImport("Rsklib7_x86.dll", EntryPoint:="RSK6_UnzipArchiveToDirNet", CharSet:=CharSet.Unicode, PreserveSig:=False)> _
   Private Shared Sub RSK6_UnzipArchiveToDirNet86( _
     ByVal p_ZipFileName As String, ByVal p_ZipDir As StringBuilder)

    End Sub

    'RSK7 
    <System.Runtime.InteropServices.DllImport("Rsklib7_x86.dll", EntryPoint:="RSK7_SimResultsSnapshotCreateFromArrayNet", PreserveSig:=False)> _
    Private Shared Function RSK7_SimResultsSnapshotCreateFromArrayNet86(ByVal hVars As Integer, <MarshalAs(UnmanagedType.SafeArray)> ByRef data As Double(), ByVal discreteFlag As Short, ByVal isFormattedAsDate As Integer) As Long
    End Function

    'RSK5 v2
    <DllImport("Rsklib7_x86.dll", EntryPoint:="RSK5_CalcArrayCorrelationCoeffsNet", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Private Shared Function RSK5_CalcArrayCorrelationCoeffsNet86(ByVal n As Integer, ByRef data As Double, ByVal pearsonOrRank As Integer) As Double
    End Function

#End Region

#Region "x64 DllImports Used"
    'Rsklib7_x64.DLL
    <DllImport("Rsklib7_x64.DLL", entrypoint:="RSK4_Init", exactspelling:=True, charset:=CharSet.Ansi, SetLastError:=True)> _
 Private Shared Function RSK4_Init64(ByVal p_InstanceID As Integer) As Integer
    End Function

    'Rsklib7_x64.DLL
    <DllImport("Rsklib7_x64.DLL", entrypoint:="RSK4_Free", exactspelling:=True, charset:=CharSet.Ansi, SetLastError:=True)> _
     Private Shared Function RSK4_Free64(ByVal p_HVars As Integer) As Integer
    End Function

    ''' <summary>
    ''' Same entry point names as the x86 block but bound to the 64-bit DLL. The public wrappers
    ''' below choose between the two blocks.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("Rsklib7_x64.dll", EntryPoint:="RSK5_SimResultsSnapshotCreateFromArrayNet", PreserveSig:=False)> _
  Private Shared Sub RSK5_SimResultsSnapshotCreateFromArrayNet64( _
  ByVal hVars As Long, _
  ByVal dataSize As Integer, _
 ByVal data As Double(), _
  ByVal isDiscrete As Long, _
  ByRef handle As Long)
    End Sub

    <System.Runtime.InteropServices.DllImport("Rsklib7_x64.dll", EntryPoint:="RSK5_SimResultsSnapshotDeleteNet", PreserveSig:=False)> _
  Private Shared Sub RSK5_SimResultsSnapshotDeleteNet64(ByVal handle As Long)
    End Sub

    <System.Runtime.InteropServices.DllImport("Rsklib7_x64.dll", EntryPoint:="RSK5_SimResultsSnapshotStatisticsNet", PreserveSig:=False)> _
  Private Shared Sub RSK5_SimResultsSnapshotStatisticsNet64( _
  ByVal handle As Long, _
  ByRef stats As RSK5_STATS)
    End Sub

    <System.Runtime.InteropServices.DllImport("Rsklib7_x64.dll", EntryPoint:="RSK5_SimResultsSnapshotIsDiscreteNet", PreserveSig:=False)> _
  Private Shared Sub RSK5_SimResultsSnapshotIsDiscreteNet64( _
  ByVal handle As Long, _
  ByRef isDiscrete As Integer)
    End Sub

    <System.Runtime.InteropServices.DllImport("Rsklib7_x64.dll", EntryPoint:="RSK5_SimResultsSnapshotIsFormattedAsDateNet", PreserveSig:=False)> _
  Private Shared Function RSK5_SimResultsSnapshotIsFormattedAsDateNet64(ByVal handle As Long) As Boolean
    End Function

    <System.Runtime.InteropServices.DllImport("Rsklib7_x64.dll", EntryPoint:="RSK5_SimResultsSnapshotModeNet", PreserveSig:=False)> _
  Private Shared Sub RSK5_SimResultsSnapshotModeNet64( _
  ByVal handle As Long, _
  ByRef mode As Double)
    End Sub

    <System.Runtime.InteropServices.DllImport("Rsklib7_x64.dll", EntryPoint:="RSK5_SimResultsSnapshotTargetNet", PreserveSig:=False)> _
  Private Shared Sub RSK5_SimResultsSnapshotTargetNet64( _
  ByVal handle As Long, _
  ByVal xToP_or_pToX As Short, _
  ByVal inputValue As Double, _
  ByRef outputValue As Double)
    End Sub

    <System.Runtime.InteropServices.DllImport("Rsklib7_x64.dll", EntryPoint:="RSK5_SimResultsSnapshotCountOccurrencesNet", PreserveSig:=False)> _
  Private Shared Sub RSK5_SimResultsSnapshotCountOccurrencesNet64( _
  ByVal handle As Long, _
  ByVal value As Double, _
  ByRef count As Integer)
    End Sub

    <System.Runtime.InteropServices.DllImport("Rsklib7_x64.dll", EntryPoint:="RSK5_SimResultsSnapshotGetSourceNet", PreserveSig:=False)> _
  Private Shared Sub RSK5_SimResultsSnapshotGetSourceNet64( _
  ByVal handle As Long, _
  ByRef hVars As Integer, _
  ByRef inputOrOutput As Short, _
  ByRef index As Integer, _
  ByRef simNum As Integer, _
  ByRef firstIter As Integer, _
  ByRef lastIter As Integer)
    End Sub

    <System.Runtime.InteropServices.DllImport("Rsklib7_x64.dll", EntryPoint:="RSK5_SimResultsSnapshotHighestOccurrenceInRangeNet", PreserveSig:=False)> _
  Private Shared Function RSK5_SimResultsSnapshotHighestOccurrenceInRangeNet64( _
  ByVal handle As Long, _
   ByVal low As Double, _
   ByVal high As Double, _
   ByVal includeLow As Boolean, _
   ByVal includeHigh As Boolean, _
   ByRef x As Double) As Long
    End Function

    <System.Runtime.InteropServices.DllImport("Rsklib7_x64.dll", EntryPoint:="RSK5_SimResultsSnapshotRawDataNet", PreserveSig:=False)> _
  Private Shared Function RSK5_SimResultsSnapshotRawDataNet64( _
     ByVal handle As Long, _
     ByVal startingIter As Integer, _
     ByVal numIters As Integer, _
    ByVal dataArray As Double()) As Integer
    End Function


    <System.Runtime.InteropServices.DllImport("Rsklib7_x64.dll", EntryPoint:="RSK6_UnzipArchiveToDirNet", CharSet:=CharSet.Unicode, PreserveSig:=False)> _
  Private Shared Sub RSK6_UnzipArchiveToDirNet64( _
    ByVal p_ZipFileName As String, ByVal p_ZipDir As StringBuilder)

    End Sub

    'RSK7 
    <System.Runtime.InteropServices.DllImport("Rsklib7_x64.dll", EntryPoint:="RSK7_SimResultsSnapshotCreateFromArrayNet", PreserveSig:=False)> _
  Private Shared Function RSK7_SimResultsSnapshotCreateFromArrayNet64(ByVal hVars As Integer, <MarshalAs(UnmanagedType.SafeArray)> ByRef data As Double(), ByVal discreteFlag As Short, ByVal isFormattedAsDate As Integer) As Long '0 for histo, 1 for disc, or 2 for xy data
    End Function

    'RSK5 v2
    <DllImport("Rsklib7_x64.dll", EntryPoint:="RSK5_CalcArrayCorrelationCoeffsNet")> _
    Private Shared Function RSK5_CalcArrayCorrelationCoeffsNet64(ByVal n As Integer, ByRef data As Double, ByVal pearsonOrRank As Integer) As Double
    End Function

#End Region

    ''' <summary>
    ''' The element count comes from data.Length, so an array of 1000 doubles sends dataSize 1000. A
    ''' Nothing array throws a NullReferenceException before any native call. The new snapshot
    ''' handle comes back through the ByRef handle argument.
    ''' </summary>
    Public Shared Sub RSK5_SimResultsSnapshotCreateFromArrayNet( _
 ByVal hVars As Integer, _
 ByRef data As Double(), _
 ByVal isDiscrete As Integer, _
 ByRef handle As Long)
        ' Each branch returns right after its native call, so exactly one DLL is invoked per call.
        If Environment.Is64BitProcess Then
            RSK5_SimResultsSnapshotCreateFromArrayNet64(hVars, data.Length, data, isDiscrete, handle)
            Return
        End If
        RSK5_SimResultsSnapshotCreateFromArrayNet86(hVars, data.Length, data, isDiscrete, handle)
    End Sub

    ''' <summary>
    ''' Unlike the RSK5 create, this one passes the array as a SAFEARRAY that carries its own
    ''' bounds, takes a date-formatting flag, and returns the handle as the function result.
    ''' </summary>
    Public Shared Function RSK7_SimResultsSnapshotCreateFromArrayNet(ByVal hVars As Integer, <System.Runtime.InteropServices.MarshalAs(UnmanagedType.SafeArray)> ByRef data As Double(), _
    ByVal discreteFlag As Short, ByVal isFormattedAsDate As Integer) As Long
        'discrete flag: 0 for histo, 1 for disc, or 2 for xy data
        If Environment.Is64BitProcess Then
            Return RSK7_SimResultsSnapshotCreateFromArrayNet64(hVars, data, discreteFlag, isFormattedAsDate)
        End If
        Return RSK7_SimResultsSnapshotCreateFromArrayNet86(hVars, data, discreteFlag, isFormattedAsDate)
    End Function

    ''' <summary>
    ''' Pairs with the create methods; each handle they hand out should be deleted once.
    ''' </summary>
    Public Shared Sub RSK5_SimResultsSnapshotDeleteNet(ByVal handle As Long)
        ' Returns silently when the context is not live, so deleting a snapshot before
        ' InitializeWrapper or after FreeLibrary does nothing instead of reaching the native
        ' library.
        If Not s_Initialized Then Exit Sub
        If Environment.Is64BitProcess Then
            RSK5_SimResultsSnapshotDeleteNet64(handle)
            Return
        End If
        RSK5_SimResultsSnapshotDeleteNet86(handle)
    End Sub

    ''' <summary>
    ''' stats is filled in place through the ByRef structure; the layout of RSK5_STATS must match
    ''' what the native side writes.
    ''' </summary>
    Public Shared Sub RSK5_SimResultsSnapshotStatisticsNet( _
    ByVal handle As Long, _
    ByRef stats As RSK5_STATS)
        If Environment.Is64BitProcess Then
            RSK5_SimResultsSnapshotStatisticsNet64(handle, stats)
            Return
        End If
        RSK5_SimResultsSnapshotStatisticsNet86(handle, stats)
    End Sub

    Public Shared Sub RSK5_SimResultsSnapshotIsDiscreteNet( _
    ByVal handle As Long, _
    ByRef isDiscrete As Integer)
        If Environment.Is64BitProcess Then
            RSK5_SimResultsSnapshotIsDiscreteNet64(handle, isDiscrete)
            Return
        End If
        RSK5_SimResultsSnapshotIsDiscreteNet86(handle, isDiscrete)
    End Sub

    ''' <summary>
    ''' Unlike its neighbours this wrapper drops the Net suffix from its public name but calls the
    ''' same Net entry point.
    ''' </summary>
    Public Shared Function RSK5_SimResultsSnapshotIsFormattedAsDate(ByVal handle As Long) As Boolean
        If Environment.Is64BitProcess Then
            Return RSK5_SimResultsSnapshotIsFormattedAsDateNet64(handle)
        End If
        Return RSK5_SimResultsSnapshotIsFormattedAsDateNet86(handle)
    End Function

    Public Shared Sub RSK5_SimResultsSnapshotModeNet( _
    ByVal handle As Long, _
    ByRef mode As Double)
        If Environment.Is64BitProcess Then
            RSK5_SimResultsSnapshotModeNet64(handle, mode)
            Return
        End If
        RSK5_SimResultsSnapshotModeNet86(handle, mode)

    End Sub

    ''' <summary>
    ''' The direction flag and input pass through untouched; whatever native code computes is
    ''' written to outputValue.
    ''' </summary>
    Public Shared Sub RSK5_SimResultsSnapshotTargetNet( _
    ByVal handle As Long, _
    ByVal xToP_or_pToX As Short, _
    ByVal inputValue As Double, _
    ByRef outputValue As Double)
        If Environment.Is64BitProcess Then
            RSK5_SimResultsSnapshotTargetNet64(handle, xToP_or_pToX, inputValue, outputValue)
            Return
        End If
        RSK5_SimResultsSnapshotTargetNet86(handle, xToP_or_pToX, inputValue, outputValue)

    End Sub

    Public Shared Sub RSK5_SimResultsSnapshotCountOccurrencesNet( _
    ByVal handle As Long, _
    ByVal value As Double, _
    ByRef count As Integer)
        If Environment.Is64BitProcess Then
            RSK5_SimResultsSnapshotCountOccurrencesNet64(handle, value, count)
            Return
        End If
        RSK5_SimResultsSnapshotCountOccurrencesNet86(handle, value, count)

    End Sub

    ''' <summary>
    ''' Every argument after handle is output only. Native code fills them to describe where the
    ''' snapshot's data came from, including the iteration range firstIter to lastIter.
    ''' </summary>
    Public Shared Sub RSK5_SimResultsSnapshotGetSourceNet( _
    ByVal handle As Long, _
    ByRef hVars As Integer, _
    ByRef inputOrOutput As Short, _
    ByRef index As Integer, _
    ByRef simNum As Integer, _
    ByRef firstIter As Integer, _
    ByRef lastIter As Integer)
        If Environment.Is64BitProcess Then
            RSK5_SimResultsSnapshotGetSourceNet64(handle, hVars, inputOrOutput, index, simNum, firstIter, lastIter)
            Return
        End If
        RSK5_SimResultsSnapshotGetSourceNet86(handle, hVars, inputOrOutput, index, simNum, firstIter, lastIter)

    End Sub

    ''' <summary>
    ''' Both imports are called through this one signature, and the result is widened to Long for
    ''' both bitnesses.
    ''' </summary>
    Public Shared Function RSK5_SimResultsSnapshotHighestOccurrenceInRangeNet(ByVal handle As Long, ByVal low As Double, ByVal high As Double, ByVal includeLow As Boolean, ByVal includeHigh As Boolean, ByRef x As Double) As Long
        If Environment.Is64BitProcess Then
            Return RSK5_SimResultsSnapshotHighestOccurrenceInRangeNet64(handle, low, high, includeLow, includeHigh, x)
        End If
        Return RSK5_SimResultsSnapshotHighestOccurrenceInRangeNet86(handle, low, high, includeLow, includeHigh, x)
    End Function

    ''' <summary>
    ''' The caller allocates dataArray. Because the array is pinned rather than copied, it receives
    ''' the values starting at startingIter for numIters iterations, and the returned integer comes
    ''' from the native retval parameter.
    ''' </summary>
    Public Shared Function RSK5_SimResultsSnapshotRawDataNet( _
            ByVal handle As Long, _
            ByVal startingIter As Integer, _
            ByVal numIters As Integer, _
            ByVal dataArray As Double()) As Integer

        If Environment.Is64BitProcess Then
            Return RSK5_SimResultsSnapshotRawDataNet64(handle, startingIter, numIters, dataArray)
        End If
            Return RSK5_SimResultsSnapshotRawDataNet86(handle, startingIter, numIters, dataArray)

    End Function

    ''' <summary>
    ''' Only the address of data(0, 0) is passed. .NET rectangular arrays are contiguous and
    ''' row-major, so a 3 by 4 array arrives as 12 consecutive doubles, row 0 first. An empty array
    ''' throws IndexOutOfRangeException at data(0, 0) before native code runs.
    ''' </summary>
    Public Shared Function RSK5_CalcArrayCorrelationCoeffsNet(ByVal n As Integer, ByVal data(,) As Double, ByVal pearsonOrRank As Integer) As Double
        If Environment.Is64BitProcess Then
            ' n is forwarded as given and is not derived from the array bounds, so it must agree
            ' with the data laid out above.
            Return RSK5_CalcArrayCorrelationCoeffsNet64(n, data(0, 0), pearsonOrRank)
        End If
        Return RSK5_CalcArrayCorrelationCoeffsNet86(n, data(0, 0), pearsonOrRank)

    End Function

    ' Tools
    Public Shared Function RSK6_UnzipArchiveToDirNet( _
            ByVal p_Zipfilename As String) As String
        ' Capacity 261 is the size of the buffer native code writes into; the Unicode CharSet
        ' means the file name and buffer travel as UTF-16.
        Dim SB As New System.Text.StringBuilder(261)
        If Environment.Is64BitProcess Then
            RSK6_UnzipArchiveToDirNet64(p_Zipfilename, SB)
        Else
            RSK6_UnzipArchiveToDirNet86(p_Zipfilename, SB)
        End If
        ' Returns whatever text the native call placed in the buffer, so an empty string comes
        ' back if it wrote nothing.
        Return SB.ToString

    End Function

End Class
