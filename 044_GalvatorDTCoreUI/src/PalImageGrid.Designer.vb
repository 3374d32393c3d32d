<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PalImageGrid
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
        Me.GridMain = New System.Windows.Forms.DataGridView()
        CType(Me.GridMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'GridMain
        '
        Me.GridMain.AllowUserToAddRows = False
        Me.GridMain.AllowUserToDeleteRows = False
        Me.GridMain.AllowUserToResizeColumns = False
        Me.GridMain.AllowUserToResizeRows = False
        Me.GridMain.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GridMain.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.GridMain.EnableHeadersVisualStyles = False
        Me.GridMain.Location = New System.Drawing.Point(20, 28)
        Me.GridMain.MultiSelect = False
        Me.GridMain.Name = "GridMain"
        Me.GridMain.RowHeadersWidth = 20
        Me.GridMain.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.DisableResizing
        Me.GridMain.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect
        Me.GridMain.ShowCellErrors = False
        Me.GridMain.ShowCellToolTips = False
        Me.GridMain.ShowEditingIcon = False
        Me.GridMain.ShowRowErrors = False
        Me.GridMain.Size = New System.Drawing.Size(669, 474)
        Me.GridMain.TabIndex = 10
        '
        'ImageGrid
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.GridMain)
        Me.Name = "ImageGrid"
        Me.Size = New System.Drawing.Size(734, 560)
        CType(Me.GridMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents GridMain As System.Windows.Forms.DataGridView

End Class
