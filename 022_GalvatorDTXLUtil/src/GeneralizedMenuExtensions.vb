Imports System.Runtime.CompilerServices
Imports Galvator.DT.Core

''' <summary>
''' The add-in menus name GeneralizedMenu.AddCommand's arguments in their own words: a
''' description is the tooltip, a key the command parameter, a divider line begins a group and
''' an image name is the image path. A deferred image is marked in the item's style tags
''' ("DeferImage"), so its picture is fetched by name only when the menu is drawn.
''' </summary>
Public Module GeneralizedMenuExtensions

  <Extension>
  Public Function AddCommand(p_Menu As GeneralizedMenu, p_Parent As GeneralizedMenuItem, p_InternalName As String, p_Caption As String,
                             Optional p_Description As String = Nothing, Optional p_DisplayDividerLine As Boolean = False,
                             Optional p_Enabled As Boolean = True, Optional p_Visible As Boolean = True,
                             Optional p_IsChecked As Boolean = False, Optional p_Key As String = "",
                             Optional p_ImageName As String = Nothing, Optional p_DeferImage As Boolean = False) As GeneralizedMenuItem
    Dim l_Item As GeneralizedMenuItem = p_Menu.AddCommand(p_Parent, p_InternalName, p_Caption, p_Description, p_DisplayDividerLine,
                                                          p_Enabled, p_Visible, p_IsChecked, p_Key, p_ImageName)
    If p_DeferImage Then l_Item.StyleTags("DeferImage") = True
    Return l_Item
  End Function

  ''' <summary>
  ''' A localized command marked for the add-in's own checks before the menu shows: a Lockable item is
  ''' disabled while the add-in is not fully enabled, a CheckExpired item while its licence is exhausted
  ''' (style tags "Lockable" and "CheckExpired"). CommandParameter1 is the command parameter.
  ''' </summary>
  <Extension>
  Public Function AddLocalizedCommand(p_Menu As GeneralizedMenu, p_Parent As GeneralizedMenuItem, p_InternalName As String, p_CaptionResourceKey As String,
                                      Optional CheckExpired As Boolean = False, Optional Lockable As Boolean = False,
                                      Optional CommandParameter1 As String = "") As GeneralizedMenuItem
    Dim l_Item As GeneralizedMenuItem = p_Menu.AddLocalizedCommand(p_Parent, p_InternalName, p_CaptionResourceKey, p_Parameter:=CommandParameter1)
    If CheckExpired Then l_Item.StyleTags("CheckExpired") = True
    If Lockable Then l_Item.StyleTags("Lockable") = True
    Return l_Item
  End Function

End Module
