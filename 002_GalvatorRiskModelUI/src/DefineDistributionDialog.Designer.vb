<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class DefineDistributionDialog
    Inherits DT.CoreUI.GalvatorDialog

    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' The formula bar and its edit buttons, a tool row, then either the distribution selector or the distribution
    ''' panel beside the graph.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.BarManagerMain = New DevExpress.XtraBars.BarManager(Me.components) With {.Form = Me}
        Me.TLPanelFormula = New System.Windows.Forms.TableLayoutPanel() With {.Name = "TLPanelFormula", .Dock = DockStyle.Top, .Height = 32, .ColumnCount = 5}
        Me.TLPanelFormula.ColumnStyles.Add(New ColumnStyle(SizeType.AutoSize))
        Me.TLPanelFormula.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100))
        Me.PalTLPLabelFormula = New DT.CoreUI.PalTLPLabel() With {.Name = "PalTLPLabelFormula", .Text = "&Formula", .AutoSize = True}
        Me.DXTextFormula = New DevExpress.XtraEditors.TextEdit() With {.Name = "DXTextFormula", .Dock = DockStyle.Fill}
        Me.DXButtonEditFormula = New DevExpress.XtraEditors.SimpleButton() With {.Name = "DXButtonEditFormula", .Text = "&Edit", .Width = 60}
        Me.DXButtonCommitEdit = New DevExpress.XtraEditors.SimpleButton() With {.Name = "DXButtonCommitEdit", .Text = "Appl&y", .Width = 60}
        Me.DXButtonCancelEdit = New DevExpress.XtraEditors.SimpleButton() With {.Name = "DXButtonCancelEdit", .Text = "Undo Ed&it", .Width = 70}
        Me.TLPanelFormula.Controls.AddRange({Me.PalTLPLabelFormula, Me.DXTextFormula, Me.DXButtonEditFormula, Me.DXButtonCommitEdit, Me.DXButtonCancelEdit})
        Me.FlowPanelTools = New System.Windows.Forms.FlowLayoutPanel() With {.Name = "FlowPanelTools", .Dock = DockStyle.Top, .Height = 32}
        Me.DXButtonReplace = New DevExpress.XtraEditors.SimpleButton() With {.Name = "DXButtonReplace", .Text = "&Replace", .Width = 70}
        Me.DXButtonAppend = New DevExpress.XtraEditors.SimpleButton() With {.Name = "DXButtonAppend", .Text = "A&ppend", .Width = 70}
        Me.DXButtonRemove = New DevExpress.XtraEditors.SimpleButton() With {.Name = "DXButtonRemove", .Text = "Re&move", .Width = 70}
        Me.DXButtonMakeInput = New DevExpress.XtraEditors.SimpleButton() With {.Name = "DXButtonMakeInput", .Text = "Make In&put", .Width = 80}
        Me.DXButtonAddOverlay = New DevExpress.XtraEditors.SimpleButton() With {.Name = "DXButtonAddOverlay", .Text = "Add &Overlay", .Width = 85}
        Me.DXButtonClearOverlays = New DevExpress.XtraEditors.SimpleButton() With {.Name = "DXButtonClearOverlays", .Text = "&Clear Overlays", .Width = 95}
        Me.DXComboDisplayFormat = New DevExpress.XtraEditors.ComboBoxEdit() With {.Name = "DXComboDisplayFormat", .Width = 130}
        Me.DXComboCumulativeOverlay = New DevExpress.XtraEditors.ComboBoxEdit() With {.Name = "DXComboCumulativeOverlay", .Width = 130}
        Me.DXComboDisplayFormat.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.DXComboCumulativeOverlay.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.DXButtonGraphOptions = New DevExpress.XtraEditors.SimpleButton() With {.Name = "DXButtonGraphOptions", .Text = "&Graph Options...", .Width = 105}
        Me.DXButtonResetGraph = New DevExpress.XtraEditors.SimpleButton() With {.Name = "DXButtonResetGraph", .Text = "Re&set", .Width = 60}
        Me.DXButtonAddToLibrary = New DevExpress.XtraEditors.SimpleButton() With {.Name = "DXButtonAddToLibrary", .Text = "Add to &Library", .Width = 95}
        Me.FlowPanelTools.Controls.AddRange({Me.DXButtonReplace, Me.DXButtonAppend, Me.DXButtonRemove, Me.DXButtonMakeInput, Me.DXButtonAddOverlay, Me.DXButtonClearOverlays,
                                             Me.DXComboDisplayFormat, Me.DXComboCumulativeOverlay, Me.DXButtonGraphOptions, Me.DXButtonResetGraph, Me.DXButtonAddToLibrary})
        Me.PalTLPLabelNote = New DT.CoreUI.PalTLPLabel() With {.Name = "PalTLPLabelNote", .Dock = DockStyle.Bottom, .Visible = False}
        Me.PalDistSelector = New MainUI.PalDistributionSelector() With {.Name = "PalDistSelector", .Dock = DockStyle.Fill}
        Me.SplitEdit = New System.Windows.Forms.SplitContainer() With {.Name = "SplitEdit", .Dock = DockStyle.Fill, .SplitterDistance = 260}
        Me.PalDistPanel = New MainUI.PalDistributionPanel() With {.Name = "PalDistPanel", .Dock = DockStyle.Fill}
        Me.PalGraphControl = New DT.Graphing.GraphControl() With {.Name = "PalGraphControl", .Dock = DockStyle.Fill}
        Me.SplitEdit.Panel1.Controls.Add(Me.PalDistPanel)
        Me.SplitEdit.Panel2.Controls.Add(Me.PalGraphControl)
        Me.DXPanelMain.Controls.Add(Me.SplitEdit)
        Me.DXPanelMain.Controls.Add(Me.PalDistSelector)
        Me.DXPanelMain.Controls.Add(Me.PalTLPLabelNote)
        Me.DXPanelMain.Controls.Add(Me.FlowPanelTools)
        Me.DXPanelMain.Controls.Add(Me.TLPanelFormula)
        Me.ClientSize = New System.Drawing.Size(900, 560)
        Me.Name = "DefineDistributionDialog"
        Me.Text = "Define Distribution"
    End Sub

    Friend WithEvents BarManagerMain As DevExpress.XtraBars.BarManager
    Friend WithEvents TLPanelFormula As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents PalTLPLabelFormula As DT.CoreUI.PalTLPLabel
    Friend WithEvents DXTextFormula As DevExpress.XtraEditors.TextEdit
    Friend WithEvents DXButtonEditFormula As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents DXButtonCommitEdit As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents DXButtonCancelEdit As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents FlowPanelTools As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents DXButtonReplace As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents DXButtonAppend As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents DXButtonRemove As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents DXButtonMakeInput As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents DXButtonAddOverlay As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents DXButtonClearOverlays As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents DXComboDisplayFormat As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents DXComboCumulativeOverlay As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents DXButtonGraphOptions As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents DXButtonResetGraph As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents DXButtonAddToLibrary As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents PalTLPLabelNote As DT.CoreUI.PalTLPLabel
    Friend WithEvents PalDistSelector As MainUI.PalDistributionSelector
    Friend WithEvents SplitEdit As System.Windows.Forms.SplitContainer
    Friend WithEvents PalDistPanel As MainUI.PalDistributionPanel
    Friend WithEvents PalGraphControl As DT.Graphing.GraphControl

End Class
