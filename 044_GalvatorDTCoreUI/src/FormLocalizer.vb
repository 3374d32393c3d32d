Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraTab

Imports Galvator.DT.Core
Imports Galvator.DT.Skins

''' <summary>
''' Maps a form or control to keys in the product's UIText resource table and fetches the
''' localized strings. Every key starts with a prefix derived from a type, followed by a name or
''' ID and a kind segment such as "_Text" or "_ComboItem_". Where supported, an optional extra
''' context ID comes last. Renaming a type, its namespace or a control changes its keys.
''' </summary>
Public Class FormLocalizer
    Private m_Context As WinFormsProductContext
    Private m_FormOrControl As System.Windows.Forms.Control
    Private m_ResourceKeyPrefix As String = Nothing

    Friend Shared Function ResourceTablePrefix(ByVal p_FormOrControl As System.Windows.Forms.Control) As String
        Return ResourceTablePrefix(p_FormOrControl.GetType)
    End Function

    ''' <summary>
    ''' Builds the key prefix shared by every lookup in this class. A leading "Galvator" plus
    ''' the following dot is dropped, then the type name and a trailing underscore are added.
    ''' For example, type SettingsForm in namespace Galvator.DT.CoreUI gives
    ''' "DT.CoreUI.SettingsForm_". Only the type is used, never the instance, so every instance
    ''' of a form shares one set of keys.
    ''' </summary>
    Friend Shared Function ResourceTablePrefix(ByVal p_FormOrControlType As System.Type) As String
        'Strip off any "Galvator" prefix from the Namespace string 
        Dim formOrControlNameSpace As String = If(p_FormOrControlType.Namespace.StartsWith("Galvator"), _
                                                  p_FormOrControlType.Namespace.Remove(0, "Galvator".Length + 1), _
                                                  p_FormOrControlType.Namespace)
        'Construct a key prefix
        Return formOrControlNameSpace & "." & p_FormOrControlType.Name & "_"

    End Function

    ''' <summary>
    ''' Constructor
    ''' </summary>
    ''' <param name="p_Context">The context for this product</param>
    ''' <param name="p_FormOrControl">The form or control for which we're localizing resource keys</param>
    ''' <param name="p_BaseClassType">Allows one control's resource strings to come from another control's resource table.</param>
    ''' <remarks>
    ''' Control example, in which the control IDs come from this WizardPane base class (as constructed in this constructor):
    ''' Dim m_WizardPaneLocalizer As New FormLocalizer(p_Context, Me, GetType(AccountWizardPane))
    ''' </remarks>
    Public Sub New(ByVal p_Context As WinFormsProductContext, ByVal p_FormOrControl As System.Windows.Forms.Control, Optional ByVal p_BaseClassType As System.Type = Nothing)
        m_Context = p_Context
        m_FormOrControl = p_FormOrControl
        ' The prefix comes either from the control itself or from p_BaseClassType, and it is
        ' fixed for the life of this localizer. With a base class type, every lookup reads
        ' that type's keys. m_FormOrControl stays the passed control, so SetWindowCaption and
        ' the button setters still write to it.
        If p_BaseClassType Is Nothing Then
            m_ResourceKeyPrefix = ResourceTablePrefix(p_FormOrControl)
        Else
            m_ResourceKeyPrefix = ResourceTablePrefix(p_BaseClassType)
        End If
    End Sub

    ''' <summary>
    ''' Get the Window Caption for this form. If p_ExtraContextID is defined, look for
    ''' that text in the extended resource table.
    ''' </summary>
    ''' <param name="p_ExtraContextID">Optional extra Context ID</param>
    ''' <param name="p_SubstitutionArg0">Optional first substitution argument</param>
    ''' <param name="p_SubstitutionArg1">Optional second substitution argument</param>
    ''' <param name="p_SubstitutionArg2">Optional third substitution argument</param>
    Public Function WindowCaption(Optional ByVal p_ExtraContextID As String = Nothing _
                                      , Optional ByVal p_SubstitutionArg0 As String = Nothing _
                                      , Optional ByVal p_SubstitutionArg1 As String = Nothing _
                                      , Optional ByVal p_SubstitutionArg2 As String = Nothing) As String

        ' The prefix already ends in "_", so no separator is added. For example, the key is
        ' "DT.CoreUI.SettingsForm_WindowCaption" or
        ' "DT.CoreUI.SettingsForm_WindowCaption_Advanced".
        Dim resourceKey As String = AddExtraContextIDToResourceKey(m_ResourceKeyPrefix & "WindowCaption", p_ExtraContextID)
        Return m_Context.ResourceString(LocalizedStringCategory.UIText, resourceKey, p_SubstitutionArg0, p_SubstitutionArg1, p_SubstitutionArg2, Nothing)

    End Function

    ''' <summary>
    ''' Set the Window Caption for this form. If p_ExtraContextID is defined, look for
    ''' that text in the extended resource table.
    ''' </summary>
    ''' <param name="p_ExtraContextID">Optional extra Context ID</param>
    ''' <param name="p_SubstitutionArg0">Optional first substitution argument</param>
    ''' <param name="p_SubstitutionArg1">Optional second substitution argument</param>
    ''' <param name="p_SubstitutionArg2">Optional third substitution argument</param>
    Public Sub SetWindowCaption(Optional ByVal p_ExtraContextID As String = Nothing _
                                      , Optional ByVal p_SubstitutionArg0 As String = Nothing _
                                      , Optional ByVal p_SubstitutionArg1 As String = Nothing _
                                      , Optional ByVal p_SubstitutionArg2 As String = Nothing)
        ' Writes to m_FormOrControl, which is the constructor's control even when the keys
        ' come from a base class type.
        Me.m_FormOrControl.Text = WindowCaption(p_ExtraContextID, p_SubstitutionArg0, p_SubstitutionArg1, p_SubstitutionArg2)
    End Sub

    Public Function Message(ByVal p_MessageID As String, _
                            Optional ByVal p_SubstitutionArg0 As String = Nothing, _
                               Optional ByVal p_SubstitutionArg1 As String = Nothing, _
                               Optional ByVal p_SubstitutionArg2 As String = Nothing) As String

        ' Key pattern: prefix & "Message_" & ID. There is no extra context ID, and the ID is
        ' not checked for empty. The separate "Message_" and "MiscText_" segments keep the
        ' same ID from colliding between the two methods.
        Dim resourceKey As String = m_ResourceKeyPrefix & "Message_" & p_MessageID
        Return m_Context.ResourceString(LocalizedStringCategory.UIText, resourceKey, p_SubstitutionArg0, p_SubstitutionArg1, p_SubstitutionArg2, Nothing)
    End Function


    Public Function MiscText(ByVal p_ID As String, _
                               Optional ByVal p_SubstitutionArg0 As String = Nothing, _
                               Optional ByVal p_SubstitutionArg1 As String = Nothing, _
                               Optional ByVal p_SubstitutionArg2 As String = Nothing) As String

        ' Key pattern: prefix & "MiscText_" & ID. As with Message, there is no extra context
        ' ID and no empty check.
        Dim ResourceKey As String = m_ResourceKeyPrefix & "MiscText_" & p_ID
        Return m_Context.ResourceString(LocalizedStringCategory.UIText, ResourceKey, p_SubstitutionArg0, p_SubstitutionArg1, p_SubstitutionArg2, Nothing)
    End Function


    ''' <summary>
    ''' This startes an alternate resource key namespace and allows any string from the form's 
    ''' resource table to be read.  This is useful for passing strings to function calls
    ''' </summary>
    Public Function OtherText(ByVal p_ID As String, _
                               Optional ByVal p_SubstitutionArg0 As String = Nothing, _
                               Optional ByVal p_SubstitutionArg1 As String = Nothing, _
                               Optional ByVal p_SubstitutionArg2 As String = Nothing) As String

        ' Appends the raw ID with no kind segment such as "_Text" or "Message_". It can
        ' therefore read any key in this type's table, including keys the other methods build,
        ' e.g. "OKButton_Text".
        Dim ResourceKey As String = m_ResourceKeyPrefix & p_ID
        Return m_Context.ResourceString(LocalizedStringCategory.UIText, ResourceKey, p_SubstitutionArg0, p_SubstitutionArg1, p_SubstitutionArg2, Nothing)
    End Function

    Public Sub SetTabCaptions(ByVal p_TabControl As DevExpress.XtraTab.XtraTabControl, _
                              Optional ByVal p_ExtraContextID As String = Nothing)
        Dim tab As XtraTabPage
        ' Each tab page is looked up by its own Name with the same extra context ID. No
        ' substitution arguments are passed.
        For Each tab In p_TabControl.TabPages
            SetControlText(tab, p_ExtraContextID)
        Next
    End Sub

    Public Function ControlText(ByVal p_Control As System.Windows.Forms.Control, _
                        Optional ByVal p_ExtraContextID As String = Nothing, _
                        Optional ByVal p_SubstitutionArg0 As String = Nothing, _
                        Optional ByVal p_SubstitutionArg1 As String = Nothing, _
                        Optional ByVal p_SubstitutionArg2 As String = Nothing, _
                        Optional ByVal p_SubstitutionArg3 As String = Nothing) As String
        ' Looks up by Name; the control's existing Text is ignored.
        Return ControlText(p_Control.Name, p_ExtraContextID, p_SubstitutionArg0, p_SubstitutionArg1, p_SubstitutionArg2, p_SubstitutionArg3)
    End Function


    Public Sub SetControlText(ByVal p_Control As System.Windows.Forms.Control, _
                Optional ByVal p_ExtraContextID As String = Nothing, _
                Optional ByVal p_SubstitutionArg0 As String = Nothing, _
                Optional ByVal p_SubstitutionArg1 As String = Nothing, _
                Optional ByVal p_SubstitutionArg2 As String = Nothing, _
                Optional ByVal p_SubstitutionArg3 As String = Nothing)
        p_Control.Text = ControlText(p_Control, p_ExtraContextID, p_SubstitutionArg0, p_SubstitutionArg1, p_SubstitutionArg2, p_SubstitutionArg3)
    End Sub
    ''' <summary>
    ''' Set the OK button text in a dialog.
    ''' </summary>
    ''' <param name="p_ExtraContextID">Optional extra Context ID</param>
    ''' <param name="p_SubstitutionArg0">Optional first substitution argument</param>
    ''' <param name="p_SubstitutionArg1">Optional second substitution argument</param>
    ''' <param name="p_SubstitutionArg2">Optional third substitution argument</param>
    Public Sub SetAlternateButtonOKText(Optional ByVal p_ExtraContextID As String = Nothing _
                                      , Optional ByVal p_SubstitutionArg0 As String = Nothing _
                                      , Optional ByVal p_SubstitutionArg1 As String = Nothing _
                                      , Optional ByVal p_SubstitutionArg2 As String = Nothing)
        ' This does nothing unless the localized object is a GalvatorDialog. The key still
        ' uses this localizer's prefix, e.g. "DT.CoreUI.SettingsForm_DXButtonOK_Text", so each
        ' dialog type needs its own entry.
        If TypeOf m_FormOrControl Is GalvatorDialog Then
            DirectCast(m_FormOrControl, GalvatorDialog).OKButtonText = AlternateButtonOKText(p_ExtraContextID, p_SubstitutionArg0, p_SubstitutionArg1, p_SubstitutionArg2)
        End If
    End Sub

    ''' <summary>
    ''' Returns the OK button text in the resource file. 
    ''' </summary>
    ''' <param name="p_ExtraContextID">Optional extra Context ID</param>
    ''' <param name="p_SubstitutionArg0">Optional first substitution argument</param>
    ''' <param name="p_SubstitutionArg1">Optional second substitution argument</param>
    ''' <param name="p_SubstitutionArg2">Optional third substitution argument</param>
    Public Function AlternateButtonOKText(Optional ByVal p_ExtraContextID As String = Nothing _
                                             , Optional ByVal p_SubstitutionArg0 As String = Nothing _
                                             , Optional ByVal p_SubstitutionArg1 As String = Nothing _
                                             , Optional ByVal p_SubstitutionArg2 As String = Nothing) As String

        ' Looks up "DXButtonOK" as a control ID, so the key ends in "_DXButtonOK_Text" plus
        ' any extra context.
        Return ControlText("DXButtonOK", p_ExtraContextID, p_SubstitutionArg0, p_SubstitutionArg1, p_SubstitutionArg2)
    End Function
    ''' <summary>
    ''' Set the Cancel button text in a dialog.
    ''' </summary>
    ''' <param name="p_ExtraContextID">Optional extra Context ID</param>
    ''' <param name="p_SubstitutionArg0">Optional first substitution argument</param>
    ''' <param name="p_SubstitutionArg1">Optional second substitution argument</param>
    ''' <param name="p_SubstitutionArg2">Optional third substitution argument</param>
    Public Sub SetAlternateButtonCancelText(Optional ByVal p_ExtraContextID As String = Nothing _
                                      , Optional ByVal p_SubstitutionArg0 As String = Nothing _
                                      , Optional ByVal p_SubstitutionArg1 As String = Nothing _
                                      , Optional ByVal p_SubstitutionArg2 As String = Nothing)
        ' This does nothing unless the localized object is a GalvatorDialog.
        If TypeOf m_FormOrControl Is GalvatorDialog Then
            DirectCast(m_FormOrControl, GalvatorDialog).CancelButtonText = AlternateButtonCancelText(p_ExtraContextID, p_SubstitutionArg0, p_SubstitutionArg1, p_SubstitutionArg2)
        End If
    End Sub

    ''' <summary>
    ''' Returns the Cancel button text in the resource file. 
    ''' </summary>
    ''' <param name="p_ExtraContextID">Optional extra Context ID</param>
    ''' <param name="p_SubstitutionArg0">Optional first substitution argument</param>
    ''' <param name="p_SubstitutionArg1">Optional second substitution argument</param>
    ''' <param name="p_SubstitutionArg2">Optional third substitution argument</param>
    Public Function AlternateButtonCancelText(Optional ByVal p_ExtraContextID As String = Nothing _
                                             , Optional ByVal p_SubstitutionArg0 As String = Nothing _
                                             , Optional ByVal p_SubstitutionArg1 As String = Nothing _
                                             , Optional ByVal p_SubstitutionArg2 As String = Nothing) As String

        ' The key ends in "_DXButtonCancel_Text" plus any extra context.
        Return ControlText("DXButtonCancel", p_ExtraContextID, p_SubstitutionArg0, p_SubstitutionArg1, p_SubstitutionArg2)
    End Function


    ''' <summary>
    ''' Set the Close button text in a window.
    ''' </summary>
    ''' <param name="p_ExtraContextID">Optional extra Context ID</param>
    ''' <param name="p_SubstitutionArg0">Optional first substitution argument</param>
    ''' <param name="p_SubstitutionArg1">Optional second substitution argument</param>
    ''' <param name="p_SubstitutionArg2">Optional third substitution argument</param>
    Public Sub SetAlternateButtonCloseText(Optional ByVal p_ExtraContextID As String = Nothing _
                                      , Optional ByVal p_SubstitutionArg0 As String = Nothing _
                                      , Optional ByVal p_SubstitutionArg1 As String = Nothing _
                                      , Optional ByVal p_SubstitutionArg2 As String = Nothing)
        ' Only a GalvatorWindow gets a Close button text; a GalvatorDialog is left unchanged.
        If TypeOf m_FormOrControl Is GalvatorWindow Then
            DirectCast(m_FormOrControl, GalvatorWindow).CloseButtonText = AlternateButtonCloseText(p_ExtraContextID, p_SubstitutionArg0, p_SubstitutionArg1, p_SubstitutionArg2)
        End If
    End Sub

    ''' <summary>
    ''' Returns the Close button text in the resource file. 
    ''' </summary>
    ''' <param name="p_ExtraContextID">Optional extra Context ID</param>
    ''' <param name="p_SubstitutionArg0">Optional first substitution argument</param>
    ''' <param name="p_SubstitutionArg1">Optional second substitution argument</param>
    ''' <param name="p_SubstitutionArg2">Optional third substitution argument</param>
    Public Function AlternateButtonCloseText(Optional ByVal p_ExtraContextID As String = Nothing _
                                             , Optional ByVal p_SubstitutionArg0 As String = Nothing _
                                             , Optional ByVal p_SubstitutionArg1 As String = Nothing _
                                             , Optional ByVal p_SubstitutionArg2 As String = Nothing) As String

        ' The key ends in "_DXButtonClose_Text" plus any extra context.
        Return ControlText("DXButtonClose", p_ExtraContextID, p_SubstitutionArg0, p_SubstitutionArg1, p_SubstitutionArg2)
    End Function

    ''' <summary>
    ''' Get the Control's Control Text. If p_ExtraContextID is defined, look for
    ''' that text in the extended resource table.
    ''' </summary>
    ''' <param name="p_ControlID">Control ID (control name sans type)</param>
    ''' <param name="p_ExtraContextID">Optional extra Context ID</param>
    ''' <param name="p_SubstitutionArg0">Optional first substitution argument</param>
    ''' <param name="p_SubstitutionArg1">Optional second substitution argument</param>
    ''' <param name="p_SubstitutionArg2">Optional third substitution argument</param>
    Public Function ControlText(ByVal p_ControlID As String, _
                                       Optional ByVal p_ExtraContextID As String = Nothing, _
                                       Optional ByVal p_SubstitutionArg0 As String = Nothing, _
                                       Optional ByVal p_SubstitutionArg1 As String = Nothing, _
                                       Optional ByVal p_SubstitutionArg2 As String = Nothing, _
                                       Optional ByVal p_SubstitutionArg3 As String = Nothing) As String

        ' Key pattern: prefix & control ID & "_Text", then the optional extra context. The
        ' control overloads pass the control's Name, not its current Text, so renaming a
        ' control in the designer changes its key.
        Dim resourceKey As String = AddExtraContextIDToResourceKey( _
                       m_ResourceKeyPrefix & p_ControlID & "_Text", _
                       p_ExtraContextID)
        ' This is the only lookup that forwards a fourth substitution argument. Every other
        ' lookup in this class passes Nothing in that position.
        Return m_Context.ResourceString(LocalizedStringCategory.UIText, resourceKey, p_SubstitutionArg0, p_SubstitutionArg1, p_SubstitutionArg2, p_SubstitutionArg3)

    End Function


    Public Function ControlToolTip(ByVal p_Control As System.Windows.Forms.Control, _
                       Optional ByVal p_ExtraContextID As String = Nothing, _
                       Optional ByVal p_SubstitutionArg0 As String = Nothing, _
                       Optional ByVal p_SubstitutionArg1 As String = Nothing, _
                       Optional ByVal p_SubstitutionArg2 As String = Nothing) As String
        Return ControlToolTip(p_Control.Name, p_ExtraContextID, p_SubstitutionArg0, p_SubstitutionArg1, p_SubstitutionArg2)
    End Function


    Public Function ControlToolTipTitle(ByVal p_Control As System.Windows.Forms.Control, _
                     Optional ByVal p_ExtraContextID As String = Nothing, _
                     Optional ByVal p_SubstitutionArg0 As String = Nothing, _
                     Optional ByVal p_SubstitutionArg1 As String = Nothing, _
                     Optional ByVal p_SubstitutionArg2 As String = Nothing) As String
        Return ControlToolTipTitle(p_Control.Name, p_ExtraContextID, p_SubstitutionArg0, p_SubstitutionArg1, p_SubstitutionArg2)
    End Function

    Public Sub SetControlTooltip(ByVal p_Control As DevExpress.XtraEditors.BaseControl, _
                                    Optional ByVal p_ExtraContextID As String = Nothing, _
                                    Optional ByVal p_SubstitutionArg0 As String = Nothing, _
                                    Optional ByVal p_SubstitutionArg1 As String = Nothing, _
                                    Optional ByVal p_SubstitutionArg2 As String = Nothing)
        ' Reads the same key as ControlToolTip(p_Control.Name).
        p_Control.ToolTip = ControlToolTip(p_Control, p_ExtraContextID, p_SubstitutionArg0, p_SubstitutionArg1, p_SubstitutionArg2)
    End Sub

    Public Sub SetControlTooltip(ByVal p_Control As PalCheckMenu, _
                                    Optional ByVal p_ExtraContextID As String = Nothing, _
                                    Optional ByVal p_SubstitutionArg0 As String = Nothing, _
                                    Optional ByVal p_SubstitutionArg1 As String = Nothing, _
                                    Optional ByVal p_SubstitutionArg2 As String = Nothing)
        ' PalCheckMenu exposes its own Tooltip property, hence this separate overload. The key
        ' pattern is the same as for other controls.
        p_Control.Tooltip = ControlToolTip(p_Control, p_ExtraContextID, p_SubstitutionArg0, p_SubstitutionArg1, p_SubstitutionArg2)
    End Sub

    Public Sub SetControlTooltipTitle(ByVal p_Control As DevExpress.XtraEditors.BaseControl, _
                        Optional ByVal p_ExtraContextID As String = Nothing, _
                        Optional ByVal p_SubstitutionArg0 As String = Nothing, _
                        Optional ByVal p_SubstitutionArg1 As String = Nothing, _
                        Optional ByVal p_SubstitutionArg2 As String = Nothing)

        ' Reads the "_ToolTipTitle" key for the control's Name.
        p_Control.ToolTipTitle = ControlToolTipTitle(p_Control, p_ExtraContextID, p_SubstitutionArg0, p_SubstitutionArg1, p_SubstitutionArg2)
    End Sub


    ''' <summary>
    ''' Set the Help button tooltip for this dialog or window. If p_ExtraContextID is defined, look for
    ''' that text in the extended resource table.
    ''' </summary>
    ''' <param name="p_ExtraContextID">Optional extra Context ID</param>
    ''' <param name="p_SubstitutionArg0">Optional first substitution argument</param>
    ''' <param name="p_SubstitutionArg1">Optional second substitution argument</param>
    ''' <param name="p_SubstitutionArg2">Optional third substitution argument</param>
    Public Sub SetAlternateButtonHelpToolTip(Optional ByVal p_ExtraContextID As String = Nothing _
                                      , Optional ByVal p_SubstitutionArg0 As String = Nothing _
                                      , Optional ByVal p_SubstitutionArg1 As String = Nothing _
                                      , Optional ByVal p_SubstitutionArg2 As String = Nothing)
        ' The two type tests are independent, not an ElseIf. If both pass, both properties are
        ' set and the resource is looked up once for each.
        If TypeOf m_FormOrControl Is GalvatorDialog Then
            DirectCast(m_FormOrControl, GalvatorDialog).HelpButtonTooltip = AlternateButtonHelpToolTip(p_ExtraContextID, p_SubstitutionArg0, p_SubstitutionArg1, p_SubstitutionArg2)
        End If
        If TypeOf m_FormOrControl Is GalvatorWindow Then
            DirectCast(m_FormOrControl, GalvatorWindow).HelpButtonTooltip = AlternateButtonHelpToolTip(p_ExtraContextID, p_SubstitutionArg0, p_SubstitutionArg1, p_SubstitutionArg2)
        End If
    End Sub

    ''' <summary>
    ''' Returns the window help button tooltip in the resource file. 
    ''' </summary>
    ''' <param name="p_ExtraContextID">Optional extra Context ID</param>
    ''' <param name="p_SubstitutionArg0">Optional first substitution argument</param>
    ''' <param name="p_SubstitutionArg1">Optional second substitution argument</param>
    ''' <param name="p_SubstitutionArg2">Optional third substitution argument</param>
    Public Function AlternateButtonHelpToolTip(Optional ByVal p_ExtraContextID As String = Nothing _
                                             , Optional ByVal p_SubstitutionArg0 As String = Nothing _
                                             , Optional ByVal p_SubstitutionArg1 As String = Nothing _
                                             , Optional ByVal p_SubstitutionArg2 As String = Nothing) As String

        ' Unlike the other alternate buttons, this reads a "_ToolTip" key, ending in
        ' "_DXButtonHelp_ToolTip", not a "_Text" key.
        Return ControlToolTip("DXButtonHelp", p_ExtraContextID, p_SubstitutionArg0, p_SubstitutionArg1, p_SubstitutionArg2)
    End Function


    ''' <summary>
    ''' Get the ToolTip string for the existing Button object in the passed Repository Control
    ''' </summary>
    ''' <param name="p_ButtonID">Button ID to look up within the repository control</param>
    ''' <param name="p_ExtraContextID">Optional extra Context ID</param>
    ''' <param name="p_SubstitutionArg0">Optional first substitution argument</param>
    ''' <param name="p_SubstitutionArg1">Optional second substitution argument</param>
    ''' <param name="p_SubstitutionArg2">Optional third substitution argument</param>
    Public Function RepositoryButtonToolTip(ByVal p_ButtonID As String, _
                                       Optional ByVal p_ExtraContextID As String = Nothing, _
                                       Optional ByVal p_SubstitutionArg0 As String = Nothing, _
                                       Optional ByVal p_SubstitutionArg1 As String = Nothing, _
                                       Optional ByVal p_SubstitutionArg2 As String = Nothing) As String

        ' Shares the key pattern of ControlToolTip. A button ID equal to a control name on the
        ' same form reads the same tooltip.
        Return ControlToolTip(p_ButtonID, p_ExtraContextID, p_SubstitutionArg0, p_SubstitutionArg1, p_SubstitutionArg2)

    End Function


    ''' <summary>
    ''' Get the Control's Control ToolTip. If p_ExtraContextID is defined, look for
    ''' that text in the extended resource table.
    ''' </summary>
    ''' <param name="p_ControlID">Control ID (control name sans type)</param>
    ''' <param name="p_ExtraContextID">Optional extra Context ID</param>
    ''' <param name="p_SubstitutionArg0">Optional first substitution argument</param>
    ''' <param name="p_SubstitutionArg1">Optional second substitution argument</param>
    ''' <param name="p_SubstitutionArg2">Optional third substitution argument</param>
    Public Function ControlToolTip(ByVal p_ControlID As String, _
                                       Optional ByVal p_ExtraContextID As String = Nothing, _
                                       Optional ByVal p_SubstitutionArg0 As String = Nothing, _
                                       Optional ByVal p_SubstitutionArg1 As String = Nothing, _
                                       Optional ByVal p_SubstitutionArg2 As String = Nothing) As String

        ' Key pattern: prefix & control ID & "_ToolTip", then the optional extra context.
        Dim resourceKey As String = AddExtraContextIDToResourceKey( _
                       m_ResourceKeyPrefix & p_ControlID & "_ToolTip", _
                       p_ExtraContextID)
        Return m_Context.ResourceString(LocalizedStringCategory.UIText, resourceKey, p_SubstitutionArg0, p_SubstitutionArg1, p_SubstitutionArg2, Nothing)

    End Function

    ''' <summary>
    ''' Get the Control's Control Tooltip Title. If p_ExtraContextID is defined, look for
    ''' that text in the extended resource table.
    ''' </summary>
    ''' <param name="p_ControlID">Control ID (control name sans type)</param>
    ''' <param name="p_ExtraContextID">Optional extra Context ID</param>
    ''' <param name="p_SubstitutionArg0">Optional first substitution argument</param>
    ''' <param name="p_SubstitutionArg1">Optional second substitution argument</param>
    ''' <param name="p_SubstitutionArg2">Optional third substitution argument</param>
    Public Function ControlToolTipTitle(ByVal p_ControlID As String, _
                                       Optional ByVal p_ExtraContextID As String = Nothing, _
                                       Optional ByVal p_SubstitutionArg0 As String = Nothing, _
                                       Optional ByVal p_SubstitutionArg1 As String = Nothing, _
                                       Optional ByVal p_SubstitutionArg2 As String = Nothing) As String

        ' Key pattern: prefix & control ID & "_ToolTipTitle", then the optional extra context.
        Dim resourceKey As String = AddExtraContextIDToResourceKey( _
                       m_ResourceKeyPrefix & p_ControlID & "_ToolTipTitle", _
                       p_ExtraContextID)
        Return m_Context.ResourceString(LocalizedStringCategory.UIText, resourceKey, p_SubstitutionArg0, p_SubstitutionArg1, p_SubstitutionArg2, Nothing)

    End Function


    ''' <summary>
    ''' Get the ToolTip string for a button on a standard Galvator control (e.g., PalOLAPViewer).
    ''' </summary>
    ''' <param name="p_Control">The Galvator control</param>
    ''' <param name="p_ExtraContextID">Optional extra Context ID</param>
    ''' <param name="p_SubstitutionArg0">Optional first substitution argument</param>
    ''' <param name="p_SubstitutionArg1">Optional second substitution argument</param>
    ''' <param name="p_SubstitutionArg2">Optional third substitution argument</param>
    ''' <remarks>The control name must be the name of the Galvator
    ''' Control type sans "Pal", e.g., OLAPViewer for a PalOLAPViewer.
    ''' </remarks>
    Public Function GalvatorControlButtonToolTip(ByVal p_Control As System.Windows.Forms.Control, _
                                       Optional ByVal p_ExtraContextID As String = Nothing, _
                                       Optional ByVal p_SubstitutionArg0 As String = Nothing, _
                                       Optional ByVal p_SubstitutionArg1 As String = Nothing, _
                                       Optional ByVal p_SubstitutionArg2 As String = Nothing) As String

        ' Key pattern: prefix & control Name & "_ButtonToolTip". The lookup is by the
        ' control's Name, so the naming rule in the remarks is what makes keys match across
        ' forms.
        Dim resourceKey As String = AddExtraContextIDToResourceKey(m_ResourceKeyPrefix & p_Control.Name & "_ButtonToolTip", p_ExtraContextID)
        Return m_Context.ResourceString(LocalizedStringCategory.UIText, resourceKey, p_SubstitutionArg0, p_SubstitutionArg1, p_SubstitutionArg2, Nothing)
    End Function


    ''' <summary>
    ''' Get the tooltip for a standard Galvator control's text area.
    ''' </summary>
    ''' <param name="p_Control">The Galvator control</param>
    ''' <param name="p_ExtraContextID">Optional extra Context ID</param>
    ''' <param name="p_SubstitutionArg0">Optional first substitution argument</param>
    ''' <param name="p_SubstitutionArg1">Optional second substitution argument</param>
    ''' <param name="p_SubstitutionArg2">Optional third substitution argument</param>
    ''' <remarks>The control name must be the name of the Galvator
    ''' Control type sans "Pal", e.g., OLAPViewer for a PalOLAPViewer.
    ''' </remarks>
    Public Function GalvatorControlTextEditToolTip(ByVal p_Control As System.Windows.Forms.Control, _
                                       Optional ByVal p_ExtraContextID As String = Nothing, _
                                       Optional ByVal p_SubstitutionArg0 As String = Nothing, _
                                       Optional ByVal p_SubstitutionArg1 As String = Nothing, _
                                       Optional ByVal p_SubstitutionArg2 As String = Nothing) As String

        ' Key pattern: prefix & control Name & "_TextEditToolTip".
        Dim resourceKey As String = AddExtraContextIDToResourceKey(m_ResourceKeyPrefix & p_Control.Name & "_TextEditToolTip", p_ExtraContextID)
        Return m_Context.ResourceString(LocalizedStringCategory.UIText, resourceKey, p_SubstitutionArg0, p_SubstitutionArg1, p_SubstitutionArg2, Nothing)

    End Function


    ''' <summary>
    ''' Get the null value prompt for a TextEdit control. If p_ExtraContextID is defined, look for
    ''' that text in the extended resource table.
    ''' </summary>
    ''' <param name="p_Control">The text edit control</param>
    ''' <param name="p_ExtraContextID">Optional extra Context ID</param>
    ''' <param name="p_SubstitutionArg0">Optional first substitution argument</param>
    ''' <param name="p_SubstitutionArg1">Optional second substitution argument</param>
    ''' <param name="p_SubstitutionArg2">Optional third substitution argument</param>
    Public Sub SetTextEditNullValuePrompt(ByVal p_Control As DevExpress.XtraEditors.TextEdit, _
                                       Optional ByVal p_ExtraContextID As String = Nothing, _
                                       Optional ByVal p_SubstitutionArg0 As String = Nothing, _
                                       Optional ByVal p_SubstitutionArg1 As String = Nothing, _
                                       Optional ByVal p_SubstitutionArg2 As String = Nothing)

        ' Key pattern: prefix & control Name & "_NullValuePrompt", then the optional extra
        ' context. The result replaces any prompt set in the designer.
        Dim resourceKey As String = AddExtraContextIDToResourceKey( _
                       m_ResourceKeyPrefix & p_Control.Name & "_NullValuePrompt", _
                       p_ExtraContextID)
        p_Control.Properties.NullValuePrompt = m_Context.ResourceString(LocalizedStringCategory.UIText, resourceKey, p_SubstitutionArg0, p_SubstitutionArg1, p_SubstitutionArg2, Nothing)

    End Sub


    ''' <summary>
    ''' Get the ValidationName string for a validated check box control. If p_ExtraContextID is defined, look for
    ''' that text in the extended resource table.
    ''' </summary>
    ''' <param name="p_Control">The control to validate</param>
    ''' <param name="p_ExtraContextID">Optional extra Context ID</param>
    ''' <param name="p_SubstitutionArg0">Optional first substitution argument</param>
    ''' <param name="p_SubstitutionArg1">Optional second substitution argument</param>
    ''' <param name="p_SubstitutionArg2">Optional third substitution argument</param>
    Public Function ValidationName(ByVal p_Control As System.Windows.Forms.Control, _
                       Optional ByVal p_ExtraContextID As String = Nothing, _
                       Optional ByVal p_SubstitutionArg0 As String = Nothing, _
                       Optional ByVal p_SubstitutionArg1 As String = Nothing, _
                       Optional ByVal p_SubstitutionArg2 As String = Nothing) As String

        ' Key pattern: prefix & control Name & "_ValidationName". It is the same key as the
        ' string overload given that name.
        Dim resourceKey As String = AddExtraContextIDToResourceKey( _
                       m_ResourceKeyPrefix & p_Control.Name & "_ValidationName", _
                       p_ExtraContextID)
        Return m_Context.ResourceString(LocalizedStringCategory.UIText, resourceKey, p_SubstitutionArg0, p_SubstitutionArg1, p_SubstitutionArg2, Nothing)

    End Function

    ''' <summary>
    ''' Specify a ValidationName string for a control that's referenced by its resource ID.
    ''' </summary>
    ''' <remarks>Here's an example of how this might be used:
    '''        Private Sub StartupValidator_ValidationElementAdded(ByVal sender As Object, ByVal e As Galvator.DT.CoreUI.ValidationEventArgs) Handles StartupValidator.ValidationElementAdded
    '''            e.ValidationName = m_WizardPaneLocalizer.ValidationName("ApplicationServicesPort")
    ''' End Sub
    ''' </remarks>
    Public Function ValidationName(ByVal p_IDOfItemToValidate As String, _
                       Optional ByVal p_ExtraContextID As String = Nothing, _
                       Optional ByVal p_SubstitutionArg0 As String = Nothing, _
                       Optional ByVal p_SubstitutionArg1 As String = Nothing, _
                       Optional ByVal p_SubstitutionArg2 As String = Nothing) As String

        ' Lets items that are not controls, or are named differently, use the
        ' "_ValidationName" keys by ID.
        Dim resourceKey As String = AddExtraContextIDToResourceKey( _
                       m_ResourceKeyPrefix & p_IDOfItemToValidate & "_ValidationName", _
                       p_ExtraContextID)
        Return m_Context.ResourceString(LocalizedStringCategory.UIText, resourceKey, p_SubstitutionArg0, p_SubstitutionArg1, p_SubstitutionArg2, Nothing)

    End Function


    ''' <summary>
    ''' Get the Column Header for a grid control column or band. 
    ''' </summary>
    ''' <param name="p_GridControl">The Grid control.</param>
    ''' <param name="p_ColumnID">The ID of the column for which text is needed.</param>
    ''' <param name="p_SubstitutionArg0">Optional first substitution argument</param>
    ''' <param name="p_SubstitutionArg1">Optional second substitution argument</param>
    ''' <param name="p_SubstitutionArg2">Optional third substitution argument</param>
    Public Function GridColumnHeader(ByVal p_GridControl As System.Windows.Forms.Control _
                    , ByVal p_ColumnID As String _
                    , Optional ByVal p_SubstitutionArg0 As String = Nothing _
                    , Optional ByVal p_SubstitutionArg1 As String = Nothing _
                    , Optional ByVal p_SubstitutionArg2 As String = Nothing) As String

        ' Empty as well as Nothing raises ArgumentNullException. Only the column ID is checked
        ' here; the grid comes from its Name.
        If String.IsNullOrEmpty(p_ColumnID) Then Throw New ArgumentNullException("p_ColumnID")

        ' Key pattern: prefix & grid Name & "_ColumnHeader_" & column ID. There is no extra
        ' context ID for grid text.
        Dim resourceKey As String = m_ResourceKeyPrefix & p_GridControl.Name & "_ColumnHeader_" & p_ColumnID
        Return m_Context.ResourceString(LocalizedStringCategory.UIText, resourceKey, _
                p_SubstitutionArg0, p_SubstitutionArg1, p_SubstitutionArg2, Nothing)

    End Function

    ''' <summary>
    ''' Get the Column Header for a grid control column or band. This version specifies
    ''' both the Grid Control ID and the column ID. 
    ''' </summary>
    ''' <param name="p_ControlID">The Grid control ID.</param>
    ''' <param name="p_ColumnID">The ID of the column for which text is needed.</param>
    ''' <param name="p_SubstitutionArg0">Optional first substitution argument</param>
    ''' <param name="p_SubstitutionArg1">Optional second substitution argument</param>
    ''' <param name="p_SubstitutionArg2">Optional third substitution argument</param>
    Public Function GridColumnHeader(ByVal p_ControlID As String _
                    , ByVal p_ColumnID As String _
                    , Optional ByVal p_SubstitutionArg0 As String = Nothing _
                    , Optional ByVal p_SubstitutionArg1 As String = Nothing _
                    , Optional ByVal p_SubstitutionArg2 As String = Nothing) As String

        ' Both IDs are checked, and empty counts as missing.
        If String.IsNullOrEmpty(p_ControlID) Then Throw New ArgumentNullException("p_ControlID")
        If String.IsNullOrEmpty(p_ColumnID) Then Throw New ArgumentNullException("p_ColumnID")

        Dim resourceKey As String = m_ResourceKeyPrefix & p_ControlID & "_ColumnHeader_" & p_ColumnID
        Return m_Context.ResourceString(LocalizedStringCategory.UIText, resourceKey, _
                p_SubstitutionArg0, p_SubstitutionArg1, p_SubstitutionArg2, Nothing)

    End Function


    ''' <summary>
    ''' Get the Row Header for a grid control row. 
    ''' </summary>
    ''' <param name="p_GridControl">The Grid control.</param>
    ''' <param name="p_RowID">The ID of the row for which text is needed.</param>
    ''' <param name="p_SubstitutionArg0">Optional first substitution argument</param>
    ''' <param name="p_SubstitutionArg1">Optional second substitution argument</param>
    ''' <param name="p_SubstitutionArg2">Optional third substitution argument</param>
    Public Function GridRowHeader(ByVal p_GridControl As System.Windows.Forms.Control _
                    , ByVal p_RowID As String _
                    , Optional ByVal p_SubstitutionArg0 As String = Nothing _
                    , Optional ByVal p_SubstitutionArg1 As String = Nothing _
                    , Optional ByVal p_SubstitutionArg2 As String = Nothing) As String

        ' Only the row ID is checked.
        If String.IsNullOrEmpty(p_RowID) Then Throw New ArgumentNullException("p_RowID")

        Dim resourceKey As String = m_ResourceKeyPrefix & p_GridControl.Name & "_RowHeader_" & p_RowID
        Return m_Context.ResourceString(LocalizedStringCategory.UIText, resourceKey, _
                p_SubstitutionArg0, p_SubstitutionArg1, p_SubstitutionArg2, Nothing)

    End Function

    ''' <summary>
    ''' Get the Row Text for a grid control row. This version specifies both the Grid 
    ''' control ID and the row ID. 
    ''' </summary>
    ''' <param name="p_ControlID">The ID of the Grid control.</param>
    ''' <param name="p_RowID">The ID of the row for which text is needed.</param>
    ''' <param name="p_SubstitutionArg0">Optional first substitution argument</param>
    ''' <param name="p_SubstitutionArg1">Optional second substitution argument</param>
    ''' <param name="p_SubstitutionArg2">Optional third substitution argument</param>
    Public Function GridRowHeader(ByVal p_ControlID As String _
                    , ByVal p_RowID As String _
                    , Optional ByVal p_SubstitutionArg0 As String = Nothing _
                    , Optional ByVal p_SubstitutionArg1 As String = Nothing _
                    , Optional ByVal p_SubstitutionArg2 As String = Nothing) As String

        ' Only the row ID is checked; p_ControlID is used as given.
        If String.IsNullOrEmpty(p_RowID) Then Throw New ArgumentNullException("p_RowID")

        ' Key pattern: prefix & control ID & "_RowHeader_" & row ID.
        Dim resourceKey As String = m_ResourceKeyPrefix & p_ControlID & "_RowHeader_" & p_RowID
        Return m_Context.ResourceString(LocalizedStringCategory.UIText, resourceKey, _
                p_SubstitutionArg0, p_SubstitutionArg1, p_SubstitutionArg2, Nothing)

    End Function
    ''' <summary>
    ''' Get the Section Header for a bordered grid control section. 
    ''' </summary>
    ''' <param name="p_GridControl">The Grid control.</param>
    ''' <param name="p_SectionID">The ID of the section for which text is needed.</param>
    ''' <param name="p_SubstitutionArg0">Optional first substitution argument</param>
    ''' <param name="p_SubstitutionArg1">Optional second substitution argument</param>
    ''' <param name="p_SubstitutionArg2">Optional third substitution argument</param>
    Public Function GridSectionHeader(ByVal p_GridControl As System.Windows.Forms.Control _
                    , ByVal p_SectionID As String _
                    , Optional ByVal p_SubstitutionArg0 As String = Nothing _
                    , Optional ByVal p_SubstitutionArg1 As String = Nothing _
                    , Optional ByVal p_SubstitutionArg2 As String = Nothing) As String

        ' Only the section ID is checked.
        If String.IsNullOrEmpty(p_SectionID) Then Throw New ArgumentNullException("p_SectionID")

        ' Key pattern: prefix & grid Name & "_SectionHeader_" & section ID.
        Dim resourceKey As String = m_ResourceKeyPrefix & p_GridControl.Name & "_SectionHeader_" & p_SectionID
        Return m_Context.ResourceString(LocalizedStringCategory.UIText, resourceKey, _
                p_SubstitutionArg0, p_SubstitutionArg1, p_SubstitutionArg2, Nothing)

    End Function

    ''' <summary>
    ''' Get the Section Header for a bordered grid control section. 
    ''' </summary>
    ''' <param name="p_ControlID">The ID of the Grid control.</param>
    ''' <param name="p_SectionID">The ID of the section for which text is needed.</param>
    ''' <param name="p_SubstitutionArg0">Optional first substitution argument</param>
    ''' <param name="p_SubstitutionArg1">Optional second substitution argument</param>
    ''' <param name="p_SubstitutionArg2">Optional third substitution argument</param>
    Public Function GridSectionHeader(ByVal p_ControlID As String _
                    , ByVal p_SectionID As String _
                    , Optional ByVal p_SubstitutionArg0 As String = Nothing _
                    , Optional ByVal p_SubstitutionArg1 As String = Nothing _
                    , Optional ByVal p_SubstitutionArg2 As String = Nothing) As String

        ' Only the section ID is checked; p_ControlID is used as given.
        If String.IsNullOrEmpty(p_SectionID) Then Throw New ArgumentNullException("p_SectionID")

        Dim resourceKey As String = m_ResourceKeyPrefix & p_ControlID & "_SectionHeader_" & p_SectionID
        Return m_Context.ResourceString(LocalizedStringCategory.UIText, resourceKey, _
                p_SubstitutionArg0, p_SubstitutionArg1, p_SubstitutionArg2, Nothing)

    End Function

    ''' <summary>
    ''' Get the ToolTip string for a grid column or band. 
    ''' </summary>
    ''' <param name="p_GridControl">The Grid control.</param>
    ''' <param name="p_ColumnID">The ID of the column for which text is needed.</param>
    ''' <param name="p_SubstitutionArg0">Optional first substitution argument</param>
    ''' <param name="p_SubstitutionArg1">Optional second substitution argument</param>
    ''' <param name="p_SubstitutionArg2">Optional third substitution argument</param>
    Public Function GridColumnToolTip(ByVal p_GridControl As System.Windows.Forms.Control _
                    , ByVal p_ColumnID As String _
                    , Optional ByVal p_SubstitutionArg0 As String = Nothing _
                    , Optional ByVal p_SubstitutionArg1 As String = Nothing _
                    , Optional ByVal p_SubstitutionArg2 As String = Nothing) As String

        ' Only the column ID is checked.
        If String.IsNullOrEmpty(p_ColumnID) Then Throw New ArgumentNullException("p_ColumnID")

        ' Key pattern: prefix & grid Name & "_ColumnToolTip_" & column ID. This is separate
        ' from the "_ColumnHeader_" keys.
        Dim resourceKey As String = m_ResourceKeyPrefix & p_GridControl.Name & "_ColumnToolTip_" & p_ColumnID
        Return m_Context.ResourceString(LocalizedStringCategory.UIText, resourceKey, _
                p_SubstitutionArg0, p_SubstitutionArg1, p_SubstitutionArg2, Nothing)

    End Function

    ''' <summary>
    ''' Get the ToolTip string for a grid column or band. This version specifies
    ''' both the Grid Control ID and the column ID. 
    ''' </summary>
    ''' <param name="p_ControlID">The Grid control ID.</param>
    ''' <param name="p_ColumnID">The ID of the column for which text is needed.</param>
    ''' <param name="p_SubstitutionArg0">Optional first substitution argument</param>
    ''' <param name="p_SubstitutionArg1">Optional second substitution argument</param>
    ''' <param name="p_SubstitutionArg2">Optional third substitution argument</param>
    Public Function GridColumnToolTip(ByVal p_ControlID As String _
                    , ByVal p_ColumnID As String _
                    , Optional ByVal p_SubstitutionArg0 As String = Nothing _
                    , Optional ByVal p_SubstitutionArg1 As String = Nothing _
                    , Optional ByVal p_SubstitutionArg2 As String = Nothing) As String

        ' Both IDs are checked, and empty counts as missing.
        If String.IsNullOrEmpty(p_ControlID) Then Throw New ArgumentNullException("p_ControlID")
        If String.IsNullOrEmpty(p_ColumnID) Then Throw New ArgumentNullException("p_ColumnID")

        Dim resourceKey As String = m_ResourceKeyPrefix & p_ControlID & "_ColumnToolTip_" & p_ColumnID
        Return m_Context.ResourceString(LocalizedStringCategory.UIText, resourceKey, _
                p_SubstitutionArg0, p_SubstitutionArg1, p_SubstitutionArg2, Nothing)

    End Function
    ''' <summary>
    ''' Gets the name of the item in the default resource table.
    ''' </summary>
    ''' <param name="p_ComboBoxEdit">The combobox in the default resx form's resource bundle.</param>
    ''' <param name="p_ItemID">The ID of the item. This must exist in the default resource table.</param>
    ''' <param name="p_SubstitutionArg0">Optional first substitution argument</param>
    ''' <param name="p_SubstitutionArg1">Optional second substitution argument</param>
    ''' <param name="p_SubstitutionArg2">Optional third substitution argument</param>
    Public Function ComboBoxItem(ByVal p_ComboBoxEdit As DevExpress.XtraEditors.ComboBoxEdit, _
                           ByVal p_ItemID As String, _
                           Optional ByVal p_SubstitutionArg0 As String = Nothing, _
                           Optional ByVal p_SubstitutionArg1 As String = Nothing, _
                           Optional ByVal p_SubstitutionArg2 As String = Nothing) As String

        ' Empty as well as Nothing raises ArgumentNullException.
        If String.IsNullOrEmpty(p_ItemID) Then Throw New ArgumentNullException("p_ItemID")

        ' Key pattern: prefix & combo Name & "_ComboItem_" & item ID. AddComboBoxItem builds
        ' the same key, so a looked-up item and an added item match.
        Dim resourceKey As String = m_ResourceKeyPrefix & p_ComboBoxEdit.Name & "_ComboItem_" & p_ItemID
        Return m_Context.ResourceString(LocalizedStringCategory.UIText, resourceKey, _
                p_SubstitutionArg0, p_SubstitutionArg1, p_SubstitutionArg2, Nothing)

    End Function

    Public Sub AddComboBoxItem(ByVal p_ComboBoxEdit As DevExpress.XtraEditors.ComboBoxEdit, _
                   ByVal p_ItemID As String, _
                           Optional ByVal p_SubstitutionArg0 As String = Nothing, _
                           Optional ByVal p_SubstitutionArg1 As String = Nothing, _
                           Optional ByVal p_SubstitutionArg2 As String = Nothing)
        ' The check comes before the lookup, so nothing is added for an empty ID.
        If String.IsNullOrEmpty(p_ItemID) Then Throw New ArgumentNullException("p_ItemID")

        Dim resourceKey As String = m_ResourceKeyPrefix & p_ComboBoxEdit.Name & "_ComboItem_" & p_ItemID

        ' The text is appended; existing items are kept. Calling this twice for the same ID
        ' lists the item twice.
        p_ComboBoxEdit.Properties.Items.Add(m_Context.ResourceString(LocalizedStringCategory.UIText, resourceKey, _
                p_SubstitutionArg0, p_SubstitutionArg1, p_SubstitutionArg2, Nothing))

    End Sub

    Public Sub AddComboBoxItems(ByVal p_ComboBoxEdit As DevExpress.XtraEditors.ComboBoxEdit, _
                   ByVal p_ItemIDs As System.Collections.Generic.IEnumerable(Of String), _
                           Optional ByVal p_SubstitutionArg0 As String = Nothing, _
                           Optional ByVal p_SubstitutionArg1 As String = Nothing, _
                           Optional ByVal p_SubstitutionArg2 As String = Nothing)
        Dim itemId As String
        ' All items get the same three substitution arguments. An empty or Nothing ID throws
        ' inside AddComboBoxItem after the earlier items have already been added, so the list
        ' can be left partly filled. An empty sequence adds nothing.
        For Each itemId In p_ItemIDs
            AddComboBoxItem(p_ComboBoxEdit, itemId, p_SubstitutionArg0, p_SubstitutionArg1, p_SubstitutionArg2)
        Next
    End Sub

    ''' <summary>
    ''' Sets the Select All Item caption of a CheckedComboBoxEdit.
    ''' </summary>
    ''' <param name="p_CheckedComboBoxEdit">The CheckedComboBoxEdit.</param>
    ''' <param name="p_ExtraContextID">Optional extra Context ID</param>
    ''' <param name="p_SubstitutionArg0">Optional first substitution argument</param>
    ''' <param name="p_SubstitutionArg1">Optional second substitution argument</param>
    ''' <param name="p_SubstitutionArg2">Optional third substitution argument</param>
    Public Sub SetCheckedComboBoxEditSelectAllItemCaption(ByVal p_CheckedComboBoxEdit As DevExpress.XtraEditors.CheckedComboBoxEdit, _
                   Optional ByVal p_ExtraContextID As String = Nothing, _
                   Optional ByVal p_SubstitutionArg0 As String = Nothing, _
                   Optional ByVal p_SubstitutionArg1 As String = Nothing, _
                   Optional ByVal p_SubstitutionArg2 As String = Nothing)

        ' Key pattern: prefix & control Name & "_SelectAllItemCaption", then the optional
        ' extra context.
        Dim resourceKey As String = _
                     AddExtraContextIDToResourceKey( _
                     m_ResourceKeyPrefix & p_CheckedComboBoxEdit.Name & "_SelectAllItemCaption", _
                     p_ExtraContextID)

        p_CheckedComboBoxEdit.Properties.SelectAllItemCaption = m_Context.ResourceString(LocalizedStringCategory.UIText, resourceKey, _
                 p_SubstitutionArg0, p_SubstitutionArg1, p_SubstitutionArg2, Nothing)

    End Sub

    ''' <summary>
    ''' Gets the name of a combobox item in the default resource table.
    ''' </summary>
    ''' <param name="p_ComboID">The Combobox in the default resx form's resource bundle.</param>
    ''' <param name="p_ItemID">The ID of the item. This must exist in the default resource table.</param>
    ''' <param name="p_SubstitutionArg0">Optional first substitution argument</param>
    ''' <param name="p_SubstitutionArg1">Optional second substitution argument</param>
    ''' <param name="p_SubstitutionArg2">Optional third substitution argument</param>
    Public Function ComboBoxItem(ByVal p_ComboID As String, _
                           ByVal p_ItemID As String, _
                           Optional ByVal p_SubstitutionArg0 As String = Nothing, _
                           Optional ByVal p_SubstitutionArg1 As String = Nothing, _
                           Optional ByVal p_SubstitutionArg2 As String = Nothing) As String

        ' Here the combo ID is checked, but the item ID is not. An empty item ID gives a key
        ' ending in "_ComboItem_".
        If String.IsNullOrEmpty(p_ComboID) Then Throw New ArgumentNullException("p_ComboID")

        Dim resourceKey As String = m_ResourceKeyPrefix & p_ComboID & "_ComboItem_" & p_ItemID
        Return m_Context.ResourceString(LocalizedStringCategory.UIText, resourceKey, _
                p_SubstitutionArg0, p_SubstitutionArg1, p_SubstitutionArg2, Nothing)

    End Function

    Public Sub AddComboBoxItem(ByVal p_RepositoryItemComboBox As DevExpress.XtraEditors.Repository.RepositoryItemComboBox, _
                                ByVal p_ComboID As String, _
                                ByVal p_ItemID As String, _
                               Optional ByVal p_SubstitutionArg0 As String = Nothing, _
                               Optional ByVal p_SubstitutionArg1 As String = Nothing, _
                               Optional ByVal p_SubstitutionArg2 As String = Nothing)
        ' Only the combo ID is checked, as in ComboBoxItem(String, String).
        If String.IsNullOrEmpty(p_ComboID) Then Throw New ArgumentNullException("p_ComboID")

        ' Uses the same key pattern as ComboBoxItem(String, String), so a repository combo
        ' whose p_ComboID equals a ComboBoxEdit's name reads the same item texts.
        Dim resourceKey As String = m_ResourceKeyPrefix & p_ComboID & "_ComboItem_" & p_ItemID
        p_RepositoryItemComboBox.Items.Add(m_Context.ResourceString(LocalizedStringCategory.UIText, resourceKey, _
                p_SubstitutionArg0, p_SubstitutionArg1, p_SubstitutionArg2, Nothing))

    End Sub

    Public Sub AddComboBoxItems(ByVal p_RepositoryItemComboBox As DevExpress.XtraEditors.Repository.RepositoryItemComboBox, _
                                ByVal p_ComboID As String, _
                                ByVal p_ItemIDs As System.Collections.Generic.IEnumerable(Of String), _
                               Optional ByVal p_SubstitutionArg0 As String = Nothing, _
                               Optional ByVal p_SubstitutionArg1 As String = Nothing, _
                               Optional ByVal p_SubstitutionArg2 As String = Nothing)
        Dim itemId As String
        ' As with the ComboBoxEdit overload, every item shares the substitution arguments. An
        ' empty p_ComboID throws on the first item, before anything is added. An empty
        ' sequence adds nothing and performs no check.
        For Each itemId In p_ItemIDs
            AddComboBoxItem(p_RepositoryItemComboBox, p_ComboID, itemId, p_SubstitutionArg0, p_SubstitutionArg1, p_SubstitutionArg2)
        Next
    End Sub

    ''' <summary>
    ''' Return a single Radio Button item from the resource file.
    ''' </summary>
    ''' <param name="p_RadioGroupControl">The Radio Group Control</param>
    ''' <param name="p_ItemID">The ID of the item to return</param>
    ''' <param name="p_SubstitutionArg0">The first substitution argument</param>
    ''' <param name="p_SubstitutionArg1">The second substitution argument</param>
    ''' <param name="p_SubstitutionArg2">The third substitution argument</param>
    ''' <returns>The string from the RESX File</returns>
    ''' <remarks>This version is used to add items in a dynamically loaded list.  If the list is constant,
    ''' set the radio buttons in the .Designer.VB File and then call SetRadioButtonItems.
    ''' </remarks>
    Public Function RadioGroupItem(ByVal p_RadioGroupControl As DevExpress.XtraEditors.RadioGroup, _
                           ByVal p_ItemID As String, _
                           Optional ByVal p_SubstitutionArg0 As String = Nothing, _
                           Optional ByVal p_SubstitutionArg1 As String = Nothing, _
                           Optional ByVal p_SubstitutionArg2 As String = Nothing) As String

        ' Empty as well as Nothing raises ArgumentNullException.
        If String.IsNullOrEmpty(p_ItemID) Then Throw New ArgumentNullException("p_ItemID")

        ' Key pattern: prefix & radio group Name & "_RadioItem_" & item ID.
        ' SetRadioButtonItems reads the same keys.
        Dim resourceKey As String = m_ResourceKeyPrefix & p_RadioGroupControl.Name & "_RadioItem_" & p_ItemID
        Return m_Context.ResourceString(LocalizedStringCategory.UIText, resourceKey, _
                p_SubstitutionArg0, p_SubstitutionArg1, p_SubstitutionArg2, Nothing)

    End Function
    ''' <summary>
    ''' Sets the radio button text descriptions with the text from the 
    ''' localized resource bundles. Missing radio buttons are added 
    ''' to the control as needed.
    ''' </summary>
    ''' <param name="p_RadioGroupControl">The XtraEditors.RadioGroup control.</param>
    ''' <param name="p_ItemIDs">The resource table keys for the radio button settings.</param>
    Public Sub SetRadioButtonItems(ByVal p_RadioGroupControl As DevExpress.XtraEditors.RadioGroup _
                    , ByVal p_ItemIDs As System.Collections.Generic.IEnumerable(Of String))
        ' Items are matched to IDs by position. Existing items are reused, and an empty
        ' RadioGroupItem is appended only when the control has fewer items than IDs. For
        ' example, 2 existing items and 3 IDs gives two descriptions replaced and one item
        ' added. 4 existing items and 2 IDs leaves items 3 and 4 with their old descriptions.
        ' Only Description is set, and no substitution arguments are passed.
        Dim index As Integer = 0

        Dim itemId As String
        For Each itemId In p_ItemIDs
            ' After this check the item at index exists, so the indexer below cannot go out of
            ' range.
            If p_RadioGroupControl.Properties.Items.Count < index + 1 Then
                p_RadioGroupControl.Properties.Items.Add(New DevExpress.XtraEditors.Controls.RadioGroupItem)
            End If
            p_RadioGroupControl.Properties.Items(index).Description = RadioGroupItem(p_RadioGroupControl, itemId)
            index += 1
        Next
    End Sub

    ''' <summary>
    ''' Returns the Menu item text from the RESX file, given the Control and the Item ID
    ''' </summary>
    ''' <param name="p_DropDownButton">The Drop Down Button</param>
    ''' <param name="p_ItemID">The ID of the item to look up</param>
    ''' <param name="p_SubstitutionArg0">The first substitution argument</param>
    ''' <param name="p_SubstitutionArg1">The second substitution argument</param>
    ''' <param name="p_SubstitutionArg2">The third substitution argument</param>
    ''' <returns>The substituted string from the RESX file</returns>
    Public Function MenuItemText(ByVal p_DropDownButton As DevExpress.XtraEditors.DropDownButton, _
                           ByVal p_ItemID As String, _
                           Optional ByVal p_SubstitutionArg0 As String = Nothing, _
                           Optional ByVal p_SubstitutionArg1 As String = Nothing, _
                           Optional ByVal p_SubstitutionArg2 As String = Nothing) As String

        ' Empty as well as Nothing raises ArgumentNullException.
        If String.IsNullOrEmpty(p_ItemID) Then Throw New ArgumentNullException("p_ItemID")

        ' Key pattern: prefix & button Name & "_MenuItem_" & item ID. It is shared with the
        ' other MenuItemText overloads whenever the names match.
        Dim resourceKey As String = m_ResourceKeyPrefix & p_DropDownButton.Name & "_MenuItem_" & p_ItemID
        Return m_Context.ResourceString(LocalizedStringCategory.UIText, resourceKey, _
                p_SubstitutionArg0, p_SubstitutionArg1, p_SubstitutionArg2, Nothing)

    End Function


    ''' <summary>
    ''' Returns the Menu item text from the RESX file for a PalCheckMenu
    ''' </summary>
    ''' <param name="p_CheckMenu">The check menu</param>
    ''' <param name="p_ItemID">The ID of the item to look up</param>
    ''' <param name="p_SubstitutionArg0">The first substitution argument</param>
    ''' <param name="p_SubstitutionArg1">The second substitution argument</param>
    ''' <param name="p_SubstitutionArg2">The third substitution argument</param>
    ''' <returns>The substituted string from the RESX file</returns>
    Public Function MenuItemText(ByVal p_CheckMenu As PalCheckMenu, _
                           ByVal p_ItemID As String, _
                           Optional ByVal p_SubstitutionArg0 As String = Nothing, _
                           Optional ByVal p_SubstitutionArg1 As String = Nothing, _
                           Optional ByVal p_SubstitutionArg2 As String = Nothing) As String

        If String.IsNullOrEmpty(p_ItemID) Then Throw New ArgumentNullException("p_ItemID")

        ' Same "_MenuItem_" pattern, using the check menu's Name.
        Dim resourceKey As String = m_ResourceKeyPrefix & p_CheckMenu.Name & "_MenuItem_" & p_ItemID
        Return m_Context.ResourceString(LocalizedStringCategory.UIText, resourceKey, _
                p_SubstitutionArg0, p_SubstitutionArg1, p_SubstitutionArg2, Nothing)

    End Function


    ''' <summary>
    ''' Returns the Menu item text from the RESX file, given the Control and the Item ID
    ''' </summary>
    ''' <param name="p_MenuID">The control name without its type (e.g., "LanguageMenu")</param>
    ''' <param name="p_ItemID">The ID of the item to look up</param>
    ''' <param name="p_SubstitutionArg0">The first substitution argument</param>
    ''' <param name="p_SubstitutionArg1">The second substitution argument</param>
    ''' <param name="p_SubstitutionArg2">The third substitution argument</param>
    ''' <returns>The substituted string from the RESX file</returns>
    Public Function MenuItemText(ByVal p_MenuID As String, _
                           ByVal p_ItemID As String, _
                           Optional ByVal p_SubstitutionArg0 As String = Nothing, _
                           Optional ByVal p_SubstitutionArg1 As String = Nothing, _
                           Optional ByVal p_SubstitutionArg2 As String = Nothing) As String

        ' Only the item ID is checked; p_MenuID is used as given.
        If String.IsNullOrEmpty(p_ItemID) Then Throw New ArgumentNullException("p_ItemID")

        Dim resourceKey As String = m_ResourceKeyPrefix & p_MenuID & "_MenuItem_" & p_ItemID
        Return m_Context.ResourceString(LocalizedStringCategory.UIText, resourceKey, _
                p_SubstitutionArg0, p_SubstitutionArg1, p_SubstitutionArg2, Nothing)

    End Function

    ''' <summary>
    ''' Returns the Submenu Heading item text from the RESX file, given the Control and the Item ID
    ''' </summary>
    ''' <param name="p_DropDownButton">The Drop Down Button</param>
    ''' <param name="p_SubmenuItemID">The ID of the submenu to look up</param>
    ''' <param name="p_SubstitutionArg0">The first substitution argument</param>
    ''' <param name="p_SubstitutionArg1">The second substitution argument</param>
    ''' <param name="p_SubstitutionArg2">The third substitution argument</param>
    ''' <returns>The substituted string from the RESX file</returns>
    Public Function SubmenuHeadingText(ByVal p_DropDownButton As DevExpress.XtraEditors.DropDownButton, _
                   ByVal p_SubmenuItemID As String, _
                   Optional ByVal p_SubstitutionArg0 As String = Nothing, _
                   Optional ByVal p_SubstitutionArg1 As String = Nothing, _
                   Optional ByVal p_SubstitutionArg2 As String = Nothing) As String

        ' Empty as well as Nothing raises ArgumentNullException.
        If String.IsNullOrEmpty(p_SubmenuItemID) Then Throw New ArgumentNullException("p_SubmenuItemID")

        ' Key pattern: prefix & button Name & "_SubmenuHeading_" & submenu ID.
        Dim resourceKey As String = m_ResourceKeyPrefix & p_DropDownButton.Name & "_SubmenuHeading_" & p_SubmenuItemID
        Return m_Context.ResourceString(LocalizedStringCategory.UIText, resourceKey, _
                p_SubstitutionArg0, p_SubstitutionArg1, p_SubstitutionArg2, Nothing)

    End Function


    ''' <summary>
    ''' Returns the Submenu Heading item text from the RESX file, given the Control and the Item ID
    ''' </summary>
    ''' <param name="p_MenuID">The control name without its type (e.g., "LanguageMenu")</param>
    ''' <param name="p_SubmenuItemID">The ID of the item to look up</param>
    ''' <param name="p_SubstitutionArg0">The first substitution argument</param>
    ''' <param name="p_SubstitutionArg1">The second substitution argument</param>
    ''' <param name="p_SubstitutionArg2">The third substitution argument</param>
    ''' <returns>The substituted string from the RESX file</returns>
    Public Function SubmenuHeadingText(ByVal p_MenuID As String, _
                           ByVal p_SubmenuItemID As String, _
                    Optional ByVal p_SubstitutionArg0 As String = Nothing, _
                    Optional ByVal p_SubstitutionArg1 As String = Nothing, _
                    Optional ByVal p_SubstitutionArg2 As String = Nothing) As String

        ' Only the submenu ID is checked; p_MenuID is used as given.
        If String.IsNullOrEmpty(p_SubmenuItemID) Then Throw New ArgumentNullException("p_SubmenuItemID")

        Dim resourceKey As String = m_ResourceKeyPrefix & p_MenuID & "_SubmenuHeading_" & p_SubmenuItemID
        Return m_Context.ResourceString(LocalizedStringCategory.UIText, resourceKey, _
                p_SubstitutionArg0, p_SubstitutionArg1, p_SubstitutionArg2, Nothing)

    End Function

    ''' <summary>
    ''' Get the Warning ToolTip string for the title area of the specified PalGroupControl.
    ''' </summary>
    ''' <param name="p_GroupControl">The PalGroupControl</param>
    ''' <param name="p_ExtraContextID">Optional extra Context ID</param>
    ''' <param name="p_SubstitutionArg0">Optional first substitution argument</param>
    ''' <param name="p_SubstitutionArg1">Optional second substitution argument</param>
    ''' <param name="p_SubstitutionArg2">Optional third substitution argument</param>
    Public Function GroupWarningToolTip(ByVal p_GroupControl As Galvator.DT.CoreUI.PalGroupControl, _
                    Optional ByVal p_ExtraContextID As String = Nothing, _
                    Optional ByVal p_SubstitutionArg0 As String = Nothing, _
                    Optional ByVal p_SubstitutionArg1 As String = Nothing, _
                    Optional ByVal p_SubstitutionArg2 As String = Nothing) As String

        ' Key pattern: prefix & group Name & "_GroupWarningToolTip", then the optional extra
        ' context.
        Dim resourceKey As String = AddExtraContextIDToResourceKey(m_ResourceKeyPrefix & p_GroupControl.Name & "_GroupWarningToolTip", p_ExtraContextID)
        Return m_Context.ResourceString(LocalizedStringCategory.UIText, resourceKey, p_SubstitutionArg0, p_SubstitutionArg1, p_SubstitutionArg2, Nothing)

    End Function

    Public Sub SetGroupWarningToolTip(ByVal p_GroupControl As Galvator.DT.CoreUI.PalGroupControl, _
                    Optional ByVal p_ExtraContextID As String = Nothing, _
                    Optional ByVal p_SubstitutionArg0 As String = Nothing, _
                    Optional ByVal p_SubstitutionArg1 As String = Nothing, _
                    Optional ByVal p_SubstitutionArg2 As String = Nothing)

        p_GroupControl.ShowWarningTooltip.Text = GroupWarningToolTip(p_GroupControl, p_ExtraContextID, p_SubstitutionArg0, p_SubstitutionArg1, p_SubstitutionArg2)

    End Sub

    ''' <summary>
    ''' Get the Warning ToolTip Title for the title area of the specified PalGroupControl.
    ''' </summary>
    ''' <param name="p_GroupControl">The PalGroupControl</param>
    ''' <param name="p_ExtraContextID">Optional extra Context ID</param>
    ''' <param name="p_SubstitutionArg0">Optional first substitution argument</param>
    ''' <param name="p_SubstitutionArg1">Optional second substitution argument</param>
    ''' <param name="p_SubstitutionArg2">Optional third substitution argument</param>
    Public Function GroupWarningToolTipTitle(ByVal p_GroupControl As Galvator.DT.CoreUI.PalGroupControl, _
                    Optional ByVal p_ExtraContextID As String = Nothing, _
                    Optional ByVal p_SubstitutionArg0 As String = Nothing, _
                    Optional ByVal p_SubstitutionArg1 As String = Nothing, _
                    Optional ByVal p_SubstitutionArg2 As String = Nothing) As String

        ' Key pattern: prefix & group Name & "_GroupWarningToolTipTitle", then the optional
        ' extra context.
        Dim resourceKey As String = AddExtraContextIDToResourceKey(m_ResourceKeyPrefix & p_GroupControl.Name & "_GroupWarningToolTipTitle", p_ExtraContextID)
        Return m_Context.ResourceString(LocalizedStringCategory.UIText, resourceKey, p_SubstitutionArg0, p_SubstitutionArg1, p_SubstitutionArg2, Nothing)

    End Function

    Public Sub SetGroupWarningToolTipTitle(ByVal p_GroupControl As Galvator.DT.CoreUI.PalGroupControl, _
                   Optional ByVal p_ExtraContextID As String = Nothing, _
                   Optional ByVal p_SubstitutionArg0 As String = Nothing, _
                   Optional ByVal p_SubstitutionArg1 As String = Nothing, _
                   Optional ByVal p_SubstitutionArg2 As String = Nothing)

        p_GroupControl.ShowWarningTooltip.Title = GroupWarningToolTipTitle(p_GroupControl, p_ExtraContextID, p_SubstitutionArg0, p_SubstitutionArg1, p_SubstitutionArg2)

    End Sub

    Public Sub SetGroupWarningToolTipTitle_Licensing(ByVal p_GroupControl As Galvator.DT.CoreUI.PalGroupControl)
        ' The title comes from the shared common strings, not this type's table. It is
        ' therefore the same on every form and needs no per-form key.
        p_GroupControl.ShowWarningTooltip.Title = m_Context.CommonString(CommonString.Licensing, Nothing, Nothing, Nothing)
    End Sub

    Public Sub SetTooltipTextOnControlIcon(ByVal p_Control As System.Windows.Forms.Control, _
                                           ByVal p_ToolTipInfo As Galvator.DT.CoreUI.PalToolTipControlInfo, _
                          Optional ByVal p_ExtraContextID As String = Nothing, _
                          Optional ByVal p_SubstitutionArg0 As String = Nothing, _
                          Optional ByVal p_SubstitutionArg1 As String = Nothing, _
                          Optional ByVal p_SubstitutionArg2 As String = Nothing)

        p_ToolTipInfo.Text = TooltipTextOnControlIcon(p_Control, _
                   p_ToolTipInfo, _
                   p_ExtraContextID, p_SubstitutionArg0, p_SubstitutionArg1, p_SubstitutionArg2)

    End Sub

    Public Sub SetTooltipTitletOnControlIcon(ByVal p_Control As System.Windows.Forms.Control, _
                                           ByVal p_ToolTipInfo As Galvator.DT.CoreUI.PalToolTipControlInfo, _
                          Optional ByVal p_ExtraContextID As String = Nothing, _
                          Optional ByVal p_SubstitutionArg0 As String = Nothing, _
                          Optional ByVal p_SubstitutionArg1 As String = Nothing, _
                          Optional ByVal p_SubstitutionArg2 As String = Nothing)

        p_ToolTipInfo.Title = TooltipTitleOnControlIcon(p_Control, _
                   p_ToolTipInfo, _
                   p_ExtraContextID, p_SubstitutionArg0, p_SubstitutionArg1, p_SubstitutionArg2)

    End Sub


    Public Sub SetTooltipTitleOnControlIcon_Licensing(ByVal p_Control As System.Windows.Forms.Control, _
                                           ByVal p_ToolTipInfo As Galvator.DT.CoreUI.PalToolTipControlInfo)
        ' The title comes from the shared common strings, so no per-form key or extra context
        ' applies.
        p_ToolTipInfo.Title = m_Context.CommonString(CommonString.Licensing, Nothing, Nothing, Nothing)

    End Sub

    ''' <summary>
    ''' Get the Warning ToolTip text string for the specified control when displayed in the
    ''' icon that appears at the upper right corner.
    ''' </summary>
    ''' <param name="p_Control">The Control</param>
    ''' <param name="p_ToolTipInfo">The PalToolTipControlInfo object</param>
    ''' <param name="p_ExtraContextID">Optional extra Context ID</param>
    ''' <param name="p_SubstitutionArg0">Optional first substitution argument</param>
    ''' <param name="p_SubstitutionArg1">Optional second substitution argument</param>
    ''' <param name="p_SubstitutionArg2">Optional third substitution argument</param>
    Public Function TooltipTextOnControlIcon(ByVal p_Control As System.Windows.Forms.Control, _
                                           ByVal p_ToolTipInfo As Galvator.DT.CoreUI.PalToolTipControlInfo, _
                   Optional ByVal p_ExtraContextID As String = Nothing, _
                   Optional ByVal p_SubstitutionArg0 As String = Nothing, _
                   Optional ByVal p_SubstitutionArg1 As String = Nothing, _
                   Optional ByVal p_SubstitutionArg2 As String = Nothing) As String

        ' The key is built from the control's Name only: prefix & Name &
        ' "_TooltipTextOnControlIcon", then the optional extra context.
        Dim resourceKey As String = AddExtraContextIDToResourceKey(m_ResourceKeyPrefix & p_Control.Name & "_TooltipTextOnControlIcon", p_ExtraContextID)
        Return m_Context.ResourceString(LocalizedStringCategory.UIText, resourceKey, p_SubstitutionArg0, p_SubstitutionArg1, p_SubstitutionArg2, Nothing)

    End Function

    ''' <summary>
    ''' Get the Warning ToolTip Title for the specified control when displayed in the
    ''' icon that appears at the upper right corner.
    ''' </summary>
    ''' <param name="p_Control">The Control</param>
    ''' <param name="p_ToolTipInfo">The PalToolTipControlInfo object</param>
    ''' <param name="p_ExtraContextID">Optional extra Context ID</param>
    ''' <param name="p_SubstitutionArg0">Optional first substitution argument</param>
    ''' <param name="p_SubstitutionArg1">Optional second substitution argument</param>
    ''' <param name="p_SubstitutionArg2">Optional third substitution argument</param>
    Public Function TooltipTitleOnControlIcon(ByVal p_Control As System.Windows.Forms.Control, _
                                           ByVal p_ToolTipInfo As Galvator.DT.CoreUI.PalToolTipControlInfo, _
                   Optional ByVal p_ExtraContextID As String = Nothing, _
                   Optional ByVal p_SubstitutionArg0 As String = Nothing, _
                   Optional ByVal p_SubstitutionArg1 As String = Nothing, _
                   Optional ByVal p_SubstitutionArg2 As String = Nothing) As String

        ' Key pattern: prefix & control Name & "_TooltipTitleOnControlIcon", then the optional
        ' extra context.
        Dim resourceKey As String = AddExtraContextIDToResourceKey(m_ResourceKeyPrefix & p_Control.Name & "_TooltipTitleOnControlIcon", p_ExtraContextID)
        Return m_Context.ResourceString(LocalizedStringCategory.UIText, resourceKey, p_SubstitutionArg0, p_SubstitutionArg1, p_SubstitutionArg2, Nothing)

    End Function

    ''' <summary>
    ''' Construct a resource key containing the base resource key and a suffix
    ''' containing the specified optional ExtraContextID. 
    ''' </summary>
    ''' <param name="p_RootResourceKey">The base resource key, to which the specified extra context ID should be added.</param>
    ''' <param name="p_ExtraContextID">Optional extra Context ID</param>
    ''' <returns>The resource key to use to look up the text.</returns>
    Private Function AddExtraContextIDToResourceKey(ByVal p_RootResourceKey As String, ByVal p_ExtraContextID As String) As String

        Dim ResourceKey As String
        If p_ExtraContextID Is Nothing Then
            ResourceKey = p_RootResourceKey
        Else
            ' An empty ID is rejected rather than treated as absent. Otherwise it would
            ' produce a key ending in "_", which is a different key from the plain one.
            If p_ExtraContextID.Length = 0 Then Throw New ArgumentException("ExtraContextID cannot be empty")
            ResourceKey = p_RootResourceKey & "_" & p_ExtraContextID
        End If
        Return ResourceKey
    End Function

End Class
