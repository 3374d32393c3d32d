<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ExcelComboEdit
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ExcelComboEdit))
        Me.DXButtonSelect = New DevExpress.XtraEditors.SimpleButton()
        Me.DXComboMain = New DevExpress.XtraEditors.ComboBoxEdit()
        CType(Me.DXComboMain.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'DXButtonSelect
        '
        Me.DXButtonSelect.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DXButtonSelect.ImageOptions.Image = CType(resources.GetObject("DXButtonSelect.ImageOptions.Image"), System.Drawing.Image)
        Me.DXButtonSelect.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        Me.DXButtonSelect.Location = New System.Drawing.Point(77, 0)
        Me.DXButtonSelect.Name = "DXButtonSelect"
        Me.DXButtonSelect.Size = New System.Drawing.Size(22, 20)
        Me.DXButtonSelect.TabIndex = 40
        '
        'DXComboMain
        '
        Me.DXComboMain.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DXComboMain.Location = New System.Drawing.Point(0, 0)
        Me.DXComboMain.Margin = New System.Windows.Forms.Padding(0)
        Me.DXComboMain.Name = "DXComboMain"
        Me.DXComboMain.Properties.AutoHeight = False
        Me.DXComboMain.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.DXComboMain.Size = New System.Drawing.Size(76, 20)
        Me.DXComboMain.TabIndex = 41
        '
        'ExcelComboEdit
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.Controls.Add(Me.DXComboMain)
        Me.Controls.Add(Me.DXButtonSelect)
        Me.MinimumSize = New System.Drawing.Size(100, 20)
        Me.Name = "ExcelComboEdit"
        Me.Size = New System.Drawing.Size(100, 20)
        CType(Me.DXComboMain.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents DXButtonSelect As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents DXComboMain As DevExpress.XtraEditors.ComboBoxEdit

End Class
