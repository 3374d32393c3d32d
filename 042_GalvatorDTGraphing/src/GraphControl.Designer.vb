<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class GraphControl
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.PictureCache = New System.Windows.Forms.PictureBox()
        Me.TextEditControl = New System.Windows.Forms.TextBox()
        Me.TextError = New System.Windows.Forms.TextBox()
        Me.SplitView = New System.Windows.Forms.SplitContainer()
        Me.InfoPanelGrid = New DevExpress.XtraGrid.GridControl()
        Me.InfoPanelGridView = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.ComboPanelView = New Galvator.DT.Graphing.GraphMenuCombo()
        Me.ComboPanelViewSmall = New Galvator.DT.Graphing.GraphMenuCombo()
        CType(Me.PictureCache, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SplitView, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitView.Panel1.SuspendLayout()
        Me.SplitView.Panel2.SuspendLayout()
        Me.SplitView.SuspendLayout()
        CType(Me.InfoPanelGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.InfoPanelGridView, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'PictureCache
        '
        Me.PictureCache.BackColor = System.Drawing.Color.White
        Me.PictureCache.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PictureCache.Location = New System.Drawing.Point(0, 0)
        Me.PictureCache.Margin = New System.Windows.Forms.Padding(0)
        Me.PictureCache.Name = "PictureCache"
        Me.PictureCache.Size = New System.Drawing.Size(726, 412)
        Me.PictureCache.TabIndex = 0
        Me.PictureCache.TabStop = False
        '
        'TextEditControl
        '
        Me.TextEditControl.Location = New System.Drawing.Point(200, 89)
        Me.TextEditControl.Name = "TextEditControl"
        Me.TextEditControl.Size = New System.Drawing.Size(134, 20)
        Me.TextEditControl.TabIndex = 1
        Me.TextEditControl.Visible = False
        '
        'TextError
        '
        Me.TextError.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TextError.BackColor = System.Drawing.Color.LightYellow
        Me.TextError.Enabled = False
        Me.TextError.Location = New System.Drawing.Point(14, -2)
        Me.TextError.Multiline = True
        Me.TextError.Name = "TextError"
        Me.TextError.Size = New System.Drawing.Size(617, 54)
        Me.TextError.TabIndex = 2
        Me.TextError.Text = "Error Text"
        '
        'SplitView
        '
        Me.SplitView.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SplitView.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.SplitView.FixedPanel = System.Windows.Forms.FixedPanel.Panel2
        Me.SplitView.Location = New System.Drawing.Point(14, 67)
        Me.SplitView.Name = "SplitView"
        '
        'SplitView.Panel1
        '
        Me.SplitView.Panel1.BackColor = System.Drawing.Color.White
        Me.SplitView.Panel1.Controls.Add(Me.TextEditControl)
        Me.SplitView.Panel1.Controls.Add(Me.PictureCache)
        '
        'SplitView.Panel2
        '
        Me.SplitView.Panel2.BackColor = System.Drawing.Color.White
        Me.SplitView.Panel2.Controls.Add(Me.InfoPanelGrid)
        Me.SplitView.Panel2.Controls.Add(Me.ComboPanelView)
        Me.SplitView.Panel2MinSize = 0
        Me.SplitView.Size = New System.Drawing.Size(893, 412)
        Me.SplitView.SplitterDistance = 726
        Me.SplitView.TabIndex = 3
        Me.SplitView.TabStop = False
        '
        'InfoPanelGrid
        '
        Me.InfoPanelGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.InfoPanelGrid.Location = New System.Drawing.Point(0, 21)
        Me.InfoPanelGrid.MainView = Me.InfoPanelGridView
        Me.InfoPanelGrid.Name = "InfoPanelGrid"
        Me.InfoPanelGrid.Size = New System.Drawing.Size(163, 391)
        Me.InfoPanelGrid.TabIndex = 1
        Me.InfoPanelGrid.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.InfoPanelGridView})
        '
        'InfoPanelGridView
        '
        Me.InfoPanelGridView.GridControl = Me.InfoPanelGrid
        Me.InfoPanelGridView.Name = "InfoPanelGridView"
        '
        'ComboPanelView
        '
        Me.ComboPanelView.Dock = System.Windows.Forms.DockStyle.Top
        Me.ComboPanelView.DropDownHeight = 1
        Me.ComboPanelView.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboPanelView.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ComboPanelView.FormattingEnabled = True
        Me.ComboPanelView.IntegralHeight = False
        Me.ComboPanelView.Location = New System.Drawing.Point(0, 0)
        Me.ComboPanelView.Name = "ComboPanelView"
        Me.ComboPanelView.Size = New System.Drawing.Size(163, 21)
        Me.ComboPanelView.TabIndex = 0
        '
        'ComboPanelViewSmall
        '
        Me.ComboPanelViewSmall.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ComboPanelViewSmall.DropDownHeight = 1
        Me.ComboPanelViewSmall.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboPanelViewSmall.FormattingEnabled = True
        Me.ComboPanelViewSmall.IntegralHeight = False
        Me.ComboPanelViewSmall.Location = New System.Drawing.Point(1073, 3)
        Me.ComboPanelViewSmall.Name = "ComboPanelViewSmall"
        Me.ComboPanelViewSmall.Size = New System.Drawing.Size(18, 21)
        Me.ComboPanelViewSmall.TabIndex = 4
        '
        'GraphControl
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.BackColor = System.Drawing.Color.White
        Me.Controls.Add(Me.ComboPanelViewSmall)
        Me.Controls.Add(Me.SplitView)
        Me.Controls.Add(Me.TextError)
        Me.Name = "GraphControl"
        Me.Size = New System.Drawing.Size(1094, 609)
        CType(Me.PictureCache, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitView.Panel1.ResumeLayout(False)
        Me.SplitView.Panel1.PerformLayout()
        Me.SplitView.Panel2.ResumeLayout(False)
        CType(Me.SplitView, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitView.ResumeLayout(False)
        CType(Me.InfoPanelGrid, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.InfoPanelGridView, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents PictureCache As System.Windows.Forms.PictureBox
    Friend WithEvents TextEditControl As System.Windows.Forms.TextBox
    Friend WithEvents TextError As System.Windows.Forms.TextBox
    Friend WithEvents SplitView As System.Windows.Forms.SplitContainer
    Friend WithEvents ComboPanelView As Galvator.DT.Graphing.GraphMenuCombo
    Friend WithEvents ComboPanelViewSmall As Galvator.DT.Graphing.GraphMenuCombo
    Friend WithEvents InfoPanelGrid As DevExpress.XtraGrid.GridControl
    Friend WithEvents InfoPanelGridView As DevExpress.XtraGrid.Views.Grid.GridView

End Class
