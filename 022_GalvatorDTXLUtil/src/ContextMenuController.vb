' Builds Excel's cell right-click menu from a GeneralizedMenu definition that a derived class
' supplies. The constructor creates and locks the definition once. PrepareForDisplay then deletes
' matching controls already on the "Cell" command bar and rebuilds the root items, recursing into
' submenus. Images registered with AddImage are stored with a mask built from their alpha channel.
' They are attached to command buttons whose ImagePath equals the registered name. Controls are
' matched to definition items by Tag, which ties the delete step to the rebuild step.
Imports System.Drawing
Imports Galvator.DT.Core
Imports Microsoft.Office.Core
Imports stdole

Public MustInherit Class ContextMenuController
    Dim m_Context As AddinContext
    ''' <summary>
    ''' This name goes into OnAction of every command control, so all commands share one action and
    ''' differ only by Parameter.
    ''' </summary>
    Dim m_OnActionFullyQualifiedName As String
    Dim m_Menu As GeneralizedMenu
    ''' <summary>
    ''' This is called from the base constructor, before the derived class's constructor body and
    ''' field initializers have run, so overrides can't rely on them.
    ''' </summary>
    Protected MustOverride Function ConstructMenu() As GeneralizedMenu

    ''' <summary>
    ''' Keys are the names given to AddImage; command items refer to them through ImagePath.
    ''' </summary>
    Dim m_Images As New Dictionary(Of String, CommandBarImage)

    Public Sub New(ByVal p_Context As AddinContext, ByVal p_OnActionFullyQualifiedName As String)
        MyBase.New()
        ' The Finally calls IndentSubtract even when ConstructMenu or LockStructure throws.
        Try
            m_Context = p_Context
            m_Context.DebugLog.WriteText("Creating context menu", True)
            m_OnActionFullyQualifiedName = p_OnActionFullyQualifiedName
            m_Menu = ConstructMenu()
            m_Context.DebugLog.WriteText("Menu constructed", False)
            m_Menu.LockStructure()
            m_Context.DebugLog.WriteText("Structure locked", False)
        Finally
            m_Context.DebugLog.IndentSubtract()
        End Try
    End Sub

    ''' <summary>
    ''' Dictionary.Add throws ArgumentException for a name that is already registered, so each image
    ''' name can be added only once.
    ''' </summary>
    Protected Sub AddImage(ByVal p_ImageName As String, ByVal p_Source As Bitmap)
        Dim cbi As CommandBarImage = Nothing
        cbi.Picture = PictureDispConverter.ToIPictureDisp(p_Source)
        cbi.Mask = PictureDispConverter.ToIPictureDisp(CreateMaskedImage(p_Source))
        m_Images.Add(p_ImageName, cbi)
    End Sub

    ''' <summary>
    ''' The method works on a clone, so the caller's bitmap is unchanged. Only alpha 0 turns white;
    ''' any other alpha, even 1 or 128, turns black, so partial transparency becomes opaque.
    ''' GetPixel and SetPixel run once per pixel, so the cost grows with width times height.
    ''' </summary>
    Private Function CreateMaskedImage(ByVal p_Source As Bitmap) As Bitmap

        Dim MaskedImage As Bitmap = DirectCast(p_Source.Clone(), Bitmap)
        For I As Integer = 0 To p_Source.Width - 1
            For J As Integer = 0 To p_Source.Height - 1
                If MaskedImage.GetPixel(I, J).A = 0 Then
                    MaskedImage.SetPixel(I, J, Color.White)
                Else
                    MaskedImage.SetPixel(I, J, Color.Black)
                End If
            Next
        Next
        Return MaskedImage
    End Function

    ''' <summary>
    ''' Provides access to the menu definition
    ''' </summary>
    ''' <remarks>This exists to enable customization before the menu is displayed
    ''' for the first time</remarks>
    Public ReadOnly Property Menu() As GeneralizedMenu
        Get
            Return m_Menu
        End Get
    End Property

    ''' <summary>
    ''' Provides a hook to enable customization before the menu is displayed
    ''' </summary>
    Public Overridable Sub PrepareForDisplay()

        Dim rootItems = m_Menu.RootItems

        'Convert menu items to Excel menu items
        Dim cb As CommandBar = m_Context.ExcelApplication.CommandBars("Cell")

        'Excel has a habit of leaving menu items when a PIA addin is closed, moved to another
        'directory and restarted.   So, we have to check for and (manually) delete menu items
        'that are clearly present but appear to have been unloaded.   
        GCUtil.CollectAndRunFinalizers()

        ' At most one stale control is deleted per root item: the first control found anywhere on
        ' the bar with that item's Tag.
        For Each gmi In m_Menu.RootItems
            Dim CommandBarUI = FindExcelMenuItem(cb, gmi)
            If Not CommandBarUI Is Nothing Then
                CommandBarUI.Delete()
            End If
        Next

        'Work backwards as items are added immediately after the item specified.  This is
        'approached in a way that minimizes switches between Excel and user code
        For I As Integer = rootItems.Count - 1 To 0 Step -1
            ' Each new control is inserted temporary at position 1. For root items A, B, C the
            ' loop adds C, then B in front of it, then A, which leaves A, B, C at the top of the
            ' menu.
            Dim mi As GeneralizedMenuItem = rootItems(I)
            Dim CommandBarUI = FindExcelMenuItem(cb, mi)
            ' If two root items share a Tag, only the one with the higher index is created; the
            ' other is skipped because its Tag is already found.
            If CommandBarUI Is Nothing Then
                If mi.ItemType = GeneralizedMenu.MenuItemType.Submenu Then
                    CommandBarUI = cb.Controls.Add(MsoControlType.msoControlPopup, , , 1, True)
                Else
                    CommandBarUI = cb.Controls.Add(MsoControlType.msoControlButton, , , 1, True)
                End If
                ConstructExcelMenuRecursively(CommandBarUI, mi)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Copies one definition item onto an existing Excel control. For a submenu it appends one
    ''' child control per child item, in order, and recurses. Root items start with indenting off.
    ''' </summary>
    Private Sub ConstructExcelMenuRecursively(ByVal p_ExcelMenuItem As CommandBarControl, ByVal p_MenuItem As GeneralizedMenuItem, Optional ByVal p_IndentingActive As Boolean = False)

        With p_ExcelMenuItem
            .BeginGroup = p_MenuItem.BeginGroup
            ' With indenting on, a command captioned "Sort" becomes "     Sort", while a heading
            ' keeps its caption unchanged.
            .Caption = If(p_IndentingActive And Not p_MenuItem.ItemType = GeneralizedMenu.MenuItemType.Heading, "     ", "") & p_MenuItem.Caption
            If p_MenuItem.ItemType = GeneralizedMenu.MenuItemType.Command Then
                .OnAction = m_OnActionFullyQualifiedName
            End If
            ' Tag is what FindExcelMenuItem searches on during the next PrepareForDisplay;
            ' Parameter carries the same value.
            .Parameter = p_MenuItem.Tag
            .Tag = p_MenuItem.Tag
            ' Headings are always disabled, whatever their Enabled value.
            .Enabled = p_MenuItem.Enabled AndAlso Not p_MenuItem.ItemType = GeneralizedMenu.MenuItemType.Heading
            .Visible = p_MenuItem.Visible
            If p_MenuItem.ItemType = GeneralizedMenu.MenuItemType.Command Then
                ' Command items are always created as msoControlButton, so this cast holds.
                With DirectCast(p_ExcelMenuItem, CommandBarButton)
                    If p_MenuItem.Checked Then
                        .State = MsoButtonState.msoButtonDown
                    Else
                        .State = MsoButtonState.msoButtonUp
                    End If
                    If Not String.IsNullOrEmpty(p_MenuItem.ImagePath) Then
                        Dim cbi As CommandBarImage = Nothing
                        ' An ImagePath that has no AddImage entry leaves the button without a
                        ' picture and raises no error.
                        If m_Images.TryGetValue(p_MenuItem.ImagePath, cbi) Then
                            .Picture = cbi.Picture
                            .Mask = cbi.Mask
                        End If
                    End If
                End With
            End If
        End With

        If p_MenuItem.ItemType = GeneralizedMenu.MenuItemType.Submenu Then
            With DirectCast(p_ExcelMenuItem, CommandBarPopup)
                For Each child In p_MenuItem.ChildItems
                    Dim NewItem As CommandBarControl
                    If child.ItemType = GeneralizedMenu.MenuItemType.Submenu Then
                        NewItem = .Controls.Add(MsoControlType.msoControlPopup)
                    Else
                        NewItem = .Controls.Add(MsoControlType.msoControlButton)
                    End If
                    ' Once a Heading child appears, it and every later sibling, with their
                    ' descendants, are indented. The flag is ByVal, so it doesn't leak back to the
                    ' parent level. Children [A, Heading H, B] give the captions "A", "H", "
                    ' B".
                    If child.ItemType = GeneralizedMenu.MenuItemType.Heading Then p_IndentingActive = True
                    ConstructExcelMenuRecursively(NewItem, child, p_IndentingActive)
                Next
            End With
        End If

    End Sub

    Private Function FindExcelMenuItem(p_CommandBar As CommandBar, p_MenuItem As GeneralizedMenuItem) As CommandBarControl
        ' Searches by Tag with Recursive set, so controls inside popups are found too. Returns the
        ' first match, or Nothing.
        Return p_CommandBar.FindControl(, , p_MenuItem.Tag, , True)
    End Function

End Class
