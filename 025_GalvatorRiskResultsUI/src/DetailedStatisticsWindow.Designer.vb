<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DetailedStatisticsWindow
    Inherits ResultGridWindow

    'Form overrides dispose to clean up the component list.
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
        Me.DXGridStats = New DevExpress.XtraGrid.GridControl
        Me.DXGridViewStats = New DevExpress.XtraGrid.Views.Grid.GridView
        CType(Me.DXPanelBottom, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXPanelMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelMain.SuspendLayout()
        CType(Me.DXPanelRoot, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelRoot.SuspendLayout()
        CType(Me.DXGridStats, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXGridViewStats, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'DXPanelBottom
        '
        Me.DXPanelBottom.Location = New System.Drawing.Point(5, 425)
        Me.DXPanelBottom.Size = New System.Drawing.Size(768, 24)
        Me.DXPanelBottom.TabIndex = 8
        '
        'DXPanelMain
        '
        Me.DXPanelMain.Controls.Add(Me.DXGridStats)
        Me.DXPanelMain.Size = New System.Drawing.Size(768, 414)
        '
        'DXPanelRoot
        '
        Me.DXPanelRoot.Size = New System.Drawing.Size(778, 454)
        '
        'DXGridStats
        '
        Me.DXGridStats.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DXGridStats.Location = New System.Drawing.Point(0, 0)
        Me.DXGridStats.MainView = Me.DXGridViewStats
        Me.DXGridStats.Name = "DXGridStats"
        Me.DXGridStats.Size = New System.Drawing.Size(768, 414)
        Me.DXGridStats.TabIndex = 2
        Me.DXGridStats.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.DXGridViewStats})
        '
        'DXGridViewStats
        '
        Me.DXGridViewStats.GridControl = Me.DXGridStats
        Me.DXGridViewStats.Name = "DXGridViewStats"
        '
        'DetailedStatisticsWindow
        '
        Me.Appearance.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.Appearance.Options.UseBackColor = True
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(778, 454)
        Me.Location = New System.Drawing.Point(0, 0)
        Me.Name = "DetailedStatisticsWindow"
        Me.Text = "DetailedStatisticsWindow"
        CType(Me.DXPanelBottom, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXPanelMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanelMain.ResumeLayout(False)
        CType(Me.DXPanelRoot, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanelRoot.ResumeLayout(False)
        CType(Me.DXGridStats, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXGridViewStats, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents DXGridStats As DevExpress.XtraGrid.GridControl
    Friend WithEvents DXGridViewStats As DevExpress.XtraGrid.Views.Grid.GridView
End Class
