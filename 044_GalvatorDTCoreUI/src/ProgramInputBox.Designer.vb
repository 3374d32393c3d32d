<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ProgramInputBox
    Inherits GalvatorDialog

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
        Me.TextResult = New DevExpress.XtraEditors.TextEdit
        Me.LabelDescription = New Galvator.DT.CoreUI.PalTLPLabel
        Me.TLPanelMain = New System.Windows.Forms.TableLayoutPanel
        CType(Me.DXPanelBottom, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXPanelMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelMain.SuspendLayout()
        CType(Me.DXPanelRoot, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelRoot.SuspendLayout()
        CType(Me.TextResult.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TLPanelMain.SuspendLayout()
        Me.SuspendLayout()
        '
        'DXPanelBottom
        '
        Me.DXPanelBottom.Location = New System.Drawing.Point(5, 61)
        Me.DXPanelBottom.Size = New System.Drawing.Size(300, 24)
        Me.DXPanelBottom.TabIndex = 7
        '
        'DXPanelMain
        '
        Me.DXPanelMain.Controls.Add(Me.TLPanelMain)
        Me.DXPanelMain.Size = New System.Drawing.Size(300, 51)
        Me.DXPanelMain.TabIndex = 2
        '
        'DXPanelRoot
        '
        Me.DXPanelRoot.Size = New System.Drawing.Size(310, 90)
        '
        'TextResult
        '
        Me.TextResult.Dock = System.Windows.Forms.DockStyle.Top
        Me.TextResult.Location = New System.Drawing.Point(0, 25)
        Me.TextResult.Margin = New System.Windows.Forms.Padding(0, 3, 0, 3)
        Me.TextResult.Name = "TextResult"
        Me.TextResult.Size = New System.Drawing.Size(300, 20)
        Me.TextResult.TabIndex = 5
        '
        'LabelDescription
        '
        Me.LabelDescription.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.LabelDescription.Dock = System.Windows.Forms.DockStyle.Top
        Me.LabelDescription.Location = New System.Drawing.Point(0, 6)
        Me.LabelDescription.Margin = New System.Windows.Forms.Padding(0, 6, 0, 3)
        Me.LabelDescription.Name = "LabelDescription"
        Me.LabelDescription.Size = New System.Drawing.Size(31, 13)
        Me.LabelDescription.TabIndex = 4
        Me.LabelDescription.Text = "Label1"
        '
        'TLPanelMain
        '
        Me.TLPanelMain.AutoSize = True
        Me.TLPanelMain.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.TLPanelMain.BackColor = System.Drawing.Color.Transparent
        Me.TLPanelMain.ColumnCount = 1
        Me.TLPanelMain.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TLPanelMain.Controls.Add(Me.LabelDescription, 0, 0)
        Me.TLPanelMain.Controls.Add(Me.TextResult, 0, 1)
        Me.TLPanelMain.Dock = System.Windows.Forms.DockStyle.Top
        Me.TLPanelMain.Location = New System.Drawing.Point(0, 0)
        Me.TLPanelMain.Margin = New System.Windows.Forms.Padding(0, 6, 0, 0)
        Me.TLPanelMain.Name = "TLPanelMain"
        Me.TLPanelMain.RowCount = 2
        Me.TLPanelMain.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.TLPanelMain.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 26.0!))
        Me.TLPanelMain.Size = New System.Drawing.Size(300, 48)
        Me.TLPanelMain.TabIndex = 3
        '
        'ProgramInputBox
        '
        Me.AcceptButton = Nothing
        Me.Appearance.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.Appearance.Options.UseBackColor = True
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.CancelButton = Nothing
        Me.ClientSize = New System.Drawing.Size(310, 90)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Location = New System.Drawing.Point(0, 0)
        Me.Name = "ProgramInputBox"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "ProgramInputBox"
        Me.Controls.SetChildIndex(Me.DXPanelRoot, 0)
        CType(Me.DXPanelBottom, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXPanelMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanelMain.ResumeLayout(False)
        Me.DXPanelMain.PerformLayout()
        CType(Me.DXPanelRoot, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanelRoot.ResumeLayout(False)
        CType(Me.TextResult.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TLPanelMain.ResumeLayout(False)
        Me.TLPanelMain.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TextResult As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelDescription As Galvator.DT.CoreUI.PalTLPLabel
    Friend WithEvents TLPanelMain As System.Windows.Forms.TableLayoutPanel
End Class
