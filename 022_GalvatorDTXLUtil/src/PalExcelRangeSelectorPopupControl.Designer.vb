<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PalExcelRangeSelectorPopupControl
    Inherits DevExpress.XtraEditors.XtraUserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.DXSimpleButtonAdd = New DevExpress.XtraEditors.SimpleButton()
        Me.DXSimpleButtonRemove = New DevExpress.XtraEditors.SimpleButton()
        Me.DXSimpleButtonMoveUp = New DevExpress.XtraEditors.SimpleButton()
        Me.DXSimpleButtonMoveDown = New DevExpress.XtraEditors.SimpleButton()
        Me.DXGridControlRanges = New DevExpress.XtraGrid.GridControl()
        Me.DXRangesGridView = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.PanelControl1 = New DevExpress.XtraEditors.PanelControl()
        Me.PanelControl2 = New DevExpress.XtraEditors.PanelControl()
        CType(Me.DXGridControlRanges, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXRangesGridView, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PanelControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelControl1.SuspendLayout()
        CType(Me.PanelControl2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelControl2.SuspendLayout()
        Me.SuspendLayout()
        '
        'DXSimpleButtonAdd
        '
        Me.DXSimpleButtonAdd.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DXSimpleButtonAdd.Location = New System.Drawing.Point(3, 2)
        Me.DXSimpleButtonAdd.Name = "DXSimpleButtonAdd"
        Me.DXSimpleButtonAdd.Size = New System.Drawing.Size(24, 24)
        Me.DXSimpleButtonAdd.TabIndex = 1
        '
        'DXSimpleButtonRemove
        '
        Me.DXSimpleButtonRemove.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DXSimpleButtonRemove.Location = New System.Drawing.Point(3, 32)
        Me.DXSimpleButtonRemove.Name = "DXSimpleButtonRemove"
        Me.DXSimpleButtonRemove.Size = New System.Drawing.Size(24, 24)
        Me.DXSimpleButtonRemove.TabIndex = 2
        '
        'DXSimpleButtonMoveUp
        '
        Me.DXSimpleButtonMoveUp.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DXSimpleButtonMoveUp.Location = New System.Drawing.Point(3, 62)
        Me.DXSimpleButtonMoveUp.Name = "DXSimpleButtonMoveUp"
        Me.DXSimpleButtonMoveUp.Size = New System.Drawing.Size(24, 24)
        Me.DXSimpleButtonMoveUp.TabIndex = 3
        '
        'DXSimpleButtonMoveDown
        '
        Me.DXSimpleButtonMoveDown.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DXSimpleButtonMoveDown.Location = New System.Drawing.Point(3, 92)
        Me.DXSimpleButtonMoveDown.Name = "DXSimpleButtonMoveDown"
        Me.DXSimpleButtonMoveDown.Size = New System.Drawing.Size(24, 24)
        Me.DXSimpleButtonMoveDown.TabIndex = 4
        '
        'DXGridControlRanges
        '
        Me.DXGridControlRanges.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DXGridControlRanges.Location = New System.Drawing.Point(0, 0)
        Me.DXGridControlRanges.MainView = Me.DXRangesGridView
        Me.DXGridControlRanges.Name = "DXGridControlRanges"
        Me.DXGridControlRanges.Size = New System.Drawing.Size(96, 117)
        Me.DXGridControlRanges.TabIndex = 5
        Me.DXGridControlRanges.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.DXRangesGridView})
        '
        'DXRangesGridView
        '
        Me.DXRangesGridView.GridControl = Me.DXGridControlRanges
        Me.DXRangesGridView.Name = "DXRangesGridView"
        Me.DXRangesGridView.OptionsView.ShowGroupPanel = False
        '
        'PanelControl1
        '
        Me.PanelControl1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PanelControl1.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.PanelControl1.Controls.Add(Me.DXGridControlRanges)
        Me.PanelControl1.Location = New System.Drawing.Point(3, 3)
        Me.PanelControl1.Name = "PanelControl1"
        Me.PanelControl1.Size = New System.Drawing.Size(96, 117)
        Me.PanelControl1.TabIndex = 6
        '
        'PanelControl2
        '
        Me.PanelControl2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PanelControl2.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.PanelControl2.Controls.Add(Me.DXSimpleButtonMoveDown)
        Me.PanelControl2.Controls.Add(Me.DXSimpleButtonAdd)
        Me.PanelControl2.Controls.Add(Me.DXSimpleButtonMoveUp)
        Me.PanelControl2.Controls.Add(Me.DXSimpleButtonRemove)
        Me.PanelControl2.Location = New System.Drawing.Point(102, 3)
        Me.PanelControl2.Name = "PanelControl2"
        Me.PanelControl2.Size = New System.Drawing.Size(30, 117)
        Me.PanelControl2.TabIndex = 7
        '
        'PalExcelRangeSelectorPopupControl
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.PanelControl2)
        Me.Controls.Add(Me.PanelControl1)
        Me.MinimumSize = New System.Drawing.Size(135, 124)
        Me.Name = "PalExcelRangeSelectorPopupControl"
        Me.Size = New System.Drawing.Size(135, 124)
        CType(Me.DXGridControlRanges, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXRangesGridView, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PanelControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelControl1.ResumeLayout(False)
        CType(Me.PanelControl2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelControl2.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents DXSimpleButtonAdd As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents DXSimpleButtonRemove As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents DXSimpleButtonMoveUp As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents DXSimpleButtonMoveDown As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents DXGridControlRanges As DevExpress.XtraGrid.GridControl
    Friend WithEvents DXRangesGridView As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents PanelControl1 As DevExpress.XtraEditors.PanelControl
    Friend WithEvents PanelControl2 As DevExpress.XtraEditors.PanelControl
End Class
