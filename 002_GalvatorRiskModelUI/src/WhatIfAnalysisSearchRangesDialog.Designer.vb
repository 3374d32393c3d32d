<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class WhatIfAnalysisSearchRangesDialog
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(WhatIfAnalysisSearchRangesDialog))
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.PalTLPLabelFootNote = New Galvator.DT.CoreUI.PalTLPLabel()
        Me.PalTLPLabelHeader = New Galvator.DT.CoreUI.PalTLPLabel()
        Me.DXTreeList = New DevExpress.XtraTreeList.TreeList()
        CType(Me.DXPanelBottom, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXPanelMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelMain.SuspendLayout()
        CType(Me.DXPanelRoot, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelRoot.SuspendLayout()
        Me.TableLayoutPanel1.SuspendLayout()
        CType(Me.DXTreeList, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'DXPanelBottom
        '
        Me.DXPanelBottom.Location = New System.Drawing.Point(5, 389)
        Me.DXPanelBottom.Size = New System.Drawing.Size(338, 24)
        Me.DXPanelBottom.TabIndex = 9
        '
        'DXPanelMain
        '
        Me.DXPanelMain.Controls.Add(Me.TableLayoutPanel1)
        Me.DXPanelMain.Size = New System.Drawing.Size(338, 379)
        '
        'DXPanelRoot
        '
        Me.DXPanelRoot.Size = New System.Drawing.Size(348, 418)
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.ColumnCount = 1
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel1.Controls.Add(Me.PalTLPLabelFootNote, 0, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.PalTLPLabelHeader, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.DXTreeList, 0, 1)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 3
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(338, 379)
        Me.TableLayoutPanel1.TabIndex = 3
        '
        'PalTLPLabelFootNote
        '
        Me.PalTLPLabelFootNote.Appearance.Options.UseTextOptions = True
        Me.PalTLPLabelFootNote.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.PalTLPLabelFootNote.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.PalTLPLabelFootNote.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalTLPLabelFootNote.Location = New System.Drawing.Point(3, 284)
        Me.PalTLPLabelFootNote.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.PalTLPLabelFootNote.Name = "PalTLPLabelFootNote"
        Me.PalTLPLabelFootNote.Size = New System.Drawing.Size(335, 52)
        Me.PalTLPLabelFootNote.TabIndex = 8
        Me.PalTLPLabelFootNote.Text = resources.GetString("PalTLPLabelFootNote.Text")
        Me.PalTLPLabelFootNote.UseMnemonic = False
        '
        'PalTLPLabelHeader
        '
        Me.PalTLPLabelHeader.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.PalTLPLabelHeader.Location = New System.Drawing.Point(3, 6)
        Me.PalTLPLabelHeader.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.PalTLPLabelHeader.Name = "PalTLPLabelHeader"
        Me.PalTLPLabelHeader.Size = New System.Drawing.Size(335, 13)
        Me.PalTLPLabelHeader.TabIndex = 4
        Me.PalTLPLabelHeader.Text = "Select Workbooks, Sheets and Ranges to Search:"
        Me.PalTLPLabelHeader.UseMnemonic = False
        '
        'DXTreeList
        '
        Me.DXTreeList.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DXTreeList.Location = New System.Drawing.Point(3, 25)
        Me.DXTreeList.Name = "DXTreeList"
        Me.DXTreeList.Size = New System.Drawing.Size(335, 250)
        Me.DXTreeList.TabIndex = 5
        '
        'WhatIfAnalysisSearchRangesDialog
        '
        Me.Appearance.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.Appearance.Options.UseBackColor = True
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.ClientSize = New System.Drawing.Size(348, 418)
        Me.Location = New System.Drawing.Point(0, 0)
        Me.Name = "WhatIfAnalysisSearchRangesDialog"
        Me.Text = "What-If Analysis Search Ranges"
        Me.Controls.SetChildIndex(Me.DXPanelRoot, 0)
        CType(Me.DXPanelBottom, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXPanelMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanelMain.ResumeLayout(False)
        CType(Me.DXPanelRoot, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanelRoot.ResumeLayout(False)
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel1.PerformLayout()
        CType(Me.DXTreeList, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents TableLayoutPanel1 As TableLayoutPanel
    Friend WithEvents PalTLPLabelHeader As DT.CoreUI.PalTLPLabel
    Friend WithEvents DXTreeList As DevExpress.XtraTreeList.TreeList
    Friend WithEvents PalTLPLabelFootNote As DT.CoreUI.PalTLPLabel
End Class
