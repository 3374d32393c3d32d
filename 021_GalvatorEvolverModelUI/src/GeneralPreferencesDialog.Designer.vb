<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class GeneralPreferencesDialog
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
        Me.TableLayoutPanel3 = New System.Windows.Forms.TableLayoutPanel()
        Me.PalGroupOtherOptions = New Galvator.DT.CoreUI.PalGroupControl()
        Me.TableLayoutPanel6 = New System.Windows.Forms.TableLayoutPanel()
        Me.PalTLPCheckShowWelcomeScreen = New Galvator.DT.CoreUI.PalTLPCheckEdit()
        Me.PalGroupLanguage = New Galvator.DT.CoreUI.PalGroupControl()
        Me.DXRadioGroupLanguage = New DevExpress.XtraEditors.RadioGroup()
        CType(Me.DXPanelBottom, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXPanelMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelMain.SuspendLayout()
        CType(Me.DXPanelRoot, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelRoot.SuspendLayout()
        Me.TableLayoutPanel3.SuspendLayout()
        CType(Me.PalGroupOtherOptions, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PalGroupOtherOptions.SuspendLayout()
        Me.TableLayoutPanel6.SuspendLayout()
        CType(Me.PalTLPCheckShowWelcomeScreen.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalGroupLanguage, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PalGroupLanguage.SuspendLayout()
        CType(Me.DXRadioGroupLanguage.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'DXPanelBottom
        '
        Me.DXPanelBottom.Location = New System.Drawing.Point(5, 152)
        Me.DXPanelBottom.Size = New System.Drawing.Size(391, 24)
        Me.DXPanelBottom.TabIndex = 12
        '
        'DXPanelMain
        '
        Me.DXPanelMain.Controls.Add(Me.TableLayoutPanel3)
        Me.DXPanelMain.Size = New System.Drawing.Size(391, 142)
        '
        'DXPanelRoot
        '
        Me.DXPanelRoot.Size = New System.Drawing.Size(401, 181)
        '
        'TableLayoutPanel3
        '
        Me.TableLayoutPanel3.AutoSize = True
        Me.TableLayoutPanel3.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.TableLayoutPanel3.ColumnCount = 1
        Me.TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel3.Controls.Add(Me.PalGroupOtherOptions, 0, 1)
        Me.TableLayoutPanel3.Controls.Add(Me.PalGroupLanguage, 0, 0)
        Me.TableLayoutPanel3.Dock = System.Windows.Forms.DockStyle.Left
        Me.TableLayoutPanel3.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel3.Name = "TableLayoutPanel3"
        Me.TableLayoutPanel3.RowCount = 2
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel3.Size = New System.Drawing.Size(391, 142)
        Me.TableLayoutPanel3.TabIndex = 3
        '
        'PalGroupOtherOptions
        '
        Me.PalGroupOtherOptions.AutoSize = True
        Me.PalGroupOtherOptions.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.PalGroupOtherOptions.Controls.Add(Me.TableLayoutPanel6)
        Me.PalGroupOtherOptions.CustomHeaderButtonsLocation = DevExpress.Utils.GroupElementLocation.AfterText
        Me.PalGroupOtherOptions.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PalGroupOtherOptions.Location = New System.Drawing.Point(0, 85)
        Me.PalGroupOtherOptions.Margin = New System.Windows.Forms.Padding(0, 10, 0, 0)
        Me.PalGroupOtherOptions.Name = "PalGroupOtherOptions"
        Me.PalGroupOtherOptions.Padding = New System.Windows.Forms.Padding(7, 0, 7, 0)
        Me.PalGroupOtherOptions.Size = New System.Drawing.Size(391, 57)
        Me.PalGroupOtherOptions.TabIndex = 6
        Me.PalGroupOtherOptions.Text = "Other Options"
        '
        'TableLayoutPanel6
        '
        Me.TableLayoutPanel6.AutoSize = True
        Me.TableLayoutPanel6.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.TableLayoutPanel6.BackColor = System.Drawing.Color.Transparent
        Me.TableLayoutPanel6.ColumnCount = 1
        Me.TableLayoutPanel6.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 156.0!))
        Me.TableLayoutPanel6.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel6.Controls.Add(Me.PalTLPCheckShowWelcomeScreen, 0, 0)
        Me.TableLayoutPanel6.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel6.Location = New System.Drawing.Point(9, 23)
        Me.TableLayoutPanel6.Name = "TableLayoutPanel6"
        Me.TableLayoutPanel6.RowCount = 1
        Me.TableLayoutPanel6.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel6.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel6.Size = New System.Drawing.Size(373, 32)
        Me.TableLayoutPanel6.TabIndex = 7
        '
        'PalTLPCheckShowWelcomeScreen
        '
        Me.PalTLPCheckShowWelcomeScreen.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalTLPCheckShowWelcomeScreen.Location = New System.Drawing.Point(3, 4)
        Me.PalTLPCheckShowWelcomeScreen.Margin = New System.Windows.Forms.Padding(3, 4, 3, 3)
        Me.PalTLPCheckShowWelcomeScreen.Name = "PalTLPCheckShowWelcomeScreen"
        Me.PalTLPCheckShowWelcomeScreen.Properties.Caption = "S&how Welcome Screen"
        Me.PalTLPCheckShowWelcomeScreen.Size = New System.Drawing.Size(367, 20)
        Me.PalTLPCheckShowWelcomeScreen.TabIndex = 11
        '
        'PalGroupLanguage
        '
        Me.PalGroupLanguage.AutoSize = True
        Me.PalGroupLanguage.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.PalGroupLanguage.Controls.Add(Me.DXRadioGroupLanguage)
        Me.PalGroupLanguage.CustomHeaderButtonsLocation = DevExpress.Utils.GroupElementLocation.AfterText
        Me.PalGroupLanguage.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PalGroupLanguage.Location = New System.Drawing.Point(0, 0)
        Me.PalGroupLanguage.Margin = New System.Windows.Forms.Padding(0)
        Me.PalGroupLanguage.Name = "PalGroupLanguage"
        Me.PalGroupLanguage.Padding = New System.Windows.Forms.Padding(7, 0, 7, 0)
        Me.PalGroupLanguage.Size = New System.Drawing.Size(391, 75)
        Me.PalGroupLanguage.TabIndex = 4
        Me.PalGroupLanguage.Text = "Product Language"
        '
        'DXRadioGroupLanguage
        '
        Me.DXRadioGroupLanguage.Dock = System.Windows.Forms.DockStyle.Top
        Me.DXRadioGroupLanguage.Location = New System.Drawing.Point(9, 23)
        Me.DXRadioGroupLanguage.Margin = New System.Windows.Forms.Padding(0, 3, 3, 0)
        Me.DXRadioGroupLanguage.Name = "DXRadioGroupLanguage"
        Me.DXRadioGroupLanguage.Properties.Appearance.BackColor = System.Drawing.Color.Transparent
        Me.DXRadioGroupLanguage.Properties.Appearance.Options.UseBackColor = True
        Me.DXRadioGroupLanguage.Properties.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.DXRadioGroupLanguage.Properties.Columns = 1
        Me.DXRadioGroupLanguage.Properties.Items.AddRange(New DevExpress.XtraEditors.Controls.RadioGroupItem() {New DevExpress.XtraEditors.Controls.RadioGroupItem("OptionNothing", "English"), New DevExpress.XtraEditors.Controls.RadioGroupItem("OptionBackground", "Spanish")})
        Me.DXRadioGroupLanguage.Size = New System.Drawing.Size(373, 50)
        Me.DXRadioGroupLanguage.TabIndex = 5
        '
        'GeneralPreferencesDialog
        '
        Me.Appearance.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.Appearance.Options.UseBackColor = True
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.ClientSize = New System.Drawing.Size(401, 181)
        Me.Location = New System.Drawing.Point(0, 0)
        Me.Name = "GeneralPreferencesDialog"
        Me.Controls.SetChildIndex(Me.DXPanelRoot, 0)
        CType(Me.DXPanelBottom, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXPanelMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanelMain.ResumeLayout(False)
        Me.DXPanelMain.PerformLayout()
        CType(Me.DXPanelRoot, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanelRoot.ResumeLayout(False)
        Me.TableLayoutPanel3.ResumeLayout(False)
        Me.TableLayoutPanel3.PerformLayout()
        CType(Me.PalGroupOtherOptions, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PalGroupOtherOptions.ResumeLayout(False)
        Me.PalGroupOtherOptions.PerformLayout()
        Me.TableLayoutPanel6.ResumeLayout(False)
        CType(Me.PalTLPCheckShowWelcomeScreen.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalGroupLanguage, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PalGroupLanguage.ResumeLayout(False)
        CType(Me.DXRadioGroupLanguage.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TableLayoutPanel3 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents PalGroupOtherOptions As DT.CoreUI.PalGroupControl
    Friend WithEvents TableLayoutPanel6 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents PalGroupLanguage As DT.CoreUI.PalGroupControl
    Friend WithEvents DXRadioGroupLanguage As DevExpress.XtraEditors.RadioGroup
    Friend WithEvents PalTLPCheckShowWelcomeScreen As DT.CoreUI.PalTLPCheckEdit
End Class
