<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class NumFormatDialog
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
        Me.DXRadioGroupNumFormatStyle = New Galvator.DT.CoreUI.PalRadioGroup()
        Me.DXCheckOnlyWhenExcelCellHasCurrencyFormat = New DevExpress.XtraEditors.CheckEdit()
        Me.PalTLPLabelNumDecimalPlaces = New Galvator.DT.CoreUI.PalTLPLabel()
        Me.PalTextDecimalPlaces = New Galvator.DT.CoreUI.PalTextEdit()
        Me.TableLayoutMain.SuspendLayout()
        CType(Me.DXRadioGroupNumFormatStyle.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXCheckOnlyWhenExcelCellHasCurrencyFormat.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalTextDecimalPlaces.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'TableLayoutMain
        '
        Me.TableLayoutMain.AutoSize = True
        Me.TableLayoutMain.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.TableLayoutMain.ColumnCount = 2
        Me.TableLayoutMain.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 40.0!))
        Me.TableLayoutMain.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 60.0!))
        Me.TableLayoutMain.Controls.Add(Me.DXRadioGroupNumFormatStyle, 0, 0)
        Me.TableLayoutMain.Controls.Add(Me.DXCheckOnlyWhenExcelCellHasCurrencyFormat, 1, 0)
        Me.TableLayoutMain.Controls.Add(Me.PalTLPLabelNumDecimalPlaces, 0, 1)
        Me.TableLayoutMain.Controls.Add(Me.PalTextDecimalPlaces, 1, 1)
        Me.TableLayoutMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutMain.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutMain.Name = "TableLayoutMain"
        Me.TableLayoutMain.RowCount = 2
        Me.TableLayoutMain.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutMain.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutMain.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutMain.Size = New System.Drawing.Size(280, 108)
        Me.TableLayoutMain.TabIndex = 3
        '
        'DXRadioGroupNumFormatStyle
        '
        Me.DXRadioGroupNumFormatStyle.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DXRadioGroupNumFormatStyle.Location = New System.Drawing.Point(0, 0)
        Me.DXRadioGroupNumFormatStyle.Margin = New System.Windows.Forms.Padding(0)
        Me.DXRadioGroupNumFormatStyle.Name = "DXRadioGroupNumFormatStyle"
        Me.DXRadioGroupNumFormatStyle.Properties.Appearance.BackColor = System.Drawing.Color.Transparent
        Me.DXRadioGroupNumFormatStyle.Properties.Appearance.Options.UseBackColor = True
        Me.DXRadioGroupNumFormatStyle.Properties.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.DXRadioGroupNumFormatStyle.Properties.Items.AddRange(New DevExpress.XtraEditors.Controls.RadioGroupItem() {New DevExpress.XtraEditors.Controls.RadioGroupItem(Nothing, "&General"), New DevExpress.XtraEditors.Controls.RadioGroupItem(Nothing, "&Fixed"), New DevExpress.XtraEditors.Controls.RadioGroupItem(Nothing, "&Currency")})
        Me.DXRadioGroupNumFormatStyle.Size = New System.Drawing.Size(112, 82)
        Me.DXRadioGroupNumFormatStyle.TabIndex = 29
        '
        'DXCheckOnlyWhenExcelCellHasCurrencyFormat
        '
        Me.DXCheckOnlyWhenExcelCellHasCurrencyFormat.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.DXCheckOnlyWhenExcelCellHasCurrencyFormat.Location = New System.Drawing.Point(115, 49)
        Me.DXCheckOnlyWhenExcelCellHasCurrencyFormat.Name = "DXCheckOnlyWhenExcelCellHasCurrencyFormat"
        Me.DXCheckOnlyWhenExcelCellHasCurrencyFormat.Properties.Appearance.Options.UseTextOptions = True
        Me.DXCheckOnlyWhenExcelCellHasCurrencyFormat.Properties.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.DXCheckOnlyWhenExcelCellHasCurrencyFormat.Properties.Caption = "&Only When Excel Cell Has Currency Format"
        Me.DXCheckOnlyWhenExcelCellHasCurrencyFormat.Size = New System.Drawing.Size(162, 30)
        Me.DXCheckOnlyWhenExcelCellHasCurrencyFormat.TabIndex = 28
        '
        'PalTLPLabelNumDecimalPlaces
        '
        Me.PalTLPLabelNumDecimalPlaces.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.PalTLPLabelNumDecimalPlaces.Location = New System.Drawing.Point(5, 88)
        Me.PalTLPLabelNumDecimalPlaces.Margin = New System.Windows.Forms.Padding(5, 6, 3, 3)
        Me.PalTLPLabelNumDecimalPlaces.Name = "PalTLPLabelNumDecimalPlaces"
        Me.PalTLPLabelNumDecimalPlaces.Size = New System.Drawing.Size(80, 13)
        Me.PalTLPLabelNumDecimalPlaces.TabIndex = 13
        Me.PalTLPLabelNumDecimalPlaces.Text = "# Decimal &Places"
        '
        'PalTextDecimalPlaces
        '
        Me.PalTextDecimalPlaces.Location = New System.Drawing.Point(115, 85)
        Me.PalTextDecimalPlaces.Name = "PalTextDecimalPlaces"
        Me.PalTextDecimalPlaces.Size = New System.Drawing.Size(70, 20)
        Me.PalTextDecimalPlaces.TabIndex = 14
        '
        'NumFormatDialog
        '
        Me.Appearance.BackColor = System.Drawing.Color.FromArgb(CType(CType(235, Byte), Integer), CType(CType(236, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.Appearance.Options.UseBackColor = True
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoSize = True
        Me.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.Controls.Add(Me.TableLayoutMain)
        Me.Name = "NumFormatDialog"
        Me.Size = New System.Drawing.Size(280, 108)
        Me.TableLayoutMain.ResumeLayout(False)
        Me.TableLayoutMain.PerformLayout()
        CType(Me.DXRadioGroupNumFormatStyle.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXCheckOnlyWhenExcelCellHasCurrencyFormat.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalTextDecimalPlaces.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TableLayoutMain As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents PalTLPLabelNumDecimalPlaces As DT.CoreUI.PalTLPLabel
    Friend WithEvents PalTextDecimalPlaces As Galvator.DT.CoreUI.PalTextEdit
    Friend WithEvents DXRadioGroupNumFormatStyle As DT.CoreUI.PalRadioGroup
    Friend WithEvents DXCheckOnlyWhenExcelCellHasCurrencyFormat As DevExpress.XtraEditors.CheckEdit

End Class
