<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class OptimizationEfficientFrontierSolutionsDialog
    Inherits Galvator.DT.CoreUI.GalvatorWindow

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
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.PalTLPLabelSetAdjustableCellValues = New Galvator.DT.CoreUI.PalTLPLabel()
        Me.DXListBoxSolutions = New DevExpress.XtraEditors.ListBoxControl()
        Me.SimpleButtonUndo = New DevExpress.XtraEditors.SimpleButton()
        Me.PanelControl1 = New DevExpress.XtraEditors.PanelControl()
        CType(Me.DXPanelBottom, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelBottom.SuspendLayout()
        CType(Me.DXPanelMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelMain.SuspendLayout()
        CType(Me.DXPanelRoot, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelRoot.SuspendLayout()
        Me.TableLayoutPanel1.SuspendLayout()
        CType(Me.DXListBoxSolutions, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PanelControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'DXPanelBottom
        '
        Me.DXPanelBottom.Controls.Add(Me.SimpleButtonUndo)
        Me.DXPanelBottom.Controls.Add(Me.PanelControl1)
        Me.DXPanelBottom.Location = New System.Drawing.Point(5, 336)
        Me.DXPanelBottom.Size = New System.Drawing.Size(401, 24)
        Me.DXPanelBottom.TabIndex = 6
        Me.DXPanelBottom.Controls.SetChildIndex(Me.PanelControl1, 0)
        Me.DXPanelBottom.Controls.SetChildIndex(Me.SimpleButtonUndo, 0)
        '
        'DXPanelMain
        '
        Me.DXPanelMain.Controls.Add(Me.TableLayoutPanel1)
        Me.DXPanelMain.Size = New System.Drawing.Size(401, 328)
        '
        'DXPanelRoot
        '
        Me.DXPanelRoot.Size = New System.Drawing.Size(412, 365)
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.ColumnCount = 1
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.PalTLPLabelSetAdjustableCellValues, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.DXListBoxSolutions, 0, 1)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 2
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(401, 328)
        Me.TableLayoutPanel1.TabIndex = 3
        '
        'PalTLPLabelSetAdjustableCellValues
        '
        Me.PalTLPLabelSetAdjustableCellValues.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.PalTLPLabelSetAdjustableCellValues.Location = New System.Drawing.Point(3, 6)
        Me.PalTLPLabelSetAdjustableCellValues.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.PalTLPLabelSetAdjustableCellValues.Name = "PalTLPLabelSetAdjustableCellValues"
        Me.PalTLPLabelSetAdjustableCellValues.Size = New System.Drawing.Size(222, 13)
        Me.PalTLPLabelSetAdjustableCellValues.TabIndex = 4
        Me.PalTLPLabelSetAdjustableCellValues.Text = "Set Adjustable Cell Values to Selected Solution"
        '
        'DXListBoxSolutions
        '
        Me.DXListBoxSolutions.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DXListBoxSolutions.Location = New System.Drawing.Point(3, 25)
        Me.DXListBoxSolutions.Name = "DXListBoxSolutions"
        Me.DXListBoxSolutions.Size = New System.Drawing.Size(395, 300)
        Me.DXListBoxSolutions.TabIndex = 5
        '
        'SimpleButtonUndo
        '
        Me.SimpleButtonUndo.Dock = System.Windows.Forms.DockStyle.Left
        Me.SimpleButtonUndo.Location = New System.Drawing.Point(28, 0)
        Me.SimpleButtonUndo.Name = "SimpleButtonUndo"
        Me.SimpleButtonUndo.Size = New System.Drawing.Size(39, 24)
        Me.SimpleButtonUndo.TabIndex = 8
        Me.SimpleButtonUndo.Text = "Undo"
        '
        'PanelControl1
        '
        Me.PanelControl1.AutoSize = True
        Me.PanelControl1.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.PanelControl1.Dock = System.Windows.Forms.DockStyle.Left
        Me.PanelControl1.Location = New System.Drawing.Point(24, 0)
        Me.PanelControl1.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.PanelControl1.MinimumSize = New System.Drawing.Size(4, 0)
        Me.PanelControl1.Name = "PanelControl1"
        Me.PanelControl1.Size = New System.Drawing.Size(4, 24)
        Me.PanelControl1.TabIndex = 10
        '
        'OptimizationEfficientFrontierSolutionsDialog
        '
        Me.Appearance.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.Appearance.Options.UseBackColor = True
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(412, 365)
        Me.Location = New System.Drawing.Point(0, 0)
        Me.Name = "OptimizationEfficientFrontierSolutionsDialog"
        Me.Text = " "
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
        CType(Me.DXListBoxSolutions, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PanelControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents TableLayoutPanel1 As Windows.Forms.TableLayoutPanel
    Friend WithEvents PalTLPLabelSetAdjustableCellValues As DT.CoreUI.PalTLPLabel
    Friend WithEvents DXListBoxSolutions As DevExpress.XtraEditors.ListBoxControl
    Private WithEvents SimpleButtonUndo As DevExpress.XtraEditors.SimpleButton
    Private WithEvents PanelControl1 As DevExpress.XtraEditors.PanelControl
End Class
