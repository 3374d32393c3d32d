' Holds sample data for copula fitting as a native fit-input object and runs fits on it. It is
' built either from a data matrix with optional variable names, or by loading bytes from a
' BinaryReader such as those WriteToStream writes. Both persistence directions pass through one
' fixed file in the system temp folder, because the native calls read and write files by name.
' Queries for size, names, data pairs and ties forward m_Handle to the native library chosen by
' process bitness. PerformFit returns a CopulaFitResult, turning a user cancel into
' OperationCanceledException and other failures into a result carrying localized error text.
Option Explicit On
Option Strict On

Imports System.Runtime.InteropServices
Imports Galvator.DT.Core

Public Class CopulaFitInput
    ''' <summary>
    ''' Native declarations are public and come in pairs per DLL bitness with a shared alias;
    ''' members below call the one matching Environment.Is64BitProcess.
    ''' </summary>
    Public Declare Function CopulaFitInputContainsTies86 Lib "FitLib8_x86.dll" Alias "CopulaFitInputContainsTies" (ByVal p_CopulaFitInputHandle As IntPtr, ByRef p_NumSamples As Integer) As Integer
    Public Declare Function CopulaFitInputContainsTies64 Lib "FitLib8_x64.dll" Alias "CopulaFitInputContainsTies" (ByVal p_CopulaFitInputHandle As IntPtr, ByRef p_NumSamples As Integer) As Integer

    Public Declare Function CopulaFitInputCreateFromFile86 Lib "FitLib8_x86.dll" Alias "CopulaFitInputCreateFromFile" (<MarshalAs(UnmanagedType.LPWStr)> ByVal p_FileName As String, ByRef p_CopulaFitInputHandle As IntPtr) As Integer
    Public Declare Function CopulaFitInputCreateFromFile64 Lib "FitLib8_x64.dll" Alias "CopulaFitInputCreateFromFile" (<MarshalAs(UnmanagedType.LPWStr)> ByVal p_FileName As String, ByRef p_CopulaFitInputHandle As IntPtr) As Integer

    Public Declare Function CopulaFitInputFree86 Lib "FitLib8_x86.dll" Alias "CopulaFitInputFree" (ByVal p_CopulaFitInputHandle As IntPtr) As Integer
    Public Declare Function CopulaFitInputFree64 Lib "FitLib8_x64.dll" Alias "CopulaFitInputFree" (ByVal p_CopulaFitInputHandle As IntPtr) As Integer

    Public Declare Function CopulaFitInputGetDataPair86 Lib "FitLib8_x86.dll" Alias "CopulaFitInputGetDataPairVB" (ByVal p_CopulaFitInputHandle As IntPtr, ByVal p_FirstVariableIndex As Integer, ByVal p_SecondVariableIndex As Integer, <MarshalAs(UnmanagedType.SafeArray)> ByRef p_Data As Double(,)) As Integer
    Public Declare Function CopulaFitInputGetDataPair64 Lib "FitLib8_x64.dll" Alias "CopulaFitInputGetDataPairVB" (ByVal p_CopulaFitInputHandle As IntPtr, ByVal p_FirstVariableIndex As Integer, ByVal p_SecondVariableIndex As Integer, <MarshalAs(UnmanagedType.SafeArray)> ByRef p_Data As Double(,)) As Integer

    Public Declare Function CopulaFitInputGetNumSamples86 Lib "FitLib8_x86.dll" Alias "CopulaFitInputGetNumSamples" (ByVal p_CopulaFitInputHandle As IntPtr, ByRef p_NumSamples As Integer) As Integer
    Public Declare Function CopulaFitInputGetNumSamples64 Lib "FitLib8_x64.dll" Alias "CopulaFitInputGetNumSamples" (ByVal p_CopulaFitInputHandle As IntPtr, ByRef p_NumSamples As Integer) As Integer

    Public Declare Function CopulaFitInputGetNumVariables86 Lib "FitLib8_x86.dll" Alias "CopulaFitInputGetNumVariables" (ByVal p_CopulaFitInputHandle As IntPtr, ByRef p_NumVariables As Integer) As Integer
    Public Declare Function CopulaFitInputGetNumVariables64 Lib "FitLib8_x64.dll" Alias "CopulaFitInputGetNumVariables" (ByVal p_CopulaFitInputHandle As IntPtr, ByRef p_NumVariables As Integer) As Integer

    Public Declare Unicode Function CopulaFitInputGetVariableName86 Lib "FitLib8_x86.dll" Alias "CopulaFitInputGetVariableNameUnicode" (ByVal p_CopulaFitInputHandle As IntPtr, ByVal p_VaribaleIndex As Integer, <MarshalAs(UnmanagedType.AnsiBStr)> ByRef p_VariableName As String) As Integer
    Public Declare Function CopulaFitInputGetVariableName64 Lib "FitLib8_x64.dll" Alias "CopulaFitInputGetVariableNameUnicode" (ByVal p_CopulaFitInputHandle As IntPtr, ByVal p_VaribaleIndex As Integer, <MarshalAs(UnmanagedType.AnsiBStr)> ByRef p_VariableName As String) As Integer

    Public Declare Unicode Function CopulaFitInputNew86 Lib "FitLib8_x86.dll" Alias "CopulaFitInputNewUnicode" (<MarshalAs(UnmanagedType.SafeArray)> ByRef p_Data As Double(,), <MarshalAs(UnmanagedType.SafeArray, SafeArraySubType:=VarEnum.VT_BSTR)> ByRef p_Names As String(), ByVal p_DataIsAlreadyDemarginalized As Integer, ByRef p_CopulaFitInputHandle As IntPtr) As Integer
    Public Declare Unicode Function CopulaFitInputNew64 Lib "FitLib8_x64.dll" Alias "CopulaFitInputNewUnicode" (<MarshalAs(UnmanagedType.SafeArray)> ByRef p_Data As Double(,), <MarshalAs(UnmanagedType.SafeArray, SafeArraySubType:=VarEnum.VT_BSTR)> ByRef p_Names As String(), ByVal p_DataIsAlreadyDemarginalized As Integer, ByRef p_CopulaFitInputHandle As IntPtr) As Integer

    Public Declare Function CopulaFitInputPerformFit86 Lib "FitLib8_x86.dll" Alias "CopulaFitInputPerformFit" (ByVal p_CopulaFitInputHandle As IntPtr, ByVal p_TypeOfCopula As Integer, ByVal p_FittingMethod As Integer, ByVal p_ProgressMonitorHandle As IntPtr, ByRef p_CopulaFitHandle As IntPtr) As Integer
    Public Declare Function CopulaFitInputPerformFit64 Lib "FitLib8_x64.dll" Alias "CopulaFitInputPerformFit" (ByVal p_CopulaFitInputHandle As IntPtr, ByVal p_TypeOfCopula As Integer, ByVal p_FittingMethod As Integer, ByVal p_ProgressMonitorHandle As IntPtr, ByRef p_CopulaFitHandle As IntPtr) As Integer

    Public Declare Function CopulaFitInputWriteToFile86 Lib "FitLib8_x86.dll" Alias "CopulaFitInputWriteToFile" (ByVal p_CopulaFitHandle As IntPtr, <MarshalAs(UnmanagedType.LPWStr)> ByVal p_FileName As String) As Integer
    Public Declare Function CopulaFitInputWriteToFile64 Lib "FitLib8_x64.dll" Alias "CopulaFitInputWriteToFile" (ByVal p_CopulaFitHandle As IntPtr, <MarshalAs(UnmanagedType.LPWStr)> ByVal p_FileName As String) As Integer

    ''' <summary>
    ''' Limits published for callers; no member of this class checks sample counts or dimensions
    ''' against them.
    ''' </summary>
    Public Const MIN_NUM_SAMPLE_POINTS As Integer = 5
    Public Const MAX_NUM_SAMPLE_POINTS As Integer = 1048576
    Public Const MAX_NUM_FIT_DIMENSIONS As Integer = 1000
    Public Const MAX_NUM_MLE_FIT_DIMENSIONS As Integer = 50
    Public Const MAX_NUM_KTAU_FIT_DIMENSIONS As Integer = 1000

    ''' <summary>
    ''' Opaque native handle to the fit input, filled ByRef by either constructor and passed to
    ''' every other member.
    ''' </summary>
    Dim m_Handle As IntPtr

    ''' <summary>
    ''' p_Data's second dimension is taken as the variable count, so when no names are given one
    ''' empty name is made per column; a 500×3 matrix gets three empty strings. The Boolean goes
    ''' through IIf to 1 or 0 for the native flag.
    ''' </summary>
    Public Sub New(ByVal p_Data As Double(,), ByVal p_Names As String(), ByVal p_DataIsAlreadyDemarginalized As Boolean)
        Dim l_Ex As Integer

        ' p_Names are optional
        If p_Names Is Nothing Then
            ReDim p_Names(p_Data.GetLength(1) - 1)
            For i As Integer = 0 To p_Data.GetLength(1) - 1
                p_Names(i) = ""
            Next
        End If

        If Environment.Is64BitProcess Then
            l_Ex = CopulaFitInputNew64(p_Data, p_Names, CInt(IIf(p_DataIsAlreadyDemarginalized, 1, 0)), m_Handle)
        Else
            l_Ex = CopulaFitInputNew86(p_Data, p_Names, CInt(IIf(p_DataIsAlreadyDemarginalized, 1, 0)), m_Handle)
        End If
        FitLib.HandleException(l_Ex, Nothing)
    End Sub

    ''' <summary>
    ''' Rebuilds a fit input by spooling the reader's underlying stream into a temp file, from the
    ''' stream's current position to its end, then letting the native library load that file.
    ''' Everything left in the stream is copied, so the fit input's bytes must be the remainder of
    ''' the stream.
    ''' </summary>
    Public Sub New(br As System.IO.BinaryReader, ByVal p_NumBytesInStream As Long)
        Const l_BufferSize As Integer = 10000
        ' WriteToStream uses this same fixed path, which is why the file is deleted both before
        ' writing and after use.
        Dim l_TempFileName = System.IO.Path.GetTempPath() & "PalCopulaFitInput.tmp"
        Dim l_Ex As Integer

        ' delete any files named the same thing
        System.IO.File.Delete(l_TempFileName)

        Dim bsCopyStream As System.IO.Stream = System.IO.File.Open(l_TempFileName, System.IO.FileMode.Create, System.IO.FileAccess.Write)
        Try
            Dim l_Buffer(l_BufferSize - 1) As Byte
            Dim numb As Integer
            Do
                ' The loop ends only when Read returns 0 at end of stream; each chunk of up to
                ' 10000 bytes is written using its actual length numb.
                numb = br.BaseStream.Read(l_Buffer, 0, l_BufferSize)
                If numb = 0 Then
                    Exit Do
                Else
                    bsCopyStream.Write(l_Buffer, 0, numb)
                End If
            Loop

            'this stream must be closed otherwise we wont be able to delete it 
            bsCopyStream.Close()

            If Environment.Is64BitProcess Then
                l_Ex = CopulaFitInputCreateFromFile64(l_TempFileName, Me.m_Handle)
            Else
                l_Ex = CopulaFitInputCreateFromFile86(l_TempFileName, Me.m_Handle)
            End If

            FitLib.HandleException(l_Ex, Nothing)
        Finally
            ' A second Close has no effect after the first. This one matters when the copy loop
            ' throws before the first Close, releasing the file so it can be deleted.
            bsCopyStream.Close()
            System.IO.File.Delete(l_TempFileName)
        End Try
    End Sub

    ''' <summary>
    ''' Any exception in the native call or in HandleException is caught and reported as False;
    ''' otherwise a nonzero native result counts as True.
    ''' </summary>
    Public Function ContainsTies() As Boolean
        Dim l_Result As Integer
        Dim l_Ex As Integer
        Try
            If Environment.Is64BitProcess Then
                l_Ex = CopulaFitInputContainsTies64(m_Handle, l_Result)
            Else
                l_Ex = CopulaFitInputContainsTies86(m_Handle, l_Result)
            End If

            FitLib.HandleException(l_Ex, Nothing)
        Catch ex As Exception
            l_Result = 0
        End Try

        Return l_Result <> 0
    End Function

    ''' <summary>
    ''' Returns the samples of two variables as a SafeArray allocated on the native side; l_Data
    ''' starts as Nothing and the indices are passed unchecked.
    ''' </summary>
    Public Function GetDataPair(ByVal p_FirstVariableIndex As Integer, ByVal p_SecondVariableIndex As Integer) As Double(,)
        Dim l_Data As Double(,) = Nothing
        Dim l_Ex As Integer

        If Environment.Is64BitProcess Then
            l_Ex = CopulaFitInputGetDataPair64(m_Handle, p_FirstVariableIndex, p_SecondVariableIndex, l_Data)
        Else
            l_Ex = CopulaFitInputGetDataPair86(m_Handle, p_FirstVariableIndex, p_SecondVariableIndex, l_Data)
        End If
        FitLib.HandleException(l_Ex, Nothing)

        Return l_Data
    End Function

    ''' <summary>
    ''' Default property, so fitInput(i) returns the name of variable i; the name is filled through
    ''' ByRef string marshalling, starting from an empty string.
    ''' </summary>
    Default Public ReadOnly Property VariableName(ByVal p_Index As Integer) As String
        Get
            Dim l_Ex As Integer
            Dim l_Name = ""
            If Environment.Is64BitProcess Then
                l_Ex = CopulaFitInputGetVariableName64(m_Handle, p_Index, l_Name)
            Else
                l_Ex = CopulaFitInputGetVariableName86(m_Handle, p_Index, l_Name)
            End If

            FitLib.HandleException(l_Ex, Nothing)
            Return l_Name
        End Get
    End Property

    ''' <summary>
    ''' This count and NumVariables are read from the native object on every access; nothing is
    ''' cached.
    ''' </summary>
    Public ReadOnly Property NumSamples As Integer
        Get
            Dim l_Ex As Integer
            Dim l_NumSamples As Integer

            If Environment.Is64BitProcess Then
                l_Ex = CopulaFitInputGetNumSamples64(m_Handle, l_NumSamples)
            Else
                l_Ex = CopulaFitInputGetNumSamples86(m_Handle, l_NumSamples)
            End If

            FitLib.HandleException(l_Ex, Nothing)
            Return l_NumSamples
        End Get
    End Property

    Public ReadOnly Property NumVariables As Integer
        Get
            Dim l_Ex As Integer
            Dim l_NumVariables As Integer

            If Environment.Is64BitProcess Then
                l_Ex = CopulaFitInputGetNumVariables64(m_Handle, l_NumVariables)
            Else
                l_Ex = CopulaFitInputGetNumVariables86(m_Handle, l_NumVariables)
            End If

            FitLib.HandleException(l_Ex, Nothing)
            Return l_NumVariables
        End Get
    End Property

    ''' <summary>
    ''' Runs one fit of the given copula type and estimation method, sending a missing progress
    ''' monitor as IntPtr.Zero. The status is checked in order. A user cancel throws
    ''' OperationCanceledException. Any other nonzero code becomes a failed CopulaFitResult with
    ''' text in p_Language rather than an exception. Only on 0 is the new native fit handle wrapped,
    ''' passing True.
    ''' </summary>
    Public Function PerformFit(ByVal p_CopulaType As CopulaType, ByVal p_FittingMethod As EstimationMethod,
                               ByVal p_ProgressMonitor As FitLibProgressMonitor, ByVal p_Language As Language) As CopulaFitResult
        Dim l_Ex As Integer
        Dim l_FitHandle As IntPtr
        Dim l_ProgressMonitorHandle As IntPtr = If(p_ProgressMonitor Is Nothing, IntPtr.Zero, p_ProgressMonitor.Handle)

        If Environment.Is64BitProcess Then
            l_Ex = CopulaFitInputPerformFit64(m_Handle, CInt(p_CopulaType), CInt(p_FittingMethod), l_ProgressMonitorHandle, l_FitHandle)
        Else
            l_Ex = CopulaFitInputPerformFit86(m_Handle, CInt(p_CopulaType), CInt(p_FittingMethod), l_ProgressMonitorHandle, l_FitHandle)
        End If
        If FitLib.ExceptionIsUserCancel(l_Ex) Then
            Throw New OperationCanceledException
        ElseIf l_Ex <> 0 Then
            Return New CopulaFitResult(p_CopulaType, FitLib.ExceptionText(l_Ex, p_Language))
        End If

        Return New CopulaFitResult(l_FitHandle, True)
    End Function

    ''' <summary>
    ''' Has the native library write the fit input to the shared temp file, then appends that file's
    ''' bytes to bw.BaseStream at its current position. Reading BinaryWriter.BaseStream flushes the
    ''' writer first, so bytes already written through bw come before the copied ones. The temp file
    ''' is removed in Finally even if the copy fails.
    ''' </summary>
    Public Sub WriteToStream(bw As System.IO.BinaryWriter)
        Dim l_TempFileName = System.IO.Path.GetTempPath() & "PalCopulaFitInput.tmp"

        ' delete any files named the same thing
        System.IO.File.Delete(l_TempFileName)
        Dim l_Ex As Integer

        If Environment.Is64BitProcess Then
            l_Ex = CopulaFitInputWriteToFile64(m_Handle, l_TempFileName)
        Else
            l_Ex = CopulaFitInputWriteToFile86(m_Handle, l_TempFileName)
        End If

        FitLib.HandleException(l_Ex, Nothing)

        'this stream must be closed otherwise we wont be able to delete it
        Dim bsCopyStream As System.IO.Stream = System.IO.File.Open(l_TempFileName, System.IO.FileMode.Open, System.IO.FileAccess.Read)
        Try
            bsCopyStream.CopyTo(bw.BaseStream)
        Finally
            bsCopyStream.Close()
            System.IO.File.Delete(l_TempFileName)
        End Try
    End Sub
End Class
