<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Friend Class InstallDialog
    Inherits CoreUI.GalvatorDialog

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
        Me.DXLabelMessage = New DevExpress.XtraEditors.LabelControl()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.DXButtonInstall = New DevExpress.XtraEditors.SimpleButton()
        CType(Me.DXPanelBottom, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelBottom.SuspendLayout()
        CType(Me.DXPanelMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelMain.SuspendLayout()
        CType(Me.DXPanelRoot, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelRoot.SuspendLayout()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'DXPanelBottom
        '
        Me.DXPanelBottom.Controls.Add(Me.DXButtonInstall)
        Me.DXPanelBottom.Location = New System.Drawing.Point(5, 42)
        Me.DXPanelBottom.Size = New System.Drawing.Size(466, 24)
        Me.DXPanelBottom.Controls.SetChildIndex(Me.DXButtonInstall, 0)
        '
        'DXPanelMain
        '
        Me.DXPanelMain.Controls.Add(Me.TableLayoutPanel1)
        Me.DXPanelMain.Size = New System.Drawing.Size(466, 32)
        Me.DXPanelMain.TabIndex = 2
        '
        'DXPanelRoot
        '
        Me.DXPanelRoot.Size = New System.Drawing.Size(476, 71)
        '
        'DXLabelMessage
        '
        Me.DXLabelMessage.Appearance.Options.UseTextOptions = True
        Me.DXLabelMessage.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Top
        Me.DXLabelMessage.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DXLabelMessage.Location = New System.Drawing.Point(5, 5)
        Me.DXLabelMessage.Margin = New System.Windows.Forms.Padding(5)
        Me.DXLabelMessage.Name = "DXLabelMessage"
        Me.DXLabelMessage.Size = New System.Drawing.Size(456, 22)
        Me.DXLabelMessage.TabIndex = 4
        Me.DXLabelMessage.Text = "Install Message"
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.ColumnCount = 1
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.DXLabelMessage, 0, 0)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 1
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 492.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(466, 32)
        Me.TableLayoutPanel1.TabIndex = 3
        '
        'DXButtonInstall
        '
        Me.DXButtonInstall.AutoSize = True
        Me.DXButtonInstall.Dock = System.Windows.Forms.DockStyle.Right
        Me.DXButtonInstall.Location = New System.Drawing.Point(343, 0)
        Me.DXButtonInstall.Name = "DXButtonInstall"
        Me.DXButtonInstall.Size = New System.Drawing.Size(36, 24)
        Me.DXButtonInstall.TabIndex = 7
        Me.DXButtonInstall.Text = "Install"
        '
        'InstallDialog
        '
        Me.Appearance.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.Appearance.Options.UseBackColor = True
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(476, 71)
        Me.Location = New System.Drawing.Point(0, 0)
        Me.Name = "InstallDialog"
        Me.Text = "InstallDialog"
        Me.Controls.SetChildIndex(Me.DXPanelRoot, 0)
        CType(Me.DXPanelBottom, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanelBottom.ResumeLayout(False)
        Me.DXPanelBottom.PerformLayout()
        CType(Me.DXPanelMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanelMain.ResumeLayout(False)
        CType(Me.DXPanelRoot, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanelRoot.ResumeLayout(False)
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents TableLayoutPanel1 As TableLayoutPanel
    Friend WithEvents DXLabelMessage As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DXButtonInstall As DevExpress.XtraEditors.SimpleButton
End Class
