''' <summary>
''' Builds registry key paths and reads, writes and deletes values through the static
''' Microsoft.Win32.Registry helpers, which take full paths that begin with a hive name. Each typed
''' read turns a missing key, a missing value, a bad format or any exception into the caller's
''' default, while the plain WriteValue overloads let exceptions escape. The Object and generic
''' overloads dispatch on the runtime type to the typed overloads, and each typed read/write pair
''' shares one storage format: Boolean as the strings TRUE/FALSE, Int32 as a DWORD, Double as
''' invariant-culture text. DeleteValue and DeleteKey accept only HKEY_CURRENT_USER paths.
''' </summary>
Public Class RegistryUtil

    Private Const NOT_FOUND As String = "*NotFound*"

    ''' <summary>
    ''' Builds the Galvator root under Software. CurrentUser gives
    ''' "HKEY_CURRENT_USER\Software\Galvator", and CurrentUserNoHeader drops the hive to give
    ''' "Software\Galvator". LocalMachine in a 64-bit process gives
    ''' "HKEY_LOCAL_MACHINE\Software\Wow6432Node\Galvator". Any other branch value gets no hive
    ''' prefix.
    ''' </summary>
    Public Shared Function GalvatorRootKey(ByVal p_Branch As RegistryBranch) As String

        Dim l_RegKey As String = String.Empty

        Select Case p_Branch
            Case RegistryBranch.LocalMachine
                l_RegKey = "HKEY_LOCAL_MACHINE\"
            Case RegistryBranch.CurrentUser
                l_RegKey = "HKEY_CURRENT_USER\"
            Case RegistryBranch.CurrentUserNoHeader
                l_RegKey = String.Empty
        End Select

        l_RegKey &= "Software"

        ' Wow6432Node is inserted only for LocalMachine in a 64-bit process. A 64-bit build then
        ' addresses the same 32-bit view location that a 32-bit process is redirected to by
        ' Windows.
        If Environment.Is64BitProcess And p_Branch = RegistryBranch.LocalMachine Then
            l_RegKey &= "\Wow6432Node"
        End If

        l_RegKey &= "\Galvator"

        Return l_RegKey

    End Function 'GalvatorRootKey


    ''' <summary>
    ''' Returns a hive prefix, not a Galvator path: "HKEY_LOCAL_MACHINE\", "HKEY_CURRENT_USER\" or
    ''' an empty string. With the flag set, LocalMachine in a 64-bit process instead gives
    ''' "HKEY_LOCAL_MACHINE\SOFTWARE\Wow6432Node" with no trailing backslash, so a caller must add
    ''' one before the next segment only in that case.
    ''' </summary>
    Public Shared Function RootKey(ByVal p_Branch As RegistryBranch, Optional AppendWow6432NodeForLocalMachine As Boolean = False) As String

        Dim l_RegKey As String = String.Empty

        Select Case p_Branch

            Case RegistryBranch.LocalMachine
                l_RegKey = "HKEY_LOCAL_MACHINE\"
            Case RegistryBranch.CurrentUser
                l_RegKey = "HKEY_CURRENT_USER\"
            Case RegistryBranch.CurrentUserNoHeader
                l_RegKey = String.Empty

        End Select

        If AppendWow6432NodeForLocalMachine AndAlso Environment.Is64BitProcess And p_Branch = RegistryBranch.LocalMachine Then
            l_RegKey &= "SOFTWARE\Wow6432Node"
        End If

        Return l_RegKey

    End Function


