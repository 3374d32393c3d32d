Namespace Dialog

    <Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
    Partial Class MarkerOptionsControl
        Inherits OptionsControl

#Region " Windows Form Designer generated code "

        <System.Diagnostics.DebuggerNonUserCode()> _
        Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing Then
                If Not (components Is Nothing) Then
                    components.Dispose()
                End If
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
            Me.CheckBoxAutomaticFormatting = New System.Windows.Forms.CheckBox
            Me.GroupBox1 = New System.Windows.Forms.GroupBox
            Me.LabelFormatting = New System.Windows.Forms.Label
            Me.ColorComboText = New Galvator.DecisionTools.Graphing.ColorCombo
            Me.LabelTextColor = New System.Windows.Forms.Label
            Me.FontSelectorMarker = New Galvator.DecisionTools.Graphing.FontSelector
            Me.LabelFont = New System.Windows.Forms.Label
            Me.MarkerList = New System.Windows.Forms.CheckedListBox
            Me.GroupBox2 = New System.Windows.Forms.GroupBox
            Me.RedefineButton = New System.Windows.Forms.Button
            Me.CheckDisplayMarkers = New System.Windows.Forms.CheckBox
            Me.ColorComboBackground = New Galvator.DecisionTools.Graphing.ColorCombo
            Me.LabelBackgroundColor = New System.Windows.Forms.Label
            Me.TextNumMarkedCurves = New System.Windows.Forms.TextBox
            Me.LabelNumMarkedCurves = New System.Windows.Forms.Label
            Me.SuspendLayout()
            '
            'CheckBoxAutomaticFormatting
            '
            Me.CheckBoxAutomaticFormatting.ImeMode = System.Windows.Forms.ImeMode.NoControl
            Me.CheckBoxAutomaticFormatting.Location = New System.Drawing.Point(206, 289)
            Me.CheckBoxAutomaticFormatting.Name = "CheckBoxAutomaticFormatting"
            Me.CheckBoxAutomaticFormatting.Size = New System.Drawing.Size(204, 18)
            Me.CheckBoxAutomaticFormatting.TabIndex = 7
            Me.CheckBoxAutomaticFormatting.Text = "&Automatic"
            '
            'GroupBox1
            '
            Me.GroupBox1.Location = New System.Drawing.Point(9, 307)
            Me.GroupBox1.Name = "GroupBox1"
            Me.GroupBox1.Size = New System.Drawing.Size(400, 3)
            Me.GroupBox1.TabIndex = 8
            Me.GroupBox1.TabStop = False
            '
            'LabelFormatting
            '
            Me.LabelFormatting.Location = New System.Drawing.Point(6, 291)
            Me.LabelFormatting.Name = "LabelFormatting"
            Me.LabelFormatting.Size = New System.Drawing.Size(134, 19)
            Me.LabelFormatting.TabIndex = 6
            Me.LabelFormatting.Text = "Formatting"
            '
            'ColorComboText
            '
            Me.ColorComboText.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
            Me.ColorComboText.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
            Me.ColorComboText.Location = New System.Drawing.Point(205, 316)
            Me.ColorComboText.MaxDropDownItems = 12
            Me.ColorComboText.Name = "ColorComboText"
            Me.ColorComboText.Size = New System.Drawing.Size(204, 22)
            Me.ColorComboText.TabIndex = 10
            '
            'LabelTextColor
            '
            Me.LabelTextColor.Location = New System.Drawing.Point(23, 319)
            Me.LabelTextColor.Name = "LabelTextColor"
            Me.LabelTextColor.Size = New System.Drawing.Size(176, 19)
            Me.LabelTextColor.TabIndex = 9
            Me.LabelTextColor.Text = "&Text Color"
            '
            'FontSelectorMarker
            '
            Me.FontSelectorMarker.Location = New System.Drawing.Point(205, 372)
            Me.FontSelectorMarker.Name = "FontSelectorMarker"
            Me.FontSelectorMarker.SelectedFont = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.FontSelectorMarker.Size = New System.Drawing.Size(203, 21)
            Me.FontSelectorMarker.TabIndex = 14
            '
            'LabelFont
            '
            Me.LabelFont.Location = New System.Drawing.Point(23, 373)
            Me.LabelFont.Name = "LabelFont"
            Me.LabelFont.Size = New System.Drawing.Size(176, 20)
            Me.LabelFont.TabIndex = 13
            Me.LabelFont.Text = "&Font"
            '
            'MarkerList
            '
            Me.MarkerList.CheckOnClick = True
            Me.MarkerList.FormattingEnabled = True
            Me.MarkerList.Items.AddRange(New Object() {"Foo", "Goo", "Hoo"})
            Me.MarkerList.Location = New System.Drawing.Point(206, 48)
            Me.MarkerList.Name = "MarkerList"
            Me.MarkerList.Size = New System.Drawing.Size(203, 180)
            Me.MarkerList.TabIndex = 2
            '
            'GroupBox2
            '
            Me.GroupBox2.Location = New System.Drawing.Point(9, 39)
            Me.GroupBox2.Name = "GroupBox2"
            Me.GroupBox2.Size = New System.Drawing.Size(400, 3)
            Me.GroupBox2.TabIndex = 1
            Me.GroupBox2.TabStop = False
            '
            'RedefineButton
            '
            Me.RedefineButton.Location = New System.Drawing.Point(96, 205)
            Me.RedefineButton.Name = "RedefineButton"
            Me.RedefineButton.Size = New System.Drawing.Size(103, 23)
            Me.RedefineButton.TabIndex = 3
            Me.RedefineButton.Text = "&Redefine..."
            Me.RedefineButton.UseVisualStyleBackColor = True
            '
            'CheckDisplayMarkers
            '
            Me.CheckDisplayMarkers.Location = New System.Drawing.Point(9, 18)
            Me.CheckDisplayMarkers.Name = "CheckDisplayMarkers"
            Me.CheckDisplayMarkers.Size = New System.Drawing.Size(340, 24)
            Me.CheckDisplayMarkers.TabIndex = 0
            Me.CheckDisplayMarkers.Text = "&Display Markers"
            '
            'ColorComboBackground
            '
            Me.ColorComboBackground.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
            Me.ColorComboBackground.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
            Me.ColorComboBackground.Location = New System.Drawing.Point(205, 344)
            Me.ColorComboBackground.MaxDropDownItems = 12
            Me.ColorComboBackground.Name = "ColorComboBackground"
            Me.ColorComboBackground.Size = New System.Drawing.Size(204, 22)
            Me.ColorComboBackground.TabIndex = 12
            '
            'LabelBackgroundColor
            '
            Me.LabelBackgroundColor.Location = New System.Drawing.Point(23, 347)
            Me.LabelBackgroundColor.Name = "LabelBackgroundColor"
            Me.LabelBackgroundColor.Size = New System.Drawing.Size(176, 19)
            Me.LabelBackgroundColor.TabIndex = 11
            Me.LabelBackgroundColor.Text = "&Background Color"
            '
            'TextNumMarkedCurves
            '
            Me.TextNumMarkedCurves.Location = New System.Drawing.Point(206, 234)
            Me.TextNumMarkedCurves.Name = "TextNumMarkedCurves"
            Me.TextNumMarkedCurves.Size = New System.Drawing.Size(203, 21)
            Me.TextNumMarkedCurves.TabIndex = 5
            '
            'LabelNumMarkedCurves
            '
            Me.LabelNumMarkedCurves.Location = New System.Drawing.Point(26, 237)
            Me.LabelNumMarkedCurves.Name = "LabelNumMarkedCurves"
            Me.LabelNumMarkedCurves.Size = New System.Drawing.Size(173, 18)
            Me.LabelNumMarkedCurves.TabIndex = 4
            Me.LabelNumMarkedCurves.Text = "# &Marked Curves"
            Me.LabelNumMarkedCurves.TextAlign = System.Drawing.ContentAlignment.TopRight
            '
            'MarkerOptionsControl
            '
            Me.Controls.Add(Me.GroupBox2)
            Me.Controls.Add(Me.TextNumMarkedCurves)
            Me.Controls.Add(Me.LabelNumMarkedCurves)
            Me.Controls.Add(Me.ColorComboBackground)
            Me.Controls.Add(Me.LabelBackgroundColor)
            Me.Controls.Add(Me.CheckDisplayMarkers)
            Me.Controls.Add(Me.RedefineButton)
            Me.Controls.Add(Me.MarkerList)
            Me.Controls.Add(Me.FontSelectorMarker)
            Me.Controls.Add(Me.LabelFont)
            Me.Controls.Add(Me.CheckBoxAutomaticFormatting)
            Me.Controls.Add(Me.GroupBox1)
            Me.Controls.Add(Me.LabelFormatting)
            Me.Controls.Add(Me.ColorComboText)
            Me.Controls.Add(Me.LabelTextColor)
            Me.Name = "MarkerOptionsControl"
            Me.ResumeLayout(False)
            Me.PerformLayout()

        End Sub
        Friend WithEvents CheckBoxAutomaticFormatting As System.Windows.Forms.CheckBox
        Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
        Friend WithEvents LabelFormatting As System.Windows.Forms.Label
        Friend WithEvents ColorComboText As Galvator.DecisionTools.Graphing.ColorCombo
        Friend WithEvents LabelTextColor As System.Windows.Forms.Label
        Friend WithEvents FontSelectorMarker As Galvator.DecisionTools.Graphing.FontSelector
        Friend WithEvents LabelFont As System.Windows.Forms.Label
        Friend WithEvents MarkerList As System.Windows.Forms.CheckedListBox
        Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
        Friend WithEvents RedefineButton As System.Windows.Forms.Button
        Friend WithEvents CheckDisplayMarkers As System.Windows.Forms.CheckBox
        Friend WithEvents ColorComboBackground As Galvator.DecisionTools.Graphing.ColorCombo
        Friend WithEvents LabelBackgroundColor As System.Windows.Forms.Label
        Friend WithEvents TextNumMarkedCurves As System.Windows.Forms.TextBox
        Friend WithEvents LabelNumMarkedCurves As System.Windows.Forms.Label

#End Region

    End Class

End Namespace
