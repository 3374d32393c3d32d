' Provides a base form for the product's dialogs, adding automatic behavior on top of the
' DevExpress XtraForm. When built with a WinFormsProductContext, the form gets its icon, localizer
' and title prefix from that context. On first display it numbers tab indices in visual order. In
' development mode, activating a menu or opening a popup rebuilds the accelerator keys on
' captions. The tab and accelerator passes both walk the control tree through
' GetChildControlsInOrder, so indices and keys follow top-to-bottom, left-to-right layout, while
' the extraction methods share a StringBuilder and a current resource prefix held in fields and
' copy tab-separated key/text lines to the clipboard.
Imports Galvator.DT.Core
Imports System.Drawing
Imports System.Text
Imports System.Globalization
Imports System.Reflection


Partial Public Class GalvatorForm
    Inherits DevExpress.XtraEditors.XtraForm


#Region "Fields"
    ''' <summary>
    ''' Created only at run time by the parameterless constructor, with this form as its host. Its
    ''' BeforePopup event drives accelerator rebuilding for bar popups, and OnShown passes it on
    ''' when text-edit context menus are stripped of icons.
    ''' </summary>
    Private m_BarManager As DevExpress.XtraBars.BarManager
    ''' <summary>
    ''' Stays Nothing when only the parameterless constructor runs. The extraction walk,
    ''' DisplayDeveloperInformation and AddLicensingNoteToTabPage call members on it directly, so
    ''' they need a form built with a context.
    ''' </summary>
    Private m_Context As WinFormsProductContext
    ''' <summary>
    ''' Created by the context constructor and bound to this form; Nothing when only the
    ''' parameterless constructor ran.
    ''' </summary>
    Private m_Localizer As FormLocalizer
    ''' <summary>
    ''' Handle of the host window the form is parented under while visible; IntPtr.Zero makes the
    ''' VisibleChanged handler do nothing.
    ''' </summary>
    Private m_ExcelParentHwnd As IntPtr
    ''' <summary>
    ''' Output buffer shared by every extraction method. Top-level extraction calls replace it, and
    ''' the recursive helpers append to whichever instance is current at the time.
    ''' </summary>
    Private m_StringBuilder As StringBuilder
    ''' <summary>
    ''' Type names of user controls already extracted in the current pass, so each user-control type
    ''' contributes its strings only once.
    ''' </summary>
    Private m_UserControlTypes As Dictionary(Of String, String)
    ''' <summary>
    ''' Resource-key prefix written in front of every extracted key. It is reset for each form or
    ''' user control being walked, so a line always carries the prefix of the container currently
    ''' being processed.
    ''' </summary>
    Private m_SharedResourceTablePrefix As String
    Private Const WM_NCLBUTTONCLK As Long = &HA2
    Private Const WM_NCLBUTTONDBLCLK As Long = &HA3
    Private Const WM_KEYDOWN As Long = &H100

#End Region

#Region "Private Constants"
    ''' <summary>
    ''' Inserted before a character to make it the mnemonic. In debug localization mode the key
    ''' character is also followed by ACCKEY_FLAG1 when the key was free or ACCKEY_FLAG2 when it
    ''' duplicates a reserved key; GetTextWithoutAcceleratorKey recognises both flags and strips
    ''' them again.
    ''' </summary>
    Private Const ACCKEY_MARKER As Char = "&"c
    Private Const ACCKEY_FLAG1 As Char = ChrW(185)
    Private Const ACCKEY_FLAG2 As Char = ChrW(178)
#End Region
#Region "Private Members: Popup Mask Control"
    ''' <summary>
    ''' Signature of the handler run when the overlay mask is clicked. DisplayPopupMask stores one,
    ''' and the mask's MouseClick handler invokes it after hiding the mask.
    ''' </summary>
    Public Delegate Sub PopupMaskControlClickCallback(ByVal s As Object, ByVal e As EventArgs)
    Private m_MaskControlClickCallback As PopupMaskControlClickCallback

    ''' <summary>
    ''' Created lazily on the first DisplayPopupMask call and kept for the form's lifetime; later
    ''' calls only show or hide it.
    ''' </summary>
    Private m_MaskControl As PalTransparentControl


#End Region

#Region "Constructors, dispose"
    ''' <summary>
    ''' Used by the designer and chained by the context constructor. Everything after
    ''' InitializeComponent is skipped in design mode, so the bar manager, the mouse filter, the
    ''' look-and-feel preferences and the True defaults of both auto-apply flags exist only at run
    ''' time.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        InitializeComponent()
        If MyBase.DesignMode Then Return
        'Create instance and hook to MessageFilter
        m_BarManager = New DevExpress.XtraBars.BarManager With {.Form = Me}

        AddHandler m_BarManager.BeforePopup, AddressOf BarManager_BeforePopup
        ' Called on the BarManagerHook type rather than on this instance, so the mouse filtering
        ' it turns on is not tied to this form's bar manager.
        DevExpress.XtraBars.MessageFilter.BarManagerHook.FilterMouseEvents()

        WinFormUtil.ApplyDXLookAndFeelPreferences()

        Me.AutoApplyTabIndexToControls = True
        Me.AutoApplyAcceleratorKeyToControls = True
    End Sub

    ''' <summary>
    ''' Chains to the parameterless constructor first, so the bar manager already exists before the
    ''' context-dependent setup runs.
    ''' </summary>
    Public Sub New(ByVal p_Context As WinFormsProductContext)
        Me.New()
        m_Context = p_Context
        m_Localizer = New FormLocalizer(p_Context, Me, Nothing)

        ' Three product values share one small logo and the others each get their own large logo;
        ' a product not listed here keeps the default icon.
        Select Case p_Context.Product
            Case WinFormProduct.AtRisk, WinFormProduct.DecisionTools, WinFormProduct.Compliance
                Me.IconOptions.SvgImage = SVGImages.GetButtonImage(SVGButtonImage.LogoAtRiskSmall)
            Case WinFormProduct.Evolver
                Me.IconOptions.SvgImage = SVGImages.GetButtonImage(SVGButtonImage.LogoEvolverLarge)
            Case WinFormProduct.NeuralTools
                Me.IconOptions.SvgImage = SVGImages.GetButtonImage(SVGButtonImage.LogoNeuralToolsLarge)
            Case WinFormProduct.PrecisionTree
                Me.IconOptions.SvgImage = SVGImages.GetButtonImage(SVGButtonImage.LogoPrecisionTreeLarge)
            Case WinFormProduct.StatTools
                Me.IconOptions.SvgImage = SVGImages.GetButtonImage(SVGButtonImage.LogoStatToolsLarge)
            Case WinFormProduct.TopRank
                Me.IconOptions.SvgImage = SVGImages.GetButtonImage(SVGButtonImage.LogoTopRankLarge)
        End Select


    End Sub
#End Region

#Region "Context and Culture Members"
    ''' <summary>
    ''' Gets the product context of the form
    ''' </summary>
    ''' <remarks></remarks>
    Public ReadOnly Property Context As WinFormsProductContext
        Get
            Return m_Context
        End Get
    End Property


    Public ReadOnly Property Localizer As FormLocalizer
        Get
            Return m_Localizer
        End Get
    End Property

#Region "Take app name set in the context and add to all forms."
    ''' <summary>
    ''' Get or sets the value of the label text shown at the title bar on the form.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Overrides Property Text As String
        Get
            Return MyBase.Text
        End Get
        Set(value As String)
            ' An empty value gives just the product name. Otherwise the title is "ProductName -
            ' value", e.g. value "Options" gives "<ProductName> - Options". Without a context, a
            ' non-empty value is used as is.
            Try
                If String.IsNullOrEmpty(value) Then
                    MyBase.Text = m_Context.ProductName
                Else
                    If m_Context Is Nothing Then
                        MyBase.Text = value
                    Else
                        MyBase.Text = String.Format("{0} - {1}", m_Context.ProductName, value)
                    End If
                End If
            Catch ex As Exception
                ' Reached when building the title throws, for example when the value is empty and
                ' no context is set, so ProductName cannot be read; a fixed name literal is then
                ' used as the prefix.
                MyBase.Text = "Cydavio" + " - " + value
            End Try
        End Set
    End Property

#End Region

    ''' <summary>
    ''' returns BarManager associated with this form
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Protected ReadOnly Property BarManager As DevExpress.XtraBars.BarManager
        Get
            Return m_BarManager
        End Get
    End Property
#End Region

