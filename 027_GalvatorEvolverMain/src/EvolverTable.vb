' Shared helpers that turn an enum value into localized table text. Each builds a key from a fixed
' prefix plus the member name, where bracketed members such as [Error] give "Error". The key is
' looked up through the context under LocalizedStringCategory.Table with up to three substitution
' arguments, and the fourth slot is always Nothing. EvolverFieldInfo uses the caption and
' description helpers, and EvolverTableStatusItem uses the tooltip helper.
Option Strict On
Option Explicit On

Imports Galvator.DT.Core
Imports Galvator.DT.CoreUI

Public Class EvolverTable

    ''' <summary>
    ''' Key example: Category gives "Table_FieldCaption_Category". EvolverFieldInfo stores the
    ''' result as its Caption.
    ''' </summary>
    Public Shared Function FieldCaption(ByVal p_Context As EvolverContext,
                                        ByVal p_Value As EvolverFieldCommonType,
                                        Optional ByVal p_SubstitutionArg0 As String = Nothing,
                                        Optional ByVal p_SubstitutionArg1 As String = Nothing,
                                        Optional ByVal p_SubstitutionArg2 As String = Nothing) As String

        Return p_Context.ResourceString(LocalizedStringCategory.Table,
                                        "Table_FieldCaption_" & p_Value.ToString,
                                        p_SubstitutionArg0,
                                        p_SubstitutionArg1,
                                        p_SubstitutionArg2,
                                        Nothing)
    End Function

    ''' <summary>
    ''' Same key scheme with the "Table_FieldDescription_" prefix. EvolverFieldInfo stores the
    ''' result as its Note.
    ''' </summary>
    Public Shared Function FieldDescription(ByVal p_Context As EvolverContext,
                                            ByVal p_Value As EvolverFieldCommonType,
                                            Optional ByVal p_SubstitutionArg0 As String = Nothing,
                                            Optional ByVal p_SubstitutionArg1 As String = Nothing,
                                            Optional ByVal p_SubstitutionArg2 As String = Nothing) As String

        Return p_Context.ResourceString(LocalizedStringCategory.Table,
                                        "Table_FieldDescription_" & p_Value.ToString,
                                        p_SubstitutionArg0,
                                        p_SubstitutionArg1,
                                        p_SubstitutionArg2,
                                        Nothing)
    End Function

    ''' <summary>
    ''' Key is "Table_PopUpMenu_MenuItem_" followed by the member name of EvolverTablePopUpMenu.
    ''' </summary>
    Public Shared Function PopUpMenu(ByVal p_Context As EvolverContext,
                                     ByVal p_Value As EvolverTablePopUpMenu,
                                     Optional ByVal p_SubstitutionArg0 As String = Nothing,
                                     Optional ByVal p_SubstitutionArg1 As String = Nothing,
                                     Optional ByVal p_SubstitutionArg2 As String = Nothing) As String
        Return p_Context.ResourceString(LocalizedStringCategory.Table, "Table_PopUpMenu_MenuItem_" & p_Value.ToString,
                                        p_SubstitutionArg0, p_SubstitutionArg1, p_SubstitutionArg2, Nothing)
    End Function

    ''' <summary>
    ''' Key example: Warning gives "Table_StatusToolTip_Warning". A tooltip resource is needed for
    ''' each status type passed here.
    ''' </summary>
    Public Shared Function StatusToolTip(ByVal p_Context As EvolverContext,
                                        ByVal p_Value As EvolverTableStatusItemType,
                                        Optional ByVal p_SubstitutionArg0 As String = Nothing,
                                        Optional ByVal p_SubstitutionArg1 As String = Nothing,
                                        Optional ByVal p_SubstitutionArg2 As String = Nothing) As String
        Return p_Context.ResourceString(LocalizedStringCategory.Table, "Table_StatusToolTip_" & p_Value.ToString,
                                        p_SubstitutionArg0, p_SubstitutionArg1, p_SubstitutionArg2, Nothing)

    End Function

End Class
