''' <summary>
''' Models one license-server endpoint written as "port@server", where port 0 means no port is
''' given. The shared parse functions split a semicolon-separated list into instances through the
''' string constructor, and the construct functions join each DefinitionString back with semicolons.
''' The shared properties read and write each whole list as a registry string, so a typical edit is
''' read, parse, change, construct, then write. The _Flexera pair keeps entries that fail to parse
''' and writes them back first, while the _Cryptlex pair strips and restores a "v1:" prefix and
''' drops entries that fail.
''' </summary>
Friend Class NetworkConnection

    Private m_ServerName As String
    Private m_PortNumber As Integer

    Public Sub New(p_ServerName As String, p_PortNumber As Integer)

        If String.IsNullOrEmpty(p_ServerName) Then Throw New ArgumentException("ServerName")
        ' Port 0 passes because it means no port, while negatives and values above 65535 throw, so
        ' -1 and 70000 are rejected.
        If (p_PortNumber <> 0 AndAlso p_PortNumber < 1) Or p_PortNumber > 65535 Then Throw New ArgumentException("PortNumber")

        m_ServerName = p_ServerName
        m_PortNumber = p_PortNumber

    End Sub

    Public Sub New(p_Definition As String)

        If String.IsNullOrWhiteSpace(p_Definition) Then Throw New ArgumentNullException("Definition")

        p_Definition = p_Definition.Trim
        ' After the trim only inner characters are checked, so an entry holding a comma, backslash
        ' or space, such as a file path, throws here, and the parsers treat it as uneditable.
        If p_Definition.Contains(",") Then Throw New ArgumentException("Definition")
        If p_Definition.Contains("\") Then Throw New ArgumentException("Definition")
        If p_Definition.Contains(" ") Then Throw New ArgumentException("Definition")

        Dim parts() As String = p_Definition.Split("@"c)
        ' Exactly one "@" is required: "27000@srv" splits into two parts, while "srv" gives one
        ' part and "a@b@c" gives three, and both of those throw.
        If parts.Count <> 2 Then Throw New ArgumentException("Definition")

        Dim portText As String = parts(0)
        ' An empty port part, as in "@srv", is stored as port 0 rather than rejected.
        If String.IsNullOrEmpty(portText) Then
            m_PortNumber = 0
        ElseIf Core.StringUtil.IsInteger(portText, 1, 65535) Then
            m_PortNumber = CType(portText, Integer)
        Else
            Throw New ArgumentException("Invalid Port Number")
        End If
        m_ServerName = parts(1)
        If String.IsNullOrEmpty(m_ServerName) Then Throw New ArgumentException("Invalid ServerName")

    End Sub

    Public ReadOnly Property ServerName As String
        Get
            Return m_ServerName
        End Get
    End Property

    Public ReadOnly Property PortNumber As Integer
        Get
            Return m_PortNumber
        End Get
    End Property

    Public ReadOnly Property DefinitionString As String
        Get
            Dim s As String = ""
            ' Port 0 is left out, so port 27000 with server "srv" gives "27000@srv" and port 0
            ' gives "@srv", which the string constructor reads back as port 0.
            If m_PortNumber <> 0 Then s = CStr(m_PortNumber)
            s += "@" + m_ServerName
            Return s
        End Get
    End Property

    Public Shared Function ParseNetworkConnectionsDefinitionString_Flexera(p_DefinitionString As String, Optional ByRef p_UneditableConnections As List(Of String) = Nothing) As List(Of NetworkConnection)

        Globals.g_DebugLog.WriteText("Parsing Flexera Network Connections: " & p_DefinitionString, True)

        Dim l_connections As New List(Of NetworkConnection)
        ' The ByRef list is replaced before the empty check, so callers always get a new list,
        ' empty when the input is blank.
        p_UneditableConnections = New List(Of String)

        If String.IsNullOrWhiteSpace(p_DefinitionString) Then Return l_connections

        ' Blank items are skipped, so "27000@a;;@b" yields two connections.
        Dim c = p_DefinitionString.Split(";"c)
        For Each item In c
            If Not String.IsNullOrWhiteSpace(item) Then
                Try
                    Dim n = New NetworkConnection(item)
                    l_connections.Add(n)
                    Globals.g_DebugLog.WriteText("Editable Connection: " & item, False)
                Catch ex As Exception
                    ' Failing items are kept trimmed and in order so
                    ' ConstructNetworkConnectionsDefinitionString_Flexera can write them back.
                    p_UneditableConnections.Add(item.Trim)
                    Globals.g_DebugLog.WriteText("Uneditable Connection: " & item, False)
                End Try
            End If
        Next

        Globals.g_DebugLog.WriteCloseIndent()

        Return l_connections

    End Function

    Public Shared Function ParseNetworkConnectionsDefinitionString_Cryptlex(p_DefinitionString As String) As List(Of NetworkConnection)

        Globals.g_DebugLog.WriteText("Parsing Cryptlex Network Connections: " & p_DefinitionString, True)

        Dim l_connections As New List(Of NetworkConnection)

        If String.IsNullOrWhiteSpace(p_DefinitionString) Then Return l_connections

        ' Spaces are removed before each item reaches the constructor, so its space check never
        ' rejects an entry here.
        p_DefinitionString = p_DefinitionString.Replace(" ", "") 'Remove spaces

        'Remove Version
        p_DefinitionString = Core.StringUtil.RemoveLeadingString(p_DefinitionString, "v1:")

        Dim c = p_DefinitionString.Split(";"c)
        For Each item In c
            If Not String.IsNullOrWhiteSpace(item) Then
                Try
                    Dim n = New NetworkConnection(item)
                    l_connections.Add(n)
                    Globals.g_DebugLog.WriteText("Editable Connection: " & item, False)
                Catch ex As Exception
                    ' Failing items are only logged and dropped, so constructing from the result
                    ' loses them.
                    Globals.g_DebugLog.WriteText("Uneditable Connection: " & item, False)
                End Try
            End If
        Next

        Globals.g_DebugLog.WriteCloseIndent()

        Return l_connections

    End Function


    Public Shared Function ConstructNetworkConnectionsDefinitionString_Flexera(p_Connections As IEnumerable(Of NetworkConnection), Optional p_UneditableConnections As IEnumerable(Of String) = Nothing) As String

        Dim s As String = ""

        If p_UneditableConnections IsNot Nothing Then
            ' Uneditable entries come first: {"C:\a.lic"} plus port 27000 on "srv" gives
            ' "C:\a.lic;27000@srv"; an empty uneditable list joins to "", so no leading semicolon
            ' appears.
            s += String.Join(";", p_UneditableConnections)
        End If

        If p_Connections IsNot Nothing AndAlso p_Connections.Count > 0 Then
            For Each item In p_Connections
                If s <> "" Then s += ";"
                s += item.DefinitionString
            Next
        End If

        Return s

    End Function

    ''' <summary>
    ''' The joined list is passed to Core.StringUtil.AddLeadingString with "v1:", the same prefix
    ''' the _Cryptlex parser removes.
    ''' </summary>
    Public Shared Function ConstructNetworkConnectionsDefinitionString_Cryptlex(p_Connections As IEnumerable(Of NetworkConnection)) As String

        Dim s As String = ""

        If p_Connections IsNot Nothing AndAlso p_Connections.Count > 0 Then
            For Each item In p_Connections
                If s <> "" Then s += ";"
                s += item.DefinitionString
            Next
        End If

        'Add Version
        s = Core.StringUtil.AddLeadingString(s, "v1:")

        Return s

    End Function

    ''' <summary>
    ''' The value sits under HKEY_LOCAL_MACHINE, and the read passes "" as its default.
    ''' </summary>
    Public Shared Property NetworkServerConnectionDefinitionString_Flexera As String
        Get
            Return Core.RegistryUtil.ReadValueEx("HKEY_LOCAL_MACHINE\Software\FLEXlm License Manager", "GALVATOR_LICENSE_FILE", "")
        End Get
        Set(value As String)
            Core.RegistryUtil.WriteValueEx("HKEY_LOCAL_MACHINE\Software\FLEXlm License Manager", "GALVATOR_LICENSE_FILE", value)
        End Set
    End Property

    Public Shared Property NetworkServerConnectionDefinitionString_Cryptlex As String
        Get
            Return Core.RegistryUtil.ReadValueEx("HKEY_LOCAL_MACHINE\Software\Galvator\Licenses", "CryptlexNetworkConnections", "")
        End Get
        Set(value As String)
            Core.RegistryUtil.WriteValueEx("HKEY_LOCAL_MACHINE\Software\Galvator\Licenses", "CryptlexNetworkConnections", value)
        End Set
    End Property

End Class