#Region "Accelerator Keys"

    ''' <summary>
    ''' Set True by the run-time constructor; it gates both OnMenuStart and the bar popup handler.
    ''' </summary>
    Public Property AutoApplyAcceleratorKeyToControls As Boolean
    ''' <summary>
    ''' Runs when a menu of the form is activated. Keys are rebuilt only in development mode and
    ''' with AutoApplyAcceleratorKeyToControls set. Holding exactly Shift passes False, which strips
    ''' every existing key and reassigns all of them. Any other modifier state keeps existing keys
    ''' and only fills in captions that lack one.
    ''' </summary>
    Protected Overrides Sub OnMenuStart(e As EventArgs)
        MyBase.OnMenuStart(e)
        If Me.Context IsNot Nothing AndAlso Me.Context.InDevelopmentMode AndAlso AutoApplyAcceleratorKeyToControls Then
            ApplyAcceleratorKeys(Me, (Control.ModifierKeys <> Keys.Shift))
        End If

    End Sub
    ''' <summary>
    ''' Same rule as OnMenuStart, applied to the links of a bar popup just before it opens; Shift
    ''' alone forces a full reassignment of that menu's keys.
    ''' </summary>
    Private Sub BarManager_BeforePopup(sender As Object, e As DevExpress.XtraBars.PopupCancelEventArgs)
        If Me.Context IsNot Nothing AndAlso Me.Context.InDevelopmentMode AndAlso AutoApplyAcceleratorKeyToControls Then
            ApplyAcceleratorKeys(e.Menu.ItemLinks, (Control.ModifierKeys <> Keys.Shift))
        End If
    End Sub

    ''' <summary>
    ''' Applies automatic accelerater keys to all controls on the specified parent
    ''' </summary>
    ''' <param name="p_ParentControl">Parent control who's hierarchy to look at to apply keys</param>
    ''' <param name="p_PreserveExistingAccKeys">if true then use existing acc keys else remove and start scratch</param>
    ''' <remarks></remarks>
    Protected Sub ApplyAcceleratorKeys(ByVal p_ParentControl As Control, Optional ByVal p_PreserveExistingAccKeys As Boolean = True)
        Dim reservedAccKeys As New List(Of Char)
        If p_PreserveExistingAccKeys Then
            GetAcceleratorKeys(p_ParentControl, reservedAccKeys, False)
        Else
            GetAcceleratorKeys(p_ParentControl, Nothing, True)
        End If

        SetAcceleratorKeys(p_ParentControl, reservedAccKeys)
    End Sub

    ''' <summary>
    ''' Popup counterpart that works on bar item links instead of controls. The first loop reserves
    ''' or strips keys only for links whose Accelerator is set. The second loop marks qualifying
    ''' links using the shared list. A sub item then recurses into its VisibleLinks, where the
    ''' recursive call starts its own empty list, so submenu keys are chosen independently of the
    ''' parent menu.
    ''' </summary>
    Protected Sub ApplyAcceleratorKeys(ByVal p_PopUpMenu As DevExpress.XtraBars.BarItemLinkReadOnlyCollection, Optional ByVal p_PreserveExistingAccKeys As Boolean = True)
        'Notes: This is for Dropdown-Button
        ' Suboptimal => We need to prevent Delete Text because DropDownControl gets assigned only once
        ' This Sub will be called twice:
        ' First time that Details-Menu is clicked. => This is Important! (All acc keys are handled here)
        ' The Second time when another menu is clicked => Empty
        ' If the order of menu items does not change then this should not do anything 
        Dim reservedAccKeys As New List(Of Char)
        For Each link As DevExpress.XtraBars.BarItemLink In p_PopUpMenu
            If link.Accelerator <> ChrW(0) Then
                If p_PreserveExistingAccKeys Then
                    GetTextWithoutAcceleratorKey(link.Caption, reservedAccKeys)
                Else
                    link.Caption = GetTextWithoutAcceleratorKey(link.Caption)
                End If
            End If
        Next

        For Each link As DevExpress.XtraBars.BarItemLink In p_PopUpMenu
            ' And binds tighter than OrElse, so a non-header link qualifies when it has no
            ' accelerator or when its accelerator lies in the ordinal range '0' to 'Z'.
            If Not TypeOf (link) Is DevExpress.XtraBars.BarHeaderItemLink AndAlso (link.Accelerator = ChrW(0) OrElse link.Accelerator >= "0"c And link.Accelerator <= "Z"c) Then
                ' Outside debug mode a caption that still carries a marker comes back unchanged,
                ' so links that kept their key in the first loop are not marked a second time.
                link.Caption = GetTextWithAcceleratorKey(link.Caption, reservedAccKeys)
                If TypeOf (link) Is DevExpress.XtraBars.BarSubItemLink Then
                    'Add recursive method
                    Dim subLink As DevExpress.XtraBars.BarSubItemLink = CType(link, DevExpress.XtraBars.BarSubItemLink)
                    ApplyAcceleratorKeys(subLink.VisibleLinks, p_PreserveExistingAccKeys)
                End If

            End If
        Next


    End Sub
    Protected Overrides Function ProcessMnemonic(ByVal charCode As Char) As Boolean
        Return MyBase.ProcessMnemonic(charCode)
    End Function

    ''' <summary>
    ''' Collects existing accelerator markers in a subtree and, when p_RemoveAccKey is True, also
    ''' rewrites captions without them. Each key found is added to p_ReservedAccKeys whenever a list
    ''' is supplied. Children are walked in collection order, because order does not matter when
    ''' only collecting.
    ''' </summary>
    Protected Sub GetAcceleratorKeys(ByVal p_ParentControl As Control, Optional ByRef p_ReservedAccKeys As List(Of Char) = Nothing, Optional ByVal p_RemoveAccKey As Boolean = False)
        'this now takes the form control in order to be able to determine which keys are not available for use.
        p_ParentControl.SuspendLayout()

        ' Continues only when the control is visible and is neither the AcceptButton nor the
        ' CancelButton; a skipped control also skips all of its children.
        If Not (Not p_ParentControl.Visible Or p_ParentControl Is Me.AcceptButton Or p_ParentControl Is Me.CancelButton) Then
            If TypeOf p_ParentControl Is DevExpress.XtraTab.XtraTabControl Then
                Dim tabControl As DevExpress.XtraTab.XtraTabControl = DirectCast(p_ParentControl, DevExpress.XtraTab.XtraTabControl)
                For Each xtraTabPage As DevExpress.XtraTab.XtraTabPage In tabControl.TabPages
                    Dim pageText As String = GetTextWithoutAcceleratorKey(xtraTabPage.Text, p_ReservedAccKeys)
                    If p_RemoveAccKey Then
                        xtraTabPage.Text = pageText
                    End If
                Next
                'Add any keys specified (ie. shortcuts to switch to tabs) when no keys are being collected
                If Not p_RemoveAccKey AndAlso p_ReservedAccKeys Is Nothing Then
                    For Each xtraTabPage As DevExpress.XtraTab.XtraTabPage In tabControl.TabPages
                        Dim pageText As String = GetTextWithAcceleratorKey(xtraTabPage.Text, p_ReservedAccKeys)
                        xtraTabPage.Text = pageText
                    Next
                End If

            ElseIf TypeOf p_ParentControl Is DevExpress.XtraEditors.RadioGroup Then
                Dim radioGroup As DevExpress.XtraEditors.RadioGroup = DirectCast(p_ParentControl, DevExpress.XtraEditors.RadioGroup)
                For Each radioButton As DevExpress.XtraEditors.Controls.RadioGroupItem In radioGroup.Properties.Items
                    Dim info As String = GetTextWithoutAcceleratorKey(radioButton.Description, p_ReservedAccKeys)
                    If p_RemoveAccKey Then
                        radioButton.Description = info
                    End If
                Next
            ElseIf TypeOf p_ParentControl Is DevExpress.XtraEditors.LabelControl Then
                Dim labelControl As DevExpress.XtraEditors.LabelControl = DirectCast(p_ParentControl, DevExpress.XtraEditors.LabelControl)
                ' A label with UseMnemonic off shows '&' literally, so its text is neither
                ' collected nor changed.
                If labelControl.UseMnemonic Then
                    Dim info As String = GetTextWithoutAcceleratorKey(labelControl.Text, p_ReservedAccKeys)
                    If p_RemoveAccKey Then
                        labelControl.Text = info
                    End If
                End If
            ElseIf TypeOf p_ParentControl Is DevExpress.XtraEditors.BaseCheckEdit Or TypeOf p_ParentControl Is DevExpress.XtraEditors.BaseButton Then
                'Checkbox and Button 
                Dim info As String = GetTextWithoutAcceleratorKey(p_ParentControl.Text, p_ReservedAccKeys)
                If p_RemoveAccKey Then
                    p_ParentControl.Text = info
                End If
            End If

            'now traverse the child controls
            For Each ctrl As Control In p_ParentControl.Controls
                GetAcceleratorKeys(ctrl, p_ReservedAccKeys, p_RemoveAccKey)
            Next
        End If
        ' Matches the SuspendLayout at the top and runs for skipped controls as well, so every
        ' suspend has its resume.
        p_ParentControl.ResumeLayout()
    End Sub

    ''' <summary>
    ''' Generate and apply accelerator keys for the given control and all of its children.
    ''' </summary>
    ''' <param name="p_ParentControl">Parent control to be scanned in particular its child controls</param>
    ''' <param name="p_ReservedAccKeys">List of reserved accelerator keys.</param>
    ''' <remarks></remarks>
    Protected Sub SetAcceleratorKeys(ByVal p_ParentControl As Control, Optional ByRef p_ReservedAccKeys As List(Of Char) = Nothing)
        'this now takes the form control in order to be able to determine which keys are not available for use.

        If Not (Not p_ParentControl.Visible Or p_ParentControl Is Me.AcceptButton Or p_ParentControl Is Me.CancelButton) Then
            ' A PalUserControl that opts out ends the walk for its whole subtree. One that allows
            ' keys marks no caption of its own, because the ElseIf chain stops at this branch, but
            ' its children are still visited.
            If TypeOf p_ParentControl Is PalUserControl Then
                If Not DirectCast(p_ParentControl, PalUserControl).AllowAutoAcceleratorKeys Then
                    Return
                End If
            ElseIf TypeOf p_ParentControl Is DevExpress.XtraTab.XtraTabControl Then
                Dim tabControl As DevExpress.XtraTab.XtraTabControl = DirectCast(p_ParentControl, DevExpress.XtraTab.XtraTabControl)
                For Each xtraTabPage As DevExpress.XtraTab.XtraTabPage In tabControl.TabPages
                    Dim pageText As String = GetTextWithAcceleratorKey(xtraTabPage.Text, p_ReservedAccKeys)
                    xtraTabPage.Text = pageText
                Next

            ElseIf TypeOf p_ParentControl Is DevExpress.XtraEditors.RadioGroup Then
                Dim radioGroup As DevExpress.XtraEditors.RadioGroup = DirectCast(p_ParentControl, DevExpress.XtraEditors.RadioGroup)
                For Each radioButton As DevExpress.XtraEditors.Controls.RadioGroupItem In radioGroup.Properties.Items
                    Dim info As String = GetTextWithAcceleratorKey(radioButton.Description, p_ReservedAccKeys)
                    radioButton.Description = info
                Next
            ElseIf TypeOf p_ParentControl Is DevExpress.XtraEditors.LabelControl Then
                'don't add labels that don't need to label another control.
                Dim labelControl As DevExpress.XtraEditors.LabelControl = DirectCast(p_ParentControl, DevExpress.XtraEditors.LabelControl)
                If labelControl.UseMnemonic Then
                    Dim info As String = GetTextWithAcceleratorKey(labelControl.Text, p_ReservedAccKeys)
                    labelControl.Text = info
                End If
            ElseIf TypeOf p_ParentControl Is DevExpress.XtraEditors.BaseCheckEdit Or TypeOf p_ParentControl Is DevExpress.XtraEditors.BaseButton Then
                'Checkbox and any Autobutton
                Dim info As String = GetTextWithAcceleratorKey(p_ParentControl.Text, p_ReservedAccKeys)
                p_ParentControl.Text = info
            End If

            ' Children are visited in visual order, so controls nearer the top-left get first pick
            ' of the free characters. For example, with buttons "Save" above "Send", the upper one
            ' takes S and the lower one falls back to its next candidate e, giving "S&end".
            Dim orderedChildControls As IEnumerable(Of Control) = Me.GetChildControlsInOrder(p_ParentControl)
            For Each childCtrl As Control In orderedChildControls
                SetAcceleratorKeys(childCtrl, p_ReservedAccKeys)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Returns p_Text with a key marker added, and records the chosen character in
    ''' p_ReservedAccKeys when a list is given. Null or blank text comes back unchanged. Text that
    ''' already has a marker is mostly returned as is. Otherwise candidates are ranked and the first
    ''' one not already reserved, compared case-insensitively, is marked. The GoTo labels let these
    ''' paths share the final reserve and format steps.
    ''' </summary>
    Private Function GetTextWithAcceleratorKey(ByVal p_Text As String, Optional ByRef p_ReservedAccKeys As List(Of Char) = Nothing) As String
        Dim marker As Int32
        Dim reservedAccKeyChar As Char
        Dim found As Boolean

        If String.IsNullOrWhiteSpace(p_Text) Then
            Return p_Text
        End If

        'Hone in on preexisting markers before attempting to create new accelerator keys.
        Dim currMarker As Int32 = StringUtil.GetAcceleratorKeyPosition(p_Text, 0)
        If currMarker >= 0 Then
            reservedAccKeyChar = p_Text(currMarker)

            marker = currMarker - 1
            'If text is ALREADY prefixed, possibly with info about reserved key => Debug, then use same key.
            If currMarker + 1 < p_Text.Length AndAlso p_Text(currMarker + 1) = "&"c Then

                ' A key followed by another '&' collapses back to the bare key. If that key is
                ' still free it is reserved and marked again at the same place. If it is taken,
                ' found is True and the ranking below picks a different character.
                p_Text = p_Text.Remove(marker, 3).Insert(marker, reservedAccKeyChar)
                found = (p_ReservedAccKeys IsNot Nothing AndAlso (From cc As Char In p_ReservedAccKeys Where cc.ToString.Equals(reservedAccKeyChar, StringComparison.OrdinalIgnoreCase)).Any)
                If Not found Then
                    GoTo ReserveKey
                End If
                ' There are 2 of the same
                'Start accelerator-key determination processing again, but use the default key gen. 
            Else
                ' Outside debug mode an existing marker is kept untouched and its key is not added
                ' to the list; callers rely on the collecting pass to have reserved it already. In
                ' debug mode a key that appears more than once in the list gets marked again with
                ' ACCKEY_FLAG2, unless a flag already follows it.
                If Localization.DebugMode Then
                    found = (p_ReservedAccKeys IsNot Nothing AndAlso (From cc As Char In p_ReservedAccKeys Where cc.ToString.Equals(reservedAccKeyChar, StringComparison.OrdinalIgnoreCase)).Count > 1)
                    If found Then ' There are 2 of the same, modify Debug-Information
                        If currMarker + 1 < p_Text.Length AndAlso (p_Text(currMarker + 1) = ACCKEY_FLAG1 Or p_Text(currMarker + 1) = ACCKEY_FLAG2) Then ' and it is already flagged
                            Return p_Text 'done
                        End If
                        ' Dropping the '&' leaves the key character at index marker. FormatText
                        ' then replaces that character with '&', the key and the duplicate flag,
                        ' since found is True on this path.
                        p_Text = p_Text.Remove(marker, 1)
                        GoTo FormatText
                    End If
                End If
                Return p_Text

            End If
        End If

        'Accelerator key not already assigned to control. Add accelerator according to priority logic.
        'This is not the most efficient way to do logic but the form is small - can be optimized later if need be.
        Dim keyPriorityComparison As Comparison(Of KeyValuePair(Of Integer, Char))
        ' Ranks digits above upper-case letters, and upper-case letters above everything else.
        ' Within a group the smaller position compares as greater, and because the list is sorted
        ' descending, earlier characters come first. For "Save As" the order is S(0), A(5), a(1),
        ' v(2), e(3), s(6); the space is filtered out beforehand.
        keyPriorityComparison = Function(x As KeyValuePair(Of Integer, Char), y As KeyValuePair(Of Integer, Char))
                 ' 1. Numbers (going backward; right to left)
                 ' 2. UC characters (going backward; right to left)
                 ' 3. Anything else (going backward; right to left)
                 Dim comp As Int32
                 Dim xNum As Boolean = Char.IsDigit(x.Value)
                 Dim yNum As Boolean = Char.IsDigit(y.Value)
                 If xNum And yNum Then
                     comp = y.Key.CompareTo(x.Key) 'right to left
                 ElseIf xNum And Not yNum Then
                     comp = 1 'x should go first
                 ElseIf Not xNum And yNum Then
                     comp = -1 'x should go second
                 Else
                     Dim xUC As Boolean = Char.IsUpper(x.Value)
                     Dim yUC As Boolean = Char.IsUpper(y.Value)
                     If xUC And yUC Then
                         comp = y.Key.CompareTo(x.Key) 'right to left
                     ElseIf xUC And Not yUC Then
                         comp = 1 'x should go first
                     ElseIf Not xUC And yUC Then
                         comp = -1 'x should go second
                     Else
                         comp = y.Key.CompareTo(x.Key) 'right to left
                     End If
                 End If

                 Return comp
             End Function
        Dim keyComparer As IComparer(Of KeyValuePair(Of Integer, Char)) = Comparer(Of KeyValuePair(Of Integer, Char)).Create(keyPriorityComparison)
        ' Accepts a letter only if its canonical decomposition has no trailing non-spacing marks.
        ' So 'e' qualifies, but 'é', which decomposes into 'e' plus a combining accent, does not.
        ' Digits are admitted separately by the filter below.
        Dim isAllowedKeyLetter = Function(c As Char) As Boolean
                    'If char is non-letter or if character can be formed with NormalizationForm.FormD by adding one non-spacing mark.
                    If Not Char.IsLetter(c) Then Return False
                    Dim cd As String = c.ToString.Normalize(NormalizationForm.FormD)
                    Dim hasMarks As Boolean = If(cd.Length > 1, cd.Skip(1).All(Function(c2) CharUnicodeInfo.GetUnicodeCategory(c2) = UnicodeCategory.NonSpacingMark), False)
                    Return Not hasMarks
                End Function

        'Incredible how horrible it is to use lambda functions in VB.
        'Results in Dictionary of position and character
        Dim s As String = p_Text
        ' Pairs each character with its index, keyed by position, so a repeated letter stays a
        ' separate candidate at each of its positions.
        Dim query As IEnumerable(Of KeyValuePair(Of Int32, Char)) = s.Select(Function(c, i) New With {c, i}).ToDictionary(Function(pair) pair.i,
                                                                                                                        Function(pair) pair.c).Distinct

        'narrow to Letters
        Dim letters = From pair As KeyValuePair(Of Int32, Char) In query Where isAllowedKeyLetter(pair.Value) OrElse Char.IsDigit(pair.Value)
        Dim r As IOrderedEnumerable(Of KeyValuePair(Of Int32, Char)) = letters.OrderByDescending(Function(pair) pair, keyComparer)
        'Prioritize Upper Case, Digits
        If p_ReservedAccKeys IsNot Nothing Then
            For Each pair In r
                Dim e = pair.Value
                found = p_ReservedAccKeys.Any(Function(c) c.ToString.Equals(e, StringComparison.OrdinalIgnoreCase))
                If Not found Then
                    reservedAccKeyChar = pair.Value
                    marker = pair.Key
                    GoTo ReserveKey
                End If
            Next
        End If

        ' found is left True when every candidate was already reserved; the last, lowest-priority
        ' candidate is then used, which makes a duplicate. With no list, the top candidate is
        ' used. Text with no letter or digit leaves r empty, so the default pair gives position 0
        ' and ChrW(0) as the key.
        If found Then
            reservedAccKeyChar = r.LastOrDefault.Value
            marker = r.LastOrDefault.Key
        Else
            reservedAccKeyChar = r.FirstOrDefault.Value
            marker = r.FirstOrDefault.Key
        End If

' Records the key so later captions in the same pass avoid it. Duplicates are added again as well,
' which the debug check for more than one occurrence depends on.
ReserveKey:
        If p_ReservedAccKeys IsNot Nothing Then
            p_ReservedAccKeys.Add(reservedAccKeyChar)
        End If

' Debug mode replaces the key character with '&', the key and a flag: ACCKEY_FLAG1 for a free key,
' ACCKEY_FLAG2 for a duplicate. Normal mode just inserts one '&' before it, e.g. "Open" becomes
' "&Open".
FormatText:
        If Localization.DebugMode Then
            Dim flag As Char = If(found, ACCKEY_FLAG2, ACCKEY_FLAG1)
            Dim accKey = "&" & reservedAccKeyChar & flag
            Return p_Text.Remove(marker, 1).Insert(marker, accKey)
        Else
            Return p_Text.Insert(marker, ACCKEY_MARKER)
        End If

    End Function

    ''' <summary>
    ''' Removes an existing marker and reports its key. For a plain '&amp;K' only the '&amp;' is
    ''' dropped: "&amp;Open" becomes "Open" and 'O' is reserved. When the key is followed by a flag,
    ''' the '&amp;', the key and the flag collapse to the key, which is then reserved. When the key
    ''' is followed by another '&amp;', they collapse the same way but the method returns before
    ''' reserving. Text without a marker comes back unchanged.
    ''' </summary>
    Private Function GetTextWithoutAcceleratorKey(ByVal p_Text As String, Optional ByRef p_ReservedAccKeys As List(Of Char) = Nothing) As String
        Dim reservedAccKeyChar As Char


        'Hone in on preexisting markers before attempting to create new accelerator keys.
        Dim currMarker As Int32 = StringUtil.GetAcceleratorKeyPosition(p_Text, 0)
        If currMarker >= 0 Then
            reservedAccKeyChar = p_Text(currMarker)
            If currMarker + 1 < p_Text.Length AndAlso (p_Text(currMarker + 1) = ACCKEY_MARKER Or p_Text(currMarker + 1) = ACCKEY_FLAG1 Or p_Text(currMarker + 1) = ACCKEY_FLAG2) Then 'this is flagged
                Dim flag As Char = p_Text(currMarker + 1)
                If flag = ACCKEY_MARKER Then 'this is a flagged reserved key and if text is to be greyed out then get rid of it.
                    Return p_Text.Remove(currMarker - 1, 3).Insert(currMarker - 1, reservedAccKeyChar)
                End If
                p_Text = p_Text.Remove(currMarker - 1, 3).Insert(currMarker - 1, reservedAccKeyChar) ' sort of pointless but for consistency
            Else
                p_Text = p_Text.Remove(currMarker - 1, 1)
            End If
            If p_ReservedAccKeys IsNot Nothing Then
                p_ReservedAccKeys.Add(reservedAccKeyChar)
            End If
            Return p_Text
        Else
            Return p_Text
        End If

    End Function

