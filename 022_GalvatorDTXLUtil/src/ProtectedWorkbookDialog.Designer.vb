<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class ProtectedWorkbookDialog
    Inherits Galvator.DT.CoreUI.GalvatorDialog

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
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
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ProtectedSheetDialog))
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.DXLabelPrompt = New DevExpress.XtraEditors.LabelControl()
        Me.PalTLPLabelPassword = New Galvator.DT.CoreUI.PalTLPLabel()
        Me.PalTextEditPassword = New Galvator.DT.CoreUI.PalTextEdit()
        CType(Me.DXPanelBottom, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXPanelMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelMain.SuspendLayout()
        CType(Me.DXPanelRoot, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelRoot.SuspendLayout()
        Me.TableLayoutPanel1.SuspendLayout()
        CType(Me.PalTextEditPassword.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'DXPanelBottom
        '
        Me.DXPanelBottom.Location = New System.Drawing.Point(5, 139)
        Me.DXPanelBottom.Size = New System.Drawing.Size(424, 24)
        Me.DXPanelBottom.TabIndex = 7
        '
        'DXPanelMain
        '
        Me.DXPanelMain.Controls.Add(Me.TableLayoutPanel1)
        Me.DXPanelMain.Size = New System.Drawing.Size(424, 129)
        '
        'DXPanelRoot
        '
        Me.DXPanelRoot.Size = New System.Drawing.Size(434, 168)
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.ColumnCount = 2
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.DXLabelPrompt, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.PalTLPLabelPassword, 0, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.PalTextEditPassword, 1, 2)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel1.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 3
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 10.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(424, 129)
        Me.TableLayoutPanel1.TabIndex = 2
        '
        'DXLabelPrompt
        '
        Me.DXLabelPrompt.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.TableLayoutPanel1.SetColumnSpan(Me.DXLabelPrompt, 2)
        Me.DXLabelPrompt.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DXLabelPrompt.Location = New System.Drawing.Point(3, 5)
        Me.DXLabelPrompt.Margin = New System.Windows.Forms.Padding(3, 5, 3, 3)
        Me.DXLabelPrompt.Name = "DXLabelPrompt"
        Me.DXLabelPrompt.Size = New System.Drawing.Size(418, 52)
        Me.DXLabelPrompt.TabIndex = 3
        Me.DXLabelPrompt.Text = resources.GetString("DXLabelPrompt.Text")
        Me.DXLabelPrompt.UseMnemonic = False
        '
        'PalTLPLabelPassword
        '
        Me.PalTLPLabelPassword.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.PalTLPLabelPassword.Location = New System.Drawing.Point(3, 76)
        Me.PalTLPLabelPassword.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.PalTLPLabelPassword.Name = "PalTLPLabelPassword"
        Me.PalTLPLabelPassword.Size = New System.Drawing.Size(46, 13)
        Me.PalTLPLabelPassword.TabIndex = 4
        Me.PalTLPLabelPassword.Text = "Password"
        '
        'PalTextEditPassword
        '
        Me.PalTextEditPassword.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalTextEditPassword.Location = New System.Drawing.Point(215, 73)
        Me.PalTextEditPassword.Name = "PalTextEditPassword"
        Me.PalTextEditPassword.Size = New System.Drawing.Size(206, 20)
        Me.PalTextEditPassword.TabIndex = 5
        '
        'ProtectedSheetDialog
        '
        Me.Appearance.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.Appearance.Options.UseBackColor = True
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(434, 168)
        Me.Location = New System.Drawing.Point(0, 0)
        Me.Name = "ProtectedSheetDialog"
        Me.Text = "ProtectedSheetDialog"
        CType(Me.DXPanelBottom, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXPanelMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanelMain.ResumeLayout(False)
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel1.PerformLayout()
        CType(Me.PalTextEditPassword.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXPanelRoot, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanelRoot.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents TableLayoutPanel1 As TableLayoutPanel
    Friend WithEvents DXLabelPrompt As DevExpress.XtraEditors.LabelControl
    Friend WithEvents PalTLPLabelPassword As Galvator.DT.CoreUI.PalTLPLabel
    Friend WithEvents PalTextEditPassword As Galvator.DT.CoreUI.PalTextEdit
End Class
