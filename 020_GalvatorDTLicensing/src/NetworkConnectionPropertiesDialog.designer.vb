Imports Galvator.DT.CoreUI

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class NetworkConnectionPropertiesDialog
    Inherits GalvatorDialog

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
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
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.DXLabelDescription = New DevExpress.XtraEditors.LabelControl()
        Me.PalGroupConnectionProperties = New Galvator.DT.CoreUI.PalGroupControl()
        Me.TableLayoutPanelFilter = New System.Windows.Forms.TableLayoutPanel()
        Me.PalTextServerName = New Galvator.DT.CoreUI.PalTextEdit()
        Me.DXCheckSpecificPort = New DevExpress.XtraEditors.CheckEdit()
        Me.PalTextSpecificPort = New Galvator.DT.CoreUI.PalTextEdit()
        Me.PalTLPLabelCommunicationsPort = New Galvator.DT.CoreUI.PalTLPLabel()
        Me.PalTLPLabelServerName = New Galvator.DT.CoreUI.PalTLPLabel()
        Me.DXCheckDynamicPort = New DevExpress.XtraEditors.CheckEdit()
        CType(Me.DXPanelBottom, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXPanelMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelMain.SuspendLayout()
        CType(Me.DXPanelRoot, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelRoot.SuspendLayout()
        CType(Me.PalGroupConnectionProperties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PalGroupConnectionProperties.SuspendLayout()
        Me.TableLayoutPanelFilter.SuspendLayout()
        CType(Me.PalTextServerName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXCheckSpecificPort.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalTextSpecificPort.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXCheckDynamicPort.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'DXPanelBottom
        '
        Me.DXPanelBottom.Location = New System.Drawing.Point(5, 166)
        Me.DXPanelBottom.Size = New System.Drawing.Size(349, 24)
        Me.DXPanelBottom.TabIndex = 14
        '
        'DXPanelMain
        '
        Me.DXPanelMain.Controls.Add(Me.PalGroupConnectionProperties)
        Me.DXPanelMain.Controls.Add(Me.DXLabelDescription)
        Me.DXPanelMain.Size = New System.Drawing.Size(349, 156)
        Me.DXPanelMain.TabIndex = 2
        '
        'DXPanelRoot
        '
        Me.DXPanelRoot.Size = New System.Drawing.Size(359, 195)
        '
        'DXLabelDescription
        '
        Me.DXLabelDescription.Appearance.Options.UseTextOptions = True
        Me.DXLabelDescription.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.DXLabelDescription.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.DXLabelDescription.Dock = System.Windows.Forms.DockStyle.Top
        Me.DXLabelDescription.Location = New System.Drawing.Point(0, 0)
        Me.DXLabelDescription.Margin = New System.Windows.Forms.Padding(3, 3, 3, 10)
        Me.DXLabelDescription.Name = "DXLabelDescription"
        Me.DXLabelDescription.Padding = New System.Windows.Forms.Padding(0, 0, 0, 10)
        Me.DXLabelDescription.Size = New System.Drawing.Size(349, 36)
        Me.DXLabelDescription.TabIndex = 3
        Me.DXLabelDescription.Text = "Enter the connection information for the network server you wish to use.  Your sy" &
    "stem adminstrator can provide this information."
        '
        'PalGroupConnectionProperties
        '
        Me.PalGroupConnectionProperties.AutoSize = True
        Me.PalGroupConnectionProperties.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.PalGroupConnectionProperties.Controls.Add(Me.TableLayoutPanelFilter)
        Me.PalGroupConnectionProperties.CustomHeaderButtonsLocation = DevExpress.Utils.GroupElementLocation.AfterText
        Me.PalGroupConnectionProperties.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PalGroupConnectionProperties.Location = New System.Drawing.Point(0, 36)
        Me.PalGroupConnectionProperties.Margin = New System.Windows.Forms.Padding(0, 10, 0, 0)
        Me.PalGroupConnectionProperties.Name = "PalGroupConnectionProperties"
        Me.PalGroupConnectionProperties.Padding = New System.Windows.Forms.Padding(7, 5, 7, 5)
        Me.PalGroupConnectionProperties.Size = New System.Drawing.Size(349, 120)
        Me.PalGroupConnectionProperties.TabIndex = 4
        Me.PalGroupConnectionProperties.Text = "Connection Properties"
        '
        'TableLayoutPanelFilter
        '
        Me.TableLayoutPanelFilter.AutoSize = True
        Me.TableLayoutPanelFilter.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.TableLayoutPanelFilter.BackColor = System.Drawing.Color.Transparent
        Me.TableLayoutPanelFilter.ColumnCount = 3
        Me.TableLayoutPanelFilter.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanelFilter.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanelFilter.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanelFilter.Controls.Add(Me.PalTextServerName, 1, 0)
        Me.TableLayoutPanelFilter.Controls.Add(Me.DXCheckSpecificPort, 1, 2)
        Me.TableLayoutPanelFilter.Controls.Add(Me.PalTextSpecificPort, 2, 2)
        Me.TableLayoutPanelFilter.Controls.Add(Me.PalTLPLabelCommunicationsPort, 0, 1)
        Me.TableLayoutPanelFilter.Controls.Add(Me.PalTLPLabelServerName, 0, 0)
        Me.TableLayoutPanelFilter.Controls.Add(Me.DXCheckDynamicPort, 1, 1)
        Me.TableLayoutPanelFilter.Dock = System.Windows.Forms.DockStyle.Top
        Me.TableLayoutPanelFilter.Location = New System.Drawing.Point(9, 28)
        Me.TableLayoutPanelFilter.Name = "TableLayoutPanelFilter"
        Me.TableLayoutPanelFilter.RowCount = 3
        Me.TableLayoutPanelFilter.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanelFilter.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanelFilter.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanelFilter.Size = New System.Drawing.Size(331, 78)
        Me.TableLayoutPanelFilter.TabIndex = 5
        '
        'PalTextServerName
        '
        Me.TableLayoutPanelFilter.SetColumnSpan(Me.PalTextServerName, 2)
        Me.PalTextServerName.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PalTextServerName.Location = New System.Drawing.Point(111, 3)
        Me.PalTextServerName.Name = "PalTextServerName"
        Me.PalTextServerName.Size = New System.Drawing.Size(217, 20)
        Me.PalTextServerName.TabIndex = 7
        '
        'DXCheckSpecificPort
        '
        Me.DXCheckSpecificPort.Location = New System.Drawing.Point(111, 55)
        Me.DXCheckSpecificPort.Name = "DXCheckSpecificPort"
        Me.DXCheckSpecificPort.Properties.Caption = "S&pecific Port"
        Me.DXCheckSpecificPort.Properties.CheckBoxOptions.Style = DevExpress.XtraEditors.Controls.CheckBoxStyle.Radio
        Me.DXCheckSpecificPort.Properties.RadioGroupIndex = 1
        Me.DXCheckSpecificPort.Size = New System.Drawing.Size(109, 20)
        Me.DXCheckSpecificPort.TabIndex = 11
        Me.DXCheckSpecificPort.TabStop = False
        '
        'PalTextSpecificPort
        '
        Me.PalTextSpecificPort.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PalTextSpecificPort.Location = New System.Drawing.Point(226, 55)
        Me.PalTextSpecificPort.Name = "PalTextSpecificPort"
        Me.PalTextSpecificPort.Size = New System.Drawing.Size(102, 20)
        Me.PalTextSpecificPort.TabIndex = 12
        '
        'PalTLPLabelCommunicationsPort
        '
        Me.PalTLPLabelCommunicationsPort.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.PalTLPLabelCommunicationsPort.Location = New System.Drawing.Point(3, 32)
        Me.PalTLPLabelCommunicationsPort.Margin = New System.Windows.Forms.Padding(3, 6, 10, 3)
        Me.PalTLPLabelCommunicationsPort.Name = "PalTLPLabelCommunicationsPort"
        Me.PalTLPLabelCommunicationsPort.Size = New System.Drawing.Size(95, 13)
        Me.PalTLPLabelCommunicationsPort.TabIndex = 9
        Me.PalTLPLabelCommunicationsPort.Text = "Communication Port"
        '
        'PalTLPLabelServerName
        '
        Me.PalTLPLabelServerName.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.PalTLPLabelServerName.Location = New System.Drawing.Point(3, 6)
        Me.PalTLPLabelServerName.Margin = New System.Windows.Forms.Padding(3, 6, 10, 3)
        Me.PalTLPLabelServerName.Name = "PalTLPLabelServerName"
        Me.PalTLPLabelServerName.Size = New System.Drawing.Size(62, 13)
        Me.PalTLPLabelServerName.TabIndex = 6
        Me.PalTLPLabelServerName.Text = "&Server Name"
        '
        'DXCheckDynamicPort
        '
        Me.DXCheckDynamicPort.Location = New System.Drawing.Point(111, 29)
        Me.DXCheckDynamicPort.Name = "DXCheckDynamicPort"
        Me.DXCheckDynamicPort.Properties.Caption = "Dynamic"
        Me.DXCheckDynamicPort.Properties.CheckBoxOptions.Style = DevExpress.XtraEditors.Controls.CheckBoxStyle.Radio
        Me.DXCheckDynamicPort.Properties.RadioGroupIndex = 1
        Me.DXCheckDynamicPort.Size = New System.Drawing.Size(75, 20)
        Me.DXCheckDynamicPort.TabIndex = 10
        Me.DXCheckDynamicPort.TabStop = False
        '
        'NetworkConnectionPropertiesDialog
        '
        Me.Appearance.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.Appearance.Options.UseBackColor = True
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.ClientSize = New System.Drawing.Size(359, 195)
        Me.Location = New System.Drawing.Point(0, 0)
        Me.Name = "NetworkConnectionPropertiesDialog"
        Me.Text = "Network Connection"
        Me.Controls.SetChildIndex(Me.DXPanelRoot, 0)
        CType(Me.DXPanelBottom, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXPanelMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanelMain.ResumeLayout(False)
        Me.DXPanelMain.PerformLayout()
        CType(Me.DXPanelRoot, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanelRoot.ResumeLayout(False)
        CType(Me.PalGroupConnectionProperties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PalGroupConnectionProperties.ResumeLayout(False)
        Me.PalGroupConnectionProperties.PerformLayout()
        Me.TableLayoutPanelFilter.ResumeLayout(False)
        Me.TableLayoutPanelFilter.PerformLayout()
        CType(Me.PalTextServerName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXCheckSpecificPort.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalTextSpecificPort.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXCheckDynamicPort.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents DXLabelDescription As DevExpress.XtraEditors.LabelControl
    Friend WithEvents PalGroupConnectionProperties As PalGroupControl
    Friend WithEvents TableLayoutPanelFilter As TableLayoutPanel
    Friend WithEvents PalTextSpecificPort As PalTextEdit
    Friend WithEvents PalTLPLabelCommunicationsPort As PalTLPLabel
    Friend WithEvents PalTLPLabelServerName As PalTLPLabel
    Friend WithEvents PalTextServerName As PalTextEdit
    Friend WithEvents DXCheckSpecificPort As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents DXCheckDynamicPort As DevExpress.XtraEditors.CheckEdit
End Class
