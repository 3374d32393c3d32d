' Reference-counted startup and shutdown of the FitLib, RskLib and Dtools native wrappers, with an
' integrity check of the RskLib DLL on the first initialization. Every InitializeLibrary must be
' matched by a FreeLibrary: the first call loads, and the call that brings the count back to zero
' frees everything. The system directory read from the registry locates the DLL. CheckDLLs scans
' it for a fixed marker, reads an expected MD5 hex string and a data range after each copy, blanks
' that block, hashes the range, and throws InvalidOperationException on any mismatch.
Imports System.IO
Imports Microsoft.Win32

Public Class GalvatorCoreLibrary
    Private Shared s_InitializationCount As Integer

    Public Shared Sub Test()
        MsgBox("Test")
    End Sub

    ''' <summary>
    ''' Dtools is handled apart from the count. For example, InitializeLibrary(False) returns 1
    ''' without it, and a later InitializeLibrary(True) returns 2 and starts Dtools then.
    ''' </summary>
    Public Shared Function InitializeLibrary(p_UsingDtoolsXLL As Boolean) As Integer
        If s_InitializationCount = 0 Then
            CheckDLLs()
            FitLib.InitializeLibrary()
            RskLib.InitializeWrapper()
        End If
        If p_UsingDtoolsXLL And Not Dtools.Initialized Then
            Dtools.InitializeWrapper()
        End If
        s_InitializationCount += 1
        Return s_InitializationCount
    End Function

    ''' <summary>
    ''' Calls made when the count is already zero do nothing and return 0. At zero,
    ''' Dtools.FreeWrapper runs whether or not Dtools was started.
    ''' </summary>
    Public Shared Function FreeLibrary() As Integer
        If s_InitializationCount <= 0 Then Return 0
        s_InitializationCount -= 1
        If s_InitializationCount = 0 Then
            RskLib.FreeLibrary()
            FitLib.FreeLibrary()
            Dtools.FreeWrapper()
        End If
        Return s_InitializationCount
    End Function

    ''' <summary>
    ''' A 64-bit process reads the Wow6432Node key. The trailing backslash is trimmed so that
    ''' callers can append "\name", and a missing value throws FileNotFoundException.
    ''' </summary>
    Friend Shared ReadOnly Property GalvatorSystemDirectory As String
        Get
            Dim aGalvatorSystemDirectory As String
            If Environment.Is64BitProcess Then
                aGalvatorSystemDirectory = CStr(Registry.GetValue("HKEY_LOCAL_MACHINE\Software\Wow6432Node\Galvator", "System Directory", ""))
            Else
                aGalvatorSystemDirectory = CStr(Registry.GetValue("HKEY_LOCAL_MACHINE\Software\Galvator", "System Directory", ""))
            End If

            ' Registry.GetValue returns Nothing when the key itself is absent, rather than the
            ' supplied default.
            If aGalvatorSystemDirectory Is Nothing Then aGalvatorSystemDirectory = ""
            If aGalvatorSystemDirectory.EndsWith("\") Then aGalvatorSystemDirectory = aGalvatorSystemDirectory.Substring(0, aGalvatorSystemDirectory.Length - 1)
            If aGalvatorSystemDirectory = "" Then Throw New FileNotFoundException("Unable to locate Galvator\System directory")
            Return aGalvatorSystemDirectory
        End Get
    End Property

    Private Shared Sub CheckDLLs()
        Dim aLogDLLChecking As Boolean = File.Exists(Path.GetTempPath & "\GalvatorLoggingDetail.txt")

        'Don't check for DLL version info if we are running in a system where FIPS is enforced
        'While it shouldn't matter which Registry Key ("ControlSet001" or "ControlSet002") is used, there are special cases where ControlSet001 no longer exists
        On Error Resume Next
        ' On Error Resume Next covers a missing key or a failed conversion, and any nonzero
        ' Enabled value skips the whole check.
        Dim aFipsPolicyEnforced As Int64 = CLng(Registry.GetValue("HKEY_LOCAL_MACHINE\SYSTEM\CurrentControlSet\Control\Lsa\FipsAlgorithmPolicy", "Enabled", 0))
        If aFipsPolicyEnforced Then
            Exit Sub
        End If
        On Error GoTo 0

        Dim aGalvatorSystemDirectory As String = GalvatorSystemDirectory
        Dim aDataBeginOffset As Integer
        Dim aDataEndOffset As Integer
        Dim aDllPath As String
        If Environment.Is64BitProcess Then
            aDllPath = aGalvatorSystemDirectory & "\RskLib7_x64.dll"
        Else
            aDllPath = aGalvatorSystemDirectory & "\RskLib7_x86.dll"
        End If

        Dim aFile As Stream = File.Open(aDllPath, FileMode.Open, FileAccess.Read, FileShare.Read)
        ' CInt overflows for files of 2 GB or more, and the whole file is held in memory for
        ' hashing.
        Dim aFileLength As Integer = CInt(aFile.Length)
        Dim aBinaryReader As New System.IO.BinaryReader(aFile)
        Dim aBytesToBeHashed() As Byte = aBinaryReader.ReadBytes(aFileLength)
        aBinaryReader.Close()
        aFile.Dispose()

        Dim aSearchString As Byte() = New Byte() {239, 129, 253, 36, 187, 144, 117, 23, 157, 214, 61, 49, 71, 116, 44, 228,
                                                  75, 125, 253, 14, 233, 165, 28, 241, 207, 209, 80, 171, 219, 207, 63, 58,
                                                  95, 103, 183, 210, 6, 30, 159, 127, 114, 154, 44, 33, 31, 166, 190, 242,
                                                  210, 249, 65, 51, 65, 231, 165, 131, 70, 198, 151, 226, 100, 22, 227, 190}

        Dim aSearchOffsetStart As Integer = 0
        Dim aParsingOffset As Integer = 0
        Dim aMD5Hex As String = ""
        Dim aSearchHex As String = ""
        Dim aHashedDataBytes() As Byte
        Dim aHashedDataString As String = ""
        Dim i As Integer

        ' aParsingOffset counts how many marker bytes have matched in a row. On a mismatch it
        ' restarts, and it counts the current byte as a first match if that byte equals the
        ' marker's first byte.
        Do
            If aBytesToBeHashed(aSearchOffsetStart) = aSearchString(aParsingOffset) Then
                aParsingOffset += 1
            Else
                aParsingOffset = 0
                If aBytesToBeHashed(aSearchOffsetStart) = aSearchString(0) Then aParsingOffset = 1
            End If

            ' At a full match, aSearchOffsetStart indexes the marker's last byte, so every offset
            ' below is relative to that byte.
            If aParsingOffset = aSearchString.Length Then
                aMD5Hex = ""
                ' The 32 bytes at +33 to +64 are taken as characters to form the expected hex
                ' string, the same length as a 16-byte MD5 in hex.
                For i = 33 To 64
                    aMD5Hex &= Chr(aBytesToBeHashed(aSearchOffsetStart + i))
                Next

                ' Every copy of the marker must carry the same string, and the first copy found
                ' sets it.
                If aSearchHex <> "" Then
                    If aMD5Hex <> aSearchHex Then
                        Throw New InvalidOperationException("Galvator core library initialization failed.  (Code A)")
                    End If
                End If
                aSearchHex = aMD5Hex

                'zero out the MD5 information
                For i = 1 To 288
                    ' Blanking +1 to +288 keeps the stored hash out of the bytes being hashed. The
                    ' offsets at +289 and +293 lie past this region and are read afterwards.
                    aBytesToBeHashed(aSearchOffsetStart + i) = 0
                Next

                aDataBeginOffset = BitConverter.ToInt32(aBytesToBeHashed, aSearchOffsetStart + 289)
                aDataEndOffset = BitConverter.ToInt32(aBytesToBeHashed, aSearchOffsetStart + 293)
                ' An end offset of zero means hashing runs to the end of the file. When several
                ' markers exist, the range from the last one wins.
                If aDataEndOffset = 0 Then aDataEndOffset = aFileLength
                aParsingOffset = 0
                ' Scanning resumes 297 bytes on, just past the two offset fields, so the block is
                ' not rescanned.
                aSearchOffsetStart += 297
            Else
                aSearchOffsetStart += 1
            End If
        Loop Until aSearchOffsetStart >= aFileLength

        ' An empty string here means the marker never appeared.
        If aSearchHex = "" Then
            Throw New InvalidOperationException("Galvator core library initialization failed. (Code B)")
        End If

        ' The range must lie within the file, and equal begin and end offsets give an empty range.
        If aDataBeginOffset < 0 OrElse aDataEndOffset < aDataBeginOffset OrElse aDataEndOffset > aFileLength Then
            Throw New InvalidOperationException("Galvator core library initialization failed. (Code C)")
        End If

        On Error Resume Next
        ' If hashing throws, aHashedDataBytes is cleared and the check then ends without raising.
        aHashedDataBytes = System.Security.Cryptography.MD5.Create.ComputeHash(aBytesToBeHashed, aDataBeginOffset, aDataEndOffset - aDataBeginOffset)
        If Err.Number <> 0 Then aHashedDataBytes = Nothing
        On Error GoTo 0

        If aHashedDataBytes Is Nothing Then Exit Sub
        For i = 0 To aHashedDataBytes.Length - 1
            ' Hex drops leading zeros, so bytes below 16 are padded: 10 becomes "0A", and every
            ' byte contributes two characters.
            If aHashedDataBytes(i) < 16 Then aHashedDataString &= "0"
            aHashedDataString &= Hex(aHashedDataBytes(i))
        Next

        If aSearchHex <> aHashedDataString Then
            Throw New InvalidOperationException("Galvator core library initialization failed. (Code C)")
        End If
    End Sub
End Class
