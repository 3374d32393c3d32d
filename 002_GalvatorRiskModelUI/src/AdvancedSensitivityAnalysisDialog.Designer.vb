<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class AdvancedSensitivityAnalysisDialog
    Inherits DT.CoreUI.GalvatorDialog

    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    ''' <summary>Tracked cell and statistic, the inputs grid with its group buttons, then the report choices.</summary>
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.TLPanelMain = New System.Windows.Forms.TableLayoutPanel() With {.Name = "TLPanelMain", .Dock = DockStyle.Fill, .ColumnCount = 4, .Padding = New Padding(12, 6, 12, 6)}
        For l_Column = 1 To 4
            Me.TLPanelMain.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 25))
        Next
        Me.PalTLPLabelCellToMonitor = New DT.CoreUI.PalTLPLabel() With {.Name = "PalTLPLabelCellToMonitor", .Text = "&Cell to Monitor", .Dock = DockStyle.Fill}
        Me.ExcelTextCellToMonitor = New Galvator.DT.XLUtil.ExcelTextEdit() With {.Name = "ExcelTextCellToMonitor", .Dock = DockStyle.Fill, .TextEditingAllowed = True}
        Me.DXComboStatistic = New DevExpress.XtraEditors.ComboBoxEdit() With {.Name = "DXComboStatistic", .Dock = DockStyle.Fill}
        Me.DXComboStatistic.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.PalTextPercentile = New DT.CoreUI.PalTextEdit() With {.Name = "PalTextPercentile", .Dock = DockStyle.Fill}
        Me.DXGridInputs = New DevExpress.XtraGrid.GridControl() With {.Name = "DXGridInputs", .Dock = DockStyle.Fill, .Height = 160}
        Me.DXGridViewInputs = New DevExpress.XtraGrid.Views.Grid.GridView() With {.Name = "DXGridViewInputs"}
        Me.DXGridInputs.MainView = Me.DXGridViewInputs
        Me.DXGridViewInputs.GridControl = Me.DXGridInputs
        Me.DXButtonAdd = New DevExpress.XtraEditors.SimpleButton() With {.Name = "DXButtonAdd", .Text = "&Add..."}
        Me.DXButtonEdit = New DevExpress.XtraEditors.SimpleButton() With {.Name = "DXButtonEdit", .Text = "&Edit..."}
        Me.DXButtonDelete = New DevExpress.XtraEditors.SimpleButton() With {.Name = "DXButtonDelete", .Text = "&Delete"}
        Me.PalTLPCheckSimtables = New DT.CoreUI.PalTLPCheckEdit() With {.Name = "PalTLPCheckSimtables", .Dock = DockStyle.Fill}
        Me.PalTLPCheckSimtables.Properties.Caption = "Include &Simtable Functions"
        ReDim Me.PalTLPCheckReports(Reports.Length - 1)
        For l_Index = 0 To Reports.Length - 1
            Me.PalTLPCheckReports(l_Index) = New DT.CoreUI.PalTLPCheckEdit() With {.Name = "PalTLPCheckReport" & Reports(l_Index).ToString(), .Dock = DockStyle.Fill}
        Next
        Me.DXComboDestination = New DevExpress.XtraEditors.ComboBoxEdit() With {.Name = "DXComboDestination", .Dock = DockStyle.Fill}
        Me.DXComboDestination.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.DXButtonSaveAndExit = New DevExpress.XtraEditors.SimpleButton() With {.Name = "DXButtonSaveAndExit", .Text = "Save and E&xit"}
        With Me.TLPanelMain
            .Controls.Add(Me.PalTLPLabelCellToMonitor)
            .Controls.Add(Me.ExcelTextCellToMonitor)
            .Controls.Add(Me.DXComboStatistic)
            .Controls.Add(Me.PalTextPercentile)
            .Controls.Add(Me.DXGridInputs)
            .SetColumnSpan(Me.DXGridInputs, 4)
            .Controls.Add(Me.DXButtonAdd)
            .Controls.Add(Me.DXButtonEdit)
            .Controls.Add(Me.DXButtonDelete)
            .Controls.Add(Me.PalTLPCheckSimtables)
            For Each l_Check In Me.PalTLPCheckReports
                .Controls.Add(l_Check)
            Next
            .Controls.Add(New DT.CoreUI.PalTLPLabel() With {.Name = "PalTLPLabelDestination", .Text = "&Report Placement", .Dock = DockStyle.Fill})
            .Controls.Add(Me.DXComboDestination)
            .Controls.Add(Me.DXButtonSaveAndExit)
        End With
        Me.DXPanelMain.Controls.Add(Me.TLPanelMain)
        Me.ClientSize = New System.Drawing.Size(640, 460)
        Me.Name = "AdvancedSensitivityAnalysisDialog"
        Me.Text = "Advanced Sensitivity Analysis"
    End Sub

    Friend WithEvents TLPanelMain As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents PalTLPLabelCellToMonitor As DT.CoreUI.PalTLPLabel
    Friend WithEvents ExcelTextCellToMonitor As Galvator.DT.XLUtil.ExcelTextEdit
    Friend WithEvents DXComboStatistic As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents PalTextPercentile As DT.CoreUI.PalTextEdit
    Friend WithEvents DXGridInputs As DevExpress.XtraGrid.GridControl
    Friend WithEvents DXGridViewInputs As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents DXButtonAdd As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents DXButtonEdit As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents DXButtonDelete As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents PalTLPCheckSimtables As DT.CoreUI.PalTLPCheckEdit
    Friend PalTLPCheckReports As DT.CoreUI.PalTLPCheckEdit()
    Friend WithEvents DXComboDestination As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents DXButtonSaveAndExit As DevExpress.XtraEditors.SimpleButton

End Class
