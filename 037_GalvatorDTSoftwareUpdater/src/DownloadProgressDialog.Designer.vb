Imports DevExpress.XtraEditors

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class DownloadProgressDialog
    Inherits Galvator.DT.CoreUI.GalvatorDialog

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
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
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.DXProgressDownload = New DevExpress.XtraEditors.ProgressBarControl()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.DXLabelInfo = New DevExpress.XtraEditors.LabelControl()
        CType(Me.DXPanelBottom, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXPanelMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelMain.SuspendLayout()
        CType(Me.DXPanelRoot, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelRoot.SuspendLayout()
        CType(Me.DXProgressDownload.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'DXPanelBottom
        '
        Me.DXPanelBottom.Location = New System.Drawing.Point(5, 109)
        Me.DXPanelBottom.Size = New System.Drawing.Size(466, 24)
        Me.DXPanelBottom.TabIndex = 6
        '
        'DXPanelMain
        '
        Me.DXPanelMain.Controls.Add(Me.TableLayoutPanel1)
        Me.DXPanelMain.Size = New System.Drawing.Size(466, 102)
        Me.DXPanelMain.TabIndex = 2
        '
        'DXPanelRoot
        '
        Me.DXPanelRoot.Size = New System.Drawing.Size(476, 138)
        '
        'DXProgressDownload
        '
        Me.DXProgressDownload.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DXProgressDownload.Location = New System.Drawing.Point(5, 28)
        Me.DXProgressDownload.Margin = New System.Windows.Forms.Padding(5)
        Me.DXProgressDownload.Name = "DXProgressDownload"
        Me.DXProgressDownload.Properties.EndColor = System.Drawing.Color.Empty
        Me.DXProgressDownload.Properties.LookAndFeel.UseDefaultLookAndFeel = False
        Me.DXProgressDownload.Properties.ReadOnly = True
        Me.DXProgressDownload.Properties.StartColor = System.Drawing.Color.Empty
        Me.DXProgressDownload.Size = New System.Drawing.Size(456, 28)
        Me.DXProgressDownload.TabIndex = 5
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.ColumnCount = 1
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel1.Controls.Add(Me.DXProgressDownload, 0, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.DXLabelInfo, 0, 0)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 3
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(466, 102)
        Me.TableLayoutPanel1.TabIndex = 3
        '
        'DXLabelInfo
        '
        Me.DXLabelInfo.Appearance.Options.UseTextOptions = True
        Me.DXLabelInfo.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.DXLabelInfo.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.DXLabelInfo.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.DXLabelInfo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DXLabelInfo.Location = New System.Drawing.Point(5, 5)
        Me.DXLabelInfo.Margin = New System.Windows.Forms.Padding(5)
        Me.DXLabelInfo.Name = "DXLabelInfo"
        Me.DXLabelInfo.Size = New System.Drawing.Size(456, 13)
        Me.DXLabelInfo.TabIndex = 4
        Me.DXLabelInfo.Text = "Download Information"
        '
        'DownloadProgressDialog
        '
        Me.Appearance.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.Appearance.Options.UseBackColor = True
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(476, 138)
        Me.Location = New System.Drawing.Point(0, 0)
        Me.Name = "DownloadProgressDialog"
        Me.ShowInTaskbar = False
        Me.Text = "DownloadProgressDialog"
        Me.Controls.SetChildIndex(Me.DXPanelRoot, 0)
        CType(Me.DXPanelBottom, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXPanelMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanelMain.ResumeLayout(False)
        CType(Me.DXPanelRoot, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanelRoot.ResumeLayout(False)
        CType(Me.DXProgressDownload.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents DXProgressDownload As ProgressBarControl
    Friend WithEvents TableLayoutPanel1 As TableLayoutPanel
    Friend WithEvents DXLabelInfo As LabelControl
End Class
