Option Compare Binary
Option Explicit On
Option Strict On

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class SimpleGraphWindow
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(SimpleGraphWindow))
        Me.CommandClose = New System.Windows.Forms.Button()
        Me.CommandGraphOptions = New System.Windows.Forms.Button()
        Me.CommandHelp = New System.Windows.Forms.Button()
        Me.CommandReportMenu = New System.Windows.Forms.Button()
        Me.GraphCtrl = New Galvator.DecisionTools.Graphing.GraphControl()
        Me.ToolTips = New System.Windows.Forms.ToolTip(Me.components)
        Me.SuspendLayout()
        '
        'CommandClose
        '
        Me.CommandClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CommandClose.Location = New System.Drawing.Point(640, 449)
        Me.CommandClose.Name = "CommandClose"
        Me.CommandClose.Size = New System.Drawing.Size(75, 28)
        Me.CommandClose.TabIndex = 4
        Me.CommandClose.Text = "Close"
        Me.CommandClose.UseVisualStyleBackColor = True
        '
        'CommandGraphOptions
        '
        Me.CommandGraphOptions.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.CommandGraphOptions.Image = CType(resources.GetObject("CommandGraphOptions.Image"), System.Drawing.Image)
        Me.CommandGraphOptions.Location = New System.Drawing.Point(55, 450)
        Me.CommandGraphOptions.Name = "CommandGraphOptions"
        Me.CommandGraphOptions.Size = New System.Drawing.Size(28, 28)
        Me.CommandGraphOptions.TabIndex = 3
        '
        'CommandHelp
        '
        Me.CommandHelp.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.CommandHelp.Image = CType(resources.GetObject("CommandHelp.Image"), System.Drawing.Image)
        Me.CommandHelp.Location = New System.Drawing.Point(1, 450)
        Me.CommandHelp.Name = "CommandHelp"
        Me.CommandHelp.Size = New System.Drawing.Size(28, 28)
        Me.CommandHelp.TabIndex = 1
        '
        'CommandReportMenu
        '
        Me.CommandReportMenu.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.CommandReportMenu.Image = CType(resources.GetObject("CommandReportMenu.Image"), System.Drawing.Image)
        Me.CommandReportMenu.Location = New System.Drawing.Point(28, 450)
        Me.CommandReportMenu.Name = "CommandReportMenu"
        Me.CommandReportMenu.Size = New System.Drawing.Size(28, 28)
        Me.CommandReportMenu.TabIndex = 2
        '
        'GraphCtrl
        '
        Me.GraphCtrl.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GraphCtrl.BackColor = System.Drawing.Color.White
        Me.GraphCtrl.ChartInExcelEnabled = True
        Me.GraphCtrl.Graph = Nothing
        Me.GraphCtrl.HelpFilePath = Nothing
        Me.GraphCtrl.InfoPanelEnabled = True
        Me.GraphCtrl.Location = New System.Drawing.Point(0, 0)
        Me.GraphCtrl.Name = "GraphCtrl"
        Me.GraphCtrl.Redraw = True
        Me.GraphCtrl.RightClickEnabled = True
        Me.GraphCtrl.Size = New System.Drawing.Size(715, 447)
        Me.GraphCtrl.TabIndex = 0
        '
        'SimpleGraphWindow
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(716, 479)
        Me.Controls.Add(Me.CommandReportMenu)
        Me.Controls.Add(Me.CommandGraphOptions)
        Me.Controls.Add(Me.CommandHelp)
        Me.Controls.Add(Me.CommandClose)
        Me.Controls.Add(Me.GraphCtrl)
        Me.Name = "SimpleGraphWindow"
        Me.Text = "Galvator Graph"
        Me.ResumeLayout(False)

    End Sub
    Protected Friend WithEvents CommandClose As System.Windows.Forms.Button
    Protected Friend WithEvents CommandGraphOptions As System.Windows.Forms.Button
    Protected Friend WithEvents CommandHelp As System.Windows.Forms.Button
    Protected Friend WithEvents CommandReportMenu As System.Windows.Forms.Button
    Friend WithEvents ToolTips As System.Windows.Forms.ToolTip
    Protected Friend WithEvents GraphCtrl As GraphControl

End Class
