''' <summary>
''' Drives the activation utility by building command-line parameter strings and reading its console
''' output. The operations are automatic and manual activation, deactivation, response-file
''' processing, repair, delete and store viewing. Each public operation builds its parameters, often
''' including the operations server URL from Core.WebUtil, and hands them to CallActAppUtil.
''' CallActAppUtil picks the native routine by the global g_LibraryMode, logs to g_DebugLog, and can
''' classify the output with AnalyzeConsoleOutputForCallResult. The result is a normal return, a
''' ResubmitException, or a displayable exception whose text comes from ThrowFailureException,
''' RepackageErrorText and ActivationErrorText, which reads localized resources through g_Context.
''' </summary>
Friend Class ActAppUtil
    ''' <summary>
    ''' Outcome classes derived from console text; SucesssResubmitRequired is turned into a
    ''' ResubmitException so the caller can perform the extra step the utility asked for.
    ''' </summary>
    Private Enum ActAppUtilCallStatus
        Success
        SucesssResubmitRequired
        Failure
    End Enum


    ''' <summary>
    ''' Guarded so only client-mode callers activate this way; no user count is passed, so the
    ''' shared builder leaves out the -hybrid option.
    ''' </summary>
    Public Shared Sub AutomaticallyActivateLicese_ClientSoftware(ByVal p_ActivationID As String)
        If g_LibraryMode <> LibraryMode.ClientSoftware Then
            Throw New InvalidOperationException("Client activation can only be performed from a client application.")
        End If

        AutomaticallyActivateLicense(p_ActivationID)
    End Sub


    ''' <summary>
    ''' Guarded for server mode; the user count is forwarded, but a count of zero or less drops
    ''' -hybrid because the builder only adds it when the count is above zero.
    ''' </summary>
    Public Shared Sub AutomaticallyActivateLicense_ConcurrentNetwork(ByVal p_ActivationID As String, ByVal p_NumUsers As Integer)
        If g_LibraryMode <> LibraryMode.NetworkServer Then
            Throw New InvalidOperationException("Concurrent network license activation can only be performed on a network server.")
        End If

        AutomaticallyActivateLicense(p_ActivationID, p_NumUsers)
    End Sub


    ''' <summary>
    ''' Example: ID "ABC" with 5 users gives "-served -comm soap -commServer &lt;url&gt; -hybrid 5
    ''' -entitlementID ABC", while the default of -1 gives the same string without "-hybrid 5".
    ''' Success checking is left on, so any failure surfaces as an exception from CallActAppUtil.
    ''' </summary>
    Private Shared Sub AutomaticallyActivateLicense( _
            ByVal p_ActivationID As String, _
            Optional ByVal p_NetworkNumUsers As Integer = -1)

        ' The trailing space keeps the URL separated from whichever option is appended next.
        Dim paramString As String = _
            "-served" & _
            " -comm soap" & _
            " -commServer " & Core.WebUtil.GetHTTP(Core.GalvatorHTTP.LicensingOperationsServer, Core.Language.Current, False) & " "
        If p_NetworkNumUsers > 0 Then
            paramString &= "-hybrid " & p_NetworkNumUsers & " "
        End If
        paramString &= "-entitlementID " & p_ActivationID
        CallActAppUtil(paramString)
    End Sub


    ''' <summary>
    ''' Online return of a fulfillment ID; there is no mode guard, so the library mode only decides
    ''' which native routine CallActAppUtil uses.
    ''' </summary>
    Public Shared Sub DeactivateLicense_Automatic(ByVal p_FulfillmentID As String)
        Dim paramString As String = _
            "-return " & _
            p_FulfillmentID & _
            " -comm soap -commServer " & _
            Core.WebUtil.GetHTTP(Core.GalvatorHTTP.LicensingOperationsServer, Core.Language.Current, False)

        CallActAppUtil(paramString)
    End Sub


    ''' <summary>
    ''' Unlike the automatic client activation, this wrapper performs no library-mode check.
    ''' </summary>
    Public Shared Sub SaveManualActivationRequestFile_ClientSoftware(ByVal p_FilePath As String, ByVal p_ActivationID As String)
        SaveManualActivationRequestFile(p_FilePath, p_ActivationID)
    End Sub

    Public Shared Sub SaveManualActivationRequestFile_ConcurrentNetwork(ByVal p_FilePath As String, ByVal p_ActivationID As String, ByVal p_NumUsers As Integer)
        SaveManualActivationRequestFile(p_FilePath, p_ActivationID, p_NumUsers)
    End Sub


    ''' <summary>
    ''' Offline variant of activation: the same parameters as the automatic path plus -gen with the
    ''' target path, so the signed request is written to that file, which the console reports with
    ''' the "writing signed activation request" line treated as success.
    ''' </summary>
    Private Shared Sub SaveManualActivationRequestFile( _
            ByVal p_FilePath As String, _
            ByVal p_ActivationID As String, _
            Optional ByVal p_NetworkNumUsers As Integer = -1)

        ' Removing any old file first makes the existence check after the call prove that this
        ' call created the file, since a stale copy would otherwise pass.
        If IO.File.Exists(p_FilePath) Then
            Try
                IO.File.Delete(p_FilePath)
            Catch ex As Exception
                Throw New Core.PalDisplayableException(ActivationErrorText("UnableToDeleteExistingFile", p_FilePath))
            End Try
        End If

        Dim paramString As String = _
            "-served" & _
            " -comm soap" & _
            " -commServer " & Core.WebUtil.GetHTTP(Core.GalvatorHTTP.LicensingOperationsServer, Core.Language.Current, False) & " "
        If p_NetworkNumUsers > 0 Then
            paramString &= "-hybrid " & p_NetworkNumUsers & " "
        End If
        paramString &= "-entitlementID " & p_ActivationID & " "
        ' Quoting keeps a path containing spaces as a single argument.
        paramString &= "-gen " & Core.StringUtil.SurroundInQuotes(p_FilePath)

        CallActAppUtil(paramString)

        ' Console success alone is not accepted; the request file must actually be on disk.
        If Not IO.File.Exists(p_FilePath) Then
            Throw New Core.PalDisplayableException(ActivationErrorText("UnableToCreateFile", p_FilePath))
        End If
    End Sub


    ''' <summary>
    ''' Same delete, generate and verify sequence as the activation request, but with -return and
    ''' the fulfillment ID; success is recognized by the "writing signed return request" console
    ''' line.
    ''' </summary>
    Public Shared Sub SaveManualDeactivationRequestFile(ByVal p_FilePath As String, ByVal p_FulfillmentID As String)
        If IO.File.Exists(p_FilePath) Then
            Try
                IO.File.Delete(p_FilePath)
            Catch ex As Exception
                Throw New Exception(ActivationErrorText("UnableToDeleteExistingFile", p_FilePath))
            End Try
        End If

        Dim paramString As String = _
            "-return " & _
            p_FulfillmentID & _
            " -comm soap -commServer " & _
            Core.WebUtil.GetHTTP(Core.GalvatorHTTP.LicensingOperationsServer, Core.Language.Current, False) & _
            " -gen " & Core.StringUtil.SurroundInQuotes(p_FilePath)
        CallActAppUtil(paramString)

        If Not IO.File.Exists(p_FilePath) Then
            Throw New Core.PalDisplayableException(ActivationErrorText("UnableToCreateFile", p_FilePath))
        End If
    End Sub

    ''' <summary>
    ''' Feeds a response file to the utility with -process; a "successfully processed" line returns
    ''' normally, while a "resubmit request" line makes the caller receive a ResubmitException.
    ''' </summary>
    Public Shared Sub LoadManualResponseFile(ByVal p_FilePath As String)
        If Not IO.File.Exists(p_FilePath) Then
            Throw New IO.FileNotFoundException(p_FilePath)
        End If

        Dim paramString As String = _
            "-process " & _
            Core.StringUtil.SurroundInQuotes(p_FilePath)
        CallActAppUtil(paramString)
    End Sub


    ''' <summary>
    ''' Checks that the license server's web page can be reached, and throws a displayable
    ''' exception if it cannot.
    ''' </summary>
    ''' <remarks></remarks>
    Public Shared Sub PingGalvatorFlexServer()
        ' The check targets the licensing service root, not the operations server that the
        ' commands use.
        Dim url As String = Core.WebUtil.GetHTTP(Core.GalvatorHTTP.LicensingServiceRoot, Core.Language.Current, False)

        Try
            Dim response As String = Nothing
            If g_LibraryMode = LibraryMode.NetworkServer Then
                ' Both branches use the same 15000 limit; only the native reader differs by
                ' library mode.
                response = PalNetSvrUtil.PNS6_ReadStringFromUrl(IntPtr.Zero, url, 15000)
            Else
                response = Core.PalFlex.PFX5_ReadStringFromUrl(IntPtr.Zero, url, 15000)
            End If
            ' An empty reply, or a page lacking "/logon.do", is thrown into the same catch as a
            ' network error, so every failure becomes one localized message that includes the URL.
            If String.IsNullOrEmpty(response) Then Throw New Exception
            If Not response.Contains("/logon.do") Then Throw New Exception

        Catch ex As Exception
            Throw New Core.PalDisplayableException(ActivationErrorText("CantConnectToActivationServer", url))
        End Try

    End Sub


    ''' <summary>
    ''' Calls the advanced command "-view -long" on the trusted store, and returns as a string the
    ''' console output.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function TrustedStorageInfo() As String
        Dim consoleOutput() As String = Nothing
        ' Success checking is off because a view does not print any of the success phrases, but
        ' logging stays on.
        CallActAppUtil("-view -long", consoleOutput, , False, False)
        Dim summaryText As String = ""
        If consoleOutput IsNot Nothing Then
            ' Non-blank lines are joined with no separator; with no output the result is an empty
            ' string.
            For Each line As String In consoleOutput
                If Not String.IsNullOrWhiteSpace(line) Then
                    summaryText &= line
                End If
            Next
        End If
        Return summaryText
    End Function


    ''' <summary>
    ''' Success checking stays on, so a repair that prints none of the success phrases throws.
    ''' </summary>
    Public Shared Sub Repair(ByVal p_FulfillmentID As String)
        Dim paramString As String = _
            "-repair " & p_FulfillmentID & " -comm soap -commServer " & Core.WebUtil.GetHTTP(Core.GalvatorHTTP.LicensingOperationsServer, Core.Language.Current, False)
        CallActAppUtil(paramString)
    End Sub

    Public Shared Sub Delete(ByVal p_FulfillmentID As String)
        Dim paramString As String = _
            "-delete2ExSetGet " & p_FulfillmentID
        ' Logging is off, but success checking is on, so the call relies on the "successfully
        ' deleted" console line.
        CallActAppUtil(paramString, , , False)
    End Sub


    ''' <summary>
    ''' Takes an arbitrary parameter string, sends it to the Activation Utilities, and returns the formatted console
    ''' output.  Useful for when we add new advanced commands, and want to test them out without changing the
    ''' delivered library.
    ''' </summary>
    ''' <param name="p_ParamString"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function AdvancedCommand(ByVal p_ParamString As String) As String
        Dim consoleOutput() As String = Nothing
        Dim errorOutput() As String = Nothing

        ' Both logging and success checking are off, so a failing command does not throw; its raw
        ' output is returned instead.
        CallActAppUtil(p_ParamString, consoleOutput, errorOutput, , False)

        ' Example: "-view" with console lines {"A", "", " B"} gives "ActAppUtil -view", a line
        ' break, "Console Output:", a line break, then "A B"; lines are not separated from each
        ' other.
        Dim resultText As String = "ActAppUtil " & p_ParamString
        If (consoleOutput IsNot Nothing) AndAlso (consoleOutput.Count > 0) Then
            resultText &= vbCrLf & "Console Output:" & vbCrLf
            For Each line As String In consoleOutput
                If Not String.IsNullOrWhiteSpace(line) Then
                    resultText &= line
                End If
            Next
        End If
        If (errorOutput IsNot Nothing) AndAlso (errorOutput.Count > 0) Then
            resultText &= vbCrLf & "Error Output:" & vbCrLf
            For Each line As String In errorOutput
                If Not String.IsNullOrWhiteSpace(line) Then
                    resultText &= line
                End If
            Next
        End If

        Return resultText
    End Function

#Region "Private implementation"

    ''' <summary>
    ''' Calls the ActAppUtil for Client Applications, then does some checking on the resulting output to interpret
    ''' the extent to which the call was successful.
    ''' </summary>
    ''' <param name="p_ParamString"></param>
    ''' <remarks></remarks>
    Private Shared Sub CallActAppUtil( _
            ByVal p_ParamString As String, _
            Optional ByRef p_OutputLines() As String = Nothing, _
            Optional ByRef p_ErrorLines() As String = Nothing, _
            Optional ByVal p_EnableLogging As Boolean = True, _
            Optional ByVal p_LookForActivationSuccessStatus As Boolean = True)
        ' Each WriteText with True is paired with an indent close: the section headers with
        ' IndentSubtract and this entry with WriteCloseIndent in the Finally.
        If p_EnableLogging Then g_DebugLog.WriteText("ActAppUtil " & p_ParamString, True)
        Try
            ' Clearing the ByRef outputs means a library mode matching neither case leaves them
            ' Nothing rather than stale caller values, which the analysis then reports as Failure.
            p_OutputLines = Nothing
            p_ErrorLines = Nothing
            Select Case g_LibraryMode
                ' Network clients use the same client-side routine as standalone client software.
                Case LibraryMode.ClientSoftware, LibraryMode.NetworkClient
                    Core.PalFlex.PFX8_AppActUtil(p_ParamString, p_OutputLines, p_ErrorLines)
                Case LibraryMode.NetworkServer
                    PalNetSvrUtil.PNS8_SvrActUtilNet(p_ParamString, p_OutputLines, p_ErrorLines)
            End Select

            If p_EnableLogging Then
                If (p_OutputLines IsNot Nothing) AndAlso (p_OutputLines.Count > 0) Then
                    g_DebugLog.WriteText("Console Output:", True)
                    For Each line As String In p_OutputLines
                        If Not String.IsNullOrWhiteSpace(line) Then
                            g_DebugLog.WriteText(line.Trim, False)
                        End If
                    Next
                    g_DebugLog.IndentSubtract()
                End If
                If (p_ErrorLines IsNot Nothing) AndAlso (p_ErrorLines.Count > 0) Then
                    g_DebugLog.WriteText("Error Output:", True)
                    For Each line As String In p_ErrorLines
                        If Not String.IsNullOrWhiteSpace(line) Then
                            g_DebugLog.WriteText(line.Trim, False)
                        End If
                    Next
                    g_DebugLog.IndentSubtract()
                End If
            End If

            ' Only Success returns quietly; Failure always ends in an exception raised by
            ' ThrowFailureException, and Case Else covers any unexpected enum value.
            If p_LookForActivationSuccessStatus Then
                Dim callStatus As ActAppUtilCallStatus = AnalyzeConsoleOutputForCallResult(p_OutputLines)
                If p_EnableLogging Then
                    g_DebugLog.WriteText("Call Result: " & callStatus.ToString, False)
                End If
                Select Case callStatus
                    Case ActAppUtilCallStatus.Success
                        Return

                    Case ActAppUtilCallStatus.SucesssResubmitRequired
                        Throw New ResubmitException

                    Case ActAppUtilCallStatus.Failure
                        ThrowFailureException(p_ErrorLines)

                    Case Else
                        Throw New ArgumentOutOfRangeException("CallStatus")
                End Select
            End If

        Finally
            ' The Finally closes the indent even when an exception escapes, keeping the log
            ' nesting balanced.
            If p_EnableLogging Then g_DebugLog.WriteCloseIndent()
        End Try
    End Sub

    ''' <summary>
    ''' Given the console output from an Activation Utility call, determine the extent to which it's a success state.
    ''' In some cases, the item may not be succesful yet, and an additional step (like resubmitting the file) is
    ''' required.
    ''' </summary>
    ''' <param name="p_ConsoleOutput"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Shared Function AnalyzeConsoleOutputForCallResult(ByVal p_ConsoleOutput As IEnumerable(Of String)) As ActAppUtilCallStatus
        ' Empty or missing output counts as Failure. Lines are upper-cased and scanned in order,
        ' and the first line containing any marker decides the result. Example: a "resubmit
        ' request" line before a "successfully processed" line gives SucesssResubmitRequired.
        If p_ConsoleOutput Is Nothing OrElse p_ConsoleOutput.Count = 0 Then Return ActAppUtilCallStatus.Failure
        For Each line As String In p_ConsoleOutput
            line = line.ToUpperInvariant
            If line.Contains("RESUBMIT REQUEST") Then
                Return ActAppUtilCallStatus.SucesssResubmitRequired
            ElseIf line.Contains("SUCCESSFULLY PROCESSED") Then
                Return ActAppUtilCallStatus.Success
            ElseIf line.Contains("SUCCESSFULLY SENT") Then
                Return ActAppUtilCallStatus.Success
            ElseIf line.Contains("SUCCESSFULLY DELETED") Then
                Return ActAppUtilCallStatus.Success
            ElseIf line.Contains("WRITING SIGNED ACTIVATION REQUEST TO") Then
                Return ActAppUtilCallStatus.Success
            ElseIf line.Contains("WRITING SIGNED RETURN REQUEST") Then
                Return ActAppUtilCallStatus.Success
            End If
        Next
        ' Output that contains none of the markers is a failure, however much text it holds.
        Return ActAppUtilCallStatus.Failure
    End Function


    Private Shared Sub ThrowFailureException(ByVal p_ErrorOutputLines As IEnumerable(Of String))
        'We separate going through errors repackage out into its own method.  We do this because in some cases
        'the Activation Utilities will perform separate calls and their error messages will stack up in the
        'error output lines list.
        If p_ErrorOutputLines Is Nothing Then Throw New Exception("An error occurred")
        ' The scan runs from the last line to the first, so the latest non-blank message is the
        ' one repackaged. Example: {"err A", "err B", ""} reports "err B".
        For errorIndex = (p_ErrorOutputLines.Count - 1) To 0 Step -1
            If Not String.IsNullOrWhiteSpace(p_ErrorOutputLines(errorIndex)) Then
                Throw New Core.PalDisplayableException(RepackageErrorText(p_ErrorOutputLines(errorIndex)))
            End If
        Next

        'If we didn't find a match, we'll just throw a general exception.
        Throw New Core.PalDisplayableException("An error occurred")
    End Sub


    ''' <summary>
    ''' Text is upper-cased, then matched first on a message family and then on a code inside it.
    ''' Example: text containing "FLXACTAPPRETURNSEND" and "(50043," maps to
    ''' DeactivationFailedBecauseOfUnreturnedLicenses. A family match with no known code falls
    ''' through to the end.
    ''' </summary>
    Private Shared Function RepackageErrorText(ByVal p_SourceText As String) As String
        p_SourceText = p_SourceText.ToUpperInvariant

        If p_SourceText.Contains("EXPIRATION DATE COULD NOT BE DETERMINED FOR ENTERPRISE ACTIVATION LICENSE") Then
            Return ActivationErrorText("UnableToContactLicenseServer")

        ElseIf (p_SourceText.Contains("FLXACTAPPACTIVATIONSEND")) _
                Or (p_SourceText.Contains("FLXACTSVRACTIVATIONSEND")) _
                Or (p_SourceText.Contains("FLXACTAPPRETURNSEND")) Then
            'Unable to contact server
            If p_SourceText.Contains("(50018,") Then
                Return ActivationErrorText("UnableToContactLicenseServer")

                'Server has no lics returns that match the ID
            ElseIf p_SourceText.Contains("(50035,") Then
                Return ActivationErrorText("ServerHasNoLicenseWithSpecifiedActivationID")

                'Timed out
            ElseIf p_SourceText.Contains("(50032,") Then
                Return ActivationErrorText("ConnectionToServerTimedOut")

                'Unable to contact license server
            ElseIf p_SourceText.Contains("(50041,") Then
                Return ActivationErrorText("UnableToContactLicenseServer")

                'Unreturned licenses on deactivation -- we should get status -serve
            ElseIf p_SourceText.Contains("(50043,") Then
                Return ActivationErrorText("DeactivationFailedBecauseOfUnreturnedLicenses")

            End If

        ElseIf p_SourceText.Contains("PROCESSING RESPONSE") Then
            If p_SourceText.Contains("(50020,41094,0)") Then
                Return ActivationErrorText("InvalidResponseFileFormat")
            End If

        ElseIf p_SourceText.Contains("FLXACTSVRACTIVATIONRESPPROCESS") Then
            'bad format response
            If p_SourceText.Contains("(50020,42061,0)") Then
                Return ActivationErrorText("InvalidResponseFileFormat")

                'Response already processed
            ElseIf p_SourceText.Contains("(50019,41141,22)") Then
                Return ActivationErrorText("FileAlreadyProcessed")
            End If

        ElseIf p_SourceText.Contains("OPERATIONS ERROR:") Then
            'Error 7042 -- Certificate-based license
            If p_SourceText.Contains(": 7042") Then
                Return ActivationErrorText("CertificateBasedLicenseDoesNotRequireActivation")

            ElseIf p_SourceText.Contains(": 7109") Then
                Return ActivationErrorText("InvalidActivationID")

            ElseIf p_SourceText.Contains(": 7174") Then
                Return ActivationErrorText("LicenseObsoleteOrNotDeployed")

            ElseIf p_SourceText.Contains(": 7189") Then
                Return ActivationErrorText("NetworkIDActivatedOnStadalone")

            ElseIf p_SourceText.Contains(": 7284") Then
                Return ActivationErrorText("LicenseAlreadyDeactivated")

            ElseIf p_SourceText.Contains(": 7288") Then
                ' The same code maps to a different message depending on whether this is a network
                ' server (too many users requested) or a client (ID already activated).
                If g_LibraryMode = LibraryMode.NetworkServer Then
                    Return ActivationErrorText("MoreUsersRequestedThanAvailable")
                Else
                    Return ActivationErrorText("IDAlreadyActivated")
                End If

            ElseIf p_SourceText.Contains(": 7466") Then
                Return ActivationErrorText("DeactivationFailedBecauseNotEnoughElapsedTime")
            End If

        End If

        ' Unrecognized text is returned in its upper-cased form, so the user sees the utility's
        ' own message in capitals.
        Return p_SourceText
    End Function

    ''' <summary>
    ''' Builds the resource key from a fixed prefix and the partial key, passing up to three
    ''' substitution arguments. Example: "UnableToCreateFile" with a path looks up
    ''' "DT.Licensing_ActivationError_UnableToCreateFile" with the path as argument 0.
    ''' </summary>
    Public Shared Function ActivationErrorText( _
            ByVal p_PartialKey As String, _
            Optional ByVal p_SubstitutionArg0 As String = Nothing, _
            Optional ByVal p_SubstitutionArg1 As String = Nothing, _
            Optional ByVal p_SubstitutionArg2 As String = Nothing) As String
        Return g_Context.ResourceString( _
            Core.LocalizedStringCategory.General, _
            "DT.Licensing_ActivationError_" & p_PartialKey, _
            p_SubstitutionArg0, p_SubstitutionArg1, p_SubstitutionArg2)
    End Function

#End Region

End Class
