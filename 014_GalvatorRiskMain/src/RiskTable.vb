' Turns Risk table enum values into localized text. Each shared function builds a resource key
' from a fixed prefix plus the enum member name and looks it up in the context's Table string
' category. It passes up to three substitution arguments and Nothing as the final argument. For
' example, FieldCaption with RiskFieldCommonType.Mean asks for "Table_FieldCaption_Mean". Because
' keys follow member names, renaming an enum member changes its key, and the matching resource
' must be renamed too. RiskFieldInfo calls FieldCaption and FieldDescription when building
' common-type fields.
Imports Galvator.DT.Core
Imports Galvator.DT.CoreUI

''' <summary>
''' Defines the common interface for a Risk Table object.
''' </summary>

Public Class RiskTable

    Public Shared Function FieldCaption(p_Context As RiskContext, p_Value As RiskFieldCommonType, Optional p_SubstitutionArg0 As String = Nothing, Optional p_SubstitutionArg1 As String = Nothing, Optional p_SubstitutionArg2 As String = Nothing) As String
        Return p_Context.ResourceString(LocalizedStringCategory.Table, "Table_FieldCaption_" + p_Value.ToString(), p_SubstitutionArg0, p_SubstitutionArg1, p_SubstitutionArg2, Nothing)
    End Function

    Public Shared Function FieldDescription(p_Context As RiskContext, p_Value As RiskFieldCommonType, Optional p_SubstitutionArg0 As String = Nothing, Optional p_SubstitutionArg1 As String = Nothing, Optional p_SubstitutionArg2 As String = Nothing) As String
        Return p_Context.ResourceString(LocalizedStringCategory.Table, "Table_FieldDescription_" + p_Value.ToString(), p_SubstitutionArg0, p_SubstitutionArg1, p_SubstitutionArg2, Nothing)
    End Function

    Public Shared Function PopUpMenu(p_Context As RiskContext, p_Value As RiskTablePopUpMenu, Optional p_SubstitutionArg0 As String = Nothing, Optional p_SubstitutionArg1 As String = Nothing, Optional p_SubstitutionArg2 As String = Nothing) As String
        ' The three menu lookups share the "Table_<menu>_MenuItem_" pattern, so PopUpMenu with a
        ' member named Copy would ask for "Table_PopUpMenu_MenuItem_Copy". Messages and status
        ' tooltips use their prefix with no MenuItem part.
        Return p_Context.ResourceString(LocalizedStringCategory.Table, "Table_PopUpMenu_MenuItem_" + p_Value.ToString(), p_SubstitutionArg0, p_SubstitutionArg1, p_SubstitutionArg2, Nothing)
    End Function

    Public Shared Function ExportMenu(p_Context As RiskContext, p_Value As RiskTableExportMenu, Optional p_SubstitutionArg0 As String = Nothing, Optional p_SubstitutionArg1 As String = Nothing, Optional p_SubstitutionArg2 As String = Nothing) As String
        Return p_Context.ResourceString(LocalizedStringCategory.Table, "Table_ExportMenu_MenuItem_" + p_Value.ToString(), p_SubstitutionArg0, p_SubstitutionArg1, p_SubstitutionArg2, Nothing)
    End Function

    Public Shared Function SettingsMenu(p_Context As RiskContext, p_Value As RiskTableSettingsMenu, Optional p_SubstitutionArg0 As String = Nothing, Optional p_SubstitutionArg1 As String = Nothing, Optional p_SubstitutionArg2 As String = Nothing) As String
        Return p_Context.ResourceString(LocalizedStringCategory.Table, "Table_SettingsMenu_MenuItem_" + p_Value.ToString(), p_SubstitutionArg0, p_SubstitutionArg1, p_SubstitutionArg2, Nothing)
    End Function

    Public Shared Function Message(p_Context As RiskContext, p_Value As RiskTableMessage, Optional p_SubstitutionArg0 As String = Nothing, Optional p_SubstitutionArg1 As String = Nothing, Optional p_SubstitutionArg2 As String = Nothing) As String
        Return p_Context.ResourceString(LocalizedStringCategory.Table, "Table_Message_" + p_Value.ToString(), p_SubstitutionArg0, p_SubstitutionArg1, p_SubstitutionArg2, Nothing)
    End Function

    Public Shared Function StatusToolTip(p_Context As RiskContext, p_Value As RiskTableStatusItemType, Optional p_SubstitutionArg0 As String = Nothing, Optional p_SubstitutionArg1 As String = Nothing, Optional p_SubstitutionArg2 As String = Nothing) As String
        ' Keys come from RiskTableStatusItemType members, so each status item type needs its own
        ' resource entry.
        Return p_Context.ResourceString(LocalizedStringCategory.Table, "Table_StatusToolTip_" + p_Value.ToString(), p_SubstitutionArg0, p_SubstitutionArg1, p_SubstitutionArg2, Nothing)
    End Function

End Class
