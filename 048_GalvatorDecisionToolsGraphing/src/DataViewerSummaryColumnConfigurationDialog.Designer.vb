Option Strict On
Option Explicit On
Option Infer On

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DataViewerSummaryColumnConfigurationDialog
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(DataViewerSummaryColumnConfigurationDialog))
        Me.CheckedListColumns = New System.Windows.Forms.CheckedListBox()
        Me.ButtonCancel = New System.Windows.Forms.Button()
        Me.ButtonOK = New System.Windows.Forms.Button()
        Me.ButtonRedefine = New System.Windows.Forms.Button()
        Me.CommandApplicationDefaults = New System.Windows.Forms.Button()
        Me.ToolTips = New System.Windows.Forms.ToolTip(Me.components)
        Me.SuspendLayout()
        '
        'CheckedListColumns
        '
        Me.CheckedListColumns.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CheckedListColumns.CheckOnClick = True
        Me.CheckedListColumns.FormattingEnabled = True
        Me.CheckedListColumns.Location = New System.Drawing.Point(0, 0)
        Me.CheckedListColumns.Name = "CheckedListColumns"
        Me.CheckedListColumns.Size = New System.Drawing.Size(359, 334)
        Me.CheckedListColumns.TabIndex = 0
        '
        'ButtonCancel
        '
        Me.ButtonCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.ButtonCancel.Location = New System.Drawing.Point(280, 338)
        Me.ButtonCancel.Name = "ButtonCancel"
        Me.ButtonCancel.Size = New System.Drawing.Size(76, 28)
        Me.ButtonCancel.TabIndex = 3
        Me.ButtonCancel.Text = "Cancel"
        '
        'ButtonOK
        '
        Me.ButtonOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.ButtonOK.Location = New System.Drawing.Point(202, 338)
        Me.ButtonOK.Name = "ButtonOK"
        Me.ButtonOK.Size = New System.Drawing.Size(76, 28)
        Me.ButtonOK.TabIndex = 2
        Me.ButtonOK.Text = "OK"
        '
        'ButtonRedefine
        '
        Me.ButtonRedefine.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonRedefine.Location = New System.Drawing.Point(104, 338)
        Me.ButtonRedefine.Name = "ButtonRedefine"
        Me.ButtonRedefine.Size = New System.Drawing.Size(96, 28)
        Me.ButtonRedefine.TabIndex = 1
        Me.ButtonRedefine.Text = "&Redefine..."
        '
        'CommandApplicationDefaults
        '
        Me.CommandApplicationDefaults.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.CommandApplicationDefaults.Image = CType(resources.GetObject("CommandApplicationDefaults.Image"), System.Drawing.Image)
        Me.CommandApplicationDefaults.Location = New System.Drawing.Point(1, 338)
        Me.CommandApplicationDefaults.Name = "CommandApplicationDefaults"
        Me.CommandApplicationDefaults.Size = New System.Drawing.Size(28, 28)
        Me.CommandApplicationDefaults.TabIndex = 14
        '
        'DataViewerSummaryColumnConfigurationDialog
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(359, 370)
        Me.Controls.Add(Me.CommandApplicationDefaults)
        Me.Controls.Add(Me.ButtonRedefine)
        Me.Controls.Add(Me.ButtonCancel)
        Me.Controls.Add(Me.ButtonOK)
        Me.Controls.Add(Me.CheckedListColumns)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "DataViewerSummaryColumnConfigurationDialog"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "DataViewer Summary View Columns"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents CheckedListColumns As System.Windows.Forms.CheckedListBox
    Friend WithEvents ButtonCancel As System.Windows.Forms.Button
    Friend WithEvents ButtonOK As System.Windows.Forms.Button
    Friend WithEvents ButtonRedefine As System.Windows.Forms.Button
    Protected Friend WithEvents CommandApplicationDefaults As System.Windows.Forms.Button
    Friend WithEvents ToolTips As ToolTip
End Class
