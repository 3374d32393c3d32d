''' <summary>
''' Lists the caller's items and lets the user move them up and down. On OK the new order is
''' returned as the items' original indexes.
''' </summary>
Public Class ReorderItemsDialog
    Inherits GalvatorDialog
    Implements IReorderItemsDialog

    Private m_ParentForm As Form
    Private m_Position As FormPosition
    ' Original index of each item, in the order now shown.
    Private m_Order As New List(Of Integer)
    ''' <summary>
    ''' The caller's list, indexed by original index; it is never reordered, so m_Order maps each
    ''' shown row back to its text.
    ''' </summary>
    Private m_Items As List(Of String)

    Private WithEvents DXListItems As New DevExpress.XtraEditors.ListBoxControl()
    Private WithEvents DXButtonUp As New DevExpress.XtraEditors.SimpleButton()
    Private WithEvents DXButtonDown As New DevExpress.XtraEditors.SimpleButton()

    Friend Sub New(p_Context As WinFormsProductContext, p_ItemsToOrder As List(Of String), Optional p_ParentForm As Form = Nothing, Optional p_Position As FormPosition = Nothing)
        MyBase.New(p_Context)
        MyBase.HelpButtonVisible = False
        m_ParentForm = p_ParentForm
        m_Position = p_Position
        m_Items = p_ItemsToOrder

        Dim l_Buttons As New FlowLayoutPanel() With {.Dock = DockStyle.Right, .FlowDirection = FlowDirection.TopDown, .AutoSize = True}
        DXButtonUp.Name = "DXButtonUp"
        DXButtonUp.Text = "Move Up"
        DXButtonDown.Name = "DXButtonDown"
        DXButtonDown.Text = "Move Down"
        l_Buttons.Controls.Add(DXButtonUp)
        l_Buttons.Controls.Add(DXButtonDown)
        DXListItems.Name = "DXListItems"
        DXListItems.Dock = DockStyle.Fill
        DXPanelMain.Controls.Add(DXListItems)
        DXPanelMain.Controls.Add(l_Buttons)
        Me.Size = New Size(400, 350)

        ' The order starts as the identity, 0 to Count-1, so an unchanged OK returns [0,1,2,...].
        For i As Integer = 0 To p_ItemsToOrder.Count - 1
            m_Order.Add(i)
            DXListItems.Items.Add(p_ItemsToOrder(i))
        Next
        If DXListItems.ItemCount > 0 Then DXListItems.SelectedIndex = 0
        UpdateButtons()
    End Sub

    ''' <summary>
    ''' On a result other than OK, p_NewOrder is left as the caller passed it; on OK it gets a copy
    ''' of m_Order, not the live list.
    ''' </summary>
    Public Function DisplayDialog(ByRef p_NewOrder As List(Of Integer)) As Boolean Implements IReorderItemsDialog.DisplayDialog
        If Me.Context.DisplayModalDialog(Me, m_ParentForm, m_Position) <> DialogResult.OK Then Return False
        p_NewOrder = New List(Of Integer)(m_Order)
        Return True
    End Function

    ''' <summary>
    ''' Swaps the selected item with its neighbour p_Offset places away; the selection follows it.
    ''' </summary>
    Private Sub MoveSelected(p_Offset As Integer)
        Dim l_From As Integer = DXListItems.SelectedIndex
        Dim l_To As Integer = l_From + p_Offset
        ' The selection and its target must both be inside the list; an empty list, no selection,
        ' or moving past either end does nothing.
        If l_From < 0 OrElse l_To < 0 OrElse l_To >= m_Order.Count Then Return
        ' For items A,B,C with the bottom row selected and Up pressed, l_From=2 and l_To=1, so
        ' m_Order goes from [0,1,2] to [0,2,1] and the rows read A,C,B.
        Dim l_Index As Integer = m_Order(l_From)
        m_Order(l_From) = m_Order(l_To)
        m_Order(l_To) = l_Index
        ' The two rows are relabelled from m_Items through the swapped indexes rather than swapped
        ' as list items.
        DXListItems.Items(l_From) = m_Items(m_Order(l_From))
        DXListItems.Items(l_To) = m_Items(m_Order(l_To))
        DXListItems.SelectedIndex = l_To
        UpdateButtons()
    End Sub

    Private Sub UpdateButtons()
        ' Up needs a row above the selection; Down needs a selection with a row below it.
        DXButtonUp.Enabled = DXListItems.SelectedIndex > 0
        DXButtonDown.Enabled = DXListItems.SelectedIndex >= 0 AndAlso DXListItems.SelectedIndex < m_Order.Count - 1
    End Sub

    Private Sub DXButtonUp_Click(sender As Object, e As EventArgs) Handles DXButtonUp.Click
        MoveSelected(-1)
    End Sub

    Private Sub DXButtonDown_Click(sender As Object, e As EventArgs) Handles DXButtonDown.Click
        MoveSelected(1)
    End Sub

    Private Sub DXListItems_SelectedIndexChanged(sender As Object, e As EventArgs) Handles DXListItems.SelectedIndexChanged
        UpdateButtons()
    End Sub

    Protected Overrides Sub OnOKClick(ByVal sender As Object, ByVal e As System.EventArgs)
        MyBase.OnOKClick(sender, e)
        ' OK must be set here so DisplayModalDialog returns OK and DisplayDialog hands back the
        ' order.
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
    End Sub

End Class
