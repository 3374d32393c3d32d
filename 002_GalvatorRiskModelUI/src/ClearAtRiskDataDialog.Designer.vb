<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class ClearAtRiskDataDialog
    Inherits DT.CoreUI.GalvatorDialog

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
        Me.DXGroupItemsToClear = New DevExpress.XtraEditors.GroupControl()
        Me.TLPanelInner = New System.Windows.Forms.TableLayoutPanel()
        Me.PalTLPCheckSimResults = New DT.CoreUI.PalTLPCheckEdit()
        Me.PalTLPCheckSettings = New DT.CoreUI.PalTLPCheckEdit()
        Me.PalTLPCheckFitDefinitions = New DT.CoreUI.PalTLPCheckEdit()
        CType(Me.DXPanelBottom, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXPanelMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelMain.SuspendLayout()
        CType(Me.DXPanelRoot, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelRoot.SuspendLayout()
        CType(Me.DXGroupItemsToClear, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXGroupItemsToClear.SuspendLayout()
        Me.TLPanelInner.SuspendLayout()
        CType(Me.PalTLPCheckSimResults.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalTLPCheckSettings.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalTLPCheckFitDefinitions.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'DXPanelBottom
        '
        Me.DXPanelBottom.Location = New System.Drawing.Point(5, 121)
        Me.DXPanelBottom.Size = New System.Drawing.Size(315, 24)
        Me.DXPanelBottom.TabIndex = 10
        '
        'DXPanelMain
        '
        Me.DXPanelMain.Controls.Add(Me.DXGroupItemsToClear)
        Me.DXPanelMain.Size = New System.Drawing.Size(315, 111)
        Me.DXPanelMain.TabIndex = 4
        '
        'DXPanelRoot
        '
        Me.DXPanelRoot.Size = New System.Drawing.Size(325, 150)
        '
        'DXGroupItemsToClear
        '
        Me.DXGroupItemsToClear.Appearance.BackColor = System.Drawing.Color.FromArgb(CType(CType(235, Byte), Integer), CType(CType(236, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.DXGroupItemsToClear.Appearance.Options.UseBackColor = True
        Me.DXGroupItemsToClear.AutoSize = True
        Me.DXGroupItemsToClear.Controls.Add(Me.TLPanelInner)
        Me.DXGroupItemsToClear.Dock = System.Windows.Forms.DockStyle.Top
        Me.DXGroupItemsToClear.Location = New System.Drawing.Point(0, 0)
        Me.DXGroupItemsToClear.Margin = New System.Windows.Forms.Padding(0, 0, 0, 10)
        Me.DXGroupItemsToClear.Name = "DXGroupWithLayoutTable"
        Me.DXGroupItemsToClear.Padding = New System.Windows.Forms.Padding(7, 5, 7, 5)
        Me.DXGroupItemsToClear.Size = New System.Drawing.Size(315, 113)
        Me.DXGroupItemsToClear.TabIndex = 5
        Me.DXGroupItemsToClear.Text = "Data to Clear"
        '
        'TLPanelInner
        '
        Me.TLPanelInner.AutoSize = True
        Me.TLPanelInner.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.TLPanelInner.BackColor = System.Drawing.Color.Transparent
        Me.TLPanelInner.ColumnCount = 1
        Me.TLPanelInner.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 297.0!))
        Me.TLPanelInner.Controls.Add(Me.PalTLPCheckSimResults, 0, 0)
        Me.TLPanelInner.Controls.Add(Me.PalTLPCheckSettings, 0, 1)
        Me.TLPanelInner.Controls.Add(Me.PalTLPCheckFitDefinitions, 0, 2)
        Me.TLPanelInner.Dock = System.Windows.Forms.DockStyle.Top
        Me.TLPanelInner.Location = New System.Drawing.Point(9, 28)
        Me.TLPanelInner.Name = "TLPanelInner"
        Me.TLPanelInner.RowCount = 3
        Me.TLPanelInner.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 26.0!))
        Me.TLPanelInner.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 26.0!))
        Me.TLPanelInner.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 26.0!))
        Me.TLPanelInner.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TLPanelInner.Size = New System.Drawing.Size(297, 78)
        Me.TLPanelInner.TabIndex = 6
        '
        'PalTLPCheckSimResults
        '
        Me.PalTLPCheckSimResults.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PalTLPCheckSimResults.Location = New System.Drawing.Point(3, 4)
        Me.PalTLPCheckSimResults.Margin = New System.Windows.Forms.Padding(3, 4, 3, 3)
        Me.PalTLPCheckSimResults.Name = "PalTLPCheckSimResults"
        Me.PalTLPCheckSimResults.Properties.Caption = "Simulation &Results"
        Me.PalTLPCheckSimResults.Size = New System.Drawing.Size(291, 19)
        Me.PalTLPCheckSimResults.TabIndex = 7
        '
        'PalTLPCheckSettings
        '
        Me.PalTLPCheckSettings.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PalTLPCheckSettings.Location = New System.Drawing.Point(3, 30)
        Me.PalTLPCheckSettings.Margin = New System.Windows.Forms.Padding(3, 4, 3, 3)
        Me.PalTLPCheckSettings.Name = "PalTLPCheckSettings"
        Me.PalTLPCheckSettings.Properties.Caption = "&Settings"
        Me.PalTLPCheckSettings.Size = New System.Drawing.Size(291, 19)
        Me.PalTLPCheckSettings.TabIndex = 8
        '
        'PalTLPCheckFitDefinitions
        '
        Me.PalTLPCheckFitDefinitions.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PalTLPCheckFitDefinitions.Location = New System.Drawing.Point(3, 56)
        Me.PalTLPCheckFitDefinitions.Margin = New System.Windows.Forms.Padding(3, 4, 3, 3)
        Me.PalTLPCheckFitDefinitions.Name = "PalTLPCheckFitDefinitions"
        Me.PalTLPCheckFitDefinitions.Properties.Caption = "&Distribution Fitting Definitions"
        Me.PalTLPCheckFitDefinitions.Size = New System.Drawing.Size(291, 19)
        Me.PalTLPCheckFitDefinitions.TabIndex = 9
        '
        'ClearAtRiskDataDialog
        '
        Me.Appearance.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.Appearance.Options.UseBackColor = True
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.ClientSize = New System.Drawing.Size(325, 150)
        Me.Location = New System.Drawing.Point(0, 0)
        Me.Name = "ClearAtRiskDataDialog"
        Me.Controls.SetChildIndex(Me.DXPanelRoot, 0)
        CType(Me.DXPanelBottom, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXPanelMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanelMain.ResumeLayout(False)
        Me.DXPanelMain.PerformLayout()
        CType(Me.DXGroupItemsToClear, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXGroupItemsToClear.ResumeLayout(False)
        Me.DXGroupItemsToClear.PerformLayout()
        Me.TLPanelInner.ResumeLayout(False)
        CType(Me.PalTLPCheckSimResults.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalTLPCheckSettings.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalTLPCheckFitDefinitions.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXPanelRoot, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanelRoot.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents DXGroupItemsToClear As DevExpress.XtraEditors.GroupControl
    Friend WithEvents TLPanelInner As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents PalTLPCheckSimResults As DT.CoreUI.PalTLPCheckEdit
    Friend WithEvents PalTLPCheckSettings As DT.CoreUI.PalTLPCheckEdit
    Friend WithEvents PalTLPCheckFitDefinitions As DT.CoreUI.PalTLPCheckEdit
End Class
