Imports Galvator.Risk.Main
Imports Galvator.DT.CoreUI

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PredefinedDistributionDialog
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
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.PalTextDescription = New Galvator.DT.CoreUI.PalTextEdit()
        Me.PalLabelDescription = New Galvator.DT.CoreUI.PalTLPLabel()
        Me.PalTextDefinition = New Galvator.DT.CoreUI.PalTextEdit()
        Me.PalLabelDefinition = New Galvator.DT.CoreUI.PalTLPLabel()
        Me.PalLabelName = New Galvator.DT.CoreUI.PalTLPLabel()
        Me.PalTextName = New Galvator.DT.CoreUI.PalTextEdit()
        CType(Me.DXPanelBottom, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXPanelMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelMain.SuspendLayout()
        CType(Me.DXPanelRoot, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelRoot.SuspendLayout()
        Me.TableLayoutPanel1.SuspendLayout()
        CType(Me.PalTextDescription.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalTextDefinition.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalTextName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'DXPanelBottom
        '
        Me.DXPanelBottom.Location = New System.Drawing.Point(5, 88)
        Me.DXPanelBottom.Size = New System.Drawing.Size(454, 24)
        Me.DXPanelBottom.TabIndex = 12
        '
        'DXPanelMain
        '
        Me.DXPanelMain.Controls.Add(Me.TableLayoutPanel1)
        Me.DXPanelMain.Size = New System.Drawing.Size(454, 78)
        '
        'DXPanelRoot
        '
        Me.DXPanelRoot.Size = New System.Drawing.Size(464, 117)
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.AutoSize = True
        Me.TableLayoutPanel1.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.TableLayoutPanel1.BackColor = System.Drawing.Color.Transparent
        Me.TableLayoutPanel1.ColumnCount = 3
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 117.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 162.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 175.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.PalTextDescription, 1, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.PalLabelDescription, 0, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.PalTextDefinition, 1, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.PalLabelDefinition, 0, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.PalLabelName, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.PalTextName, 1, 0)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Top
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 3
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(454, 78)
        Me.TableLayoutPanel1.TabIndex = 2
        '
        'PalTextDescription
        '
        Me.TableLayoutPanel1.SetColumnSpan(Me.PalTextDescription, 2)
        Me.PalTextDescription.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PalTextDescription.Location = New System.Drawing.Point(120, 55)
        Me.PalTextDescription.Margin = New System.Windows.Forms.Padding(3, 3, 0, 3)
        Me.PalTextDescription.Name = "PalTextDescription"
        Me.PalTextDescription.Properties.Appearance.Options.UseTextOptions = True
        Me.PalTextDescription.Properties.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.PalTextDescription.Properties.NullValuePrompt = "Add Your Description Here"
        Me.PalTextDescription.Size = New System.Drawing.Size(334, 20)
        Me.PalTextDescription.TabIndex = 10
        '
        'PalLabelDescription
        '
        Me.PalLabelDescription.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.PalLabelDescription.Location = New System.Drawing.Point(3, 58)
        Me.PalLabelDescription.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.PalLabelDescription.Name = "PalLabelDescription"
        Me.PalLabelDescription.Size = New System.Drawing.Size(53, 13)
        Me.PalLabelDescription.TabIndex = 9
        Me.PalLabelDescription.Text = "&Description"
        '
        'PalTextDefinition
        '
        Me.TableLayoutPanel1.SetColumnSpan(Me.PalTextDefinition, 2)
        Me.PalTextDefinition.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PalTextDefinition.Location = New System.Drawing.Point(120, 29)
        Me.PalTextDefinition.Margin = New System.Windows.Forms.Padding(3, 3, 0, 3)
        Me.PalTextDefinition.Name = "PalTextDefinition"
        Me.PalTextDefinition.Properties.Appearance.Options.UseTextOptions = True
        Me.PalTextDefinition.Properties.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.PalTextDefinition.Size = New System.Drawing.Size(334, 20)
        Me.PalTextDefinition.TabIndex = 7
        '
        'PalLabelDefinition
        '
        Me.PalLabelDefinition.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.PalLabelDefinition.Location = New System.Drawing.Point(3, 32)
        Me.PalLabelDefinition.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.PalLabelDefinition.Name = "PalLabelDefinition"
        Me.PalLabelDefinition.Size = New System.Drawing.Size(98, 13)
        Me.PalLabelDefinition.TabIndex = 6
        Me.PalLabelDefinition.Text = "Distribution &Function"
        '
        'PalLabelName
        '
        Me.PalLabelName.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.PalLabelName.Location = New System.Drawing.Point(3, 6)
        Me.PalLabelName.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.PalLabelName.Name = "PalLabelName"
        Me.PalLabelName.Size = New System.Drawing.Size(27, 13)
        Me.PalLabelName.TabIndex = 3
        Me.PalLabelName.Text = "&Name"
        '
        'PalTextName
        '
        Me.PalTextName.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PalTextName.Location = New System.Drawing.Point(120, 3)
        Me.PalTextName.Margin = New System.Windows.Forms.Padding(3, 3, 0, 3)
        Me.PalTextName.Name = "PalTextName"
        Me.PalTextName.Size = New System.Drawing.Size(159, 20)
        Me.PalTextName.TabIndex = 4
        '
        'PredefinedDistributionDialog
        '
        Me.Appearance.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.Appearance.Options.UseBackColor = True
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.ClientSize = New System.Drawing.Size(464, 117)
        Me.Location = New System.Drawing.Point(0, 0)
        Me.Name = "PredefinedDistributionDialog"
        Me.Text = "Predefined Distribution"
        CType(Me.DXPanelBottom, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXPanelMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanelMain.ResumeLayout(False)
        Me.DXPanelMain.PerformLayout()
        CType(Me.DXPanelRoot, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanelRoot.ResumeLayout(False)
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel1.PerformLayout()
        CType(Me.PalTextDescription.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalTextDefinition.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalTextName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents TableLayoutPanel1 As Windows.Forms.TableLayoutPanel
    Friend WithEvents PalTextDescription As PalTextEdit
    Friend WithEvents PalLabelDescription As PalTLPLabel
    Friend WithEvents PalTextDefinition As PalTextEdit
    Friend WithEvents PalLabelDefinition As PalTLPLabel
    Friend WithEvents PalLabelName As PalTLPLabel
    Friend WithEvents PalTextName As PalTextEdit
End Class