#End Region

#Region "TabIndex"
    ''' <summary>
    ''' Set True at run time by the parameterless constructor; when False, OnShown leaves the tab
    ''' order from the designer in place.
    ''' </summary>
    Public Property AutoApplyTabIndexToControls As Boolean
    ''' <summary>
    ''' Tab indices are assigned only once the form is shown, when layout has placed the controls
    ''' whose positions drive the ordering. Text-edit context menus are then stripped of icons
    ''' through the bar manager.
    ''' </summary>
    Protected Overrides Sub OnShown(e As EventArgs)
        MyBase.OnShown(e)
        If Me.AutoApplyTabIndexToControls Then
            ApplyTabIndexToControls(Me)
        End If
        WinFormUtil.RemoveIconsFromTextEditContextMenu(Me, Me.m_BarManager)
    End Sub

    ''' <summary>
    ''' Numbers the tree depth-first in visual order through the shared ByRef counter: each control
    ''' takes the current value and its child subtrees continue from there. For example, the form
    ''' gets 0, its first child 1, that child's two children 2 and 3, and the form's second child 4.
    ''' Containers rejected by DontWantToSetTabIndicesInside get an index themselves, but their
    ''' contents keep their own.
    ''' </summary>
    Protected Sub ApplyTabIndexToControls(ByVal p_ParentControl As Control, Optional ByRef p_StartIndex As Int32 = 0)
        p_ParentControl.TabIndex = p_StartIndex
        p_StartIndex += 1
        If Not DontWantToSetTabIndicesInside(p_ParentControl) Then
            Dim orderedChildControls As IEnumerable(Of Control) = Me.GetChildControlsInOrder(p_ParentControl)
            For Each childCtrl As Control In orderedChildControls
                ApplyTabIndexToControls(childCtrl, p_StartIndex)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Orders children by row, then column, then existing TabIndex. Inside a TableLayoutPanel, row
    ''' and column are the cell coordinates. Elsewhere they are the top-left corner minus the
    ''' control's margin in pixels, so a control at Y=10, X=20 comes before one at Y=10, X=100, and
    ''' after any control with a smaller Y.
    ''' </summary>
    Private Function GetChildControlsInOrder(ByVal p_ParentControl As Control) As IEnumerable(Of Control)

        'This method reorders the child controls by their top to bottom and left to right position.
        Dim getPosition = Function(p_Control As Control) As Tuple(Of Int32, Int32, Int32)
                              Dim row As Int32
                              Dim col As Int32

                              If TypeOf p_ParentControl Is TableLayoutPanel Then
                                  Dim tlp As TableLayoutPanel = CType(p_ParentControl, TableLayoutPanel)
                                  row = tlp.GetRow(p_Control)
                                  col = tlp.GetColumn(p_Control)
                              Else
                                  row = p_Control.Location.Y - p_Control.Margin.Top
                                  col = p_Control.Location.X - p_Control.Margin.Left
                              End If

                              Dim tabIndex As Int32 = p_Control.TabIndex
                              Return New Tuple(Of Int32, Int32, Int32)(row, col, tabIndex)
                          End Function

        ' Tuples compare item by item, which gives the row, column, TabIndex order. The query
        ' sorts the whole set when enumeration starts, so TabIndex values the caller changes while
        ' iterating do not reorder it.
        Dim resultFirst As IEnumerable(Of Control) = From ctrl As Control In p_ParentControl.Controls
                                                     Order By getPosition(ctrl)
        Return resultFirst
    End Function


    ''' <summary>
    ''' True for containers whose inner controls must keep their own tab order: list boxes, checked
    ''' list boxes, plain user controls, and PalUserControls that do not allow automatic indices.
    ''' PalUserControl is tested first, so its own setting decides.
    ''' </summary>
    Protected Function DontWantToSetTabIndicesInside(ByVal p_ParentControl As Control) As Boolean
        If TypeOf p_ParentControl Is PalUserControl Then
            Return Not DirectCast(p_ParentControl, PalUserControl).AllowAutoTabIndices
        ElseIf TypeOf p_ParentControl Is UserControl Then
            Return True
        ElseIf TypeOf p_ParentControl Is DevExpress.XtraEditors.BaseCheckedListBoxControl Then
            Return True
        ElseIf TypeOf p_ParentControl Is DevExpress.XtraEditors.BaseListBoxControl Then
            Return True
        End If
        Return False
    End Function

#End Region

#Region "Standard Graphics on Form"


    ''' <summary>
    ''' This required the buttons to be placed on a Vertical toolstrip. (Not supported in DX Standard Toolbar)
    ''' When the dropdown button is clicked (arrow only) the control becomes unpressed and only shows the menu.
    ''' For those reasons a custom implementation was called for.
    ''' 
    ''' </summary>
    ''' <param name="p_Button"></param>
    ''' <remarks></remarks>
    Protected Sub InitializeStandardDropDownButton(ByVal p_Button As DevExpress.XtraEditors.DropDownButton, ByVal p_ButtonType As StandardDropDownButton, Optional ByVal p_ExistingDropDownControl As DevExpress.Utils.Menu.IDXDropDownControl = Nothing)
        ' Maps the standard button kind to its image and tooltip; without a context the tooltip
        ' falls back to an English literal. Any other enum value throws
        ' ArgumentOutOfRangeException.
        Select Case p_ButtonType
            Case StandardDropDownButton.Settings
                InitializeDropDownButton(p_Button, SVGButtonImage.Settings, If(m_Context Is Nothing, "Settings/Actions", m_Context.CommonString(CommonString.Settings, Nothing, Nothing, Nothing)), p_ExistingDropDownControl)
            Case StandardDropDownButton.Export
                InitializeDropDownButton(p_Button, SVGButtonImage.Export, If(m_Context Is Nothing, "Export", m_Context.CommonString(CommonString.Export, Nothing, Nothing, Nothing)), p_ExistingDropDownControl)
            Case Else
                Throw New ArgumentOutOfRangeException("ButtonType")
        End Select

    End Sub

    Protected Sub InitializeSimpleButton(ByVal p_Button As DevExpress.XtraEditors.SimpleButton, ByVal p_SVGImage As SVGButtonImage, ByVal p_TooltipText As String)
        ' Goes through ApplySVGButtonImage at the default 16-pixel base size, so the image follows
        ' the shared DPI handling.
        Me.ApplySVGButtonImage(p_Button.ImageOptions, p_SVGImage)
        p_Button.ToolTip = p_TooltipText
    End Sub

    Protected Sub InitializeDropDownButton(ByVal p_Button As DevExpress.XtraEditors.DropDownButton, ByVal p_SVGImage As SVGButtonImage, ByVal p_ToolTipText As String, Optional ByVal p_ExistingDropDownControl As DevExpress.Utils.Menu.IDXDropDownControl = Nothing)
        Me.ApplySVGButtonImage(p_Button.ImageOptions, p_SVGImage)
        p_Button.ToolTip = p_ToolTipText
        p_Button.DropDownArrowStyle = DevExpress.XtraEditors.DropDownArrowStyle.Show

        ' A drop-down control passed in is reused, so a menu already filled survives another
        ' initialisation; otherwise an empty DXPopupMenu is attached for the caller to fill.
        p_Button.DropDownControl = If(p_ExistingDropDownControl Is Nothing, New DevExpress.Utils.Menu.DXPopupMenu, p_ExistingDropDownControl)
    End Sub

    Protected Sub InitializeCheckButton(ByVal p_Button As DevExpress.XtraEditors.CheckButton, ByVal p_SVGImage As SVGButtonImage, ByVal p_ToolTipText As String)
        Me.ApplySVGButtonImage(p_Button.ImageOptions, p_SVGImage)
        ' Zero indent keeps the image directly against the caption.
        p_Button.ImageOptions.ImageToTextIndent = 0
        p_Button.ToolTip = p_ToolTipText
    End Sub

    Protected Sub InitializePalCheckMenu(ByVal p_CheckMenuButton As PalCheckMenu, ByVal p_SVGImage As SVGButtonImage, ByVal p_ToolTipText As String)
        p_CheckMenuButton.SVGButtonImage = p_SVGImage
        p_CheckMenuButton.Tooltip = p_ToolTipText
    End Sub

    Public ReadOnly Property DPIScaleFactor As Double
        Get
            ' A Static local in an instance property is kept per form, so the factor is computed
            ' on first read and cached; later DPI changes to the form do not alter the value
            ' returned here.
            Static initDPIScaleFactor As Double = WinFormUtil.DPIScaleFactor(Me, False)
            Return initDPIScaleFactor
        End Get
    End Property

    Protected Sub ApplySVGButtonImage(p_ButtonImageOptions As DevExpress.XtraEditors.SimpleButtonImageOptions, ByVal p_WhichImage As SVGButtonImage, Optional p_BaseSizeAt100DPI As Int32 = 16)
        SVGImages.ApplySVGButtonImage(p_ButtonImageOptions, p_WhichImage, p_BaseSizeAt100DPI)
    End Sub

    Protected Sub ApplySVGButtonImage(p_PictureEdit As DevExpress.XtraEditors.PictureEdit, ByVal p_WhichImage As SVGButtonImage, Optional p_BaseSizeAt100DPI As Int32 = 16)
        p_PictureEdit.SvgImage = SVGImages.GetButtonImage(p_WhichImage)

        ' Unlike the button overload, this sets the SVG size to the raw base size, e.g. 16 by 16,
        ' with no scale factor applied here.
        p_PictureEdit.SvgImageSize = New Size(p_BaseSizeAt100DPI, p_BaseSizeAt100DPI)

    End Sub

    Protected Function DPICorrectedBitmap(ByVal p_SourceBitmap As Bitmap, Optional ByVal p_TargetWidth As Int32 = 0, Optional p_TargetHeight As Int32 = 0) As Bitmap
        ' Passes this form's cached scale factor on to the shared helper; a target dimension of 0
        ' is passed through unchanged.
        Return WinFormUtil.DPICorrectedBitmap(Me, p_SourceBitmap, Me.DPIScaleFactor, p_TargetWidth, p_TargetHeight)
    End Function

    ''' <summary>
    ''' fixes column and row proportions for text that is larger than the DPI.  
    ''' Should get called at the end of CreateChildControls
    ''' </summary>
    ''' <param name="p_TableLayoutPanel"></param>
    ''' <remarks></remarks>
    Protected Sub CorrectTableLayoutPanelforDPIScaling(ByVal p_TableLayoutPanel As TableLayoutPanel)
        ' Multiplies absolute row heights and column widths by the cached factor, leaving percent
        ' and auto-size styles untouched, and does nothing at a factor of 1 or below. At 1.5 a
        ' 20-pixel row becomes 30. Every call multiplies again, so each panel should be corrected
        ' once.
        Dim l_DPIScaleFactor As Double = Me.DPIScaleFactor
        If l_DPIScaleFactor <= 1 Then Return

        With p_TableLayoutPanel

            For row As Int32 = 0 To .RowCount - 1
                If .RowStyles(row).SizeType = SizeType.Absolute Then
                    .RowStyles(row).Height *= l_DPIScaleFactor
                End If
            Next

            For col As Int32 = 0 To .ColumnCount - 1
                If .ColumnStyles(col).SizeType = SizeType.Absolute Then
                    .ColumnStyles(col).Width *= l_DPIScaleFactor
                End If
            Next

        End With

    End Sub
#End Region

#Region "Other public methods"
    ''' <summary>
    ''' Returns Nothing for Nothing, or for any form that is not a GalvatorForm.
    ''' </summary>
    Public Overloads Shared Function FormToContext(ByVal p_Form As Form) As WinFormsProductContext
        If TypeOf p_Form Is GalvatorForm Then
            Return DirectCast(p_Form, GalvatorForm).Context
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Inserts an icon next to the given control.
    ''' </summary>
    ''' <param name="p_WhichControl"></param>
    ''' <param name="p_WhichImage">Image to be shown in the icon</param>
    ''' <remarks></remarks>
    Public Sub InsertIconNextToControl(ByVal p_WhichControl As DevExpress.XtraEditors.LabelControl, ByVal p_WhichImage As SVGButtonImage, Optional p_ImageToolTip As DevExpress.Utils.ToolTipControlInfo = Nothing)
        ' Labels and check edits put the icon on the far side, while buttons put it on the near
        ' side.
        InsertIconNextToControl(DirectCast(p_WhichControl, DevExpress.XtraEditors.BaseControl), p_WhichImage, p_ImageToolTip, PalFieldHorzAlignment.Far)
    End Sub

    Public Sub InsertIconNextToControl(ByVal p_WhichControl As DevExpress.XtraEditors.CheckEdit, ByVal p_WhichImage As SVGButtonImage, Optional p_ImageToolTip As DevExpress.Utils.ToolTipControlInfo = Nothing)
        InsertIconNextToControl(DirectCast(p_WhichControl, DevExpress.XtraEditors.BaseControl), p_WhichImage, p_ImageToolTip, PalFieldHorzAlignment.Far)
    End Sub

    Public Sub InsertIconNextToControl(ByVal p_WhichControl As DevExpress.XtraEditors.SimpleButton, ByVal p_WhichImage As SVGButtonImage, Optional p_ImageToolTip As DevExpress.Utils.ToolTipControlInfo = Nothing)
        InsertIconNextToControl(DirectCast(p_WhichControl, DevExpress.XtraEditors.BaseControl), p_WhichImage, p_ImageToolTip, PalFieldHorzAlignment.Near)
    End Sub

    ''' <summary>
    ''' Reuses a child PictureEdit named "ctrlIcon" when one exists, so repeated calls only swap the
    ''' image and tooltip. Otherwise it creates a borderless 24 by 16 one, docks it by alignment and
    ''' grows the host control to make room.
    ''' </summary>
    Private Sub InsertIconNextToControl(ByVal p_WhichControl As DevExpress.XtraEditors.BaseControl, ByVal p_WhichImage As SVGButtonImage, Optional p_ImageToolTip As DevExpress.Utils.ToolTipControlInfo = Nothing, Optional p_HorzAligment As PalFieldHorzAlignment = PalFieldHorzAlignment.Far)
        Dim imageControl As DevExpress.XtraEditors.PictureEdit

        Dim picControlName As String = "ctrlIcon"
        If p_WhichControl.Controls.ContainsKey(picControlName) Then
            'use existing
            imageControl = DirectCast(p_WhichControl.Controls(picControlName), DevExpress.XtraEditors.PictureEdit)
        Else
            imageControl = New DevExpress.XtraEditors.PictureEdit With {.Name = picControlName, .Size = New Size(24, 16)}
            imageControl.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
            imageControl.BackColor = Color.Transparent

            If TypeOf p_WhichControl Is DevExpress.XtraEditors.LabelControl Then
                Dim label As DevExpress.XtraEditors.LabelControl = DirectCast(p_WhichControl, DevExpress.XtraEditors.LabelControl)
                ' A label with no auto-size or horizontal auto-size is switched to vertical
                ' auto-size, so its width stays under code control while its height still follows
                ' the text.
                If label.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None Or label.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal Then
                    label.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
                End If
            End If

            Select Case p_HorzAligment
                Case PalFieldHorzAlignment.Near
                    imageControl.Dock = DockStyle.Left
                Case PalFieldHorzAlignment.Center
                    imageControl.Dock = DockStyle.None
                Case Else
                    imageControl.Dock = DockStyle.Right
            End Select

            ' A filled control keeps its size. Otherwise the width becomes the larger of the
            ' current width and the preferred width plus the icon's 24 pixels, so a label 100 wide
            ' that prefers 90 grows to 114. The height becomes at least 16.
            If p_WhichControl.Dock <> DockStyle.Fill Then
                Dim width As Int32 = Math.Max(p_WhichControl.Width, p_WhichControl.PreferredSize.Width + imageControl.Width)
                Dim height As Int32 = Math.Max(p_WhichControl.Height, imageControl.Height)
                p_WhichControl.Size = New Size(width, height)
            End If
            p_WhichControl.Controls.Add(imageControl)
        End If

        With imageControl 'add standard properties here
            .Properties.NullText = " " ' without this the control will display the text of the parent
            ' Null-conditional access leaves the tooltip text and title Nothing when no tooltip
            ' info is given. Tooltips are shown only when an actual image is chosen.
            .ToolTip = p_ImageToolTip?.Text
            .ToolTipTitle = p_ImageToolTip?.Title
            .ShowToolTips = p_WhichImage <> SVGButtonImage.None
        End With

        ''apply SVG image
        SVGImages.ApplySVGPictureEditImage(imageControl, p_WhichImage, 16)

    End Sub


#End Region

#Region "UI Extraction"

    Protected Sub ExtractControlStringsForLocalizationFromForm()

        ' Starts a fresh buffer, walks the whole form while leaving out controls inside user
        ' controls, and puts the lines on the clipboard. The form's own caption line is always
        ' written, so the text handed to the clipboard is never empty.
        m_StringBuilder = New System.Text.StringBuilder

        ExtractFromFormOrUserControl(Me, True)
        ''Export to Clipboard, paste into spreadsheet
        Clipboard.SetText(m_StringBuilder.ToString())

    End Sub

    'This method iterates through all of the Usercontrols contained in a form and extracts the string constants to the clipboard.
    Protected Sub ExtractControlStringsForLocalizationFromUserControls()

        ' Each pass starts with a fresh buffer and an empty set of seen user-control types.
        Me.m_StringBuilder = New System.Text.StringBuilder
        Me.m_UserControlTypes = New Dictionary(Of String, String)

        ExtractFromAllChildUserControls(Me)

        'Export to Clipboard, paste into spreadsheet
        If Me.m_StringBuilder.Length > 0 Then
            Clipboard.SetText(Me.m_StringBuilder.ToString())
        Else
            ' Clipboard.SetText rejects an empty string, so an empty result clears the clipboard
            ' instead.
            Clipboard.Clear()
        End If

    End Sub

    ''' <summary>
    ''' Searches the menu that is hooked up to the p_button  to extract the menu strings strings.
    ''' </summary>
    ''' <param name="p_Button"></param>
    ''' <param name="p_MakeNewStringBuilder">If true it assigns the extracted text to a new string builder. If False the extracted text gets concatonated onto existing text. </param>
    ''' <remarks></remarks>
    Protected Function ExtractMenuStrings(ByVal p_Button As DevExpress.XtraEditors.DropDownButton, Optional ByVal p_MakeNewStringBuilder As Boolean = True) As Boolean
        ' Only a drop-down that is a DXSubMenuItem can be read; any other kind casts to Nothing
        ' and the overload returns False. The button's name becomes part of every key.
        If p_Button.DropDownControl Is Nothing Then
            Return False
        End If
        Return ExtractMenuStrings(TryCast(p_Button.DropDownControl, DevExpress.Utils.Menu.DXSubMenuItem), p_Button.Name, p_MakeNewStringBuilder)
    End Function

    ''' <summary>
    ''' Searches the menu  p_Menu to extract the menu strings strings.
    ''' </summary>
    ''' <param name="p_Menu"></param>
    ''' <param name="p_MakeNewStringBuilder">If true it assigns the extracted text to a new string builder. If False the extracted text gets concatonated onto existing text. </param>
    ''' <remarks></remarks>
    Protected Function ExtractMenuStrings(ByVal p_Menu As DevExpress.Utils.Menu.DXSubMenuItem, ByVal p_MenuName As String, Optional ByVal p_MakeNewStringBuilder As Boolean = True) As Boolean
        ' Writes one line per menu item, plus one line per first-level submenu heading and one per
        ' direct item of that submenu; submenus nested deeper are not listed. Keys are prefix +
        ' menu name + "_MenuItem_" + caption without spaces or ampersands. Returns whether any
        ' line was written. Exceptions are swallowed, so a failure part way through keeps the
        ' lines already appended.
        Dim itemFound As Boolean = False
        Try

            If p_Menu Is Nothing Then
                Return itemFound
            End If
            ' A standalone call starts its own buffer with the form's prefix and copies the result
            ' to the clipboard at the end. When called during a control walk with False, it
            ' appends to the current buffer and uses the prefix of the container being walked.
            If p_MakeNewStringBuilder Then
                m_StringBuilder = New StringBuilder
                m_SharedResourceTablePrefix = FormLocalizer.ResourceTablePrefix(Me)
            End If

            For Each item As DevExpress.Utils.Menu.DXMenuItem In p_Menu.Items
                Dim subMenu As DevExpress.Utils.Menu.DXSubMenuItem = TryCast(item, DevExpress.Utils.Menu.DXSubMenuItem)
                If subMenu Is Nothing Then 'If it can't be cast into a menu item then make it one.
                    m_StringBuilder.Append(m_SharedResourceTablePrefix & p_MenuName & "_MenuItem_" & SuggestedStringKeyFromString(item.Caption) & vbTab & item.Caption & vbCrLf)
                    itemFound = True
                Else
                    m_StringBuilder.Append(m_SharedResourceTablePrefix & p_MenuName & "_SubmenuHeading_" & SuggestedStringKeyFromString(subMenu.Caption) & vbTab & subMenu.Caption & vbCrLf)
                    itemFound = True
                    For Each item1 As DevExpress.Utils.Menu.DXMenuItem In subMenu.Items
                        If Not TypeOf item1 Is DevExpress.Utils.Menu.DXSubMenuItem Then
                            m_StringBuilder.Append(m_SharedResourceTablePrefix & p_MenuName & "_MenuItem_" & SuggestedStringKeyFromString(item1.Caption) & vbTab & item1.Caption & vbCrLf)
                            itemFound = True
                        End If
                    Next
                End If
            Next

            If p_MakeNewStringBuilder Then
                Clipboard.SetText(m_StringBuilder.ToString())
            End If
        Catch e As Exception
            'Nothing to do
        End Try

        Return itemFound
    End Function

    ''' <summary>
    ''' Extracts each distinct user-control type once, under a line of asterisks with the instance
    ''' name, then keeps descending to find nested user controls. A later instance of a type already
    ''' seen ends the walk for that whole subtree, so user controls nested only inside that instance
    ''' are not reached through it.
    ''' </summary>
    Private Sub ExtractFromAllChildUserControls(ByVal p_ParentControl As Control)
        Dim ctrl As Control

        If TypeOf p_ParentControl Is UserControl Then
            If Not m_UserControlTypes.ContainsKey(p_ParentControl.GetType.ToString) Then
                m_UserControlTypes.Add(p_ParentControl.GetType.ToString, p_ParentControl.GetType.ToString)
                m_StringBuilder.Append("********" & p_ParentControl.Name & "************" & vbCrLf)
                ExtractFromFormOrUserControl(p_ParentControl, False)
            Else
                Exit Sub
            End If
        End If

        For Each ctrl In p_ParentControl.Controls
            ExtractFromAllChildUserControls(ctrl)
        Next

    End Sub

    Private Sub ExtractFromFormOrUserControl(ByVal p_Control As Control, ByVal p_ExcludeControlsOnUserControls As Boolean)

        ' Sets the shared prefix for this container before the walk, so every line appended during
        ' the walk carries it.
        m_SharedResourceTablePrefix = FormLocalizer.ResourceTablePrefix(p_Control)
        ExtractControlStringsForLocalizationRecursively(p_Control, p_ExcludeControlsOnUserControls)

    End Sub

    ''' <summary>
    ''' Extracts one control and then recurses into its children. Each line is prefix + control name
    ''' + suffix, then a tab and the text. m_Context must be set, because common strings are read
    ''' from it for every control visited.
    ''' </summary>
    Private Sub ExtractControlStringsForLocalizationRecursively(ByVal p_ParentControl As Control, ByVal p_ExcludeControlsOnUserControls As Boolean)

        ' Placeholder written as the text of template lines where no real text could be found.
        Dim InfoForNewControl As String = "<<Remove this item if you're not using it.>>"

        ' Both skips return before the recursion at the end, so the whole subtree under such a
        ' control is left out.
        If p_ExcludeControlsOnUserControls AndAlso WinFormUtil.IsOnUserControl(p_ParentControl) Then
            Exit Sub  ' don't add strings for user controls because the we'll add them when we process the user control explicitly
        End If
        If WinFormUtil.IsOnDXGrid(p_ParentControl) Then
            Exit Sub  ' don't add strings for controls on the DXGrid because theis a standard control and it is hooking up resource files using custom methods.
        End If

        If TypeOf p_ParentControl Is System.Windows.Forms.Form Then
            Dim frmCaption As String = p_ParentControl.Text
            ' A fixed product-name prefix is removed from the caption before it is written as the
            ' window caption.
            frmCaption = StringUtil.RemoveLeadingString(frmCaption, "@RISK - ")
            m_StringBuilder.Append(m_SharedResourceTablePrefix & "WindowCaption" & vbTab & frmCaption & vbCrLf)
        End If

        If TypeOf p_ParentControl Is DevExpress.XtraEditors.CheckEdit OrElse TypeOf p_ParentControl Is DevExpress.XtraEditors.LabelControl OrElse TypeOf p_ParentControl Is DevExpress.XtraEditors.SimpleButton OrElse TypeOf p_ParentControl Is DevExpress.XtraEditors.GroupControl OrElse TypeOf p_ParentControl Is DevExpress.XtraTab.XtraTabPage Then
            If Not String.IsNullOrWhiteSpace(p_ParentControl.Text) Then
                'This control's text need localizing
                'the strip out the common strings that are already available
                If Not String.Compare(p_ParentControl.Text, Localization.CommonString(CommonString.OK, Language.English), True) = 0 OrElse Not String.Compare(p_ParentControl.Name, "DXButtonOK", True) = 0 Then
                    ' Text equal to the English OK is skipped only on the control named
                    ' DXButtonOK. Text equal to the English Cancel or Abort is skipped on any
                    ' control.
                    If Not String.Compare(p_ParentControl.Text, Localization.CommonString(CommonString.Cancel, Language.English), True) = 0 AndAlso Not String.Compare(p_ParentControl.Text, Localization.CommonString(CommonString.Abort, Language.English), True) = 0 Then
                        m_StringBuilder.Append(m_SharedResourceTablePrefix & p_ParentControl.Name & "_Text" & vbTab & p_ParentControl.Text & vbCrLf)
                    End If
                End If
            End If
        End If

        ' Tooltips equal to any of these common texts are not written; the list is built again for
        ' every control visited.
        Dim commonTextList As New List(Of String)
        commonTextList.Add(m_Context.CommonString(CommonString.ToolTip, Nothing, Nothing, Nothing))
        commonTextList.Add("Settings/Actions")
        commonTextList.Add(m_Context.CommonString(CommonString.Export, Nothing, Nothing, Nothing))

        'Update all tooltips to common phrases and remove duplicates. address the fact that tooltips are right now our of sync.  We should look into being able to set tooltip defaults again
        If TypeOf p_ParentControl Is DevExpress.XtraEditors.BaseControl Then 'Many things have tooltips
            Dim b As DevExpress.XtraEditors.BaseControl = DirectCast(p_ParentControl, DevExpress.XtraEditors.BaseControl)
            If Not String.IsNullOrWhiteSpace(b.ToolTip) AndAlso Not commonTextList.Contains(b.ToolTip) Then
                m_StringBuilder.Append(m_SharedResourceTablePrefix & b.Name & "_ToolTip" & vbTab & b.ToolTip & vbCrLf)
            End If
        End If

        ' These properties are looked up by name through reflection, so any control type that
        ' exposes a ButtonToolTip or TextEditToolTip string is included, whatever its base class.
        Dim bprop As PropertyInfo = p_ParentControl.GetType.GetProperty("ButtonToolTip")
        If bprop IsNot Nothing Then 'Dropdown buttons have this
            Dim t As String = bprop.GetValue(p_ParentControl, Nothing)
            If Not String.IsNullOrWhiteSpace(t) AndAlso Not commonTextList.Contains(t) Then
                m_StringBuilder.Append(m_SharedResourceTablePrefix & p_ParentControl.Name & "_ButtonToolTip" & vbTab & t & vbCrLf)
            End If
        End If

        Dim tprop As PropertyInfo = p_ParentControl.GetType.GetProperty("TextEditToolTip")
        If tprop IsNot Nothing Then 'UserControlselect list,multi-select etc. have this
            Dim t As String = tprop.GetValue(p_ParentControl, Nothing)
            If Not String.IsNullOrWhiteSpace(t) AndAlso Not commonTextList.Contains(t) Then
                m_StringBuilder.Append(m_SharedResourceTablePrefix & p_ParentControl.Name & "_TextEditToolTip" & vbTab & t & vbCrLf)
            End If
        End If

        'special case user controls
        Dim manager As Object = Nothing
        Try
            ' A control without a callable Manager method, or one whose call throws, leaves
            ' manager Nothing.
            manager = CallByName(p_ParentControl, "Manager", CallType.Method) 'user control can have this
        Catch
        End Try
        ' DefaultValidationName is read reflectively from whatever object Manager returned; blank
        ' names are not written.
        If manager IsNot Nothing Then
            Dim validationNameProp As PropertyInfo = manager.GetType.GetProperty("DefaultValidationName")
            If validationNameProp IsNot Nothing Then
                Dim n As String = validationNameProp.GetValue(manager, Nothing)
                If Not String.IsNullOrWhiteSpace(n) Then
                    m_StringBuilder.Append(m_SharedResourceTablePrefix & p_ParentControl.Name & "_ValidationName" & vbTab & n & vbCrLf)
                End If
            End If
        End If

        If TypeOf p_ParentControl Is DevExpress.XtraEditors.DropDownButton Then
            Dim button As DevExpress.XtraEditors.DropDownButton = DirectCast(p_ParentControl, DevExpress.XtraEditors.DropDownButton)
            ' Menu lines go into the same buffer with the current prefix because False is passed.
            ' If no item was written, two template lines with the placeholder stand in for the
            ' heading and item keys.
            Dim gotMenu As Boolean = ExtractMenuStrings(button, False)
            If Not gotMenu Then
                m_StringBuilder.Append(m_SharedResourceTablePrefix & p_ParentControl.Name & "_SubmenuHeading_" & vbTab & InfoForNewControl & vbCrLf)
                m_StringBuilder.Append(m_SharedResourceTablePrefix & p_ParentControl.Name & "_MenuItem_" & vbTab & InfoForNewControl & vbCrLf)
            End If
        End If


        'Add ComboEdit localizations if non numbers
        If TypeOf p_ParentControl Is DevExpress.XtraEditors.ComboBoxEdit Then
            Dim combo As DevExpress.XtraEditors.ComboBoxEdit = DirectCast(p_ParentControl, DevExpress.XtraEditors.ComboBoxEdit)
            ' If any item is numeric once '%' is dropped ("50%" reads as 50), the combo counts as
            ' numeric and none of its items are written.
            Dim gotNumbers As Boolean = False
            For Each item As Object In combo.Properties.Items
                If IsNumeric(item.ToString.Replace("%", "")) Then
                    'the drop down has numeric options
                    gotNumbers = True
                    Exit For
                End If
            Next
            If Not gotNumbers Then
                For Each item As Object In combo.Properties.Items
                    m_StringBuilder.Append(m_SharedResourceTablePrefix & combo.Name & "_ComboItem_" & SuggestedStringKeyFromString(item.ToString) & vbTab & item.ToString & vbCrLf)
                Next
            End If
        End If

        If TypeOf p_ParentControl Is DevExpress.XtraEditors.RadioGroup Then 'Radio buttons
            Dim radioGrp As DevExpress.XtraEditors.RadioGroup = DirectCast(p_ParentControl, DevExpress.XtraEditors.RadioGroup)
            For Each itm As DevExpress.XtraEditors.Controls.RadioGroupItem In radioGrp.Properties.Items
                If Not String.IsNullOrWhiteSpace(itm.ToString) Then
                    m_StringBuilder.Append(m_SharedResourceTablePrefix & p_ParentControl.Name & "_RadioItem_" & SuggestedStringKeyFromString(itm.ToString) & vbTab & itm.ToString & vbCrLf)
                End If
            Next
        End If

        If TypeOf p_ParentControl Is DevExpress.XtraGrid.GridControl Then
            Dim MasterGrid As DevExpress.XtraGrid.GridControl = DirectCast(p_ParentControl, DevExpress.XtraGrid.GridControl)
            ' Column captions are read only from a GridView main view; any other kind of view gets
            ' a single template line. The row and section header templates are written in every
            ' case.
            Dim gridView As DevExpress.XtraGrid.Views.Grid.GridView = TryCast(MasterGrid.MainView, DevExpress.XtraGrid.Views.Grid.GridView)
            If gridView Is Nothing Then
                m_StringBuilder.Append(m_SharedResourceTablePrefix & p_ParentControl.Name & "_ColumnHeader_" & vbTab & InfoForNewControl & vbCrLf)
            Else
                For Each col As DevExpress.XtraGrid.Columns.GridColumn In gridView.Columns
                    If Not String.IsNullOrWhiteSpace(col.Caption) Then
                        m_StringBuilder.Append(m_SharedResourceTablePrefix & p_ParentControl.Name & "_ColumnHeader_" & SuggestedStringKeyFromString(col.Caption) & vbTab & col.Caption & vbCrLf)
                    End If
                Next
            End If
            m_StringBuilder.Append(m_SharedResourceTablePrefix & p_ParentControl.Name & "_RowHeader_" & vbTab & InfoForNewControl & vbCrLf)
            m_StringBuilder.Append(m_SharedResourceTablePrefix & p_ParentControl.Name & "_SectionHeader_" & vbTab & InfoForNewControl & vbCrLf)

            ' Editor buttons and combo items in the grid's repository get generic placeholder
            ' control names in their keys. Combo items are filtered one by one, dropping only
            ' those that are numeric.
            For Each i As DevExpress.XtraEditors.Repository.RepositoryItem In MasterGrid.RepositoryItems
                Dim rb As DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit = TryCast(i, DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit)
                If rb IsNot Nothing Then
                    For Each bu As DevExpress.XtraEditors.Controls.EditorButton In rb.Buttons
                        If Not String.IsNullOrWhiteSpace(bu.ToolTip) Then
                            m_StringBuilder.Append(m_SharedResourceTablePrefix & "ReplaceWithNameOfGridButton" & "_ToolTip" & vbTab & bu.ToolTip & vbCrLf)
                        End If
                    Next
                End If
                Dim rc As DevExpress.XtraEditors.Repository.RepositoryItemComboBox = TryCast(i, DevExpress.XtraEditors.Repository.RepositoryItemComboBox)
                If rc IsNot Nothing Then
                    For Each itm As Object In rc.Items
                        If Not String.IsNullOrWhiteSpace(itm.ToString) Then
                            If Not IsNumeric(itm.ToString.Replace("%", "")) Then
                                m_StringBuilder.Append(m_SharedResourceTablePrefix & "ReplaceWithNameOfGridCombo" & "_ComboItem_" & SuggestedStringKeyFromString(itm.ToString) & vbTab & itm.ToString & vbCrLf)
                            End If
                        End If
                    Next
                End If
            Next
        End If

        If TypeOf p_ParentControl Is DevExpress.XtraVerticalGrid.VGridControl Then
            Dim Vgrid As DevExpress.XtraVerticalGrid.VGridControl = DirectCast(p_ParentControl, DevExpress.XtraVerticalGrid.VGridControl)

            ' Top-level rows are handed to ExtractVerticalRowsHeader, which also covers all of
            ' their child rows.
            For Each rw As DevExpress.XtraVerticalGrid.Rows.BaseRow In Vgrid.Rows
                ExtractVerticalRowsHeader(p_ParentControl, rw)
            Next

            For Each i As DevExpress.XtraEditors.Repository.RepositoryItem In Vgrid.RepositoryItems
                Dim rb As DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit = TryCast(i, DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit)
                If rb IsNot Nothing Then
                    For Each bu As DevExpress.XtraEditors.Controls.EditorButton In rb.Buttons
                        If Not String.IsNullOrWhiteSpace(bu.ToolTip) Then
                            m_StringBuilder.Append(m_SharedResourceTablePrefix & "ReplaceWithNameOfGridButton" & "_ToolTip" & vbTab & bu.ToolTip & vbCrLf)
                        End If
                    Next
                End If
                Dim rc As DevExpress.XtraEditors.Repository.RepositoryItemComboBox = TryCast(i, DevExpress.XtraEditors.Repository.RepositoryItemComboBox)
                If rc IsNot Nothing Then
                    For Each itm As Object In rc.Items
                        If Not String.IsNullOrWhiteSpace(itm.ToString) Then
                            If Not IsNumeric(itm.ToString.Replace("%", "")) Then
                                m_StringBuilder.Append(m_SharedResourceTablePrefix & "ReplaceWithNameOfGridCombo" & "_ComboItem_" & SuggestedStringKeyFromString(itm.ToString) & vbTab & itm.ToString & vbCrLf)
                            End If
                        End If
                    Next
                End If
            Next
        End If

        If TypeOf p_ParentControl Is PalGroupControl Then ' User Group controls
            Dim pgc As PalGroupControl = DirectCast(p_ParentControl, PalGroupControl)
            If Not String.IsNullOrWhiteSpace(pgc.ShowWarningTooltip.Title) Then
                m_StringBuilder.Append(m_SharedResourceTablePrefix & pgc.Name & "_GroupWarningToolTipTitle" & vbTab & pgc.ShowWarningTooltip.Title & vbCrLf)
            End If
            If Not String.IsNullOrWhiteSpace(pgc.ShowWarningTooltip.Text) Then
                m_StringBuilder.Append(m_SharedResourceTablePrefix & pgc.Name & "_GroupWarningToolTip" & vbTab & pgc.ShowWarningTooltip.Text & vbCrLf)
            End If
        End If

        'DevX control null text props
        If TypeOf p_ParentControl Is DevExpress.XtraEditors.TextEdit Then
            ' TextEdit covers derived editors such as ComboBoxEdit too, so a combo can produce
            ' both item lines and a prompt line.
            Dim textEditControl As DevExpress.XtraEditors.TextEdit = DirectCast(p_ParentControl, DevExpress.XtraEditors.TextEdit)
            If Not String.IsNullOrWhiteSpace(textEditControl?.Properties?.NullValuePrompt) Then
                m_StringBuilder.Append(m_SharedResourceTablePrefix & textEditControl.Name & "_NullValuePrompt" & vbTab & textEditControl.Properties.NullValuePrompt & vbCrLf)
            End If
        End If

        ' Children are walked in collection order, so lines follow the Controls collections rather
        ' than screen position.
        For Each ctrl As Control In p_ParentControl.Controls
            ExtractControlStringsForLocalizationRecursively(ctrl, p_ExcludeControlsOnUserControls)
        Next
    End Sub
    ''' <summary>
    ''' Walks depth-first over a vertical grid row and all of its descendants. Every key uses the
    ''' grid control's name, so rows at different depths with the same caption produce the same key.
    ''' </summary>
    Public Sub ExtractVerticalRowsHeader(ByVal p_ParentControl As Control, ByVal oneRow As DevExpress.XtraVerticalGrid.Rows.BaseRow)
        If Not String.IsNullOrEmpty(oneRow.Properties.Caption) Then
            m_StringBuilder.Append(m_SharedResourceTablePrefix & p_ParentControl.Name & "_RowHeader_" & SuggestedStringKeyFromString(oneRow.Properties.Caption) & vbTab & oneRow.Properties.Caption & vbCrLf)
        End If

        For Each child As DevExpress.XtraVerticalGrid.Rows.BaseRow In oneRow.ChildRows
            ExtractVerticalRowsHeader(p_ParentControl, child)

        Next

    End Sub

    ''' <summary>
    ''' Builds a key suffix from display text by removing only spaces and ampersands; other
    ''' punctuation stays, so "Save &amp;As..." gives "SaveAs...".
    ''' </summary>
    Private Function SuggestedStringKeyFromString(ByVal s As String) As String
        Dim result As String
        result = s.Replace(" ", "")
        result = result.Replace("&", "")
        Return result
    End Function

