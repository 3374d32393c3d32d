Namespace Dialog
Partial Friend Class FontSelector

    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        If (m_SelectedFont IsNot Nothing) Then
            m_SelectedFont.Dispose()
            m_SelectedFont = Nothing
        End If

        MyBase.Dispose(disposing)
    End Sub

#Region " Windows Form Designer generated code "
    Friend WithEvents ButtonForDialog As System.Windows.Forms.Button
    Friend WithEvents TextBoxFont As System.Windows.Forms.TextBox
    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.ButtonForDialog = New System.Windows.Forms.Button
        Me.TextBoxFont = New System.Windows.Forms.TextBox
        Me.SuspendLayout()
        '
        'ButtonForDialog
        '
        Me.ButtonForDialog.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonForDialog.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ButtonForDialog.Location = New System.Drawing.Point(253, 2)
        Me.ButtonForDialog.Name = "ButtonForDialog"
        Me.ButtonForDialog.Size = New System.Drawing.Size(17, 18)
        Me.ButtonForDialog.TabIndex = 7
        Me.ButtonForDialog.Text = ">"
        Me.ButtonForDialog.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.ButtonForDialog.TextImageRelation = System.Windows.Forms.TextImageRelation.TextBeforeImage
        Me.ButtonForDialog.UseCompatibleTextRendering = True
        '
        'TextBoxFont
        '
        Me.TextBoxFont.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.TextBoxFont.Location = New System.Drawing.Point(0, 0)
        Me.TextBoxFont.Name = "TextBoxFont"
        Me.TextBoxFont.ReadOnly = True
        Me.TextBoxFont.Size = New System.Drawing.Size(272, 20)
        Me.TextBoxFont.TabIndex = 6
        Me.TextBoxFont.TabStop = False
        Me.TextBoxFont.Text = "TextBox1"
        '
        'FontSelector
        '
        Me.Controls.Add(Me.ButtonForDialog)
        Me.Controls.Add(Me.TextBoxFont)
        Me.Name = "FontSelector"
        Me.Size = New System.Drawing.Size(272, 21)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

#End Region
End Class
End Namespace
