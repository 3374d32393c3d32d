<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class SummaryGraphManagerDialog
    Inherits Galvator.Risk.ResultsUI.BaseResultsDialog

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.TLPanelOuter = New System.Windows.Forms.TableLayoutPanel()
        Me.PalGroupCurves = New Galvator.DT.CoreUI.PalGroupControl()
        Me.DXDropButtonAdd = New DevExpress.XtraEditors.DropDownButton()
        Me.DXButtonMoveDown = New DevExpress.XtraEditors.SimpleButton()
        Me.DXButtonMoveUp = New DevExpress.XtraEditors.SimpleButton()
        Me.DXButtonDelete = New DevExpress.XtraEditors.SimpleButton()
        Me.DXGridCurves = New DevExpress.XtraGrid.GridControl()
        Me.DXGridViewCurves = New DevExpress.XtraGrid.Views.Grid.GridView()
        CType(Me.DXPanelBottom, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXPanelMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelMain.SuspendLayout()
        CType(Me.DXPanelRoot, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelRoot.SuspendLayout()
        Me.TLPanelOuter.SuspendLayout()
        CType(Me.PalGroupCurves, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PalGroupCurves.SuspendLayout()
        CType(Me.DXGridCurves, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXGridViewCurves, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'DXPanelBottom
        '
        Me.DXPanelBottom.Location = New System.Drawing.Point(5, 353)
        Me.DXPanelBottom.Size = New System.Drawing.Size(590, 24)
        Me.DXPanelBottom.TabIndex = 15
        '
        'DXPanelMain
        '
        Me.DXPanelMain.Controls.Add(Me.TLPanelOuter)
        Me.DXPanelMain.Size = New System.Drawing.Size(590, 343)
        Me.DXPanelMain.TabIndex = 2
        '
        'DXPanelRoot
        '
        Me.DXPanelRoot.Size = New System.Drawing.Size(600, 382)
        '
        'TLPanelOuter
        '
        Me.TLPanelOuter.AutoSize = True
        Me.TLPanelOuter.ColumnCount = 1
        Me.TLPanelOuter.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TLPanelOuter.Controls.Add(Me.PalGroupCurves, 0, 0)
        Me.TLPanelOuter.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TLPanelOuter.Location = New System.Drawing.Point(0, 0)
        Me.TLPanelOuter.Name = "TLPanelOuter"
        Me.TLPanelOuter.RowCount = 1
        Me.TLPanelOuter.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TLPanelOuter.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 492.0!))
        Me.TLPanelOuter.Size = New System.Drawing.Size(590, 343)
        Me.TLPanelOuter.TabIndex = 3
        '
        'PalGroupCurves
        '
        Me.PalGroupCurves.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.PalGroupCurves.Controls.Add(Me.DXDropButtonAdd)
        Me.PalGroupCurves.Controls.Add(Me.DXButtonMoveDown)
        Me.PalGroupCurves.Controls.Add(Me.DXButtonMoveUp)
        Me.PalGroupCurves.Controls.Add(Me.DXButtonDelete)
        Me.PalGroupCurves.Controls.Add(Me.DXGridCurves)
        Me.PalGroupCurves.CustomHeaderButtonsLocation = DevExpress.Utils.GroupElementLocation.AfterText
        Me.PalGroupCurves.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PalGroupCurves.Location = New System.Drawing.Point(0, 0)
        Me.PalGroupCurves.Margin = New System.Windows.Forms.Padding(0)
        Me.PalGroupCurves.Name = "PalGroupCurves"
        Me.PalGroupCurves.Padding = New System.Windows.Forms.Padding(0, 0, 0, 10)
        Me.PalGroupCurves.Size = New System.Drawing.Size(590, 343)
        Me.PalGroupCurves.TabIndex = 4
        Me.PalGroupCurves.Text = "Results to Display"
        '
        'DXDropButtonAdd
        '
        Me.DXDropButtonAdd.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DXDropButtonAdd.DropDownArrowStyle = DevExpress.XtraEditors.DropDownArrowStyle.Show
        Me.DXDropButtonAdd.Location = New System.Drawing.Point(561, 25)
        Me.DXDropButtonAdd.Name = "DXDropButtonAdd"
        Me.DXDropButtonAdd.Size = New System.Drawing.Size(24, 24)
        Me.DXDropButtonAdd.TabIndex = 5
        '
        'DXButtonMoveDown
        '
        Me.DXButtonMoveDown.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DXButtonMoveDown.Location = New System.Drawing.Point(561, 115)
        Me.DXButtonMoveDown.Name = "DXButtonMoveDown"
        Me.DXButtonMoveDown.Size = New System.Drawing.Size(24, 24)
        Me.DXButtonMoveDown.TabIndex = 14
        '
        'DXButtonMoveUp
        '
        Me.DXButtonMoveUp.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DXButtonMoveUp.Location = New System.Drawing.Point(561, 85)
        Me.DXButtonMoveUp.Name = "DXButtonMoveUp"
        Me.DXButtonMoveUp.Size = New System.Drawing.Size(24, 24)
        Me.DXButtonMoveUp.TabIndex = 13
        '
        'DXButtonDelete
        '
        Me.DXButtonDelete.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DXButtonDelete.Location = New System.Drawing.Point(561, 55)
        Me.DXButtonDelete.Name = "DXButtonDelete"
        Me.DXButtonDelete.Size = New System.Drawing.Size(24, 24)
        Me.DXButtonDelete.TabIndex = 12
        '
        'DXGridCurves
        '
        Me.DXGridCurves.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DXGridCurves.Location = New System.Drawing.Point(7, 25)
        Me.DXGridCurves.MainView = Me.DXGridViewCurves
        Me.DXGridCurves.Margin = New System.Windows.Forms.Padding(0)
        Me.DXGridCurves.Name = "DXGridCurves"
        Me.DXGridCurves.Size = New System.Drawing.Size(551, 312)
        Me.DXGridCurves.TabIndex = 6
        Me.DXGridCurves.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.DXGridViewCurves})
        '
        'DXGridViewCurves
        '
        Me.DXGridViewCurves.Appearance.Empty.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.DXGridViewCurves.Appearance.Empty.Options.UseBackColor = True
        Me.DXGridViewCurves.CustomizationFormBounds = New System.Drawing.Rectangle(271, 245, 260, 232)
        Me.DXGridViewCurves.GridControl = Me.DXGridCurves
        Me.DXGridViewCurves.Name = "DXGridViewCurves"
        '
        'SummaryGraphManagerDialog
        '
        Me.Appearance.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.Appearance.Options.UseBackColor = True
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(600, 382)
        Me.Location = New System.Drawing.Point(0, 0)
        Me.Name = "SummaryGraphManagerDialog"
        Me.Text = "SummaryGraphManagerDialog"
        Me.Controls.SetChildIndex(Me.DXPanelRoot, 0)
        CType(Me.DXPanelBottom, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXPanelMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanelMain.ResumeLayout(False)
        Me.DXPanelMain.PerformLayout()
        CType(Me.DXPanelRoot, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanelRoot.ResumeLayout(False)
        Me.TLPanelOuter.ResumeLayout(False)
        CType(Me.PalGroupCurves, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PalGroupCurves.ResumeLayout(False)
        CType(Me.DXGridCurves, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXGridViewCurves, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents TLPanelOuter As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents PalGroupCurves As Galvator.DT.CoreUI.PalGroupControl
    Friend WithEvents DXDropButtonAdd As DevExpress.XtraEditors.DropDownButton
    Friend WithEvents DXButtonMoveDown As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents DXButtonMoveUp As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents DXButtonDelete As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents DXGridCurves As DevExpress.XtraGrid.GridControl
    Friend WithEvents DXGridViewCurves As DevExpress.XtraGrid.Views.Grid.GridView
End Class
