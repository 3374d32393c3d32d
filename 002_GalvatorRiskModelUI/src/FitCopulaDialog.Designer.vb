<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FitCopulaDialog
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FitCopulaDialog))
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.CheckBoxNamesInFirstRow = New System.Windows.Forms.CheckBox()
        Me.ExcelSelector = New Galvator.DT.XLUtil.ExcelTextEdit()
        Me.CheckBoxDataAlreadyDemarginalized = New System.Windows.Forms.CheckBox()
        Me.LabelRange = New System.Windows.Forms.Label()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.LabelDataSet = New System.Windows.Forms.Label()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.CheckedListCopulas3D = New System.Windows.Forms.CheckedListBox()
        Me.CheckedListCopulas2D = New System.Windows.Forms.CheckedListBox()
        Me.ComboFittingMethod = New System.Windows.Forms.ComboBox()
        Me.LabelFittingMethod = New System.Windows.Forms.Label()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.LabelFitting = New System.Windows.Forms.Label()
        Me.PanelBottom = New System.Windows.Forms.Panel()
        Me.ButtonLoadFit = New System.Windows.Forms.Button()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.ButtonHelp = New System.Windows.Forms.Button()
        Me.ButtonCancel = New System.Windows.Forms.Button()
        Me.ButtonOK = New System.Windows.Forms.Button()
        Me.ToolTips = New System.Windows.Forms.ToolTip(Me.components)
        Me.Panel2.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.PanelBottom.SuspendLayout()
        Me.SuspendLayout()
        '
        'Panel2
        '
        Me.Panel2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left)  _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel2.Controls.Add(Me.CheckBoxNamesInFirstRow)
        Me.Panel2.Controls.Add(Me.ExcelSelector)
        Me.Panel2.Controls.Add(Me.CheckBoxDataAlreadyDemarginalized)
        Me.Panel2.Controls.Add(Me.LabelRange)
        Me.Panel2.Controls.Add(Me.GroupBox2)
        Me.Panel2.Controls.Add(Me.LabelDataSet)
        Me.Panel2.Location = New System.Drawing.Point(6, 12)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(446, 104)
        Me.Panel2.TabIndex = 0
        '
        'CheckBoxNamesInFirstRow
        '
        Me.CheckBoxNamesInFirstRow.AutoSize = True
        Me.CheckBoxNamesInFirstRow.Location = New System.Drawing.Point(75, 56)
        Me.CheckBoxNamesInFirstRow.Name = "CheckBoxNamesInFirstRow"
        Me.CheckBoxNamesInFirstRow.Size = New System.Drawing.Size(158, 17)
        Me.CheckBoxNamesInFirstRow.TabIndex = 6
        Me.CheckBoxNamesInFirstRow.Text = "Variable Names in First Row"
        Me.CheckBoxNamesInFirstRow.UseVisualStyleBackColor = True
        '
        'ExcelSelector
        '
        Me.ExcelSelector.Location = New System.Drawing.Point(75, 25)
        Me.ExcelSelector.Name = "ExcelSelector"
        Me.ExcelSelector.Size = New System.Drawing.Size(367, 25)
        Me.ExcelSelector.TabIndex = 5
        Me.ExcelSelector.TextEditingAllowed = True
        '
        'CheckBoxDataAlreadyDemarginalized
        '
        Me.CheckBoxDataAlreadyDemarginalized.AutoSize = True
        Me.CheckBoxDataAlreadyDemarginalized.Location = New System.Drawing.Point(75, 79)
        Me.CheckBoxDataAlreadyDemarginalized.Name = "CheckBoxDataAlreadyDemarginalized"
        Me.CheckBoxDataAlreadyDemarginalized.Size = New System.Drawing.Size(162, 17)
        Me.CheckBoxDataAlreadyDemarginalized.TabIndex = 7
        Me.CheckBoxDataAlreadyDemarginalized.Text = "Data Already Demarginalized"
        Me.CheckBoxDataAlreadyDemarginalized.UseVisualStyleBackColor = True
        '
        'LabelRange
        '
        Me.LabelRange.AutoSize = True
        Me.LabelRange.Location = New System.Drawing.Point(9, 32)
        Me.LabelRange.Name = "LabelRange"
        Me.LabelRange.Size = New System.Drawing.Size(39, 13)
        Me.LabelRange.TabIndex = 4
        Me.LabelRange.Text = "Range"
        '
        'GroupBox2
        '
        Me.GroupBox2.Location = New System.Drawing.Point(0, 16)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(1000, 3)
        Me.GroupBox2.TabIndex = 1
        Me.GroupBox2.TabStop = False
        '
        'LabelDataSet
        '
        Me.LabelDataSet.Location = New System.Drawing.Point(3, 0)
        Me.LabelDataSet.Name = "LabelDataSet"
        Me.LabelDataSet.Size = New System.Drawing.Size(134, 13)
        Me.LabelDataSet.TabIndex = 0
        Me.LabelDataSet.Text = "Data Set"
        '
        'Panel1
        '
        Me.Panel1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel1.Controls.Add(Me.CheckedListCopulas3D)
        Me.Panel1.Controls.Add(Me.CheckedListCopulas2D)
        Me.Panel1.Controls.Add(Me.ComboFittingMethod)
        Me.Panel1.Controls.Add(Me.LabelFittingMethod)
        Me.Panel1.Controls.Add(Me.GroupBox1)
        Me.Panel1.Controls.Add(Me.LabelFitting)
        Me.Panel1.Location = New System.Drawing.Point(6, 122)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(446, 264)
        Me.Panel1.TabIndex = 1
        '
        'CheckedListCopulas3D
        '
        Me.CheckedListCopulas3D.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CheckedListCopulas3D.CheckOnClick = True
        Me.CheckedListCopulas3D.FormattingEnabled = True
        Me.CheckedListCopulas3D.Location = New System.Drawing.Point(38, 74)
        Me.CheckedListCopulas3D.Name = "CheckedListCopulas3D"
        Me.CheckedListCopulas3D.Size = New System.Drawing.Size(197, 109)
        Me.CheckedListCopulas3D.TabIndex = 6
        Me.CheckedListCopulas3D.Visible = False
        '
        'CheckedListCopulas2D
        '
        Me.CheckedListCopulas2D.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CheckedListCopulas2D.CheckOnClick = True
        Me.CheckedListCopulas2D.FormattingEnabled = True
        Me.CheckedListCopulas2D.Location = New System.Drawing.Point(11, 52)
        Me.CheckedListCopulas2D.Name = "CheckedListCopulas2D"
        Me.CheckedListCopulas2D.Size = New System.Drawing.Size(429, 199)
        Me.CheckedListCopulas2D.TabIndex = 4
        '
        'ComboFittingMethod
        '
        Me.ComboFittingMethod.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left)  _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ComboFittingMethod.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboFittingMethod.FormattingEnabled = True
        Me.ComboFittingMethod.Location = New System.Drawing.Point(75, 25)
        Me.ComboFittingMethod.Name = "ComboFittingMethod"
        Me.ComboFittingMethod.Size = New System.Drawing.Size(365, 21)
        Me.ComboFittingMethod.TabIndex = 3
        '
        'LabelFittingMethod
        '
        Me.LabelFittingMethod.AutoSize = True
        Me.LabelFittingMethod.Location = New System.Drawing.Point(8, 28)
        Me.LabelFittingMethod.Name = "LabelFittingMethod"
        Me.LabelFittingMethod.Size = New System.Drawing.Size(43, 13)
        Me.LabelFittingMethod.TabIndex = 2
        Me.LabelFittingMethod.Text = "Method"
        '
        'GroupBox1
        '
        Me.GroupBox1.Location = New System.Drawing.Point(0, 16)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(1000, 3)
        Me.GroupBox1.TabIndex = 1
        Me.GroupBox1.TabStop = False
        '
        'LabelFitting
        '
        Me.LabelFitting.Location = New System.Drawing.Point(3, 0)
        Me.LabelFitting.Name = "LabelFitting"
        Me.LabelFitting.Size = New System.Drawing.Size(134, 13)
        Me.LabelFitting.TabIndex = 0
        Me.LabelFitting.Text = "Fitting"
        '
        'PanelBottom
        '
        Me.PanelBottom.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left)  _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PanelBottom.Controls.Add(Me.ButtonLoadFit)
        Me.PanelBottom.Controls.Add(Me.GroupBox3)
        Me.PanelBottom.Controls.Add(Me.ButtonHelp)
        Me.PanelBottom.Controls.Add(Me.ButtonCancel)
        Me.PanelBottom.Controls.Add(Me.ButtonOK)
        Me.PanelBottom.Location = New System.Drawing.Point(6, 394)
        Me.PanelBottom.Name = "PanelBottom"
        Me.PanelBottom.Size = New System.Drawing.Size(446, 36)
        Me.PanelBottom.TabIndex = 2
        '
        'ButtonLoadFit
        '
        Me.ButtonLoadFit.AutoSize = True
        Me.ButtonLoadFit.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.ButtonLoadFit.Location = New System.Drawing.Point(31, 7)
        Me.ButtonLoadFit.Name = "ButtonLoadFit"
        Me.ButtonLoadFit.Size = New System.Drawing.Size(131, 28)
        Me.ButtonLoadFit.TabIndex = 27
        Me.ButtonLoadFit.Text = "Load Fit From File"
        '
        'GroupBox3
        '
        Me.GroupBox3.Location = New System.Drawing.Point(0, 1)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(800, 3)
        Me.GroupBox3.TabIndex = 0
        Me.GroupBox3.TabStop = False
        '
        'ButtonHelp
        '
        Me.ButtonHelp.Image = CType(resources.GetObject("ButtonHelp.Image"), System.Drawing.Image)
        Me.ButtonHelp.Location = New System.Drawing.Point(0, 7)
        Me.ButtonHelp.Name = "ButtonHelp"
        Me.ButtonHelp.Size = New System.Drawing.Size(28, 28)
        Me.ButtonHelp.TabIndex = 1
        '
        'ButtonCancel
        '
        Me.ButtonCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.ButtonCancel.Location = New System.Drawing.Point(370, 7)
        Me.ButtonCancel.Name = "ButtonCancel"
        Me.ButtonCancel.Size = New System.Drawing.Size(76, 28)
        Me.ButtonCancel.TabIndex = 3
        Me.ButtonCancel.Text = "Cancel"
        '
        'ButtonOK
        '
        Me.ButtonOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.ButtonOK.Location = New System.Drawing.Point(291, 7)
        Me.ButtonOK.Name = "ButtonOK"
        Me.ButtonOK.Size = New System.Drawing.Size(76, 28)
        Me.ButtonOK.TabIndex = 2
        Me.ButtonOK.Text = "OK"
        '
        'FitCopulaDialog
        '
        Me.AcceptButton = Me.ButtonOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.ButtonCancel
        Me.ClientSize = New System.Drawing.Size(458, 432)
        Me.Controls.Add(Me.PanelBottom)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.Panel2)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FitCopulaDialog"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "@RISK - Fit Copulas to Data"
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.PanelBottom.ResumeLayout(False)
        Me.PanelBottom.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents LabelRange As System.Windows.Forms.Label
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents LabelDataSet As System.Windows.Forms.Label
    Friend WithEvents CheckBoxDataAlreadyDemarginalized As System.Windows.Forms.CheckBox
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents CheckedListCopulas2D As System.Windows.Forms.CheckedListBox
    Friend WithEvents ComboFittingMethod As System.Windows.Forms.ComboBox
    Friend WithEvents LabelFittingMethod As System.Windows.Forms.Label
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents LabelFitting As System.Windows.Forms.Label
    Friend WithEvents PanelBottom As System.Windows.Forms.Panel
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents ButtonHelp As System.Windows.Forms.Button
    Friend WithEvents ButtonCancel As System.Windows.Forms.Button
    Friend WithEvents ButtonOK As System.Windows.Forms.Button
    Friend WithEvents ExcelSelector As Galvator.DT.XLUtil.ExcelTextEdit
    Friend WithEvents CheckBoxNamesInFirstRow As System.Windows.Forms.CheckBox
    Friend WithEvents CheckedListCopulas3D As System.Windows.Forms.CheckedListBox
    Friend WithEvents ButtonLoadFit As System.Windows.Forms.Button
    Friend WithEvents ToolTips As System.Windows.Forms.ToolTip
End Class
