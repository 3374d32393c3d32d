<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PredictUploadDataDialog
    Inherits Galvator.DT.CoreUI.GalvatorDialog

    'Form overrides dispose to clean up the component list.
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
        Me.PalGroupUpload = New Galvator.DT.CoreUI.PalGroupControl()
        Me.TLPanelMain = New System.Windows.Forms.TableLayoutPanel()
        Me.PalLabelFolder = New Galvator.DT.CoreUI.PalTLPLabel()
        Me.GridControlConfidence = New DevExpress.XtraGrid.GridControl()
        Me.GridViewConfidence = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.GridColumn1 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.GridColumn2 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.GridColumn3 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.GridColumn4 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.GridColumn5 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.GridColumn6 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.PalLabelComment = New Galvator.DT.CoreUI.PalTLPLabel()
        Me.MemoEditComment = New DevExpress.XtraEditors.MemoEdit()
        Me.PalTLPLabelInfo = New Galvator.DT.CoreUI.PalTLPLabel()
        CType(Me.DXPanelBottom, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXPanelMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelMain.SuspendLayout()
        CType(Me.DXPanelRoot, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelRoot.SuspendLayout()
        CType(Me.PalGroupUpload, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PalGroupUpload.SuspendLayout()
        Me.TLPanelMain.SuspendLayout()
        CType(Me.GridControlConfidence, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridViewConfidence, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.MemoEditComment.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'DXPanelBottom
        '
        Me.DXPanelBottom.Location = New System.Drawing.Point(5, 289)
        Me.DXPanelBottom.Size = New System.Drawing.Size(505, 24)
        Me.DXPanelBottom.TabIndex = 18
        '
        'DXPanelMain
        '
        Me.DXPanelMain.Controls.Add(Me.PalGroupUpload)
        Me.DXPanelMain.Size = New System.Drawing.Size(505, 279)
        '
        'DXPanelRoot
        '
        Me.DXPanelRoot.Size = New System.Drawing.Size(515, 318)
        '
        'PalGroupUpload
        '
        Me.PalGroupUpload.Controls.Add(Me.TLPanelMain)
        Me.PalGroupUpload.CustomHeaderButtonsLocation = DevExpress.Utils.GroupElementLocation.AfterText
        Me.PalGroupUpload.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PalGroupUpload.Location = New System.Drawing.Point(0, 0)
        Me.PalGroupUpload.Name = "PalGroupUpload"
        Me.PalGroupUpload.Padding = New System.Windows.Forms.Padding(7, 5, 7, 5)
        Me.PalGroupUpload.Size = New System.Drawing.Size(505, 279)
        Me.PalGroupUpload.TabIndex = 3
        Me.PalGroupUpload.Text = "Data to Upload"
        '
        'TLPanelMain
        '
        Me.TLPanelMain.ColumnCount = 1
        Me.TLPanelMain.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TLPanelMain.Controls.Add(Me.PalLabelFolder, 0, 0)
        Me.TLPanelMain.Controls.Add(Me.GridControlConfidence, 0, 1)
        Me.TLPanelMain.Controls.Add(Me.PalLabelComment, 0, 2)
        Me.TLPanelMain.Controls.Add(Me.MemoEditComment, 0, 3)
        Me.TLPanelMain.Controls.Add(Me.PalTLPLabelInfo, 0, 4)
        Me.TLPanelMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TLPanelMain.Location = New System.Drawing.Point(9, 28)
        Me.TLPanelMain.Name = "TLPanelMain"
        Me.TLPanelMain.Padding = New System.Windows.Forms.Padding(0, 0, 0, 10)
        Me.TLPanelMain.RowCount = 5
        Me.TLPanelMain.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 9.657886!))
        Me.TLPanelMain.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 34.20501!))
        Me.TLPanelMain.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 8.647089!))
        Me.TLPanelMain.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 27.02215!))
        Me.TLPanelMain.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 20.46787!))
        Me.TLPanelMain.Size = New System.Drawing.Size(487, 244)
        Me.TLPanelMain.TabIndex = 4
        '
        'PalLabelFolder
        '
        Me.PalLabelFolder.Appearance.Options.UseTextOptions = True
        Me.PalLabelFolder.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.PalLabelFolder.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.PalLabelFolder.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PalLabelFolder.Location = New System.Drawing.Point(3, 6)
        Me.PalLabelFolder.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.PalLabelFolder.MinimumSize = New System.Drawing.Size(0, 20)
        Me.PalLabelFolder.Name = "PalLabelFolder"
        Me.PalLabelFolder.Size = New System.Drawing.Size(481, 20)
        Me.PalLabelFolder.TabIndex = 5
        Me.PalLabelFolder.Text = "Folder:"
        '
        'GridControlConfidence
        '
        Me.GridControlConfidence.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GridControlConfidence.Location = New System.Drawing.Point(3, 25)
        Me.GridControlConfidence.MainView = Me.GridViewConfidence
        Me.GridControlConfidence.Name = "GridControlConfidence"
        Me.GridControlConfidence.Size = New System.Drawing.Size(481, 74)
        Me.GridControlConfidence.TabIndex = 6
        Me.GridControlConfidence.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.GridViewConfidence})
        '
        'GridViewConfidence
        '
        Me.GridViewConfidence.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.GridColumn1, Me.GridColumn2, Me.GridColumn3, Me.GridColumn4, Me.GridColumn5, Me.GridColumn6})
        Me.GridViewConfidence.GridControl = Me.GridControlConfidence
        Me.GridViewConfidence.Name = "GridViewConfidence"
        '
        'GridColumn1
        '
        Me.GridColumn1.Caption = "GridColumn1"
        Me.GridColumn1.Name = "GridColumn1"
        Me.GridColumn1.Visible = True
        Me.GridColumn1.VisibleIndex = 0
        '
        'GridColumn2
        '
        Me.GridColumn2.Caption = "GridColumn2"
        Me.GridColumn2.Name = "GridColumn2"
        Me.GridColumn2.Visible = True
        Me.GridColumn2.VisibleIndex = 1
        '
        'GridColumn3
        '
        Me.GridColumn3.Caption = "GridColumn3"
        Me.GridColumn3.Name = "GridColumn3"
        Me.GridColumn3.Visible = True
        Me.GridColumn3.VisibleIndex = 2
        '
        'GridColumn4
        '
        Me.GridColumn4.Caption = "GridColumn4"
        Me.GridColumn4.Name = "GridColumn4"
        Me.GridColumn4.Visible = True
        Me.GridColumn4.VisibleIndex = 3
        '
        'GridColumn5
        '
        Me.GridColumn5.Caption = "GridColumn5"
        Me.GridColumn5.Name = "GridColumn5"
        Me.GridColumn5.Visible = True
        Me.GridColumn5.VisibleIndex = 4
        '
        'GridColumn6
        '
        Me.GridColumn6.Caption = "GridColumn6"
        Me.GridColumn6.Name = "GridColumn6"
        Me.GridColumn6.Visible = True
        Me.GridColumn6.VisibleIndex = 5
        '
        'PalLabelComment
        '
        Me.PalLabelComment.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.PalLabelComment.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PalLabelComment.Location = New System.Drawing.Point(3, 108)
        Me.PalLabelComment.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.PalLabelComment.Name = "PalLabelComment"
        Me.PalLabelComment.Size = New System.Drawing.Size(481, 11)
        Me.PalLabelComment.TabIndex = 11
        Me.PalLabelComment.Text = "Comment"
        '
        'MemoEditComment
        '
        Me.MemoEditComment.Dock = System.Windows.Forms.DockStyle.Fill
        Me.MemoEditComment.Location = New System.Drawing.Point(3, 125)
        Me.MemoEditComment.Name = "MemoEditComment"
        Me.MemoEditComment.Size = New System.Drawing.Size(481, 57)
        Me.MemoEditComment.TabIndex = 12
        '
        'PalTLPLabelInfo
        '
        Me.PalTLPLabelInfo.Appearance.ForeColor = DevExpress.LookAndFeel.DXSkinColors.ForeColors.ControlText
        Me.PalTLPLabelInfo.Appearance.Options.UseForeColor = True
        Me.PalTLPLabelInfo.Appearance.Options.UseTextOptions = True
        Me.PalTLPLabelInfo.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
        Me.PalTLPLabelInfo.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.PalTLPLabelInfo.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.PalTLPLabelInfo.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.PalTLPLabelInfo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PalTLPLabelInfo.Location = New System.Drawing.Point(3, 191)
        Me.PalTLPLabelInfo.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.PalTLPLabelInfo.Name = "PalTLPLabelInfo"
        Me.PalTLPLabelInfo.Size = New System.Drawing.Size(481, 40)
        Me.PalTLPLabelInfo.TabIndex = 17
        Me.PalTLPLabelInfo.Text = "Please ensure that your model results are consistent with this list or folder.  I" &
    "f you have changed any criteria in your model, the results may not be comparable " &
    "with previously uploaded results."
        '
        'PredictUploadDataDialog
        '
        Me.Appearance.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.Appearance.Options.UseBackColor = True
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(515, 318)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Location = New System.Drawing.Point(0, 0)
        Me.Name = "PredictUploadDataDialog"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "PredictUploadDataDialog"
        Me.Controls.SetChildIndex(Me.DXPanelRoot, 0)
        CType(Me.DXPanelBottom, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXPanelMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanelMain.ResumeLayout(False)
        CType(Me.DXPanelRoot, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanelRoot.ResumeLayout(False)
        CType(Me.PalGroupUpload, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PalGroupUpload.ResumeLayout(False)
        Me.TLPanelMain.ResumeLayout(False)
        Me.TLPanelMain.PerformLayout()
        CType(Me.GridControlConfidence, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridViewConfidence, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.MemoEditComment.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents PalGroupUpload As Galvator.DT.CoreUI.PalGroupControl
    Friend WithEvents TLPanelMain As TableLayoutPanel
    Friend WithEvents PalLabelFolder As Galvator.DT.CoreUI.PalTLPLabel
    Friend WithEvents GridControlConfidence As DevExpress.XtraGrid.GridControl
    Friend WithEvents GridViewConfidence As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents PalLabelComment As Galvator.DT.CoreUI.PalTLPLabel
    Friend WithEvents MemoEditComment As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents PalTLPLabelInfo As Galvator.DT.CoreUI.PalTLPLabel
    Friend WithEvents GridColumn1 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents GridColumn2 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents GridColumn3 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents GridColumn4 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents GridColumn5 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents GridColumn6 As DevExpress.XtraGrid.Columns.GridColumn
End Class