#Region "Read Value"
    ''' <summary>The typed read for callers that name the type: ReadValue(Of Boolean)(key, name, False).</summary>
    Public Shared Function ReadValue(Of T)(ByVal p_Key As String, ByVal p_ItemName As String, ByVal p_DefaultValue As T) As T
        ' Goes through the Object dispatcher, so T is limited to Boolean, Integer, Double, String
        ' and enums. An enum comes back as an Int32 and is rebuilt as T with Enum.ToObject.
        Dim l_Value As Object = ReadValue(p_Key, p_ItemName, CObj(p_DefaultValue))
        If GetType(T).IsEnum Then Return CType([Enum].ToObject(GetType(T), l_Value), T)
        Return CType(l_Value, T)
    End Function

    Public Shared Function ReadValue(ByVal p_Key As String, ByVal p_ItemName As String, ByVal p_DefaultValue As Object) As Object
        ' Enums are read through the Int32 overload. An enum default whose value is 3 therefore
        ' returns an Int32, either 3 or the stored DWORD, not the enum type.
        If TypeOf p_DefaultValue Is System.Enum Then
            Return ReadValue(p_Key, p_ItemName, CType(p_DefaultValue, Int32))
        End If
        ' Matching is on the exact runtime type, so Long, Single, Decimal and any other type raise
        ' ArgumentException rather than being widened.
        Select Case p_DefaultValue.GetType
            Case GetType(Boolean)
                Return ReadValue(p_Key, p_ItemName, CType(p_DefaultValue, Boolean))
            Case GetType(Integer)
                Return ReadValue(p_Key, p_ItemName, CType(p_DefaultValue, Int32))
            Case GetType(Double)
                Return ReadValue(p_Key, p_ItemName, CType(p_DefaultValue, Double))
            Case GetType(String)
                Return ReadValue(p_Key, p_ItemName, CType(p_DefaultValue, String))
            Case Else
                Throw New ArgumentException("Unable to read registry value for " & p_ItemName & ".  Unsupported type: " & p_DefaultValue.GetType.ToString)
        End Select

    End Function

    Public Shared Function ReadValue(ByVal p_Key As String, ByVal p_ItemName As String, ByVal p_DefaultValue As Boolean) As Boolean
        Try
            ' Passing Nothing as the default makes a missing value and a missing key both land in
            ' the Nothing check.
            Dim l_TempValue As Object = Microsoft.Win32.Registry.GetValue(p_Key, p_ItemName, Nothing)
            If l_TempValue Is Nothing Then
                Return p_DefaultValue
            End If
            ' Only TRUE or FALSE, ignoring case, is accepted. A DWORD 1 becomes "1" and falls back
            ' to the default, and a multi-string value fails in CStr and is caught.
            Select Case CStr(l_TempValue).ToUpper
                Case "TRUE"
                    Return True
                Case "FALSE"
                    Return False
                Case Else
                    Return p_DefaultValue
            End Select
        Catch
            Return p_DefaultValue
        End Try
    End Function

    Public Shared Function ReadValue(ByVal p_Key As String, ByVal p_ItemName As String, ByVal p_DefaultValue As Int32) As Int32
        Try
            ' The default goes to GetValue, which returns it when the key exists but the value
            ' does not. The Nothing check covers a key that does not exist.
            Dim l_TempValue As Object = Microsoft.Win32.Registry.GetValue(p_Key, p_ItemName, p_DefaultValue)
            If l_TempValue Is Nothing Then
                Return p_DefaultValue
            Else
                ' CInt converts a DWORD directly and parses numeric text such as "42". Non-numeric
                ' text throws, and the catch returns the default.
                Return CInt(l_TempValue)
            End If
        Catch
            Return p_DefaultValue
        End Try
    End Function

    Public Shared Function ReadValue(ByVal p_Key As String, ByVal p_ItemName As String, ByVal p_DefaultValue As String) As String
        Try
            Dim l_TempValue As Object = Microsoft.Win32.Registry.GetValue(p_Key, p_ItemName, p_DefaultValue)
            If l_TempValue Is Nothing Then
                Return p_DefaultValue
            Else
                ' CStr turns a DWORD 7 into "7", so a value written by the Int32 overload still
                ' reads back as text here.
                Return CStr(l_TempValue)
            End If
        Catch
            Return p_DefaultValue
        End Try
    End Function

    Public Shared Function ReadValue(ByVal p_Key As String, ByVal p_ItemName As String, ByVal p_DefaultValue As Double) As Double
        Try
#Disable Warning BC42016
            ' A missing key or missing value gives Nothing here, which IsNullOrWhiteSpace maps to
            ' the default.
            Dim l_TempValue As String = CStr(Microsoft.Win32.Registry.GetValue(p_Key, p_ItemName, Nothing))
#Enable Warning BC42016

            Dim l_Result As Double

            If String.IsNullOrWhiteSpace(l_TempValue) Then
                Return p_DefaultValue
            End If

            ' Parsing uses the invariant culture to match the Double writer, so "1234.5" reads as
            ' 1234.5 whatever the user's locale. Text that does not parse falls through to the
            ' default.
            If Double.TryParse(l_TempValue, Globalization.NumberStyles.Any, Globalization.CultureInfo.InvariantCulture, l_Result) Then
                Return l_Result
            End If

            Return p_DefaultValue
        Catch
            Return p_DefaultValue
        End Try

    End Function
#End Region 'Read Value


#Region "Write Value"
    Public Shared Sub WriteValue(ByVal p_Key As String, ByVal p_ItemName As String, ByVal p_Value As Object)
        ' Mirrors the Object ReadValue dispatch. Enums are stored as an Int32 DWORD, and
        ' unsupported runtime types raise ArgumentException before anything is written.
        If TypeOf p_Value Is System.Enum Then
            WriteValue(p_Key, p_ItemName, CType(p_Value, Int32))
            Return
        End If
        Select Case p_Value.GetType
            Case GetType(Boolean)
                WriteValue(p_Key, p_ItemName, CType(p_Value, Boolean))
            Case GetType(Integer)
                WriteValue(p_Key, p_ItemName, CType(p_Value, Int32))
            Case GetType(Double)
                WriteValue(p_Key, p_ItemName, CType(p_Value, Double))
            Case GetType(String)
                WriteValue(p_Key, p_ItemName, CType(p_Value, String))
            Case Else
                Throw New ArgumentException("Unable to write registry value for " & p_ItemName & ".  Unsupported type: " & p_Value.GetType.ToString)
        End Select
    End Sub

    Public Shared Sub WriteValue(ByVal p_Key As String, ByVal p_ItemName As String, ByVal p_Value As Boolean)
        ' Stored as the strings TRUE/FALSE rather than a DWORD, which is the only form the Boolean
        ' ReadValue accepts.
        Microsoft.Win32.Registry.SetValue(p_Key, p_ItemName, CType(IIf(p_Value, "TRUE", "FALSE"), String))
    End Sub

    Public Shared Sub WriteValue(ByVal p_Key As String, ByVal p_ItemName As String, ByVal p_Value As Int32)
        ' Registry.SetValue stores an Int32 as a DWORD and creates a missing key. As in the other
        ' plain writers, access or path errors propagate.
        Microsoft.Win32.Registry.SetValue(p_Key, p_ItemName, p_Value)
    End Sub

    Public Shared Sub WriteValue(ByVal p_Key As String, ByVal p_ItemName As String, ByVal p_Value As Double)
        ' Invariant formatting lets the Double ReadValue parse the text back on any locale; 1234.5
        ' is stored as "1234.5".
        Dim l_TempValue As String = p_Value.ToString(Globalization.CultureInfo.InvariantCulture)
        Microsoft.Win32.Registry.SetValue(p_Key, p_ItemName, l_TempValue)
    End Sub

    Public Shared Sub WriteValue(ByVal p_Key As String, ByVal p_ItemName As String, ByVal p_Value As String)
        Microsoft.Win32.Registry.SetValue(p_Key, p_ItemName, p_Value)
    End Sub
#End Region 'Write Value

#Region "Delete Value/Key"
    Public Shared Sub DeleteValue(ByVal p_Key As String, ByVal p_Value As String)
        ' The prefix check is case-sensitive and requires the trailing backslash, so a lower-case
        ' hive or the bare hive name is rejected.
        If Not p_Key.StartsWith("HKEY_CURRENT_USER\") Then
            Throw New InvalidOperationException("Method only supported for HKEY_CURRENT_USER.")
        End If
        ' The hive prefix is stripped so the rest of the path can be opened relative to
        ' Registry.CurrentUser.
        p_Key = StringUtil.RemoveLeadingString(p_Key, "HKEY_CURRENT_USER\")
        Try
            ' The key is opened writable. If it is missing, OpenSubKey returns Nothing and the
            ' DeleteValue call throws; that exception, and the one for a missing value, are both
            ' swallowed, so the method returns normally.
            Using rk As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(p_Key, True)
                rk.DeleteValue(p_Value)
            End Using
        Catch ex As Exception
        End Try
    End Sub

    Public Shared Sub DeleteKey(ByVal p_Key As String)
        If Not p_Key.StartsWith("HKEY_CURRENT_USER\") Then
            Throw New InvalidOperationException("Method only supported for HKEY_CURRENT_USER.")
        End If
        p_Key = StringUtil.RemoveLeadingString(p_Key, "HKEY_CURRENT_USER\")
        ' Passing False makes a missing subkey a no-op. Other failures, such as access errors,
        ' propagate because there is no catch here.
        Microsoft.Win32.Registry.CurrentUser.DeleteSubKeyTree(p_Key, False)
    End Sub
#End Region 'Delete Value/Key


    Public Shared Function OpenKey(ByVal p_KeyPath As String) As Microsoft.Win32.RegistryKey

        ' The first segment picks the hive and the rest is rejoined as the subkey path, so
        ' "HKEY_LOCAL_MACHINE\Software\Galvator" opens "Software\Galvator" under
        ' Registry.LocalMachine. The key is opened read-only, a missing subkey returns Nothing,
        ' and the caller must dispose the returned key.
        Dim l_KeyPathParts As String() = p_KeyPath.Split("\"c)
        Dim l_ParentPath As String = String.Join("\", l_KeyPathParts.Skip(1))
        Dim l_RootKeyDesc As String = l_KeyPathParts.FirstOrDefault()

        ' Hive names match case-sensitively and only in the long form, so an abbreviation such as
        ' HKLM raises ArgumentException.
        Select Case l_RootKeyDesc
            Case "HKEY_CURRENT_USER"
                Return Microsoft.Win32.Registry.CurrentUser.OpenSubKey(l_ParentPath)
            Case "HKEY_LOCAL_MACHINE"
                Return Microsoft.Win32.Registry.LocalMachine.OpenSubKey(l_ParentPath)
            Case "HKEY_CLASSES_ROOT"
                Return Microsoft.Win32.Registry.ClassesRoot.OpenSubKey(l_ParentPath)
            Case "HKEY_USERS"
                Return Microsoft.Win32.Registry.Users.OpenSubKey(l_ParentPath)
            Case "HKEY_CURRENT_CONFIG"
                Return Microsoft.Win32.Registry.CurrentConfig.OpenSubKey(l_ParentPath)
            Case Else
                Throw New ArgumentException("KeyPath")
        End Select

    End Function

    Public Shared Function KeyExists(ByVal p_KeyPath As String) As Boolean
        ' The key is opened only to test for it and is disposed by Using. A path with an unknown
        ' hive throws from OpenKey rather than returning False.
        Using l_RegKey As Microsoft.Win32.RegistryKey = OpenKey(p_KeyPath)
            If l_RegKey Is Nothing Then
                Return False
            Else
                Return True
            End If
        End Using
    End Function

    Public Shared Function ValueExists(ByVal p_KeyPath As String, ByVal p_ItemName As String) As Boolean

        ' An empty path, or one whose first segment is not a known hive, raises
        ' ArgumentNullException.
        If String.IsNullOrEmpty(p_KeyPath) OrElse Not IsValidRegistryRootKey(p_KeyPath) Then
            Throw New ArgumentNullException("KeyPath")
        End If
        If String.IsNullOrEmpty(p_ItemName) Then
            Throw New ArgumentNullException("itemName")
        End If

        ' GetValue returns Nothing when the key is missing and the NOT_FOUND sentinel when only
        ' the value is missing, so both report False.
        Dim l_Value As Object = Microsoft.Win32.Registry.GetValue(p_KeyPath, p_ItemName, NOT_FOUND)
        If l_Value Is Nothing OrElse TryCast(l_Value, String) = NOT_FOUND Then
            Return False
        Else
            Return True
        End If

    End Function

    Public Shared Function GetValueNameWithSubstring(ByVal p_KeyPath As String, ByVal p_TheSubstring As String) As String
        Dim l_ReturnValue As String = Nothing

        If String.IsNullOrEmpty(p_KeyPath) OrElse Not IsValidRegistryRootKey(p_KeyPath) Then
            Throw New ArgumentNullException("KeyPath")
        End If
        If String.IsNullOrEmpty(p_TheSubstring) Then
            Throw New ArgumentNullException("TheSubstring")
        End If

        ' Scans value names in the order GetValueNames returns them and keeps the first one
        ' containing the substring, ignoring case, so "path" matches "InstallPath". The result is
        ' Nothing if the key is missing or nothing matches.
        Using l_RegKey As Microsoft.Win32.RegistryKey = OpenKey(p_KeyPath)
            If Not l_RegKey Is Nothing Then
                For Each l_ItemName As String In l_RegKey.GetValueNames
                    If l_ItemName.IndexOf(p_TheSubstring, StringComparison.OrdinalIgnoreCase) > -1 Then
                        l_ReturnValue = l_ItemName
                        Exit For
                    End If
                Next
            End If
        End Using
        Return l_ReturnValue
    End Function

    Public Shared Function IsValidRegistryRootKey(p_KeyPath As String) As Boolean
        ' Only the text before the first backslash is checked, so "HKEY_USERS" alone passes. The
        ' same case-sensitive long names apply as in OpenKey.
        Dim l_KeyPathParts As String() = p_KeyPath.Split("\"c)
        Dim l_RootKeyDesc As String = l_KeyPathParts.FirstOrDefault()

        Select Case l_RootKeyDesc
            Case "HKEY_CURRENT_USER", "HKEY_LOCAL_MACHINE", "HKEY_CLASSES_ROOT", "HKEY_USERS", "HKEY_CURRENT_CONFIG"
                Return True
            Case Else
                Return False
        End Select

    End Function

    Public Shared Function ReadValueEx(p_Key As String, p_ItemName As String, p_DefaultValue As String) As String
        Try
            ' Reading is delegated to PalCrypt.PCT8_ReadStringFromRegistry with Language.English.
            ' A Nothing result or any exception gives the default.
            Dim l_Result As String = PalCrypt.PCT8_ReadStringFromRegistry(Language.English, p_Key, p_ItemName)
            If l_Result Is Nothing Then Return p_DefaultValue
            Return l_Result
        Catch ex As Exception
            Return p_DefaultValue
        End Try
    End Function

    Public Shared Sub WriteValueEx(p_Key As String, p_ItemName As String, p_Value As String)
        Try
            ' Any exception from PalCrypt.PCT8_WriteStringToRegistry is discarded, so the caller
            ' gets no sign that the write did not happen.
            PalCrypt.PCT8_WriteStringToRegistry(Language.English, p_Key, p_ItemName, p_Value)
        Catch ex As Exception

        End Try
    End Sub

End Class
