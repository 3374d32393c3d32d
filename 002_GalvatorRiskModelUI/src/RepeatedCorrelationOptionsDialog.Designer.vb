<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class RepeatedCorrelationOptionsDialog
    Inherits DT.CoreUI.GalvatorDialog

    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    ''' <summary>The range of inputs, how instances lie in it, and where the instance names come from.</summary>
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.TLPanelMain = New System.Windows.Forms.TableLayoutPanel() With {.Name = "TLPanelMain", .Dock = DockStyle.Fill, .ColumnCount = 2, .Padding = New Padding(12, 6, 12, 6)}
        Me.TLPanelMain.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 40))
        Me.TLPanelMain.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 60))
        Me.PalTLPLabelInputs = New DT.CoreUI.PalTLPLabel() With {.Name = "PalTLPLabelInputs", .Text = "&Inputs to Correlate", .Dock = DockStyle.Fill}
        Me.ExcelTextInputs = New DT.XLUtil.ExcelTextEdit() With {.Name = "ExcelTextInputs", .Dock = DockStyle.Fill}
        Me.PalRadioGroupLayout = New DT.CoreUI.PalRadioGroup() With {.Name = "PalRadioGroupLayout", .Dock = DockStyle.Fill, .Height = 50}
        Me.PalRadioGroupLayout.Properties.Items.Add(New DevExpress.XtraEditors.Controls.RadioGroupItem(Nothing, "One Instance per &Row"))
        Me.PalRadioGroupLayout.Properties.Items.Add(New DevExpress.XtraEditors.Controls.RadioGroupItem(Nothing, "One Instance per &Column"))
        Me.PalRadioGroupNames = New DT.CoreUI.PalRadioGroup() With {.Name = "PalRadioGroupNames", .Dock = DockStyle.Fill, .Height = 50}
        Me.PalRadioGroupNames.Properties.Items.Add(New DevExpress.XtraEditors.Controls.RadioGroupItem(Nothing, "&Number the Instances 1, 2, 3 ..."))
        Me.PalRadioGroupNames.Properties.Items.Add(New DevExpress.XtraEditors.Controls.RadioGroupItem(Nothing, "Take the Instance &Names from a Range"))
        Me.PalTLPLabelNames = New DT.CoreUI.PalTLPLabel() With {.Name = "PalTLPLabelNames", .Text = "Instance N&ames", .Dock = DockStyle.Fill}
        Me.ExcelTextNames = New DT.XLUtil.ExcelTextEdit() With {.Name = "ExcelTextNames", .Dock = DockStyle.Fill}
        Me.TLPanelMain.Controls.Add(Me.PalTLPLabelInputs)
        Me.TLPanelMain.Controls.Add(Me.ExcelTextInputs)
        For Each l_Group In {Me.PalRadioGroupLayout, Me.PalRadioGroupNames}
            Me.TLPanelMain.Controls.Add(l_Group)
            Me.TLPanelMain.SetColumnSpan(l_Group, 2)
        Next
        Me.TLPanelMain.Controls.Add(Me.PalTLPLabelNames)
        Me.TLPanelMain.Controls.Add(Me.ExcelTextNames)
        Me.DXPanelMain.Controls.Add(Me.TLPanelMain)
        Me.ClientSize = New System.Drawing.Size(420, 230)
        Me.Name = "RepeatedCorrelationOptionsDialog"
        Me.Text = "Repeated Correlation Options"
    End Sub

    Friend WithEvents TLPanelMain As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents PalTLPLabelInputs As DT.CoreUI.PalTLPLabel
    Friend WithEvents ExcelTextInputs As DT.XLUtil.ExcelTextEdit
    Friend WithEvents PalRadioGroupLayout As DT.CoreUI.PalRadioGroup
    Friend WithEvents PalRadioGroupNames As DT.CoreUI.PalRadioGroup
    Friend WithEvents PalTLPLabelNames As DT.CoreUI.PalTLPLabel
    Friend WithEvents ExcelTextNames As DT.XLUtil.ExcelTextEdit

End Class