#End Region


    ''' <summary>
    ''' Make possible biug reports to show the information based on elemes that are not visible to normal users.
    ''' Call this fram a developer only menu or button so that it is not discoverable in a production mode
    ''' </summary>
    Protected Sub DisplayDeveloperInformation()
        ' Gathers the form's namespace-qualified name, outer and client size, location and cached
        ' DPI factor into one message shown through the context, so the context must be set.
        Dim msg As String = "Form Developer Information:" & vbCrLf

        msg &= "Name = " & Me.GetType.Namespace & "." & Me.Name & vbCrLf
        msg &= "Size = " & Me.Size.ToString & vbCrLf
        msg &= "ClientSize = " & Me.ClientSize.ToString & vbCrLf
        msg &= "Location = " & Me.Location.ToString & vbCrLf
        msg &= "DPIScaleFactor = " & Me.DPIScaleFactor & vbCrLf
        m_Context.DisplayFormMessage(Me, msg, Nothing)
    End Sub

#Region "Overlaid Mask Control"

    Public Sub DisplayPopupMask(ByVal callbackFunc As PopupMaskControlClickCallback)

        ' Replaces any earlier callback; only the most recent one runs when the mask is clicked.
        m_MaskControlClickCallback = callbackFunc

        CreateMaskControl()

    End Sub

    Public Sub HidePopupMask()

        ' Only hides the mask; the control and its click handler stay attached for reuse.
        If m_MaskControl IsNot Nothing Then
            m_MaskControl.Visible = False
        End If

    End Sub

    Private Sub CreateMaskControl()

        ' On first use the mask is added to the form and sized to the form's outer width and
        ' height from the client origin, and its click handler is attached once. Later calls only
        ' make it visible again, so it keeps the size taken when it was created.
        If m_MaskControl Is Nothing Then
            'make a new one
            m_MaskControl = New PalTransparentControl

            Me.Controls.Add(m_MaskControl)

            Dim bounds As Rectangle = Me.Bounds
            m_MaskControl.SetBounds(0, 0, bounds.Width, bounds.Height, BoundsSpecified.All)

            AddHandler m_MaskControl.MouseClick, AddressOf m_MaskControl_MouseClick
        Else
            m_MaskControl.Visible = True
        End If

        ' Puts the mask above every other control so it receives the clicks.
        m_MaskControl.BringToFront()

    End Sub

    Private Sub m_MaskControl_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)

        ' The mask is hidden before the callback runs, so the callback may show it again if it
        ' needs to.
        Me.HidePopupMask()
        Me.m_MaskControlClickCallback.Invoke(sender, e)

    End Sub
