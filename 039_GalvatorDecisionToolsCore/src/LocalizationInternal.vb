''' <summary>
''' Serves the core library's own localized strings. GetCommonString turns a CommonString value into
''' a resource ID and passes it, with up to three format arguments, to GetResourceString, which
''' looks up the StringServer for the language. Servers are created on first use, one per supported
''' language, and kept in the module's array. An unsupported language raises ArgumentException.
''' </summary>
Friend Module LocalizationInternal
    ''' <summary>
    ''' Eight slots, bounds 0 to 7, indexed by the language mapping in
    ''' GetCoreLibraryStringServerForLanguage.
    ''' </summary>
    Private m_StringServers(7) As StringServer

#Region "Public methods for simulation code internal use"
    Public Function UTStr(ByVal p_Text As String) As String
        Return p_Text
    End Function
#End Region


#Region "Methods to get localized text"
    Public Function GetResourceString(
                ByVal p_StringID As String,
                ByVal p_Language As PalLanguageID,
                Optional ByVal arg0 As Object = Nothing,
                Optional ByVal arg1 As Object = Nothing,
                Optional ByVal arg2 As Object = Nothing) As String

        Return GetCoreLibraryStringServerForLanguage(p_Language).GetResourceString(p_StringID, arg0, arg1, arg2)
    End Function

    Public Function GetCommonString(
                ByVal p_WhichString As CommonString,
                ByVal p_Language As PalLanguageID,
                Optional ByVal arg0 As Object = Nothing,
                Optional ByVal arg1 As Object = Nothing,
                Optional ByVal arg2 As Object = Nothing) As String

        Dim commonStringID As String = CommonStringToID(p_WhichString)
        If commonStringID = "" Then Return ("<" & CInt(p_WhichString) & ">")

        Return GetResourceString(commonStringID, p_Language, arg0, arg1, arg2)
    End Function
    Private Function CommonStringToID(ByVal p_WhichString As CommonString) As String
        ' The enum member's name forms the ID, so CommonString.NA becomes CommonString_NA;
        ' renaming a member changes which resource is read.
        Return "CommonString_" & p_WhichString.ToString
    End Function
    Private Function GetCoreLibraryStringServerForLanguage(ByVal p_Language As PalLanguageID) As StringServer
        Dim langIndex As Integer
        Select Case p_Language
            Case PalLanguageID.Chinese : langIndex = 0
            Case PalLanguageID.German : langIndex = 1
            Case PalLanguageID.English : langIndex = 2
            Case PalLanguageID.Spanish : langIndex = 3
            Case PalLanguageID.French : langIndex = 4
            Case PalLanguageID.Japanese : langIndex = 5
            Case PalLanguageID.Portuguese : langIndex = 6
            Case PalLanguageID.Russian : langIndex = 7
            Case Else : Throw New ArgumentException("LanguageID")
        End Select

        Dim retVal As StringServer = m_StringServers(langIndex)
        If retVal Is Nothing Then
            ' Every core server reads from the assembly that contains StringServer, with a base
            ' name that StringServer then suffixes by language.
            retVal = New StringServer("Galvator.DecisionTools.Core.StringResources",
                p_Language, GetType(StringServer).Assembly, "")
            m_StringServers(langIndex) = retVal
        End If

        Return retVal
    End Function

#End Region

End Module
