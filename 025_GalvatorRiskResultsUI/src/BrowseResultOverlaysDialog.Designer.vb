<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class BrowseResultOverlaysDialog

    Private Sub InitializeComponent()
        Me.DXListCurves = New DevExpress.XtraEditors.ListBoxControl()
        Me.DXPanelButtons = New DevExpress.XtraEditors.PanelControl()
        Me.DXButtonAddOutput = New DevExpress.XtraEditors.SimpleButton()
        Me.DXButtonAddInput = New DevExpress.XtraEditors.SimpleButton()
        Me.DXButtonAddTheoInput = New DevExpress.XtraEditors.SimpleButton()
        Me.DXButtonRemove = New DevExpress.XtraEditors.SimpleButton()
        Me.DXListCurves.Name = "DXListCurves"
        Me.DXListCurves.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DXPanelButtons.Name = "DXPanelButtons"
        Me.DXPanelButtons.Dock = System.Windows.Forms.DockStyle.Right
        Me.DXPanelButtons.Width = 150
        Dim l_Top As Integer = 4
        For Each l_Button In {Me.DXButtonAddOutput, Me.DXButtonAddInput, Me.DXButtonAddTheoInput, Me.DXButtonRemove}
            l_Button.SetBounds(6, l_Top, 138, 24)
            l_Top += 30
            Me.DXPanelButtons.Controls.Add(l_Button)
        Next
        Me.DXButtonAddOutput.Name = "DXButtonAddOutput"
        Me.DXButtonAddOutput.Text = "Add Output..."
        Me.DXButtonAddInput.Name = "DXButtonAddInput"
        Me.DXButtonAddInput.Text = "Add Input..."
        Me.DXButtonAddTheoInput.Name = "DXButtonAddTheoInput"
        Me.DXButtonAddTheoInput.Text = "Add Theoretical Input..."
        Me.DXButtonRemove.Name = "DXButtonRemove"
        Me.DXButtonRemove.Text = "Remove"
        Me.DXPanelMain.Controls.Add(Me.DXListCurves)
        Me.DXPanelMain.Controls.Add(Me.DXPanelButtons)
        Me.ClientSize = New System.Drawing.Size(520, 320)
        Me.DXPanelRoot.Size = Me.ClientSize
        Me.DXPanelMain.Size = New System.Drawing.Size(Me.ClientSize.Width - 10, Me.ClientSize.Height - 39)
        Me.DXPanelBottom.SetBounds(5, Me.ClientSize.Height - 29, Me.ClientSize.Width - 10, 24)
        Me.Name = "BrowseResultOverlaysDialog"
    End Sub

    Friend WithEvents DXListCurves As DevExpress.XtraEditors.ListBoxControl
    Friend WithEvents DXPanelButtons As DevExpress.XtraEditors.PanelControl
    Friend WithEvents DXButtonAddOutput As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents DXButtonAddInput As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents DXButtonAddTheoInput As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents DXButtonRemove As DevExpress.XtraEditors.SimpleButton
End Class
