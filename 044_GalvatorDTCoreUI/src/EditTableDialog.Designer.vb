<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class EditTableDialog
    Inherits Galvator.DT.CoreUI.GalvatorDialog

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
        Me.DXGridMain = New DevExpress.XtraGrid.GridControl()
        Me.DXGridViewMain = New DevExpress.XtraGrid.Views.Grid.GridView()
        CType(Me.DXPanelBottom, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXPanelMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelMain.SuspendLayout()
        CType(Me.DXPanelRoot, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelRoot.SuspendLayout()
        CType(Me.DXGridMain, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXGridViewMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'DXPanelBottom
        '
        Me.DXPanelBottom.Location = New System.Drawing.Point(5, 311)
        Me.DXPanelBottom.Size = New System.Drawing.Size(252, 24)
        Me.DXPanelBottom.TabIndex = 9
        '
        'DXPanelMain
        '
        Me.DXPanelMain.Controls.Add(Me.DXGridMain)
        Me.DXPanelMain.Size = New System.Drawing.Size(252, 301)
        Me.DXPanelMain.TabIndex = 2
        '
        'DXPanelRoot
        '
        Me.DXPanelRoot.Size = New System.Drawing.Size(262, 340)
        '
        'DXGridMain
        '
        Me.DXGridMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DXGridMain.Location = New System.Drawing.Point(0, 0)
        Me.DXGridMain.MainView = Me.DXGridViewMain
        Me.DXGridMain.Name = "DXGridMain"
        Me.DXGridMain.Size = New System.Drawing.Size(252, 301)
        Me.DXGridMain.TabIndex = 3
        Me.DXGridMain.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.DXGridViewMain})
        '
        'DXGridViewMain
        '
        Me.DXGridViewMain.GridControl = Me.DXGridMain
        Me.DXGridViewMain.Name = "DXGridViewMain"
        '
        'EditTableDialog
        '
        Me.Appearance.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.Appearance.Options.UseBackColor = True
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(262, 340)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Sizable
        Me.Location = New System.Drawing.Point(0, 0)
        Me.Name = "EditTableDialog"
        Me.Text = "EditTableDialog"
        Me.Controls.SetChildIndex(Me.DXPanelRoot, 0)
        CType(Me.DXPanelBottom, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXPanelMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanelMain.ResumeLayout(False)
        CType(Me.DXPanelRoot, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanelRoot.ResumeLayout(False)
        CType(Me.DXGridMain, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXGridViewMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents DXGridMain As DevExpress.XtraGrid.GridControl
    Friend WithEvents DXGridViewMain As DevExpress.XtraGrid.Views.Grid.GridView
End Class
