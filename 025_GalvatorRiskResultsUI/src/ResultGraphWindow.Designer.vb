<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ResultGraphWindow
    Inherits Galvator.Risk.ResultsUI.BaseResultsWindow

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
        Me.GraphCtrl = New Galvator.DT.Graphing.GraphControl()
        CType(Me.DXPanelBottom, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXPanelMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelMain.SuspendLayout()
        CType(Me.DXPanelRoot, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelRoot.SuspendLayout()
        Me.SuspendLayout()
        '
        'DXPanelBottom
        '
        Me.DXPanelBottom.Location = New System.Drawing.Point(5, 408)
        Me.DXPanelBottom.Size = New System.Drawing.Size(768, 24)
        Me.DXPanelBottom.TabIndex = 3
        '
        'DXPanelMain
        '
        Me.DXPanelMain.Controls.Add(Me.GraphCtrl)
        Me.DXPanelMain.Size = New System.Drawing.Size(774, 397)
        '
        'DXPanelRoot
        '
        Me.DXPanelRoot.Size = New System.Drawing.Size(784, 437)
        '
        'GraphCtrl
        '
        Me.GraphCtrl.AllowDrop = True
        Me.GraphCtrl.BackColor = System.Drawing.Color.White
        Me.GraphCtrl.ChartInExcelEnabled = False
        Me.GraphCtrl.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GraphCtrl.Graph = Nothing
        Me.GraphCtrl.HelpFilePath = Nothing
        Me.GraphCtrl.InfoPanelEnabled = True
        Me.GraphCtrl.InfoPanelRememberView = True
        Me.GraphCtrl.Location = New System.Drawing.Point(0, 0)
        Me.GraphCtrl.Name = "GraphCtrl"
        Me.GraphCtrl.Redraw = True
        Me.GraphCtrl.RightClickEnabled = True
        Me.GraphCtrl.Size = New System.Drawing.Size(774, 397)
        Me.GraphCtrl.TabIndex = 2
        '
        'Appearance
        '
        Me.Appearance.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.Appearance.Options.UseBackColor = True
        '
        'ResultGraphWindow2
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.ClientSize = New System.Drawing.Size(784, 437)
        Me.Location = New System.Drawing.Point(0, 0)
        Me.Name = "ResultGraphWindow2"
        Me.Text = "GalvatorWindowMainPanel"
        CType(Me.DXPanelBottom, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXPanelMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanelMain.ResumeLayout(False)
        CType(Me.DXPanelRoot, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanelRoot.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents GraphCtrl As DT.Graphing.GraphControl


End Class
