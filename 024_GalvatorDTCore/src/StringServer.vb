' Builds full resource keys from a fixed prefix so callers can look up localized strings by a
' short key. The constructor fixes the language and the prefix, which joins the category's key
' prefix to a subcategory unless the category is None. ResourceString appends the partial key and
' asks LocalizationInternal for the text, passing up to three arguments.
Option Strict On
Option Explicit On
Option Infer Off

Public Class StringServer

    Private m_Language As Language

    Private m_ResourceKeyPrefix As String

    Public Sub New(ByVal p_Category As LocalizedStringCategory, ByVal p_Subcategory As String, _
                ByVal p_Language As Language)
        m_Language = p_Language

        ' With None, the subcategory alone is the prefix, so subcategory Dialog yields keys such
        ' as Dialog_Title.
        If p_Category = LocalizedStringCategory.None Then
            m_ResourceKeyPrefix = p_Subcategory
        Else
            m_ResourceKeyPrefix = LocalizationInternal.LocalizedStringCategoryKeyPrefix(p_Category) & "_" & p_Subcategory
        End If

    End Sub

    Public ReadOnly Property ResourceKeyPrefix() As String
        Get
            Return m_ResourceKeyPrefix
        End Get
    End Property

    Public ReadOnly Property Language() As Language
        Get
            Return m_Language
        End Get
    End Property

    Public Function ResourceString(ByVal p_PartialResourceKey As String, _
            Optional ByVal arg0 As String = Nothing, Optional ByVal arg1 As String = Nothing, _
            Optional ByVal arg2 As String = Nothing) As String

        ' The prefix and partial key are joined by an underscore, and the lookup passes category
        ' None together with this full key.
        Dim l_ResourceKey As String = m_ResourceKeyPrefix & "_" & p_PartialResourceKey

        Return LocalizationInternal.GetResourceString(LocalizedStringCategory.None, l_ResourceKey, _
                        m_Language, arg0, arg1, arg2)

    End Function

End Class
