<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PalDistDelimiterPopupControl
    Inherits DevExpress.XtraEditors.XtraUserControl

    'UserControl overrides dispose to clean up the component list.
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
        Me.TableLayoutMain = New System.Windows.Forms.TableLayoutPanel()
        Me.PalTLPLabelNumDelimitedCurves = New Galvator.DT.CoreUI.PalTLPLabel()
        Me.PalTLPLabelLeftPercentile = New Galvator.DT.CoreUI.PalTLPLabel()
        Me.PalTLPLabelRightPercentile = New Galvator.DT.CoreUI.PalTLPLabel()
        Me.PalTextLeftPercentile = New Galvator.DT.CoreUI.PalTextEdit()
        Me.PalTextRightPercentile = New Galvator.DT.CoreUI.PalTextEdit()
        Me.PalTextMaxCurves = New Galvator.DT.CoreUI.PalTextEdit()
        Me.TableLayoutMain.SuspendLayout()
        CType(Me.PalTextLeftPercentile.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalTextRightPercentile.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalTextMaxCurves.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'TableLayoutMain
        '
        Me.TableLayoutMain.AutoSize = True
        Me.TableLayoutMain.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.TableLayoutMain.ColumnCount = 2
        Me.TableLayoutMain.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle)
        Me.TableLayoutMain.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutMain.Controls.Add(Me.PalTLPLabelNumDelimitedCurves, 0, 2)
        Me.TableLayoutMain.Controls.Add(Me.PalTLPLabelLeftPercentile, 0, 0)
        Me.TableLayoutMain.Controls.Add(Me.PalTLPLabelRightPercentile, 0, 1)
        Me.TableLayoutMain.Controls.Add(Me.PalTextLeftPercentile, 1, 0)
        Me.TableLayoutMain.Controls.Add(Me.PalTextRightPercentile, 1, 1)
        Me.TableLayoutMain.Controls.Add(Me.PalTextMaxCurves, 1, 2)
        Me.TableLayoutMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutMain.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutMain.Name = "TableLayoutMain"
        Me.TableLayoutMain.RowCount = 4
        Me.TableLayoutMain.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.TableLayoutMain.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.TableLayoutMain.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.TableLayoutMain.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutMain.Size = New System.Drawing.Size(151, 84)
        Me.TableLayoutMain.TabIndex = 3
        '
        'PalTLPLabelNumDelimitedCurves
        '
        Me.PalTLPLabelNumDelimitedCurves.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.PalTLPLabelNumDelimitedCurves.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalTLPLabelNumDelimitedCurves.Location = New System.Drawing.Point(3, 58)
        Me.PalTLPLabelNumDelimitedCurves.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.PalTLPLabelNumDelimitedCurves.Name = "PalTLPLabelNumDelimitedCurves"
        Me.PalTLPLabelNumDelimitedCurves.Size = New System.Drawing.Size(57, 13)
        Me.PalTLPLabelNumDelimitedCurves.TabIndex = 9
        Me.PalTLPLabelNumDelimitedCurves.Text = "&Max Curves"
        '
        'PalTLPLabelLeftPercentile
        '
        Me.PalTLPLabelLeftPercentile.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.PalTLPLabelLeftPercentile.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalTLPLabelLeftPercentile.Location = New System.Drawing.Point(3, 6)
        Me.PalTLPLabelLeftPercentile.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.PalTLPLabelLeftPercentile.Name = "PalTLPLabelLeftPercentile"
        Me.PalTLPLabelLeftPercentile.Size = New System.Drawing.Size(69, 13)
        Me.PalTLPLabelLeftPercentile.TabIndex = 3
        Me.PalTLPLabelLeftPercentile.Text = "&Left Percentile"
        '
        'PalTLPLabelRightPercentile
        '
        Me.PalTLPLabelRightPercentile.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.PalTLPLabelRightPercentile.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalTLPLabelRightPercentile.Location = New System.Drawing.Point(3, 32)
        Me.PalTLPLabelRightPercentile.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.PalTLPLabelRightPercentile.Name = "PalTLPLabelRightPercentile"
        Me.PalTLPLabelRightPercentile.Size = New System.Drawing.Size(75, 13)
        Me.PalTLPLabelRightPercentile.TabIndex = 6
        Me.PalTLPLabelRightPercentile.Text = "&Right Percentile"
        '
        'PalTextLeftPercentile
        '
        Me.PalTextLeftPercentile.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PalTextLeftPercentile.Location = New System.Drawing.Point(84, 3)
        Me.PalTextLeftPercentile.Name = "PalTextLeftPercentile"
        Me.PalTextLeftPercentile.Size = New System.Drawing.Size(64, 20)
        Me.PalTextLeftPercentile.TabIndex = 4
        '
        'PalTextRightPercentile
        '
        Me.PalTextRightPercentile.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PalTextRightPercentile.Location = New System.Drawing.Point(84, 29)
        Me.PalTextRightPercentile.Name = "PalTextRightPercentile"
        Me.PalTextRightPercentile.Size = New System.Drawing.Size(64, 20)
        Me.PalTextRightPercentile.TabIndex = 7
        '
        'PalTextMaxCurves
        '
        Me.PalTextMaxCurves.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PalTextMaxCurves.Location = New System.Drawing.Point(84, 55)
        Me.PalTextMaxCurves.Name = "PalTextMaxCurves"
        Me.PalTextMaxCurves.Size = New System.Drawing.Size(64, 20)
        Me.PalTextMaxCurves.TabIndex = 10
        '
        'PalDistDelimiterPopupControl
        '
        Me.Appearance.BackColor = System.Drawing.Color.FromArgb(CType(CType(235, Byte), Integer), CType(CType(236, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.Appearance.Options.UseBackColor = True
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.Controls.Add(Me.TableLayoutMain)
        Me.Name = "PalDistDelimiterPopupControl"
        Me.Size = New System.Drawing.Size(151, 84)
        Me.TableLayoutMain.ResumeLayout(False)
        Me.TableLayoutMain.PerformLayout()
        CType(Me.PalTextLeftPercentile.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalTextRightPercentile.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalTextMaxCurves.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents TableLayoutMain As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents PalTLPLabelNumDelimitedCurves As DT.CoreUI.PalTLPLabel
    Friend WithEvents PalTLPLabelLeftPercentile As DT.CoreUI.PalTLPLabel
    Friend WithEvents PalTLPLabelRightPercentile As DT.CoreUI.PalTLPLabel
    Friend WithEvents PalTextLeftPercentile As DT.CoreUI.PalTextEdit
    Friend WithEvents PalTextRightPercentile As DT.CoreUI.PalTextEdit
    Friend WithEvents PalTextMaxCurves As DT.CoreUI.PalTextEdit
End Class
