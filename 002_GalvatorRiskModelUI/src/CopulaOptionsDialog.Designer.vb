<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class CopulaOptionsDialog
    Inherits DT.CoreUI.GalvatorDialog

    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    ''' <summary>A prompt, the choice between inputs from a range and none yet, and the range.</summary>
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.TLPanelMain = New System.Windows.Forms.TableLayoutPanel() With {.Name = "TLPanelMain", .Dock = DockStyle.Fill, .ColumnCount = 2, .Padding = New Padding(12, 6, 12, 6)}
        Me.TLPanelMain.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 35))
        Me.TLPanelMain.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 65))
        Me.PalTLPLabelPrompt = New DT.CoreUI.PalTLPLabel() With {.Name = "PalTLPLabelPrompt", .Dock = DockStyle.Fill, .Text = "Choose the inputs to correlate."}
        Me.PalRadioGroupSource = New DT.CoreUI.PalRadioGroup() With {.Name = "PalRadioGroupSource", .Dock = DockStyle.Fill, .Height = 50}
        Me.PalRadioGroupSource.Properties.Items.Add(New DevExpress.XtraEditors.Controls.RadioGroupItem(Nothing, "Correlate the &Inputs in a Range"))
        Me.PalRadioGroupSource.Properties.Items.Add(New DevExpress.XtraEditors.Controls.RadioGroupItem(Nothing, "&Add Inputs Later"))
        Me.PalTLPLabelRange = New DT.CoreUI.PalTLPLabel() With {.Name = "PalTLPLabelRange", .Text = "&Range of Inputs", .Dock = DockStyle.Fill}
        Me.ExcelTextRange = New DT.XLUtil.ExcelTextEdit() With {.Name = "ExcelTextRange", .Dock = DockStyle.Fill}
        For Each l_Control As Control In {Me.PalTLPLabelPrompt, Me.PalRadioGroupSource}
            Me.TLPanelMain.Controls.Add(l_Control)
            Me.TLPanelMain.SetColumnSpan(l_Control, 2)
        Next
        Me.TLPanelMain.Controls.Add(Me.PalTLPLabelRange)
        Me.TLPanelMain.Controls.Add(Me.ExcelTextRange)
        Me.DXPanelMain.Controls.Add(Me.TLPanelMain)
        Me.ClientSize = New System.Drawing.Size(420, 190)
        Me.Name = "CopulaOptionsDialog"
        Me.Text = "Correlation Options"
    End Sub

    Friend WithEvents TLPanelMain As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents PalTLPLabelPrompt As DT.CoreUI.PalTLPLabel
    Friend WithEvents PalRadioGroupSource As DT.CoreUI.PalRadioGroup
    Friend WithEvents PalTLPLabelRange As DT.CoreUI.PalTLPLabel
    Friend WithEvents ExcelTextRange As DT.XLUtil.ExcelTextEdit

End Class
