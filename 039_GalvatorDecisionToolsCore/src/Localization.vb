' Public entry point to localized text. CreateStringServer builds a StringServer for a caller's
' own resource file and assembly. Both GetCommonString overloads forward to LocalizationInternal;
' the second takes its language from a DecisionToolsContext.
Imports System.Reflection

Public Class Localization

#Region "Public static methods"
    Public Shared Function CreateStringServer(
                ByVal p_ResourceFileFullyQualifiedName As String,
                ByVal p_LanguageID As PalLanguageID,
                ByVal p_Assembly As System.Reflection.Assembly,
                Optional ByVal p_AsteriskDefinition As String = "") As StringServer

        ' The optional asterisk text replaces each * in the string IDs looked up through the new
        ' server.
        Return New StringServer(p_ResourceFileFullyQualifiedName, p_LanguageID, p_Assembly, p_AsteriskDefinition)

    End Function

    Public Shared Function GetCommonString(
                ByVal p_WhichString As CommonString,
                ByVal p_Language As PalLanguageID,
                Optional ByVal arg0 As String = Nothing,
                Optional ByVal arg1 As String = Nothing,
                Optional ByVal arg2 As String = Nothing) As String

        Return LocalizationInternal.GetCommonString(p_WhichString, p_Language, arg0, arg1, arg2)
    End Function

    Public Shared Function GetCommonString(
                ByVal p_WhichString As CommonString,
                ByVal p_AppContext As DecisionToolsContext,
                Optional ByVal arg0 As String = Nothing,
                Optional ByVal arg1 As String = Nothing,
                Optional ByVal arg2 As String = Nothing) As String

        ' p_AppContext must not be Nothing, since its Language is read directly.
        Return LocalizationInternal.GetCommonString(p_WhichString, p_AppContext.Language, arg0, arg1, arg2)
    End Function
#End Region

End Class
