Imports DevExpress.LookAndFeel
Imports DevExpress.XtraBars.Docking2010
Imports DevExpress.XtraBars.Docking2010.Views.WindowsUI
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views
Imports DevExpress.XtraGrid.Views.Grid
Imports Galvator
Imports Galvator.DT.Core
Imports Galvator.DT.CoreUI
Imports Galvator.DT.XLUtil
Imports Galvator.Evolver.Main
Imports Galvator.Evolver.MainUI

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class OptimizationConstraintTableValuesDialog
    Inherits GalvatorDialog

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

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.DXPanelControlOptionsSeparator = New DevExpress.XtraEditors.PanelControl()
        Me.DXButtonFromExcelRange = New DevExpress.XtraEditors.SimpleButton()
        Me.DXGridControlTableValues = New DevExpress.XtraGrid.GridControl()
        Me.DXGridViewTableValues = New DevExpress.XtraGrid.Views.Grid.GridView()
        CType(Me.DXPanelBottom, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelBottom.SuspendLayout()
        CType(Me.DXPanelMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelMain.SuspendLayout()
        CType(Me.DXPanelRoot, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelRoot.SuspendLayout()
        CType(Me.DXPanelControlOptionsSeparator, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXGridControlTableValues, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXGridViewTableValues, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'DXPanelBottom
        '
        Me.DXPanelBottom.Controls.Add(Me.DXButtonFromExcelRange)
        Me.DXPanelBottom.Controls.Add(Me.DXPanelControlOptionsSeparator)
        Me.DXPanelBottom.Location = New System.Drawing.Point(5, 192)
        Me.DXPanelBottom.Size = New System.Drawing.Size(278, 24)
        Me.DXPanelBottom.TabIndex = 3
        Me.DXPanelBottom.Controls.SetChildIndex(Me.DXPanelControlOptionsSeparator, 0)
        Me.DXPanelBottom.Controls.SetChildIndex(Me.DXButtonFromExcelRange, 0)
        '
        'DXPanelMain
        '
        Me.DXPanelMain.Controls.Add(Me.DXGridControlTableValues)
        Me.DXPanelMain.Size = New System.Drawing.Size(278, 182)
        Me.DXPanelMain.TabIndex = 2
        '
        'DXPanelRoot
        '
        Me.DXPanelRoot.Size = New System.Drawing.Size(288, 221)
        '
        'DXPanelControlOptionsSeparator
        '
        Me.DXPanelControlOptionsSeparator.AutoSize = True
        Me.DXPanelControlOptionsSeparator.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.DXPanelControlOptionsSeparator.Dock = System.Windows.Forms.DockStyle.Left
        Me.DXPanelControlOptionsSeparator.Location = New System.Drawing.Point(24, 0)
        Me.DXPanelControlOptionsSeparator.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.DXPanelControlOptionsSeparator.MinimumSize = New System.Drawing.Size(4, 0)
        Me.DXPanelControlOptionsSeparator.Name = "DXPanelControlOptionsSeparator"
        Me.DXPanelControlOptionsSeparator.Size = New System.Drawing.Size(4, 24)
        Me.DXPanelControlOptionsSeparator.TabIndex = 8
        '
        'DXButtonFromExcelRange
        '
        Me.DXButtonFromExcelRange.AutoSize = True
        Me.DXButtonFromExcelRange.Dock = System.Windows.Forms.DockStyle.Left
        Me.DXButtonFromExcelRange.Location = New System.Drawing.Point(28, 0)
        Me.DXButtonFromExcelRange.MinimumSize = New System.Drawing.Size(40, 0)
        Me.DXButtonFromExcelRange.Name = "DXButtonFromExcelRange"
        Me.DXButtonFromExcelRange.Size = New System.Drawing.Size(93, 24)
        Me.DXButtonFromExcelRange.TabIndex = 5
        Me.DXButtonFromExcelRange.Text = "From Excel Range"
        '
        'DXGridControlTableValues
        '
        Me.DXGridControlTableValues.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DXGridControlTableValues.Location = New System.Drawing.Point(0, 0)
        Me.DXGridControlTableValues.MainView = Me.DXGridViewTableValues
        Me.DXGridControlTableValues.Name = "DXGridControlTableValues"
        Me.DXGridControlTableValues.Size = New System.Drawing.Size(278, 182)
        Me.DXGridControlTableValues.TabIndex = 0
        Me.DXGridControlTableValues.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.DXGridViewTableValues})
        '
        'DXGridViewTableValues
        '
        Me.DXGridViewTableValues.GridControl = Me.DXGridControlTableValues
        Me.DXGridViewTableValues.Name = "DXGridViewTableValues"
        '
        'OptimizationConstraintTableValuesDialog
        '
        Me.Appearance.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.Appearance.Options.UseBackColor = True
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(288, 221)
        Me.Location = New System.Drawing.Point(0, 0)
        Me.Name = "OptimizationConstraintTableValuesDialog"
        Me.Text = "OptimizationConstraintTableValuesDialog"
        Me.Controls.SetChildIndex(Me.DXPanelRoot, 0)
        CType(Me.DXPanelBottom, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanelBottom.ResumeLayout(False)
        Me.DXPanelBottom.PerformLayout()
        CType(Me.DXPanelMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanelMain.ResumeLayout(False)
        CType(Me.DXPanelRoot, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanelRoot.ResumeLayout(False)
        CType(Me.DXPanelControlOptionsSeparator, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXGridControlTableValues, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXGridViewTableValues, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Private WithEvents DXPanelControlOptionsSeparator As DevExpress.XtraEditors.PanelControl
    Private WithEvents DXButtonFromExcelRange As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents DXGridControlTableValues As GridControl
    Friend WithEvents DXGridViewTableValues As GridView
End Class
