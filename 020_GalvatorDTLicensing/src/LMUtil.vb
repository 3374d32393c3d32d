Option Compare Text

''' <summary>
''' Runs lmutil.exe from the system directory and returns its standard output. Option Compare Text
''' makes InStr searches in this file ignore case.
''' </summary>
Friend Class LMUtil

    ' More details can be found at FlexEnterprise Server Deployment Guides\Lmtools and lmutil.pdf, Lmgrd Section

    ''' <summary>
    ''' Reads the MAC address highlighted when the lmutil.exe lmhostid -ether command
    ''' is executed without parameters.  It's understood that this will eventually 
    ''' report some sort of error if executed on a Windows Vista or Windows 7 machine
    ''' that is using a WiFi card to access the Internet.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks>
    ''' If the file is not present, returns Nothing.
    ''' If there are any issues in parsing the returned results, the assumption is that
    ''' the data returned by the lmutil.exe file has changed between distributions, and
    ''' not returning the proper amount of information.  Rather than cause an error,
    ''' this function will just return Nothing, in the presumption that we're using
    ''' something other than Flexera/LMTools.
    ''' </remarks>
    Public Shared Function DetermineFlexNetMacAddress() As String
        ' Only a missing lmutil.exe is checked up front. Any other failure, including output in an
        ' unexpected layout, returns Nothing.
        Try
            Dim lmFilePath As String = Core.ProductInfo.GalvatorSystemDirectory & "\lmutil.exe"
            If Not IO.File.Exists(lmFilePath) Then Return Nothing

            Dim resultText As String = CallLMUtil("lmhostid -ether")
            Dim beginIndex As Integer
            Dim endIndex As Integer
            'Windows Vista and Windows 7 will block reading the WiFi MAC address
            If InStr(1, resultText, "Only use ONE") > 0 Then
                beginIndex = InStr(1, resultText, """""")
                If beginIndex <= 0 Then Throw New Exception("BadQ1")
                endIndex = InStr(beginIndex + 1, resultText, " ")
                If endIndex <= 0 Then Throw New Exception("BadQ2")
                ' beginIndex points at the first of the two quotes, so adding 2 skips both.
                Return Mid(resultText, beginIndex + 2, endIndex - beginIndex - 2)
            Else
                beginIndex = InStr(1, resultText, """")
                If beginIndex <= 0 Then Throw New Exception("BadQ1")
                endIndex = InStr(beginIndex + 1, resultText, """")
                If endIndex <= 0 Then Throw New Exception("BadQ2")
                Return Mid(resultText, beginIndex + 1, endIndex - beginIndex - 1)
            End If

        Catch ex As Exception
            Return Nothing
        End Try
    End Function


    ''' <summary>
    ''' Returns a string containing the Ethernet MAC address and Hostname for this computer,
    ''' as defined by the LMUtil (Flexera) control.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks>
    ''' </remarks>
    Public Shared Function HostInformation() As String
        ' Runs lmutil twice. Either call throws if lmutil.exe is missing.
        Return "" & _
            "Ethernet:" & vbCrLf & CallLMUtil("lmhostid -ether") & vbCrLf & _
            "Hostname:" & vbCrLf & CallLMUtil("lmhostid -hostname") & vbCrLf
    End Function

    ''' <summary>
    ''' Given the license server license file path (i.e. port@server),
    ''' calls into the server's Flexera service and requests the current
    ''' usage status.
    ''' </summary>
    ''' <param name="p_ServerLicPath"></param>
    ''' <returns></returns>
    ''' <remarks>
    ''' Calls the lmstat -a with the respective license path.
    ''' </remarks>
    Public Shared Function GetNetworkUsageStatus(ByVal p_ServerLicPath As String) As String
        ' Quotes are stripped from the path before it is wrapped in quotes, so quotes in the
        ' caller's text can't break the argument. For example, port@server gives lmstat -a -c
        ' "port@server".
        Dim result As String = CallLmUtil("lmstat -a -c """ & Replace(p_ServerLicPath, """", "") & """")
        Return result
    End Function


    ''' <summary>
    ''' Given the license server license file path (i.e. port@server), calls into the server's 
    ''' Flexera service and tells it to reread the license server after the license file is updated
    ''' and rebuilds the Flexera database.  (Note that calls to Flexera client activation utilities
    ''' can request the current databases be rebuilt, but we need to do this for
    ''' calls made to the Flexera Network Server Activation Library, since we're not
    ''' making any calls to the Flexera client activation utilities in that case.)
    ''' </summary>
    ''' <param name="p_ServerLicPath"></param>
    ''' <returns></returns>
    ''' <remarks>
    ''' Calls the Reread -c with the respective license path.
    ''' </remarks>
    Public Shared Function RereadLicenseFile(ByVal p_ServerLicPath As String) As String
        Return CallLMUtil("reread -c """ & Replace(p_ServerLicPath, """", "") & """")
    End Function


    ''' <summary>
    ''' Calls to the LMUtil software, returns the result as a function.
    ''' </summary>
    ''' <param name="p_ParamString"></param>
    ''' <returns></returns>
    ''' <remarks>
    ''' The lmutil.exe file is expected in the system directory.
    ''' </remarks>
    Private Shared Function CallLMUtil(ByVal p_ParamString As String) As String
        g_DebugLog.WriteText("LMUtil: " & p_ParamString, False)

        Dim filePath As String = Core.ProductInfo.GalvatorSystemDirectory & "\lmutil.exe"
        If Not IO.File.Exists(filePath) Then
            Throw New IO.FileNotFoundException(filePath)
        End If

        Using myProcess As New Process
        With myProcess.StartInfo
            .FileName = filePath
            .Arguments = p_ParamString
            'Don't create any windows to support this process.
            .CreateNoWindow = True
            'NOTE: Aren't sure we need to do this, but seems cleaner in any event.
            .UseShellExecute = False
            .RedirectStandardOutput = True
        End With
        myProcess.Start()

        'Read the StdOut pipe, then chop off everything up to the end of the "Reserved."
        Dim result As String = myProcess.StandardOutput.ReadToEnd
        myProcess.WaitForExit()
        ' Drops the banner up to and including the first "Reserved." line end. If that text is
        ' absent, the whole output is returned.
        Dim reservedIndex As Integer = result.IndexOf("Reserved." & vbCrLf)
        If reservedIndex >= 0 Then
            result = result.Substring(reservedIndex + Len("Reserved." & vbCrLf))
        End If

        Return result
        End Using
    End Function

End Class
