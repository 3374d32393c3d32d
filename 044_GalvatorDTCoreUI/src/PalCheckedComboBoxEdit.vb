' Extends the DevExpress checked combo box so the number of checked items can be bounded and the
' edit text lists only counted items. Each time the popup opens, the first popup button gets a
' localized OK text and ItemChecking is hooked on the inner list. That handler cancels unchecking
' when the count already equals MinItemsChecked, and cancels checking when it equals
' MaxItemsChecked. IsValidCheckedItem decides which items count, for both the limits and the
' display text. The constructor fixes the popup's look and sets both limits to -1, which no count
' can equal, so no limit applies by default.
Imports System.ComponentModel
Imports System.Diagnostics.CodeAnalysis

<SuppressMessage("Microsoft.Naming", "CA1726:Remove the reference to 'Edit' in 'PalCheckedComboBoxEdit'and change the name to match the new name of the base class.")> _
<ToolboxItem(True)> _
Public Class PalCheckedComboBoxEdit
  Inherits DevExpress.XtraEditors.CheckedComboBoxEdit

#Region " Public Interface "

  ''' <summary>
  ''' Stays Nothing at design time because the constructor exits before creating it.
  ''' </summary>
  <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
Public ReadOnly Property Manager() As DisplayTextManager
    Get
      Return m_Manager
    End Get
  End Property

  Public Property MinItemsChecked As Integer

  Public Property MaxItemsChecked As Integer

  Public Property AllowDisabledCheckedItems As Boolean


#End Region

#Region " Private Member Data "
  Private m_Manager As DisplayTextManager
#End Region

#Region " Private Interface "

  Sub New()

    ' This call is required by the Windows Form Designer.
    InitializeComponent()

    'License mangement
    If LicenseManager.UsageMode = LicenseUsageMode.Designtime _
        Or Me.DesignMode Then Exit Sub

    m_Manager = New DisplayTextManager(Me.Properties)

    ' A count is never negative, so -1 disables each limit.
    Me.MinItemsChecked = -1
    Me.MaxItemsChecked = -1

    ' Remove select deselect all links from the popup
    Me.Properties.SelectAllItemVisible = False

    Me.Properties.ShowToolTipForTrimmedText = DevExpress.Utils.DefaultBoolean.True

    ' Disable resize for PopupContainerEdit
    CType(Me.Properties, DevExpress.XtraEditors.Repository.RepositoryItemPopupContainerEdit).PopupSizeable = False

    ' Turn on popup shadow
    CType(Me.Properties, DevExpress.XtraEditors.Repository.RepositoryItemPopupBase).ShowPopupShadow = True

    Me.Properties.ShowButtons = False
    CType(Me.Properties, DevExpress.XtraEditors.Repository.RepositoryItemPopupContainerEdit).ShowPopupCloseButton = False

    ' Conserved previous suppress click functionalaity, must be property setting now.
    CType(Me.Properties, DevExpress.XtraEditors.Repository.RepositoryItemPopupBase).SuppressMouseEventOnOuterMouseClick = True

  End Sub

  Private Sub PalCheckedComboBoxEdit_Popup(sender As Object, e As EventArgs) Handles Me.Popup
    ' Dev Express Build 21.2.3 SimpleButton with name "btnReset" replaced with Simple Button with empty content.
    Dim popupControl As Control = TryCast(CType(TryCast(sender, DevExpress.XtraEditors.CheckedComboBoxEdit), DevExpress.Utils.Win.IPopupControl).PopupWindow, DevExpress.XtraEditors.Popup.PopupContainerForm)

    ' The popup's first child is the button that gets the localized OK text, but only when the
    ' control sits on a GalvatorForm.
    Dim simpleButton As DevExpress.XtraEditors.SimpleButton = TryCast(popupControl.Controls(0), DevExpress.XtraEditors.SimpleButton)
    ' The OK text is looked up through the form's Context, which only a GalvatorForm provides.
    Dim parentForm As Form = Me.FindForm()
    If simpleButton IsNot Nothing AndAlso TypeOf parentForm Is GalvatorForm Then
      simpleButton.Text = CType(parentForm, GalvatorForm).Context.CommonString(CommonString.OK, Nothing, Nothing, Nothing)
    End If

    ' The list is expected as the first child of the popup's fourth control; if that child is not
    ' a CheckedListBoxControl, no limit handlers are attached.
    Dim list As DevExpress.XtraEditors.CheckedListBoxControl = TryCast(popupControl.Controls(3).Controls(0), DevExpress.XtraEditors.CheckedListBoxControl)
    If list IsNot Nothing Then
      ' Removing before adding keeps repeated popups from attaching the same handlers more than
      ' once.
      RemoveHandler list.ItemChecking, AddressOf listBox_ItemChecking
      RemoveHandler list.ItemCheck, AddressOf listBox_ItemCheck
      AddHandler list.ItemChecking, AddressOf listBox_ItemChecking
      AddHandler list.ItemCheck, AddressOf listBox_ItemCheck
    End If
  End Sub

  Private Sub PalCheckedComboBoxEdit_CustomDisplayText(sender As Object, e As DevExpress.XtraEditors.Controls.CustomDisplayTextEventArgs) Handles Me.CustomDisplayText
    Dim combo As DevExpress.XtraEditors.CheckedComboBoxEdit = TryCast(sender, DevExpress.XtraEditors.CheckedComboBoxEdit)
    Dim displayText As String = ""
    ' Example: with A and C checked, B checked but disabled, and separator ',', the text is "A,
    ' C". With AllowDisabledCheckedItems set, it becomes "A, B, C".
    For Each item As DevExpress.XtraEditors.Controls.CheckedListBoxItem In combo.Properties.Items
      If IsValidCheckedItem(item) Then
        ' The first counted item gets no leading separator.
        Dim separatorSpace As String = If(displayText = "", "", Me.Properties.SeparatorChar + " ")
        displayText += separatorSpace + item.Description
      End If
    Next
    e.DisplayText = displayText
  End Sub

  Private Sub PalCheckedComboBoxEdit_KeyPress(sender As Object, e As KeyPressEventArgs) Handles Me.KeyPress
    ' 093819 - Add the ability to popup the list of items just by pressing the space bar.
    If e.KeyChar = " "c Then
      Dim combo As DevExpress.XtraEditors.CheckedComboBoxEdit = TryCast(sender, DevExpress.XtraEditors.CheckedComboBoxEdit)
      If Not combo.IsPopupOpen Then
        combo.ShowPopup()
        e.Handled = True
      End If
    End If
  End Sub


  Private Sub listBox_ItemCheck(sender As Object, e As DevExpress.XtraEditors.Controls.ItemCheckEventArgs)
  End Sub

  Private Sub listBox_ItemChecking(sender As Object, e As DevExpress.XtraEditors.Controls.ItemCheckingEventArgs)
    Dim listBox As DevExpress.XtraEditors.CheckedListBoxControl = TryCast(sender, DevExpress.XtraEditors.CheckedListBoxControl)

    ' The count is taken before the pending change applies, so it reflects the current state.
    Dim checkedCount As Integer
    For Each item As DevExpress.XtraEditors.Controls.CheckedListBoxItem In listBox.Items
      If IsValidCheckedItem(item) Then
        checkedCount += 1
      End If
    Next

    ' Only an exact match blocks. Example: with MinItemsChecked = 1 and one counted item checked,
    ' unchecking it is cancelled; with MaxItemsChecked = 2 and two checked, checking a third is
    ' cancelled.
    If checkedCount = MinItemsChecked And e.NewValue = CheckState.Unchecked Then
      e.Cancel = True
    ElseIf checkedCount = MaxItemsChecked And e.NewValue = CheckState.Checked Then
      e.Cancel = True
    End If
  End Sub

  ''' <summary>
  ''' Shared by the display text and the limit checks, so both always count the same items.
  ''' </summary>
  Private Function IsValidCheckedItem(ByVal item As DevExpress.XtraEditors.Controls.CheckedListBoxItem) As Boolean
    If AllowDisabledCheckedItems Then
      Return item.CheckState = CheckState.Checked
    Else
      Return item.Enabled AndAlso item.CheckState = CheckState.Checked
    End If
  End Function

#End Region

End Class
