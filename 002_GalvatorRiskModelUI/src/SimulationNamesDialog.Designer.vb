<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SimulationNamesDialog
    Inherits Galvator.DT.CoreUI.GalvatorDialog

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
        Me.TLPanelMain = New System.Windows.Forms.TableLayoutPanel()
        Me.DXGridSimNames = New DevExpress.XtraGrid.GridControl()
        Me.DXGridViewSimNames = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.DXGridColumnSimIndex = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.DXGridColumnSimName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.DXPanelSeparator3 = New DevExpress.XtraEditors.PanelControl()
        Me.DXButtonCopyFromRange = New DevExpress.XtraEditors.SimpleButton()
        CType(Me.DXPanelBottom, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelBottom.SuspendLayout()
        CType(Me.DXPanelMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelMain.SuspendLayout()
        CType(Me.DXPanelRoot, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelRoot.SuspendLayout()
        Me.TLPanelMain.SuspendLayout()
        CType(Me.DXGridSimNames, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXGridViewSimNames, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXPanelSeparator3, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'DXPanelBottom
        '
        Me.DXPanelBottom.Controls.Add(Me.DXButtonCopyFromRange)
        Me.DXPanelBottom.Controls.Add(Me.DXPanelSeparator3)
        Me.DXPanelBottom.Location = New System.Drawing.Point(5, 332)
        Me.DXPanelBottom.Size = New System.Drawing.Size(374, 24)
        Me.DXPanelBottom.TabIndex = 8
        Me.DXPanelBottom.Controls.SetChildIndex(Me.DXPanelSeparator3, 0)
        Me.DXPanelBottom.Controls.SetChildIndex(Me.DXButtonCopyFromRange, 0)
        '
        'DXPanelMain
        '
        Me.DXPanelMain.Controls.Add(Me.TLPanelMain)
        Me.DXPanelMain.Size = New System.Drawing.Size(374, 322)
        '
        'DXPanelRoot
        '
        Me.DXPanelRoot.Size = New System.Drawing.Size(384, 361)
        '
        'TLPanelMain
        '
        Me.TLPanelMain.ColumnCount = 1
        Me.TLPanelMain.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TLPanelMain.Controls.Add(Me.DXGridSimNames, 0, 0)
        Me.TLPanelMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TLPanelMain.Location = New System.Drawing.Point(0, 0)
        Me.TLPanelMain.Name = "TLPanelMain"
        Me.TLPanelMain.RowCount = 1
        Me.TLPanelMain.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TLPanelMain.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 322.0!))
        Me.TLPanelMain.Size = New System.Drawing.Size(374, 322)
        Me.TLPanelMain.TabIndex = 2
        '
        'DXGridSimNames
        '
        Me.DXGridSimNames.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DXGridSimNames.Location = New System.Drawing.Point(0, 0)
        Me.DXGridSimNames.MainView = Me.DXGridViewSimNames
        Me.DXGridSimNames.Margin = New System.Windows.Forms.Padding(0)
        Me.DXGridSimNames.Name = "DXGridSimNames"
        Me.DXGridSimNames.Size = New System.Drawing.Size(374, 322)
        Me.DXGridSimNames.TabIndex = 3
        Me.DXGridSimNames.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.DXGridViewSimNames})
        '
        'DXGridViewSimNames
        '
        Me.DXGridViewSimNames.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.DXGridColumnSimIndex, Me.DXGridColumnSimName})
        Me.DXGridViewSimNames.GridControl = Me.DXGridSimNames
        Me.DXGridViewSimNames.Name = "DXGridViewSimNames"
        Me.DXGridViewSimNames.OptionsBehavior.AllowAddRows = DevExpress.Utils.DefaultBoolean.[True]
        Me.DXGridViewSimNames.OptionsNavigation.EnterMoveNextColumn = True
        Me.DXGridViewSimNames.OptionsSelection.MultiSelect = True
        Me.DXGridViewSimNames.OptionsView.NewItemRowPosition = DevExpress.XtraGrid.Views.Grid.NewItemRowPosition.Bottom
        Me.DXGridViewSimNames.OptionsView.ShowGroupPanel = False
        '
        'DXPanelSeparator3
        '
        Me.DXPanelSeparator3.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.DXPanelSeparator3.Dock = System.Windows.Forms.DockStyle.Left
        Me.DXPanelSeparator3.Location = New System.Drawing.Point(24, 0)
        Me.DXPanelSeparator3.Name = "DXPanelSeparator3"
        Me.DXPanelSeparator3.Size = New System.Drawing.Size(4, 24)
        Me.DXPanelSeparator3.TabIndex = 10
        '
        'DXButtonCopyFromRange
        '
        Me.DXButtonCopyFromRange.AutoSize = True
        Me.DXButtonCopyFromRange.Dock = System.Windows.Forms.DockStyle.Left
        Me.DXButtonCopyFromRange.Location = New System.Drawing.Point(28, 0)
        Me.DXButtonCopyFromRange.Name = "DXButtonCopyFromRange"
        Me.DXButtonCopyFromRange.Size = New System.Drawing.Size(93, 24)
        Me.DXButtonCopyFromRange.TabIndex = 11
        Me.DXButtonCopyFromRange.Text = "Copy from Range"
        '
        'SimulationNamesDialog
        '
        Me.Appearance.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.Appearance.Options.UseBackColor = True
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.ClientSize = New System.Drawing.Size(384, 361)
        Me.Location = New System.Drawing.Point(0, 0)
        Me.Name = "SimulationNamesDialog"
        Me.Text = "Simulation Names"
        CType(Me.DXPanelBottom, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanelBottom.ResumeLayout(False)
        Me.DXPanelBottom.PerformLayout()
        CType(Me.DXPanelMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanelMain.ResumeLayout(False)
        Me.TLPanelMain.ResumeLayout(False)
        CType(Me.DXGridSimNames, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXGridViewSimNames, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXPanelSeparator3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXPanelRoot, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanelRoot.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents TLPanelMain As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents DXGridSimNames As DevExpress.XtraGrid.GridControl
    Friend WithEvents DXGridViewSimNames As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents DXGridColumnSimIndex As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents DXGridColumnSimName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents DXButtonCopyFromRange As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents DXPanelSeparator3 As DevExpress.XtraEditors.PanelControl
End Class
