<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class OptimizationWarningDialog
    Inherits Galvator.DT.CoreUI.GalvatorForm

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
        Me.PanelControl1 = New DevExpress.XtraEditors.PanelControl()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.PalTLPLabelTextMessage = New Galvator.DT.CoreUI.PalTLPLabel()
        Me.PalTLPCheckEditDontShowAgain = New Galvator.DT.CoreUI.PalTLPCheckEdit()
        Me.PanelControl2 = New DevExpress.XtraEditors.PanelControl()
        Me.DXButtonOK = New DevExpress.XtraEditors.SimpleButton()
        CType(Me.DXPanelRoot, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelRoot.SuspendLayout()
        CType(Me.PanelControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelControl1.SuspendLayout()
        Me.TableLayoutPanel1.SuspendLayout()
        CType(Me.PalTLPCheckEditDontShowAgain.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PanelControl2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelControl2.SuspendLayout()
        Me.SuspendLayout()
        '
        'DXPanelRoot
        '
        Me.DXPanelRoot.Controls.Add(Me.PanelControl2)
        Me.DXPanelRoot.Controls.Add(Me.PanelControl1)
        Me.DXPanelRoot.Size = New System.Drawing.Size(391, 177)
        Me.DXPanelRoot.TabIndex = 1
        '
        'PanelControl1
        '
        Me.PanelControl1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.PanelControl1.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.PanelControl1.Controls.Add(Me.TableLayoutPanel1)
        Me.PanelControl1.Location = New System.Drawing.Point(3, 3)
        Me.PanelControl1.Name = "PanelControl1"
        Me.PanelControl1.Size = New System.Drawing.Size(385, 137)
        Me.PanelControl1.TabIndex = 2
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.ColumnCount = 1
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.PalTLPLabelTextMessage, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.PalTLPCheckEditDontShowAgain, 0, 1)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(2, 2)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 2
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 76.21622!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 23.78378!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(381, 133)
        Me.TableLayoutPanel1.TabIndex = 3
        '
        'PalTLPLabelTextMessage
        '
        Me.PalTLPLabelTextMessage.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.PalTLPLabelTextMessage.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalTLPLabelTextMessage.Location = New System.Drawing.Point(3, 6)
        Me.PalTLPLabelTextMessage.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.PalTLPLabelTextMessage.Name = "PalTLPLabelTextMessage"
        Me.PalTLPLabelTextMessage.Size = New System.Drawing.Size(375, 39)
        Me.PalTLPLabelTextMessage.TabIndex = 4
        Me.PalTLPLabelTextMessage.Text = "This optimization will use the Genetic Algorithm as the optimization engine, and " & _
    "the algorithm does not support discrete adjustable cells. Adjustable cells will b" & _
    "e trated as non-discrete."
        '
        'PalTLPCheckEditDontShowAgain
        '
        Me.PalTLPCheckEditDontShowAgain.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalTLPCheckEditDontShowAgain.Location = New System.Drawing.Point(3, 105)
        Me.PalTLPCheckEditDontShowAgain.Margin = New System.Windows.Forms.Padding(3, 4, 3, 3)
        Me.PalTLPCheckEditDontShowAgain.Name = "PalTLPCheckEditDontShowAgain"
        Me.PalTLPCheckEditDontShowAgain.Properties.Caption = "Do not show this warning for this workbook again"
        Me.PalTLPCheckEditDontShowAgain.Size = New System.Drawing.Size(375, 20)
        Me.PalTLPCheckEditDontShowAgain.TabIndex = 5
        '
        'PanelControl2
        '
        Me.PanelControl2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PanelControl2.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.PanelControl2.Controls.Add(Me.DXButtonOK)
        Me.PanelControl2.Location = New System.Drawing.Point(3, 146)
        Me.PanelControl2.Name = "PanelControl2"
        Me.PanelControl2.Size = New System.Drawing.Size(385, 27)
        Me.PanelControl2.TabIndex = 6
        '
        'DXButtonOK
        '
        Me.DXButtonOK.AutoSize = True
        Me.DXButtonOK.Dock = System.Windows.Forms.DockStyle.Right
        Me.DXButtonOK.Location = New System.Drawing.Point(343, 2)
        Me.DXButtonOK.MinimumSize = New System.Drawing.Size(40, 0)
        Me.DXButtonOK.Name = "DXButtonOK"
        Me.DXButtonOK.Size = New System.Drawing.Size(40, 23)
        Me.DXButtonOK.TabIndex = 7
        Me.DXButtonOK.Text = "OK"
        '
        'Appearance
        '
        Me.Appearance.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.Appearance.Options.UseBackColor = True
        '
        'OptimizationWarningDialog
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(391, 177)
        Me.Location = New System.Drawing.Point(0, 0)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "OptimizationWarningDialog"
        Me.Text = "WarningDialog"
        Me.Controls.SetChildIndex(Me.DXPanelRoot, 0)
        CType(Me.DXPanelRoot, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanelRoot.ResumeLayout(False)
        CType(Me.PanelControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelControl1.ResumeLayout(False)
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel1.PerformLayout()
        CType(Me.PalTLPCheckEditDontShowAgain.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PanelControl2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelControl2.ResumeLayout(False)
        Me.PanelControl2.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents PanelControl1 As DevExpress.XtraEditors.PanelControl
    Friend WithEvents PanelControl2 As DevExpress.XtraEditors.PanelControl
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents PalTLPLabelTextMessage As Galvator.DT.CoreUI.PalTLPLabel
    Friend WithEvents PalTLPCheckEditDontShowAgain As Galvator.DT.CoreUI.PalTLPCheckEdit
    Private WithEvents DXButtonOK As DevExpress.XtraEditors.SimpleButton
End Class
