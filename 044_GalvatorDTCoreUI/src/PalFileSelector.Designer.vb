<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PalFileSelector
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
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.DXButtonBrowse = New DevExpress.XtraEditors.SimpleButton()
        Me.DXTextFileLocation = New DevExpress.XtraEditors.TextEdit()
        Me.TableLayoutPanel1.SuspendLayout()
        CType(Me.DXTextFileLocation.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.AutoSize = True
        Me.TableLayoutPanel1.ColumnCount = 3
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 6.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 75.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.DXButtonBrowse, 2, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.DXTextFileLocation, 0, 0)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel1.Margin = New System.Windows.Forms.Padding(0)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 1
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(400, 20)
        Me.TableLayoutPanel1.TabIndex = 0
        '
        'DXButtonBrowse
        '
        Me.DXButtonBrowse.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DXButtonBrowse.Location = New System.Drawing.Point(325, 0)
        Me.DXButtonBrowse.Margin = New System.Windows.Forms.Padding(0)
        Me.DXButtonBrowse.Name = "DXButtonBrowse"
        Me.DXButtonBrowse.Size = New System.Drawing.Size(75, 20)
        Me.DXButtonBrowse.TabIndex = 8
        Me.DXButtonBrowse.Text = "&Browse"
        '
        'DXTextFileLocation
        '
        Me.DXTextFileLocation.AutoSize = True
        Me.DXTextFileLocation.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DXTextFileLocation.Location = New System.Drawing.Point(0, 0)
        Me.DXTextFileLocation.Margin = New System.Windows.Forms.Padding(0)
        Me.DXTextFileLocation.Name = "DXTextFileLocation"
        Me.DXTextFileLocation.Size = New System.Drawing.Size(319, 20)
        Me.DXTextFileLocation.TabIndex = 6
        '
        'PalFileSelector
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoSize = True
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.Name = "PalFileSelector"
        Me.Size = New System.Drawing.Size(400, 20)
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel1.PerformLayout()
        CType(Me.DXTextFileLocation.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Private WithEvents DXTextFileLocation As DevExpress.XtraEditors.TextEdit
    Private WithEvents DXButtonBrowse As DevExpress.XtraEditors.SimpleButton

End Class
