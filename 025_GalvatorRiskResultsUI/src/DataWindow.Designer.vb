<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class DataWindow

    Private Sub InitializeComponent()
        Me.DXGridData = New DevExpress.XtraGrid.GridControl()
        Me.DXGridViewData = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.DXCheckIterationStep = New DevExpress.XtraEditors.CheckEdit()
        Me.DXLabelNote = New DevExpress.XtraEditors.LabelControl()
        Me.DXGridData.MainView = Me.DXGridViewData
        Me.DXGridData.Name = "DXGridData"
        Me.DXGridData.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DXGridViewData.GridControl = Me.DXGridData
        Me.DXGridViewData.Name = "DXGridViewData"
        Me.DXGridViewData.OptionsView.ShowGroupPanel = False
        Me.DXCheckIterationStep.Name = "DXCheckIterationStep"
        Me.DXCheckIterationStep.Text = "Iteration step mode"
        Me.DXCheckIterationStep.Dock = System.Windows.Forms.DockStyle.Top
        Me.DXLabelNote.Name = "DXLabelNote"
        Me.DXLabelNote.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.DXPanelMain.Controls.Add(Me.DXGridData)
        Me.DXPanelMain.Controls.Add(Me.DXLabelNote)
        Me.DXPanelMain.Controls.Add(Me.DXCheckIterationStep)
        Me.ClientSize = New System.Drawing.Size(800, 500)
        Me.DXPanelRoot.Size = Me.ClientSize
        Me.DXPanelMain.Size = New System.Drawing.Size(Me.ClientSize.Width - 10, Me.ClientSize.Height - 40)
        Me.DXPanelBottom.SetBounds(5, Me.ClientSize.Height - 29, Me.ClientSize.Width - 10, 24)
        Me.Name = "DataWindow"
    End Sub

    Friend WithEvents DXGridData As DevExpress.XtraGrid.GridControl
    Friend WithEvents DXGridViewData As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents DXCheckIterationStep As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents DXLabelNote As DevExpress.XtraEditors.LabelControl
End Class
