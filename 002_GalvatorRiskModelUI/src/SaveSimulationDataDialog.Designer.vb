<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class SaveSimulationDataDialog
    Inherits DT.CoreUI.GalvatorDialog

    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    ''' <summary>The estimated size, the choice of location, the external file and a size warning, top to bottom.</summary>
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.TLPanelMain = New System.Windows.Forms.TableLayoutPanel() With {.Name = "TLPanelMain", .Dock = DockStyle.Fill, .ColumnCount = 1, .Padding = New Padding(12, 6, 12, 6)}
        Me.PalTLPLabelFileSize = New DT.CoreUI.PalTLPLabel() With {.Name = "PalTLPLabelFileSize", .Dock = DockStyle.Fill}
        Me.PalRadioGroupLocation = New DT.CoreUI.PalRadioGroup() With {.Name = "PalRadioGroupLocation", .Dock = DockStyle.Fill, .Height = 100}
        Me.PalFileSelectorExternalFile = New DT.CoreUI.PalFileSelector() With {.Name = "PalFileSelectorExternalFile", .Dock = DockStyle.Fill}
        Me.PalTLPLabelFileSizeWarning = New DT.CoreUI.PalTLPLabel() With {.Name = "PalTLPLabelFileSizeWarning", .Dock = DockStyle.Fill,
            .Text = "Results of this size make the workbook slow to save and open."}
        Me.TLPanelMain.Controls.Add(Me.PalTLPLabelFileSize)
        Me.TLPanelMain.Controls.Add(Me.PalRadioGroupLocation)
        Me.TLPanelMain.Controls.Add(Me.PalFileSelectorExternalFile)
        Me.TLPanelMain.Controls.Add(Me.PalTLPLabelFileSizeWarning)
        Me.DXPanelMain.Controls.Add(Me.TLPanelMain)
        Me.ClientSize = New System.Drawing.Size(420, 260)
        Me.Name = "SaveSimulationDataDialog"
        Me.Text = "Save Simulation Results"
    End Sub

    Friend WithEvents TLPanelMain As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents PalTLPLabelFileSize As DT.CoreUI.PalTLPLabel
    Friend WithEvents PalRadioGroupLocation As DT.CoreUI.PalRadioGroup
    Friend WithEvents PalFileSelectorExternalFile As DT.CoreUI.PalFileSelector
    Friend WithEvents PalTLPLabelFileSizeWarning As DT.CoreUI.PalTLPLabel

End Class
