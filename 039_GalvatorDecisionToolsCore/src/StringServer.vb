' Looks up localized strings from a resource set chosen by language. The constructor appends an
' underscore and a two-letter language code to the base name. GetResourceString puts the asterisk
' text into the ID, reads the string, expands {CR} markers and fills in up to three arguments.
' GetCommonString does not use this server's resources; it goes through LocalizationInternal with
' this server's language.
Imports System.Reflection

Public Class StringServer

#Region "Member data"
    Private m_Language As PalLanguageID
    Private m_ResourceManager As Resources.ResourceManager
    Private m_AsteriskDefinition As String
#End Region

#Region "Constructor"
    Friend Sub New(
                ByVal p_ResourceFileFullyQualifiedName As String,
                ByVal p_LanguageID As PalLanguageID,
                ByVal p_Assembly As System.Reflection.Assembly,
                Optional ByVal p_AsteriskDefinition As String = "")

        m_Language = p_LanguageID

        m_ResourceManager = New System.Resources.ResourceManager(
            p_ResourceFileFullyQualifiedName & "_" & LanguageAbbreviation(p_LanguageID), p_Assembly)

        m_AsteriskDefinition = p_AsteriskDefinition

    End Sub

    Private Function LanguageAbbreviation(ByVal p_LanguageID As PalLanguageID) As String
        Select Case p_LanguageID
            Case PalLanguageID.Chinese : Return "SC"
            Case PalLanguageID.German : Return "DE"
            Case PalLanguageID.English : Return "EN"
            Case PalLanguageID.French : Return "FR"
            Case PalLanguageID.Spanish : Return "ES"
            Case PalLanguageID.Japanese : Return "JP"
            Case PalLanguageID.Portuguese : Return "PT"
            Case PalLanguageID.Russian : Return "RU"
            Case Else : Throw New EnumerationException(p_LanguageID)
        End Select
    End Function
#End Region

#Region "Interface"
#Region "Properties"
    Public Property AsteriskDefinition() As String
        Get
            Return m_AsteriskDefinition
        End Get
        Set(ByVal value As String)
            m_AsteriskDefinition = value
        End Set
    End Property
#End Region

#Region "Get general (not common) string"
    Public Function GetResourceString(
                ByVal whichString As String,
                Optional ByVal arg0 As Object = Nothing,
                Optional ByVal arg1 As Object = Nothing,
                Optional ByVal arg2 As Object = Nothing) As String

        ' With AsteriskDefinition X, an ID of Title_* looks up Title_X; a missing string returns
        ' this substituted ID in angle brackets.
        whichString = whichString.Replace("*", m_AsteriskDefinition)

        Dim stringBase As String = m_ResourceManager.GetString(whichString)
        If stringBase Is Nothing Then Return ("<" & whichString & ">")

        ' *InC* Convert {CR} placeholders to CRLF pairs
        stringBase = stringBase.Replace("{CR}", vbCrLf)

        ' String.Format treats every brace in the resource text as a placeholder, so literal
        ' braces must be doubled, and a placeholder beyond {2} raises FormatException.
        Return String.Format(stringBase, arg0, arg1, arg2)

    End Function
#End Region

#Region "Get Galvator common strings -- must be localized the same way in all products"
    Public Function GetCommonString(
                ByVal p_WhichString As CommonString,
                Optional ByVal arg0 As Object = Nothing,
                Optional ByVal arg1 As Object = Nothing,
                Optional ByVal arg2 As Object = Nothing) As String

        Return LocalizationInternal.GetCommonString(p_WhichString, m_Language, arg0, arg1, arg2)
    End Function
#End Region

#End Region


End Class
