Imports Galvator.DT.CoreUI

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class ResultsDBExportDialog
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
        Me.TableLayoutPanelMain = New System.Windows.Forms.TableLayoutPanel()
        Me.PalGroupControlOptions = New Galvator.DT.CoreUI.PalGroupControl()
        Me.TableLayoutPanelOptions = New System.Windows.Forms.TableLayoutPanel()
        Me.PalTLPLabelFileType = New Galvator.DT.CoreUI.PalTLPLabel()
        Me.PalComboEditFileType = New Galvator.DT.CoreUI.PalComboEdit()
        Me.PalTLPLabelFileLocation = New Galvator.DT.CoreUI.PalTLPLabel()
        Me.PalFileSelectorSaveTo = New Galvator.DT.CoreUI.PalFileSelector()
        CType(Me.DXPanelBottom, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXPanelMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelMain.SuspendLayout()
        CType(Me.DXPanelRoot, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelRoot.SuspendLayout()
        Me.TableLayoutPanelMain.SuspendLayout()
        CType(Me.PalGroupControlOptions, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PalGroupControlOptions.SuspendLayout()
        Me.TableLayoutPanelOptions.SuspendLayout()
        CType(Me.PalComboEditFileType.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'DXPanelBottom
        '
        Me.DXPanelBottom.Location = New System.Drawing.Point(5, 159)
        Me.DXPanelBottom.Size = New System.Drawing.Size(438, 24)
        Me.DXPanelBottom.TabIndex = 11
        '
        'DXPanelMain
        '
        Me.DXPanelMain.Controls.Add(Me.TableLayoutPanelMain)
        Me.DXPanelMain.Size = New System.Drawing.Size(438, 149)
        '
        'DXPanelRoot
        '
        Me.DXPanelRoot.Size = New System.Drawing.Size(448, 188)
        '
        'TableLayoutPanelMain
        '
        Me.TableLayoutPanelMain.ColumnCount = 2
        Me.TableLayoutPanelMain.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle)
        Me.TableLayoutPanelMain.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanelMain.Controls.Add(Me.PalGroupControlOptions, 0, 1)
        Me.TableLayoutPanelMain.Controls.Add(Me.PalTLPLabelFileLocation, 0, 0)
        Me.TableLayoutPanelMain.Controls.Add(Me.PalFileSelectorSaveTo, 1, 0)
        Me.TableLayoutPanelMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanelMain.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanelMain.Name = "TableLayoutPanelMain"
        Me.TableLayoutPanelMain.Padding = New System.Windows.Forms.Padding(10)
        Me.TableLayoutPanelMain.RowCount = 2
        Me.TableLayoutPanelMain.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 33.33333!))
        Me.TableLayoutPanelMain.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 66.66666!))
        Me.TableLayoutPanelMain.Size = New System.Drawing.Size(438, 149)
        Me.TableLayoutPanelMain.TabIndex = 3
        '
        'PalGroupControlOptions
        '
        Me.PalGroupControlOptions.AutoSize = True
        Me.TableLayoutPanelMain.SetColumnSpan(Me.PalGroupControlOptions, 2)
        Me.PalGroupControlOptions.Controls.Add(Me.TableLayoutPanelOptions)
        Me.PalGroupControlOptions.CustomHeaderButtonsLocation = DevExpress.Utils.GroupElementLocation.AfterText
        Me.PalGroupControlOptions.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PalGroupControlOptions.Location = New System.Drawing.Point(13, 56)
        Me.PalGroupControlOptions.Name = "PalGroupControlOptions"
        Me.PalGroupControlOptions.Size = New System.Drawing.Size(412, 80)
        Me.PalGroupControlOptions.TabIndex = 6
        Me.PalGroupControlOptions.Text = "Options"
        '
        'TableLayoutPanelOptions
        '
        Me.TableLayoutPanelOptions.ColumnCount = 4
        Me.TableLayoutPanelOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle)
        Me.TableLayoutPanelOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 60.0!))
        Me.TableLayoutPanelOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanelOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 60.0!))
        Me.TableLayoutPanelOptions.Controls.Add(Me.PalTLPLabelFileType, 0, 0)
        Me.TableLayoutPanelOptions.Controls.Add(Me.PalComboEditFileType, 2, 0)
        Me.TableLayoutPanelOptions.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanelOptions.Location = New System.Drawing.Point(2, 23)
        Me.TableLayoutPanelOptions.Name = "TableLayoutPanelOptions"
        Me.TableLayoutPanelOptions.Padding = New System.Windows.Forms.Padding(10)
        Me.TableLayoutPanelOptions.RowCount = 1
        Me.TableLayoutPanelOptions.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanelOptions.Size = New System.Drawing.Size(408, 55)
        Me.TableLayoutPanelOptions.TabIndex = 7
        '
        'PalTLPLabelFileType
        '
        Me.PalTLPLabelFileType.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.PalTLPLabelFileType.Location = New System.Drawing.Point(13, 16)
        Me.PalTLPLabelFileType.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.PalTLPLabelFileType.Name = "PalTLPLabelFileType"
        Me.PalTLPLabelFileType.Size = New System.Drawing.Size(43, 13)
        Me.PalTLPLabelFileType.TabIndex = 8
        Me.PalTLPLabelFileType.Text = "File Type"
        '
        'PalComboEditFileType
        '
        Me.PalComboEditFileType.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PalComboEditFileType.Location = New System.Drawing.Point(122, 13)
        Me.PalComboEditFileType.Name = "PalComboEditFileType"
        Me.PalComboEditFileType.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.PalComboEditFileType.Size = New System.Drawing.Size(213, 20)
        Me.PalComboEditFileType.TabIndex = 9
        '
        'PalTLPLabelFileLocation
        '
        Me.PalTLPLabelFileLocation.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.PalTLPLabelFileLocation.Location = New System.Drawing.Point(13, 16)
        Me.PalTLPLabelFileLocation.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.PalTLPLabelFileLocation.Name = "PalTLPLabelFileLocation"
        Me.PalTLPLabelFileLocation.Size = New System.Drawing.Size(59, 13)
        Me.PalTLPLabelFileLocation.TabIndex = 4
        Me.PalTLPLabelFileLocation.Text = "File Location"
        '
        'PalFileSelectorSaveTo
        '
        Me.PalFileSelectorSaveTo.AutoSize = True
        Me.PalFileSelectorSaveTo.ButtonCaption = "&Browse"
        Me.PalFileSelectorSaveTo.FileDialogMode = Galvator.DT.CoreUI.PalFileSelector.DialogMode.OpenFile
        Me.PalFileSelectorSaveTo.Location = New System.Drawing.Point(78, 13)
        Me.PalFileSelectorSaveTo.Name = "PalFileSelectorSaveTo"
        Me.PalFileSelectorSaveTo.Size = New System.Drawing.Size(347, 20)
        Me.PalFileSelectorSaveTo.TabIndex = 5
        '
        'ResultsDBExportDialog
        '
        Me.Appearance.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.Appearance.Options.UseBackColor = True
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.[Dpi]
        Me.ClientSize = New System.Drawing.Size(448, 188)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Location = New System.Drawing.Point(0, 0)
        Me.Name = "ResultsDBExportDialog"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "@Risk - Export Simulation Results"
        Me.Controls.SetChildIndex(Me.DXPanelRoot, 0)
        CType(Me.DXPanelBottom, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXPanelMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanelMain.ResumeLayout(False)
        CType(Me.DXPanelRoot, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanelRoot.ResumeLayout(False)
        Me.TableLayoutPanelMain.ResumeLayout(False)
        Me.TableLayoutPanelMain.PerformLayout()
        CType(Me.PalGroupControlOptions, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PalGroupControlOptions.ResumeLayout(False)
        Me.TableLayoutPanelOptions.ResumeLayout(False)
        Me.TableLayoutPanelOptions.PerformLayout()
        CType(Me.PalComboEditFileType.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents TableLayoutPanelMain As TableLayoutPanel
    Friend WithEvents PalGroupControlOptions As PalGroupControl
    Friend WithEvents TableLayoutPanelOptions As TableLayoutPanel
    Friend WithEvents PalTLPLabelFileType As PalTLPLabel
    Friend WithEvents PalComboEditFileType As PalComboEdit
    Friend WithEvents PalTLPLabelFileLocation As PalTLPLabel
    Friend WithEvents PalFileSelectorSaveTo As PalFileSelector
End Class
