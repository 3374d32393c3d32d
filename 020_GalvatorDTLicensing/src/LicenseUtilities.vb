''' <summary>
''' Helpers for activation IDs, response files, privilege checks and virtual machine checks.
''' </summary>
Friend Class LicenseUtilities

    ''' <summary>
    ''' All the FlexNet activation methods assume that whoever is using them has already
    ''' successfully activated the licenses, and want to add their license.  This
    ''' call is used if that is not the case, and it assumes that the indicated
    ''' Activation ID is a valid license, and marks it as the one we want to use.
    ''' </summary>
    ''' <param name="p_ActivationID"></param>
    ''' <remarks></remarks>
    Public Shared Sub SetLicenseToUse(ByVal p_ActivationID As String)
        g_DebugLog.WriteText("Setting License to Use: Activation ID =  " & p_ActivationID, False)
        Core.PalFlex.PFX7_SetLicenseToUseByActivationId(p_ActivationID, 1)
    End Sub


    ''' <summary>
    ''' This is a very, very piecemeal function.  Given that we have to parse the result XML
    ''' ourselves, I just want to find out how close our sample data is to the real thing,
    ''' so that we can see what additional work might be needed to make this more reliable.
    ''' In particular, one of our tests inserted another line of XML data as an export
    ''' restriction, and we don't know how that affects things.
    ''' </summary>
    ''' <param name="p_FilePath"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function ReadActivationIDFromManualResponseFile(ByVal p_FilePath As String) As String
        ' A missing file throws. Any other problem returns Nothing.
        If Not IO.File.Exists(p_FilePath) Then
            Throw New IO.FileNotFoundException(p_FilePath)
        End If

        Try
            ' The text is upper-cased before searching, so tag case doesn't matter and the
            ' returned ID is upper case. For example, "<entitlementId> ab-1 </entitlementId>"
            ' gives "AB-1". Only the first such element is read.
            Dim fileText As String = IO.File.ReadAllText(p_FilePath).ToUpperInvariant
            Dim beginIndex As Integer = fileText.IndexOf("<ENTITLEMENTID>")
            If beginIndex < 0 Then Return Nothing
            beginIndex += Len("<ENTITLEMENTID>")

            ' The search for the closing tag starts after the opening tag, so an earlier closing
            ' tag can't be picked up.
            Dim endIndex As Integer = fileText.IndexOf("</ENTITLEMENTID>", beginIndex)
            If endIndex < 0 Then Return Nothing

            Return fileText.Substring(beginIndex, (endIndex - beginIndex)).Trim

        Catch ex As Exception
            'Failures to read out the Activation ID from the file are ignored.
            Return Nothing
        End Try
    End Function


    ''' <summary>
    ''' Nothing is returned as Nothing.
    ''' </summary>
    Public Shared Function PreprocessIDCode(ByVal p_ActivationID As String) As String
        If p_ActivationID Is Nothing Then Return Nothing

        'Since it is possible the user copied the text to remove the ID from an email message,
        'trim the text before we start.
        p_ActivationID = p_ActivationID.Trim

        'Make sure hyphens in the text match the ones our parsing algorithms use.  Note that Acrobat
        'Reader X automatically changed a single hyphen to a two-hyphen dash, and we know there are
        'special hyphens that can be used in text.  If you know of any gothchas for this, please add
        'to this change.
        p_ActivationID = p_ActivationID.Replace(ChrW(&H2010), "-")

        ' Only U+2010 is replaced. Other dash characters pass through unchanged.
        Return p_ActivationID
    End Function


    ''' <summary>
    ''' Gets the standard "MACHINEID-#-YY-RMMM" portion of the Activation ID that is
    ''' the fourth group, minus the 4th group, so MACHINEID-#-YY.  This assumes the 
    ''' the activation ID has been processed through PreprocessIDCode so that hyphens 
    ''' are formatted the way we expect.
    ''' </summary>
    ''' <param name="p_ActivationID"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function EntitlementIDFromActivationID(ByVal p_ActivationID As String) As String
        ' For example, "AB-1-CD-EFGH" splits into four parts and gives "AB-1-CD". Any other part
        ' count gives an empty string, and Nothing throws.
        Dim idParts() As String = _
            p_ActivationID.Split(New Char() {"-"c})
        If idParts.Count <> 4 Then Return ""
        ReDim Preserve idParts(0 To 2)
        Return String.Join("-"c, idParts)
    End Function


    ''' <summary>
    ''' Returns True if we appear to have adminstrator privileges at the moment, False if not.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function HasAdministratorPrivileges( _
            Optional ByVal p_TestWriteDirectory As String = Nothing) As Boolean
        ' Any exception returns False, so a failed write, read or delete counts as no privileges.
        Try
            g_DebugLog.WriteText("Checking for Admin Privileges", True)
            If Not String.IsNullOrEmpty(p_TestWriteDirectory) Then
                g_DebugLog.WriteText("TestWriteDirectory = " & p_TestWriteDirectory, False)
            End If
            ' TickCount makes the value change between runs, so a value left by an earlier run is
            ' unlikely to match.
            Dim testString As String = "X" & Environment.TickCount
            g_DebugLog.WriteText("testString = " & testString, False)

            'Older systems won't let us write to constants H_L_M, but we can write to certain subbranches.
            'Windows Vista and Windows 7 automatically put us in a subbranch for any write we do to
            'H_L_M.  However, if we try to read back the value from the old H_L_M, it tells us the
            'registry write was successful but no such value exists.  In this case, the value exists
            'in the new H_L_M (which can be found under the old HLM in VirtualStore).
            Dim regKey As String = g_Context.RootRegistryKey(Core.RegistryBranch.LocalMachine)
            ' For example, "HKEY_LOCAL_MACHINE\<key>" becomes
            ' "HKEY_CLASSES_ROOT\VirtualStore\Machine\<key>".
            Dim alternateKey As String = Replace(regKey, "HKEY_LOCAL_MACHINE\", "HKEY_CLASSES_ROOT\VirtualStore\Machine\")

            'The test value is written into the product's HKLM branch.
            Core.RegistryUtil.WriteValue(regKey, "TestKey", testString)
            ' If the value turns up under VirtualStore, the write was redirected and did not reach
            ' HKLM. This is checked first so that case gets its own message.
            If Core.RegistryUtil.ReadValue(alternateKey, "TestKey", "") = testString Then
                Throw New Exception("VirtualStore Registry Key Problem")
            End If
            If Core.RegistryUtil.ReadValue(regKey, "TestKey", "") <> testString Then
                Throw New Exception("Unable to write to " & regKey)
            End If

            If Not String.IsNullOrEmpty(p_TestWriteDirectory) Then
                ' The test file is deleted only when its contents match.
                Dim testFilePath As String = p_TestWriteDirectory & "\" & "PalActPrivTest.txt"
                IO.File.WriteAllText(testFilePath, testString)
                If IO.File.ReadAllText(testFilePath) <> testString Then
                    Throw New Exception("Test file contents mismatch.")
                End If
                IO.File.Delete(testFilePath)
            End If

            g_DebugLog.WriteText("Admin Privileges available.", False)
            Return True
        Catch ex As Exception
            g_DebugLog.WriteText("No Admin Privileges: " & ex.Message, False)
            Return False
        Finally
            g_DebugLog.WriteCloseIndent()
        End Try
    End Function


    ''' <summary>
    ''' Generates a user-centric description of what the BorrowActionStatus enumeration
    ''' is referring to.
    ''' </summary>
    ''' <param name="p_BorrowActionStatus"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function BorrowActionStatusText_Flexera(ByVal p_BorrowActionStatus As PalFlexEx.BorrowActionStatus) As String
        ' NoIssue gives an empty string. A number outside the enum gives raw text with the number
        ' instead of a resource lookup.
        If p_BorrowActionStatus = PalFlexEx.BorrowActionStatus.None Then
            Return ""
        ElseIf [Enum].IsDefined(GetType(PalFlexEx.BorrowActionStatus), p_BorrowActionStatus) Then
            ' For example, a member named X looks up "DT.Licensing_BorrowActionStatus_X".
            Return g_Context.ResourceString(Core.LocalizedStringCategory.General, "DT.Licensing_BorrowActionStatus_" & p_BorrowActionStatus.ToString)
        Else
            Return "PalFlex.BorrowActionStatus = " & p_BorrowActionStatus
        End If
    End Function

    'NOTE: The two methods are identical save for each one referencing a
    'specific BorrowActionStatus enumerator enum.  There's probably some
    'way to get them to share the same code, but I gave up trying.
    Public Shared Function BorrowActionStatusText_Cryptlex(ByVal p_BorrowActionStatus As PalCryptEx.BorrowActionStatus) As String
        If p_BorrowActionStatus = PalCryptEx.BorrowActionStatus.None Then
            Return ""
        ElseIf [Enum].IsDefined(GetType(PalCryptEx.BorrowActionStatus), p_BorrowActionStatus) Then
            ' The key prefix differs from the FlexNet version, so both enums can use the same
            ' member names without sharing a resource string.
            Return g_Context.ResourceString(Core.LocalizedStringCategory.General, "DT.Licensing_BorrowActionStatusCryptlex_" & p_BorrowActionStatus.ToString)
        Else
            Return "PalCryptEx.BorrowActionStatus = " & p_BorrowActionStatus
        End If
    End Function


    ''' <summary>
    ''' Writes a file to the temp directory, which reports MAC and Host information,
    ''' and then starts it in usually Notepad program for the user to see.
    ''' </summary>
    ''' <remarks></remarks>
    Public Shared Sub ViewHostInformation()
        Dim filePath As String = Core.StringUtil.AddTrailingString(IO.Path.GetTempPath(), "\") & "\PalHostInformation.txt"
        ' File.Delete does not throw when the file is absent, so this clears any earlier report
        ' without a check.
        IO.File.Delete(filePath)
        Dim fileContents As String = LMUtil.HostInformation()
        IO.File.WriteAllText(filePath, fileContents)
        ' With shell execute, the file opens in whatever program is set for .txt files.
        Process.Start(filePath)
    End Sub

    ''' <summary>
    ''' Evaluates whether the currently running process is in a virtual machine.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function CurrentlySystemIsVirtualMachine() As Boolean
        ' Server mode asks the server library. Every other mode asks the client library.
        If g_LibraryMode = LibraryMode.NetworkServer Then
            Return PalNetSvrUtil.PNS6_IsRunningInVirtualMachine()
        Else
            Return Core.PalFlex.PFX7_IsRunningInVirtualMachine()
        End If
    End Function


End Class
