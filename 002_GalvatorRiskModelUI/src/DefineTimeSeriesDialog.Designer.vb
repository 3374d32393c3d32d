<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class DefineTimeSeriesDialog
    Inherits DT.CoreUI.GalvatorDialog

    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    ''' <summary>The formula, then either the model selector or the parameter panel beside the graph and its options.</summary>
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.BarManagerMain = New DevExpress.XtraBars.BarManager(Me.components) With {.Form = Me}
        Me.TimerAnimation = New System.Windows.Forms.Timer(Me.components) With {.Interval = 500}
        Me.TLPanelFormula = New System.Windows.Forms.TableLayoutPanel() With {.Name = "TLPanelFormula", .Dock = DockStyle.Top, .Height = 32, .ColumnCount = 2}
        Me.TLPanelFormula.ColumnStyles.Add(New ColumnStyle(SizeType.AutoSize))
        Me.TLPanelFormula.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100))
        Me.PalTLPLabelFormula = New DT.CoreUI.PalTLPLabel() With {.Name = "PalTLPLabelFormula", .Text = "Formula", .AutoSize = True}
        Me.DXTextFormula = New DevExpress.XtraEditors.TextEdit() With {.Name = "DXTextFormula", .Dock = DockStyle.Fill}
        Me.DXTextFormula.Properties.ReadOnly = True
        Me.TLPanelFormula.Controls.AddRange({Me.PalTLPLabelFormula, Me.DXTextFormula})
        Me.PalTSSelector = New MainUI.PalDistributionSelector() With {.Name = "PalTSSelector", .Dock = DockStyle.Fill}
        Me.SplitEdit = New System.Windows.Forms.SplitContainer() With {.Name = "SplitEdit", .Dock = DockStyle.Fill, .SplitterDistance = 280}
        Me.PalTSPanel = New MainUI.PalTimeSeriesPanel() With {.Name = "PalTSPanel", .Dock = DockStyle.Fill}
        Me.PalGraphControl = New DT.Graphing.GraphControl() With {.Name = "PalGraphControl", .Dock = DockStyle.Fill}
        Me.FlowPanelGraph = New System.Windows.Forms.FlowLayoutPanel() With {.Name = "FlowPanelGraph", .Dock = DockStyle.Bottom, .Height = 32}
        Me.DXCheckSamplePath = New DevExpress.XtraEditors.CheckEdit() With {.Name = "DXCheckSamplePath", .Width = 130, .Checked = True}
        Me.DXCheckSamplePath.Properties.Caption = "Show &Sample Path"
        Me.DXCheckAnimation = New DevExpress.XtraEditors.CheckEdit() With {.Name = "DXCheckAnimation", .Width = 100}
        Me.DXCheckAnimation.Properties.Caption = "&Animate"
        Me.DXButtonGraphOptions = New DevExpress.XtraEditors.SimpleButton() With {.Name = "DXButtonGraphOptions", .Text = "&Graph Options...", .Width = 105}
        Me.DXButtonResetGraph = New DevExpress.XtraEditors.SimpleButton() With {.Name = "DXButtonResetGraph", .Text = "&Reset", .Width = 60}
        Me.DXButtonModelHelp = New DevExpress.XtraEditors.SimpleButton() With {.Name = "DXButtonModelHelp", .Text = "&Model Help", .Width = 85}
        Me.FlowPanelGraph.Controls.AddRange({Me.DXCheckSamplePath, Me.DXCheckAnimation, Me.DXButtonGraphOptions, Me.DXButtonResetGraph, Me.DXButtonModelHelp})
        Me.SplitEdit.Panel1.Controls.Add(Me.PalTSPanel)
        Me.SplitEdit.Panel2.Controls.Add(Me.PalGraphControl)
        Me.SplitEdit.Panel2.Controls.Add(Me.FlowPanelGraph)
        Me.DXPanelMain.Controls.Add(Me.SplitEdit)
        Me.DXPanelMain.Controls.Add(Me.PalTSSelector)
        Me.DXPanelMain.Controls.Add(Me.TLPanelFormula)
        Me.ClientSize = New System.Drawing.Size(880, 520)
        Me.Name = "DefineTimeSeriesDialog"
        Me.Text = "Define Time Series"
    End Sub

    Friend WithEvents BarManagerMain As DevExpress.XtraBars.BarManager
    Friend WithEvents TimerAnimation As System.Windows.Forms.Timer
    Friend WithEvents TLPanelFormula As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents PalTLPLabelFormula As DT.CoreUI.PalTLPLabel
    Friend WithEvents DXTextFormula As DevExpress.XtraEditors.TextEdit
    Friend WithEvents PalTSSelector As MainUI.PalDistributionSelector
    Friend WithEvents SplitEdit As System.Windows.Forms.SplitContainer
    Friend WithEvents PalTSPanel As MainUI.PalTimeSeriesPanel
    Friend WithEvents PalGraphControl As DT.Graphing.GraphControl
    Friend WithEvents FlowPanelGraph As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents DXCheckSamplePath As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents DXCheckAnimation As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents DXButtonGraphOptions As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents DXButtonResetGraph As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents DXButtonModelHelp As DevExpress.XtraEditors.SimpleButton

End Class
