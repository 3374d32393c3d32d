<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DistributionArtistOptionsDialog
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
        Me.TLPanelArtistOptions = New System.Windows.Forms.TableLayoutPanel()
        Me.PalTLPLabelDistributionName = New Galvator.DT.CoreUI.PalTLPLabel()
        Me.PalTLPLabelDistributionFormat = New Galvator.DT.CoreUI.PalTLPLabel()
        Me.PalTLPLabelMinimum = New Galvator.DT.CoreUI.PalTLPLabel()
        Me.PalTLPLabelMaximum = New Galvator.DT.CoreUI.PalTLPLabel()
        Me.PalTLPLabelNumberOfPoints = New Galvator.DT.CoreUI.PalTLPLabel()
        Me.PalTextDistributionName = New Galvator.DT.CoreUI.PalTextEdit()
        Me.PalTLPCheckDateFormatting = New Galvator.DT.CoreUI.PalTLPCheckEdit()
        Me.PalEnumDistributionFormat = New Galvator.DT.CoreUI.PalEnumCombo()
        Me.PalTextMinimum = New Galvator.DT.CoreUI.PalTextEdit()
        Me.PalTextMaximum = New Galvator.DT.CoreUI.PalTextEdit()
        Me.PalTextNumberOfPoints = New Galvator.DT.CoreUI.PalTextEdit()
        CType(Me.DXPanelBottom, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXPanelMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelMain.SuspendLayout()
        CType(Me.DXPanelRoot, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelRoot.SuspendLayout()
        Me.TLPanelArtistOptions.SuspendLayout()
        CType(Me.PalTextDistributionName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalTLPCheckDateFormatting.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalEnumDistributionFormat.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalTextMinimum.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalTextMaximum.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalTextNumberOfPoints.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'DXPanelBottom
        '
        Me.DXPanelBottom.Location = New System.Drawing.Point(5, 185)
        Me.DXPanelBottom.Size = New System.Drawing.Size(342, 24)
        Me.DXPanelBottom.TabIndex = 20
        '
        'DXPanelMain
        '
        Me.DXPanelMain.Controls.Add(Me.TLPanelArtistOptions)
        Me.DXPanelMain.Size = New System.Drawing.Size(342, 174)
        Me.DXPanelMain.TabIndex = 2
        '
        'DXPanelRoot
        '
        Me.DXPanelRoot.Size = New System.Drawing.Size(352, 213)
        '
        'TLPanelArtistOptions
        '
        Me.TLPanelArtistOptions.ColumnCount = 2
        Me.TLPanelArtistOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 43.85965!))
        Me.TLPanelArtistOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 56.14035!))
        Me.TLPanelArtistOptions.Controls.Add(Me.PalTLPLabelDistributionName, 0, 0)
        Me.TLPanelArtistOptions.Controls.Add(Me.PalTLPLabelDistributionFormat, 0, 1)
        Me.TLPanelArtistOptions.Controls.Add(Me.PalTLPLabelMinimum, 0, 3)
        Me.TLPanelArtistOptions.Controls.Add(Me.PalTLPLabelMaximum, 0, 4)
        Me.TLPanelArtistOptions.Controls.Add(Me.PalTLPLabelNumberOfPoints, 0, 5)
        Me.TLPanelArtistOptions.Controls.Add(Me.PalTextDistributionName, 1, 0)
        Me.TLPanelArtistOptions.Controls.Add(Me.PalTLPCheckDateFormatting, 1, 2)
        Me.TLPanelArtistOptions.Controls.Add(Me.PalEnumDistributionFormat, 1, 1)
        Me.TLPanelArtistOptions.Controls.Add(Me.PalTextMinimum, 1, 3)
        Me.TLPanelArtistOptions.Controls.Add(Me.PalTextMaximum, 1, 4)
        Me.TLPanelArtistOptions.Controls.Add(Me.PalTextNumberOfPoints, 1, 5)
        Me.TLPanelArtistOptions.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TLPanelArtistOptions.Location = New System.Drawing.Point(0, 0)
        Me.TLPanelArtistOptions.Name = "TLPanelArtistOptions"
        Me.TLPanelArtistOptions.RowCount = 6
        Me.TLPanelArtistOptions.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TLPanelArtistOptions.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TLPanelArtistOptions.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TLPanelArtistOptions.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TLPanelArtistOptions.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TLPanelArtistOptions.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TLPanelArtistOptions.Size = New System.Drawing.Size(342, 174)
        Me.TLPanelArtistOptions.TabIndex = 3
        '
        'PalTLPLabelDistributionName
        '
        Me.PalTLPLabelDistributionName.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.PalTLPLabelDistributionName.Location = New System.Drawing.Point(3, 6)
        Me.PalTLPLabelDistributionName.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.PalTLPLabelDistributionName.Name = "PalTLPLabelDistributionName"
        Me.PalTLPLabelDistributionName.Size = New System.Drawing.Size(27, 13)
        Me.PalTLPLabelDistributionName.TabIndex = 4
        Me.PalTLPLabelDistributionName.Text = "Name"
        '
        'PalTLPLabelDistributionFormat
        '
        Me.PalTLPLabelDistributionFormat.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.PalTLPLabelDistributionFormat.Location = New System.Drawing.Point(3, 32)
        Me.PalTLPLabelDistributionFormat.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.PalTLPLabelDistributionFormat.Name = "PalTLPLabelDistributionFormat"
        Me.PalTLPLabelDistributionFormat.Size = New System.Drawing.Size(91, 13)
        Me.PalTLPLabelDistributionFormat.TabIndex = 7
        Me.PalTLPLabelDistributionFormat.Text = "Distribution Format"
        '
        'PalTLPLabelMinimum
        '
        Me.PalTLPLabelMinimum.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.PalTLPLabelMinimum.Location = New System.Drawing.Point(3, 84)
        Me.PalTLPLabelMinimum.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.PalTLPLabelMinimum.Name = "PalTLPLabelMinimum"
        Me.PalTLPLabelMinimum.Size = New System.Drawing.Size(40, 13)
        Me.PalTLPLabelMinimum.TabIndex = 11
        Me.PalTLPLabelMinimum.Text = "Minimum"
        '
        'PalTLPLabelMaximum
        '
        Me.PalTLPLabelMaximum.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.PalTLPLabelMaximum.Location = New System.Drawing.Point(3, 110)
        Me.PalTLPLabelMaximum.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.PalTLPLabelMaximum.Name = "PalTLPLabelMaximum"
        Me.PalTLPLabelMaximum.Size = New System.Drawing.Size(44, 13)
        Me.PalTLPLabelMaximum.TabIndex = 14
        Me.PalTLPLabelMaximum.Text = "Maximum"
        '
        'PalTLPLabelNumberOfPoints
        '
        Me.PalTLPLabelNumberOfPoints.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.PalTLPLabelNumberOfPoints.Location = New System.Drawing.Point(3, 136)
        Me.PalTLPLabelNumberOfPoints.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.PalTLPLabelNumberOfPoints.Name = "PalTLPLabelNumberOfPoints"
        Me.PalTLPLabelNumberOfPoints.Size = New System.Drawing.Size(82, 13)
        Me.PalTLPLabelNumberOfPoints.TabIndex = 17
        Me.PalTLPLabelNumberOfPoints.Text = "Number of Points"
        '
        'PalTextDistributionName
        '
        Me.PalTextDistributionName.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PalTextDistributionName.Location = New System.Drawing.Point(153, 3)
        Me.PalTextDistributionName.Name = "PalTextDistributionName"
        Me.PalTextDistributionName.Size = New System.Drawing.Size(186, 20)
        Me.PalTextDistributionName.TabIndex = 5
        '
        'PalTLPCheckDateFormatting
        '
        Me.PalTLPCheckDateFormatting.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PalTLPCheckDateFormatting.Location = New System.Drawing.Point(153, 56)
        Me.PalTLPCheckDateFormatting.Margin = New System.Windows.Forms.Padding(3, 4, 3, 3)
        Me.PalTLPCheckDateFormatting.Name = "PalTLPCheckDateFormatting"
        Me.PalTLPCheckDateFormatting.Properties.Caption = "Date Formatting"
        Me.PalTLPCheckDateFormatting.Size = New System.Drawing.Size(186, 19)
        Me.PalTLPCheckDateFormatting.TabIndex = 10
        '
        'PalEnumDistributionFormat
        '
        Me.PalEnumDistributionFormat.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PalEnumDistributionFormat.Location = New System.Drawing.Point(153, 29)
        Me.PalEnumDistributionFormat.Name = "PalEnumDistributionFormat"
        Me.PalEnumDistributionFormat.Properties.AutoComplete = False
        Me.PalEnumDistributionFormat.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.PalEnumDistributionFormat.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.PalEnumDistributionFormat.SelectedEnum = Integer.MinValue
        Me.PalEnumDistributionFormat.Size = New System.Drawing.Size(186, 20)
        Me.PalEnumDistributionFormat.TabIndex = 8
        '
        'PalTextMinimum
        '
        Me.PalTextMinimum.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PalTextMinimum.EditValue = 0.0R
        Me.PalTextMinimum.Location = New System.Drawing.Point(153, 81)
        Me.PalTextMinimum.Name = "PalTextMinimum"
        Me.PalTextMinimum.Size = New System.Drawing.Size(186, 20)
        Me.PalTextMinimum.TabIndex = 12
        '
        'PalTextMaximum
        '
        Me.PalTextMaximum.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PalTextMaximum.EditValue = 1.0R
        Me.PalTextMaximum.Location = New System.Drawing.Point(153, 107)
        Me.PalTextMaximum.Name = "PalTextMaximum"
        Me.PalTextMaximum.Size = New System.Drawing.Size(186, 20)
        Me.PalTextMaximum.TabIndex = 15
        '
        'PalTextNumberOfPoints
        '
        Me.PalTextNumberOfPoints.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PalTextNumberOfPoints.EditValue = 10.0!
        Me.PalTextNumberOfPoints.Location = New System.Drawing.Point(153, 133)
        Me.PalTextNumberOfPoints.Name = "PalTextNumberOfPoints"
        Me.PalTextNumberOfPoints.Size = New System.Drawing.Size(186, 20)
        Me.PalTextNumberOfPoints.TabIndex = 18
        '
        'DistributionArtistOptionsDialog
        '
        Me.Appearance.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.Appearance.Options.UseBackColor = True
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(352, 213)
        Me.Location = New System.Drawing.Point(0, 0)
        Me.Name = "DistributionArtistOptionsDialog"
        Me.Text = "DistributionArtistOptionsDialog"
        Me.Controls.SetChildIndex(Me.DXPanelRoot, 0)
        CType(Me.DXPanelBottom, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXPanelMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanelMain.ResumeLayout(False)
        CType(Me.DXPanelRoot, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanelRoot.ResumeLayout(False)
        Me.TLPanelArtistOptions.ResumeLayout(False)
        Me.TLPanelArtistOptions.PerformLayout()
        CType(Me.PalTextDistributionName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalTLPCheckDateFormatting.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalEnumDistributionFormat.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalTextMinimum.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalTextMaximum.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalTextNumberOfPoints.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TLPanelArtistOptions As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents PalTLPLabelDistributionName As Galvator.DT.CoreUI.PalTLPLabel
    Friend WithEvents PalTLPLabelDistributionFormat As Galvator.DT.CoreUI.PalTLPLabel
    Friend WithEvents PalTLPLabelMinimum As Galvator.DT.CoreUI.PalTLPLabel
    Friend WithEvents PalTLPLabelMaximum As Galvator.DT.CoreUI.PalTLPLabel
    Friend WithEvents PalTLPLabelNumberOfPoints As Galvator.DT.CoreUI.PalTLPLabel
    Friend WithEvents PalTextDistributionName As Galvator.DT.CoreUI.PalTextEdit
    Friend WithEvents PalTLPCheckDateFormatting As Galvator.DT.CoreUI.PalTLPCheckEdit
    Friend WithEvents PalEnumDistributionFormat As Galvator.DT.CoreUI.PalEnumCombo
    Friend WithEvents PalTextMinimum As Galvator.DT.CoreUI.PalTextEdit
    Friend WithEvents PalTextMaximum As Galvator.DT.CoreUI.PalTextEdit
    Friend WithEvents PalTextNumberOfPoints As Galvator.DT.CoreUI.PalTextEdit

End Class