#End Region

#Region "Excel Interaction"
    Public Property ExcelParentHwnd As IntPtr
        Get
            Return m_ExcelParentHwnd
        End Get
        Set(value As IntPtr)
            m_ExcelParentHwnd = value
        End Set
    End Property

    Public Overloads Function ShowDialogParentedToExcelWindow(ByVal p_ExcelHwnd As IntPtr) As DialogResult

        ' The handle is stored before showing, so the VisibleChanged handler parents the form
        ' under it as the form appears; the handle is also wrapped as the dialog owner. The call
        ' is logged only when a context exists.
        m_ExcelParentHwnd = p_ExcelHwnd

        If m_Context IsNot Nothing Then
            m_Context.DebugLog.WriteText("ShowDialogParentedToExcelWindow: ExcelHwnd = " & p_ExcelHwnd.ToString, False)
        End If
        Return MyBase.ShowDialog(New HwndWrapper(p_ExcelHwnd))

    End Function

    Private Sub GalvatorForm_VisibleChanged(sender As Object, e As EventArgs) Handles Me.VisibleChanged

        ' Does nothing unless a host handle has been set, either here or through ExcelParentHwnd.
        If m_ExcelParentHwnd = IntPtr.Zero Then
            Exit Sub
        End If

        ' On showing, the form's window is parented under the host. On hiding, the host is brought
        ' to the foreground first, and the form is then detached by passing IntPtr.Zero.
        If Me.Visible Then
            WindowAPI.ChangeParent(Me.Handle, m_ExcelParentHwnd)
        Else
            WindowAPI.SetForegroundWindow(m_ExcelParentHwnd, False)
            WindowAPI.ChangeParent(Me.Handle, IntPtr.Zero)
        End If

    End Sub

#End Region

    Protected Sub AddLicensingNoteToTabPage(p_TabPage As DevExpress.XtraTab.XtraTabPage)
        Try
            ' The tooltip text comes from the context and the title from the tab caption with
            ' ampersands removed, so "&Data" gives "Data". Any exception, such as when no context
            ' is set, is swallowed.
            p_TabPage.Tooltip = m_Context.CommonString(CommonString.LicensingTooltip, Nothing, Nothing, Nothing)
            p_TabPage.TooltipTitle = Replace(p_TabPage.Text, "&", "")
        Catch ex As Exception
        End Try
    End Sub

End Class
