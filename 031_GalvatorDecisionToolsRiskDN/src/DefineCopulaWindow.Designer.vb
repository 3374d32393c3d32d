<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DefineCopulaWindow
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(DefineCopulaWindow))
        Me.PanelBottom = New System.Windows.Forms.Panel()
        Me.ButtonCheckMatrixConsistency = New System.Windows.Forms.Button()
        Me.ButtonDeleteCopula = New System.Windows.Forms.Button()
        Me.OptionAttachmentEditorView = New System.Windows.Forms.RadioButton()
        Me.OptionCorrelationGridView = New System.Windows.Forms.RadioButton()
        Me.ButtonOK = New System.Windows.Forms.Button()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.ButtonHelp = New System.Windows.Forms.Button()
        Me.ButtonCancel = New System.Windows.Forms.Button()
        Me.PanelTop = New System.Windows.Forms.Panel()
        Me.UDStdParameter = New System.Windows.Forms.NumericUpDown()
        Me.CheckAllowInterpolation = New System.Windows.Forms.CheckBox()
        Me.ComboDisplayInstance = New System.Windows.Forms.ComboBox()
        Me.LabelDisplayInstance = New System.Windows.Forms.Label()
        Me.ComboCopulaType_Multivariate = New System.Windows.Forms.ComboBox()
        Me.LabelEmpiricalSource = New System.Windows.Forms.Label()
        Me.ExcelSelectorEmpiricalSource = New Galvator.DecisionTools.Core.ExcelRangeSelector()
        Me.ExcelSelectorLocation = New Galvator.DecisionTools.Core.ExcelRangeSelector()
        Me.LabelStdParameter = New System.Windows.Forms.Label()
        Me.ComboCopulaType_Bivariate = New System.Windows.Forms.ComboBox()
        Me.LabelCopulaType = New System.Windows.Forms.Label()
        Me.LabelLocation = New System.Windows.Forms.Label()
        Me.TextName = New System.Windows.Forms.TextBox()
        Me.LabelName = New System.Windows.Forms.Label()
        Me.TimerDelayedUpdate = New System.Windows.Forms.Timer(Me.components)
        Me.TimerCoefficientEditor = New System.Windows.Forms.Timer(Me.components)
        Me.PanelCorrelationGridView = New System.Windows.Forms.Panel()
        Me.UDCoefficientEditor = New System.Windows.Forms.NumericUpDown()
        Me.ImageGrid = New Galvator.DecisionTools.Core.ImageGrid()
        Me.PanelAttachmentEditorView = New System.Windows.Forms.Panel()
        Me.ButtonInstances = New System.Windows.Forms.Button()
        Me.GridAttachments = New System.Windows.Forms.DataGridView()
        Me.ButtonResize = New System.Windows.Forms.Button()
        Me.ButtonDetachInputs = New System.Windows.Forms.Button()
        Me.ButtonAttach = New System.Windows.Forms.Button()
        Me.ToolTips = New System.Windows.Forms.ToolTip(Me.components)
        Me.PanelErrorView = New System.Windows.Forms.Panel()
        Me.LabelError = New System.Windows.Forms.Label()
        Me.TimerStdParameterDelay = New System.Windows.Forms.Timer(Me.components)
        Me.PanelBottom.SuspendLayout()
        Me.PanelTop.SuspendLayout()
        CType(Me.UDStdParameter, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelCorrelationGridView.SuspendLayout()
        CType(Me.UDCoefficientEditor, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelAttachmentEditorView.SuspendLayout()
        CType(Me.GridAttachments, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelErrorView.SuspendLayout()
        Me.SuspendLayout()
        '
        'PanelBottom
        '
        Me.PanelBottom.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PanelBottom.Controls.Add(Me.ButtonCheckMatrixConsistency)
        Me.PanelBottom.Controls.Add(Me.ButtonDeleteCopula)
        Me.PanelBottom.Controls.Add(Me.OptionAttachmentEditorView)
        Me.PanelBottom.Controls.Add(Me.OptionCorrelationGridView)
        Me.PanelBottom.Controls.Add(Me.ButtonOK)
        Me.PanelBottom.Controls.Add(Me.GroupBox3)
        Me.PanelBottom.Controls.Add(Me.ButtonHelp)
        Me.PanelBottom.Controls.Add(Me.ButtonCancel)
        Me.PanelBottom.Location = New System.Drawing.Point(2, 552)
        Me.PanelBottom.Name = "PanelBottom"
        Me.PanelBottom.Size = New System.Drawing.Size(793, 37)
        Me.PanelBottom.TabIndex = 4
        '
        'ButtonCheckMatrixConsistency
        '
        Me.ButtonCheckMatrixConsistency.Image = CType(resources.GetObject("ButtonCheckMatrixConsistency.Image"), System.Drawing.Image)
        Me.ButtonCheckMatrixConsistency.Location = New System.Drawing.Point(96, 7)
        Me.ButtonCheckMatrixConsistency.Name = "ButtonCheckMatrixConsistency"
        Me.ButtonCheckMatrixConsistency.Size = New System.Drawing.Size(28, 28)
        Me.ButtonCheckMatrixConsistency.TabIndex = 4
        '
        'ButtonDeleteCopula
        '
        Me.ButtonDeleteCopula.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonDeleteCopula.DialogResult = System.Windows.Forms.DialogResult.Abort
        Me.ButtonDeleteCopula.Location = New System.Drawing.Point(558, 7)
        Me.ButtonDeleteCopula.Name = "ButtonDeleteCopula"
        Me.ButtonDeleteCopula.Size = New System.Drawing.Size(76, 28)
        Me.ButtonDeleteCopula.TabIndex = 5
        Me.ButtonDeleteCopula.Text = " Delete"
        '
        'OptionAttachmentEditorView
        '
        Me.OptionAttachmentEditorView.Appearance = System.Windows.Forms.Appearance.Button
        Me.OptionAttachmentEditorView.Image = CType(resources.GetObject("OptionAttachmentEditorView.Image"), System.Drawing.Image)
        Me.OptionAttachmentEditorView.Location = New System.Drawing.Point(67, 7)
        Me.OptionAttachmentEditorView.Name = "OptionAttachmentEditorView"
        Me.OptionAttachmentEditorView.Size = New System.Drawing.Size(28, 28)
        Me.OptionAttachmentEditorView.TabIndex = 3
        Me.OptionAttachmentEditorView.TabStop = True
        Me.OptionAttachmentEditorView.UseVisualStyleBackColor = True
        '
        'OptionCorrelationGridView
        '
        Me.OptionCorrelationGridView.Appearance = System.Windows.Forms.Appearance.Button
        Me.OptionCorrelationGridView.Image = CType(resources.GetObject("OptionCorrelationGridView.Image"), System.Drawing.Image)
        Me.OptionCorrelationGridView.Location = New System.Drawing.Point(38, 7)
        Me.OptionCorrelationGridView.Name = "OptionCorrelationGridView"
        Me.OptionCorrelationGridView.Size = New System.Drawing.Size(28, 28)
        Me.OptionCorrelationGridView.TabIndex = 2
        Me.OptionCorrelationGridView.TabStop = True
        Me.OptionCorrelationGridView.UseVisualStyleBackColor = True
        '
        'ButtonOK
        '
        Me.ButtonOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.ButtonOK.Location = New System.Drawing.Point(636, 7)
        Me.ButtonOK.Name = "ButtonOK"
        Me.ButtonOK.Size = New System.Drawing.Size(76, 28)
        Me.ButtonOK.TabIndex = 6
        Me.ButtonOK.Text = "OK"
        '
        'GroupBox3
        '
        Me.GroupBox3.Location = New System.Drawing.Point(0, 1)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(1800, 3)
        Me.GroupBox3.TabIndex = 0
        Me.GroupBox3.TabStop = False
        '
        'ButtonHelp
        '
        Me.ButtonHelp.Image = CType(resources.GetObject("ButtonHelp.Image"), System.Drawing.Image)
        Me.ButtonHelp.Location = New System.Drawing.Point(4, 7)
        Me.ButtonHelp.Name = "ButtonHelp"
        Me.ButtonHelp.Size = New System.Drawing.Size(28, 28)
        Me.ButtonHelp.TabIndex = 1
        '
        'ButtonCancel
        '
        Me.ButtonCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.ButtonCancel.Location = New System.Drawing.Point(714, 7)
        Me.ButtonCancel.Name = "ButtonCancel"
        Me.ButtonCancel.Size = New System.Drawing.Size(76, 28)
        Me.ButtonCancel.TabIndex = 7
        Me.ButtonCancel.Text = "Cancel"
        '
        'PanelTop
        '
        Me.PanelTop.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PanelTop.Controls.Add(Me.UDStdParameter)
        Me.PanelTop.Controls.Add(Me.CheckAllowInterpolation)
        Me.PanelTop.Controls.Add(Me.ComboDisplayInstance)
        Me.PanelTop.Controls.Add(Me.LabelDisplayInstance)
        Me.PanelTop.Controls.Add(Me.ComboCopulaType_Multivariate)
        Me.PanelTop.Controls.Add(Me.LabelEmpiricalSource)
        Me.PanelTop.Controls.Add(Me.ExcelSelectorEmpiricalSource)
        Me.PanelTop.Controls.Add(Me.ExcelSelectorLocation)
        Me.PanelTop.Controls.Add(Me.LabelStdParameter)
        Me.PanelTop.Controls.Add(Me.ComboCopulaType_Bivariate)
        Me.PanelTop.Controls.Add(Me.LabelCopulaType)
        Me.PanelTop.Controls.Add(Me.LabelLocation)
        Me.PanelTop.Controls.Add(Me.TextName)
        Me.PanelTop.Controls.Add(Me.LabelName)
        Me.PanelTop.Location = New System.Drawing.Point(2, 2)
        Me.PanelTop.Name = "PanelTop"
        Me.PanelTop.Size = New System.Drawing.Size(790, 149)
        Me.PanelTop.TabIndex = 0
        '
        'UDStdParameter
        '
        Me.UDStdParameter.DecimalPlaces = 3
        Me.UDStdParameter.Increment = New Decimal(New Integer() {1, 0, 0, 65536})
        Me.UDStdParameter.Location = New System.Drawing.Point(327, 61)
        Me.UDStdParameter.Maximum = New Decimal(New Integer() {10000000, 0, 0, 0})
        Me.UDStdParameter.Minimum = New Decimal(New Integer() {10000000, 0, 0, -2147483648})
        Me.UDStdParameter.Name = "UDStdParameter"
        Me.UDStdParameter.Size = New System.Drawing.Size(150, 20)
        Me.UDStdParameter.TabIndex = 14
        '
        'CheckAllowInterpolation
        '
        Me.CheckAllowInterpolation.AutoSize = True
        Me.CheckAllowInterpolation.Location = New System.Drawing.Point(519, 65)
        Me.CheckAllowInterpolation.Name = "CheckAllowInterpolation"
        Me.CheckAllowInterpolation.Size = New System.Drawing.Size(112, 17)
        Me.CheckAllowInterpolation.TabIndex = 9
        Me.CheckAllowInterpolation.Text = "Allow Interpolation"
        Me.CheckAllowInterpolation.UseVisualStyleBackColor = True
        '
        'ComboDisplayInstance
        '
        Me.ComboDisplayInstance.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboDisplayInstance.FormattingEnabled = True
        Me.ComboDisplayInstance.Location = New System.Drawing.Point(103, 115)
        Me.ComboDisplayInstance.Name = "ComboDisplayInstance"
        Me.ComboDisplayInstance.Size = New System.Drawing.Size(374, 21)
        Me.ComboDisplayInstance.TabIndex = 13
        '
        'LabelDisplayInstance
        '
        Me.LabelDisplayInstance.AutoSize = True
        Me.LabelDisplayInstance.Location = New System.Drawing.Point(5, 119)
        Me.LabelDisplayInstance.Name = "LabelDisplayInstance"
        Me.LabelDisplayInstance.Size = New System.Drawing.Size(85, 13)
        Me.LabelDisplayInstance.TabIndex = 12
        Me.LabelDisplayInstance.Text = "Display Instance"
        '
        'ComboCopulaType_Multivariate
        '
        Me.ComboCopulaType_Multivariate.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboCopulaType_Multivariate.FormattingEnabled = True
        Me.ComboCopulaType_Multivariate.Location = New System.Drawing.Point(519, 31)
        Me.ComboCopulaType_Multivariate.Name = "ComboCopulaType_Multivariate"
        Me.ComboCopulaType_Multivariate.Size = New System.Drawing.Size(88, 21)
        Me.ComboCopulaType_Multivariate.TabIndex = 6
        '
        'LabelEmpiricalSource
        '
        Me.LabelEmpiricalSource.AutoSize = True
        Me.LabelEmpiricalSource.Location = New System.Drawing.Point(5, 92)
        Me.LabelEmpiricalSource.Name = "LabelEmpiricalSource"
        Me.LabelEmpiricalSource.Size = New System.Drawing.Size(76, 13)
        Me.LabelEmpiricalSource.TabIndex = 10
        Me.LabelEmpiricalSource.Text = "Source Range"
        '
        'ExcelSelectorEmpiricalSource
        '
        Me.ExcelSelectorEmpiricalSource.Location = New System.Drawing.Point(103, 86)
        Me.ExcelSelectorEmpiricalSource.Name = "ExcelSelectorEmpiricalSource"
        Me.ExcelSelectorEmpiricalSource.Size = New System.Drawing.Size(374, 25)
        Me.ExcelSelectorEmpiricalSource.TabIndex = 11
        Me.ExcelSelectorEmpiricalSource.TextEditingAllowed = False
        Me.ExcelSelectorEmpiricalSource.Visible = False
        '
        'ExcelSelectorLocation
        '
        Me.ExcelSelectorLocation.Location = New System.Drawing.Point(103, 34)
        Me.ExcelSelectorLocation.Name = "ExcelSelectorLocation"
        Me.ExcelSelectorLocation.Size = New System.Drawing.Size(374, 25)
        Me.ExcelSelectorLocation.TabIndex = 3
        Me.ExcelSelectorLocation.TextEditingAllowed = False
        '
        'LabelStdParameter
        '
        Me.LabelStdParameter.AutoSize = True
        Me.LabelStdParameter.Location = New System.Drawing.Point(215, 64)
        Me.LabelStdParameter.Name = "LabelStdParameter"
        Me.LabelStdParameter.Size = New System.Drawing.Size(55, 13)
        Me.LabelStdParameter.TabIndex = 7
        Me.LabelStdParameter.Text = "Parameter"
        '
        'ComboCopulaType_Bivariate
        '
        Me.ComboCopulaType_Bivariate.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboCopulaType_Bivariate.FormattingEnabled = True
        Me.ComboCopulaType_Bivariate.Location = New System.Drawing.Point(103, 61)
        Me.ComboCopulaType_Bivariate.Name = "ComboCopulaType_Bivariate"
        Me.ComboCopulaType_Bivariate.Size = New System.Drawing.Size(88, 21)
        Me.ComboCopulaType_Bivariate.TabIndex = 5
        '
        'LabelCopulaType
        '
        Me.LabelCopulaType.AutoSize = True
        Me.LabelCopulaType.Location = New System.Drawing.Point(5, 64)
        Me.LabelCopulaType.Name = "LabelCopulaType"
        Me.LabelCopulaType.Size = New System.Drawing.Size(67, 13)
        Me.LabelCopulaType.TabIndex = 4
        Me.LabelCopulaType.Text = "Copula Type"
        '
        'LabelLocation
        '
        Me.LabelLocation.AutoSize = True
        Me.LabelLocation.Location = New System.Drawing.Point(5, 39)
        Me.LabelLocation.Name = "LabelLocation"
        Me.LabelLocation.Size = New System.Drawing.Size(48, 13)
        Me.LabelLocation.TabIndex = 2
        Me.LabelLocation.Text = "Location"
        '
        'TextName
        '
        Me.TextName.Location = New System.Drawing.Point(103, 10)
        Me.TextName.Name = "TextName"
        Me.TextName.Size = New System.Drawing.Size(374, 20)
        Me.TextName.TabIndex = 1
        '
        'LabelName
        '
        Me.LabelName.AutoSize = True
        Me.LabelName.Location = New System.Drawing.Point(5, 13)
        Me.LabelName.Name = "LabelName"
        Me.LabelName.Size = New System.Drawing.Size(35, 13)
        Me.LabelName.TabIndex = 0
        Me.LabelName.Text = "Name"
        '
        'TimerDelayedUpdate
        '
        Me.TimerDelayedUpdate.Interval = 500
        '
        'TimerCoefficientEditor
        '
        Me.TimerCoefficientEditor.Interval = 10
        '
        'PanelCorrelationGridView
        '
        Me.PanelCorrelationGridView.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PanelCorrelationGridView.Controls.Add(Me.UDCoefficientEditor)
        Me.PanelCorrelationGridView.Controls.Add(Me.ImageGrid)
        Me.PanelCorrelationGridView.Location = New System.Drawing.Point(2, 163)
        Me.PanelCorrelationGridView.Name = "PanelCorrelationGridView"
        Me.PanelCorrelationGridView.Size = New System.Drawing.Size(250, 378)
        Me.PanelCorrelationGridView.TabIndex = 1
        '
        'UDCoefficientEditor
        '
        Me.UDCoefficientEditor.DecimalPlaces = 3
        Me.UDCoefficientEditor.Increment = New Decimal(New Integer() {1, 0, 0, 65536})
        Me.UDCoefficientEditor.Location = New System.Drawing.Point(3, 3)
        Me.UDCoefficientEditor.Maximum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.UDCoefficientEditor.Minimum = New Decimal(New Integer() {1, 0, 0, -2147483648})
        Me.UDCoefficientEditor.Name = "UDCoefficientEditor"
        Me.UDCoefficientEditor.Size = New System.Drawing.Size(65, 20)
        Me.UDCoefficientEditor.TabIndex = 0
        Me.UDCoefficientEditor.Visible = False
        '
        'ImageGrid
        '
        Me.ImageGrid.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ImageGrid.AutoResizeEnabled = True
        Me.ImageGrid.ImageDragAndDropEnabled = False
        Me.ImageGrid.Location = New System.Drawing.Point(33, 17)
        Me.ImageGrid.Name = "ImageGrid"
        Me.ImageGrid.Size = New System.Drawing.Size(186, 344)
        Me.ImageGrid.TabIndex = 1
        '
        'PanelAttachmentEditorView
        '
        Me.PanelAttachmentEditorView.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PanelAttachmentEditorView.Controls.Add(Me.ButtonInstances)
        Me.PanelAttachmentEditorView.Controls.Add(Me.GridAttachments)
        Me.PanelAttachmentEditorView.Controls.Add(Me.ButtonResize)
        Me.PanelAttachmentEditorView.Controls.Add(Me.ButtonDetachInputs)
        Me.PanelAttachmentEditorView.Controls.Add(Me.ButtonAttach)
        Me.PanelAttachmentEditorView.Location = New System.Drawing.Point(258, 163)
        Me.PanelAttachmentEditorView.Name = "PanelAttachmentEditorView"
        Me.PanelAttachmentEditorView.Size = New System.Drawing.Size(301, 378)
        Me.PanelAttachmentEditorView.TabIndex = 2
        '
        'ButtonInstances
        '
        Me.ButtonInstances.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonInstances.Location = New System.Drawing.Point(138, 90)
        Me.ButtonInstances.Name = "ButtonInstances"
        Me.ButtonInstances.Size = New System.Drawing.Size(158, 24)
        Me.ButtonInstances.TabIndex = 0
        Me.ButtonInstances.Text = "Instances"
        '
        'GridAttachments
        '
        Me.GridAttachments.AllowUserToAddRows = False
        Me.GridAttachments.AllowUserToDeleteRows = False
        Me.GridAttachments.AllowUserToResizeRows = False
        Me.GridAttachments.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GridAttachments.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.GridAttachments.Location = New System.Drawing.Point(0, 0)
        Me.GridAttachments.Name = "GridAttachments"
        Me.GridAttachments.Size = New System.Drawing.Size(132, 379)
        Me.GridAttachments.TabIndex = 1
        '
        'ButtonResize
        '
        Me.ButtonResize.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonResize.Location = New System.Drawing.Point(138, 60)
        Me.ButtonResize.Name = "ButtonResize"
        Me.ButtonResize.Size = New System.Drawing.Size(158, 24)
        Me.ButtonResize.TabIndex = 4
        Me.ButtonResize.Text = "Resize..."
        '
        'ButtonDetachInputs
        '
        Me.ButtonDetachInputs.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonDetachInputs.Location = New System.Drawing.Point(138, 30)
        Me.ButtonDetachInputs.Name = "ButtonDetachInputs"
        Me.ButtonDetachInputs.Size = New System.Drawing.Size(158, 24)
        Me.ButtonDetachInputs.TabIndex = 3
        Me.ButtonDetachInputs.Text = "Detach Inputs"
        '
        'ButtonAttach
        '
        Me.ButtonAttach.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonAttach.Location = New System.Drawing.Point(138, 0)
        Me.ButtonAttach.Name = "ButtonAttach"
        Me.ButtonAttach.Size = New System.Drawing.Size(158, 24)
        Me.ButtonAttach.TabIndex = 2
        Me.ButtonAttach.Text = "Attach More Inputs..."
        '
        'PanelErrorView
        '
        Me.PanelErrorView.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PanelErrorView.Controls.Add(Me.LabelError)
        Me.PanelErrorView.Location = New System.Drawing.Point(565, 163)
        Me.PanelErrorView.Name = "PanelErrorView"
        Me.PanelErrorView.Size = New System.Drawing.Size(222, 378)
        Me.PanelErrorView.TabIndex = 3
        '
        'LabelError
        '
        Me.LabelError.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LabelError.BackColor = System.Drawing.Color.LightYellow
        Me.LabelError.Location = New System.Drawing.Point(30, 47)
        Me.LabelError.Name = "LabelError"
        Me.LabelError.Size = New System.Drawing.Size(159, 84)
        Me.LabelError.TabIndex = 0
        Me.LabelError.Text = "ErrorText"
        Me.LabelError.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'TimerStdParameterDelay
        '
        Me.TimerStdParameterDelay.Interval = 10
        '
        'DefineCopulaWindow
        '
        Me.AcceptButton = Me.ButtonOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.ButtonCancel
        Me.ClientSize = New System.Drawing.Size(799, 588)
        Me.Controls.Add(Me.PanelErrorView)
        Me.Controls.Add(Me.PanelAttachmentEditorView)
        Me.Controls.Add(Me.PanelCorrelationGridView)
        Me.Controls.Add(Me.PanelTop)
        Me.Controls.Add(Me.PanelBottom)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MinimumSize = New System.Drawing.Size(500, 350)
        Me.Name = "DefineCopulaWindow"
        Me.Text = "@RISK - Define Copula"
        Me.PanelBottom.ResumeLayout(False)
        Me.PanelTop.ResumeLayout(False)
        Me.PanelTop.PerformLayout()
        CType(Me.UDStdParameter, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelCorrelationGridView.ResumeLayout(False)
        CType(Me.UDCoefficientEditor, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelAttachmentEditorView.ResumeLayout(False)
        CType(Me.GridAttachments, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelErrorView.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents PanelBottom As System.Windows.Forms.Panel
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents ButtonHelp As System.Windows.Forms.Button
    Friend WithEvents ButtonCancel As System.Windows.Forms.Button
    Friend WithEvents PanelTop As System.Windows.Forms.Panel
    Friend WithEvents LabelLocation As System.Windows.Forms.Label
    Friend WithEvents TextName As System.Windows.Forms.TextBox
    Friend WithEvents LabelName As System.Windows.Forms.Label
    Friend WithEvents LabelStdParameter As System.Windows.Forms.Label
    Friend WithEvents ComboCopulaType_Bivariate As System.Windows.Forms.ComboBox
    Friend WithEvents LabelCopulaType As System.Windows.Forms.Label
    Friend WithEvents ExcelSelectorLocation As Galvator.DecisionTools.Core.ExcelRangeSelector
    Friend WithEvents ButtonOK As System.Windows.Forms.Button
    Friend WithEvents ExcelSelectorEmpiricalSource As Galvator.DecisionTools.Core.ExcelRangeSelector
    Friend WithEvents LabelEmpiricalSource As System.Windows.Forms.Label
    Friend WithEvents TimerDelayedUpdate As System.Windows.Forms.Timer
    Friend WithEvents ComboCopulaType_Multivariate As System.Windows.Forms.ComboBox
    Friend WithEvents TimerCoefficientEditor As System.Windows.Forms.Timer
    Friend WithEvents OptionAttachmentEditorView As System.Windows.Forms.RadioButton
    Friend WithEvents OptionCorrelationGridView As System.Windows.Forms.RadioButton
    Friend WithEvents PanelCorrelationGridView As System.Windows.Forms.Panel
    Friend WithEvents ImageGrid As Galvator.DecisionTools.Core.ImageGrid
    Friend WithEvents PanelAttachmentEditorView As System.Windows.Forms.Panel
    Friend WithEvents GridAttachments As System.Windows.Forms.DataGridView
    Friend WithEvents ButtonResize As System.Windows.Forms.Button
    Friend WithEvents ButtonDetachInputs As System.Windows.Forms.Button
    Friend WithEvents ButtonAttach As System.Windows.Forms.Button
    Friend WithEvents ComboDisplayInstance As System.Windows.Forms.ComboBox
    Friend WithEvents LabelDisplayInstance As System.Windows.Forms.Label
    Friend WithEvents ButtonDeleteCopula As System.Windows.Forms.Button
    Friend WithEvents ButtonInstances As System.Windows.Forms.Button
    Friend WithEvents CheckAllowInterpolation As System.Windows.Forms.CheckBox
    Friend WithEvents ToolTips As System.Windows.Forms.ToolTip
    Friend WithEvents PanelErrorView As System.Windows.Forms.Panel
    Friend WithEvents LabelError As System.Windows.Forms.Label
    Friend WithEvents ButtonCheckMatrixConsistency As System.Windows.Forms.Button
    Friend WithEvents UDStdParameter As System.Windows.Forms.NumericUpDown
    Friend WithEvents UDCoefficientEditor As System.Windows.Forms.NumericUpDown
    Friend WithEvents TimerStdParameterDelay As System.Windows.Forms.Timer
End Class
