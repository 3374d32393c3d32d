Imports DevExpress.XtraEditors
Imports Galvator.DT.CoreUI

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class SelectLicenseDialog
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
        Me.components = New System.ComponentModel.Container()
        Me.TimerFirstUpdate = New System.Windows.Forms.Timer(Me.components)
        Me.DXDropDownButtonTools = New DevExpress.XtraEditors.DropDownButton()
        Me.DXPanelSeparator = New DevExpress.XtraEditors.PanelControl()
        Me.TableLayoutPanelMain = New System.Windows.Forms.TableLayoutPanel()
        Me.PalGroupCryptlexLicenses = New Galvator.DT.CoreUI.PalGroupControl()
        Me.DXCheckedListCryptlexLicenses = New DevExpress.XtraEditors.CheckedListBoxControl()
        Me.PalGroupFlexeraLicenses = New Galvator.DT.CoreUI.PalGroupControl()
        Me.DXCheckedListLicenses = New DevExpress.XtraEditors.CheckedListBoxControl()
        Me.DXPanelSeparator2 = New DevExpress.XtraEditors.PanelControl()
        Me.DXPanelPleaseWait = New DevExpress.XtraEditors.PanelControl()
        Me.DXLabelPleaseWait = New DevExpress.XtraEditors.LabelControl()
        CType(Me.DXPanelBottom, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelBottom.SuspendLayout()
        CType(Me.DXPanelMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelMain.SuspendLayout()
        CType(Me.DXPanelRoot, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelRoot.SuspendLayout()
        CType(Me.DXPanelSeparator, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TableLayoutPanelMain.SuspendLayout()
        CType(Me.PalGroupCryptlexLicenses, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PalGroupCryptlexLicenses.SuspendLayout()
        CType(Me.DXCheckedListCryptlexLicenses, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalGroupFlexeraLicenses, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PalGroupFlexeraLicenses.SuspendLayout()
        CType(Me.DXCheckedListLicenses, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXPanelSeparator2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXPanelPleaseWait, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelPleaseWait.SuspendLayout()
        Me.SuspendLayout()
        '
        'DXPanelBottom
        '
        Me.DXPanelBottom.Controls.Add(Me.DXPanelPleaseWait)
        Me.DXPanelBottom.Controls.Add(Me.DXPanelSeparator2)
        Me.DXPanelBottom.Controls.Add(Me.DXDropDownButtonTools)
        Me.DXPanelBottom.Controls.Add(Me.DXPanelSeparator)
        Me.DXPanelBottom.Location = New System.Drawing.Point(5, 264)
        Me.DXPanelBottom.Size = New System.Drawing.Size(637, 24)
        Me.DXPanelBottom.TabIndex = 8
        Me.DXPanelBottom.Controls.SetChildIndex(Me.DXPanelSeparator, 0)
        Me.DXPanelBottom.Controls.SetChildIndex(Me.DXDropDownButtonTools, 0)
        Me.DXPanelBottom.Controls.SetChildIndex(Me.DXPanelSeparator2, 0)
        Me.DXPanelBottom.Controls.SetChildIndex(Me.DXPanelPleaseWait, 0)
        '
        'DXPanelMain
        '
        Me.DXPanelMain.Appearance.BackColor = System.Drawing.Color.White
        Me.DXPanelMain.Appearance.Options.UseBackColor = True
        Me.DXPanelMain.Controls.Add(Me.TableLayoutPanelMain)
        Me.DXPanelMain.Size = New System.Drawing.Size(637, 254)
        '
        'DXPanelRoot
        '
        Me.DXPanelRoot.Size = New System.Drawing.Size(647, 293)
        '
        'TimerFirstUpdate
        '
        Me.TimerFirstUpdate.Enabled = True
        '
        'DXDropDownButtonTools
        '
        Me.DXDropDownButtonTools.Dock = System.Windows.Forms.DockStyle.Left
        Me.DXDropDownButtonTools.DropDownArrowStyle = DevExpress.XtraEditors.DropDownArrowStyle.Show
        Me.DXDropDownButtonTools.Location = New System.Drawing.Point(28, 0)
        Me.DXDropDownButtonTools.Name = "DXDropDownButtonTools"
        Me.DXDropDownButtonTools.Size = New System.Drawing.Size(24, 24)
        Me.DXDropDownButtonTools.TabIndex = 10
        '
        'DXPanelSeparator
        '
        Me.DXPanelSeparator.AutoSize = True
        Me.DXPanelSeparator.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.DXPanelSeparator.Dock = System.Windows.Forms.DockStyle.Left
        Me.DXPanelSeparator.Location = New System.Drawing.Point(24, 0)
        Me.DXPanelSeparator.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.DXPanelSeparator.MinimumSize = New System.Drawing.Size(4, 0)
        Me.DXPanelSeparator.Name = "DXPanelSeparator"
        Me.DXPanelSeparator.Size = New System.Drawing.Size(4, 24)
        Me.DXPanelSeparator.TabIndex = 13
        '
        'TableLayoutPanelMain
        '
        Me.TableLayoutPanelMain.AutoSize = True
        Me.TableLayoutPanelMain.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.TableLayoutPanelMain.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.TableLayoutPanelMain.ColumnCount = 1
        Me.TableLayoutPanelMain.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanelMain.Controls.Add(Me.PalGroupCryptlexLicenses, 0, 0)
        Me.TableLayoutPanelMain.Controls.Add(Me.PalGroupFlexeraLicenses, 0, 1)
        Me.TableLayoutPanelMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanelMain.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanelMain.Name = "TableLayoutPanelMain"
        Me.TableLayoutPanelMain.RowCount = 2
        Me.TableLayoutPanelMain.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 125.0!))
        Me.TableLayoutPanelMain.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanelMain.Size = New System.Drawing.Size(637, 254)
        Me.TableLayoutPanelMain.TabIndex = 3
        '
        'PalGroupCryptlexLicenses
        '
        Me.PalGroupCryptlexLicenses.AutoSize = True
        Me.PalGroupCryptlexLicenses.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.PalGroupCryptlexLicenses.Controls.Add(Me.DXCheckedListCryptlexLicenses)
        Me.PalGroupCryptlexLicenses.CustomHeaderButtonsLocation = DevExpress.Utils.GroupElementLocation.AfterText
        Me.PalGroupCryptlexLicenses.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PalGroupCryptlexLicenses.Location = New System.Drawing.Point(0, 0)
        Me.PalGroupCryptlexLicenses.Margin = New System.Windows.Forms.Padding(0)
        Me.PalGroupCryptlexLicenses.Name = "PalGroupCryptlexLicenses"
        Me.PalGroupCryptlexLicenses.Padding = New System.Windows.Forms.Padding(7, 0, 7, 0)
        Me.PalGroupCryptlexLicenses.Size = New System.Drawing.Size(637, 125)
        Me.PalGroupCryptlexLicenses.TabIndex = 4
        Me.PalGroupCryptlexLicenses.Text = "Licenses"
        '
        'DXCheckedListCryptlexLicenses
        '
        Me.DXCheckedListCryptlexLicenses.CheckMode = DevExpress.XtraEditors.CheckMode.[Single]
        Me.DXCheckedListCryptlexLicenses.CheckOnClick = True
        Me.DXCheckedListCryptlexLicenses.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DXCheckedListCryptlexLicenses.Location = New System.Drawing.Point(9, 23)
        Me.DXCheckedListCryptlexLicenses.Name = "DXCheckedListCryptlexLicenses"
        Me.DXCheckedListCryptlexLicenses.Size = New System.Drawing.Size(619, 100)
        Me.DXCheckedListCryptlexLicenses.TabIndex = 5
        '
        'PalGroupFlexeraLicenses
        '
        Me.PalGroupFlexeraLicenses.AutoSize = True
        Me.PalGroupFlexeraLicenses.Controls.Add(Me.DXCheckedListLicenses)
        Me.PalGroupFlexeraLicenses.CustomHeaderButtonsLocation = DevExpress.Utils.GroupElementLocation.AfterText
        Me.PalGroupFlexeraLicenses.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PalGroupFlexeraLicenses.Location = New System.Drawing.Point(0, 135)
        Me.PalGroupFlexeraLicenses.Margin = New System.Windows.Forms.Padding(0, 10, 0, 0)
        Me.PalGroupFlexeraLicenses.Name = "PalGroupFlexeraLicenses"
        Me.PalGroupFlexeraLicenses.Padding = New System.Windows.Forms.Padding(7, 0, 7, 0)
        Me.PalGroupFlexeraLicenses.Size = New System.Drawing.Size(637, 119)
        Me.PalGroupFlexeraLicenses.TabIndex = 6
        Me.PalGroupFlexeraLicenses.Text = "Legacy Licenses"
        '
        'DXCheckedListLicenses
        '
        Me.DXCheckedListLicenses.CheckMode = DevExpress.XtraEditors.CheckMode.[Single]
        Me.DXCheckedListLicenses.CheckOnClick = True
        Me.DXCheckedListLicenses.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DXCheckedListLicenses.Location = New System.Drawing.Point(9, 23)
        Me.DXCheckedListLicenses.Name = "DXCheckedListLicenses"
        Me.DXCheckedListLicenses.Size = New System.Drawing.Size(619, 94)
        Me.DXCheckedListLicenses.TabIndex = 7
        '
        'DXPanelSeparator2
        '
        Me.DXPanelSeparator2.AutoSize = True
        Me.DXPanelSeparator2.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.DXPanelSeparator2.Dock = System.Windows.Forms.DockStyle.Left
        Me.DXPanelSeparator2.Location = New System.Drawing.Point(52, 0)
        Me.DXPanelSeparator2.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.DXPanelSeparator2.MinimumSize = New System.Drawing.Size(4, 0)
        Me.DXPanelSeparator2.Name = "DXPanelSeparator2"
        Me.DXPanelSeparator2.Size = New System.Drawing.Size(4, 24)
        Me.DXPanelSeparator2.TabIndex = 14
        '
        'DXPanelPleaseWait
        '
        Me.DXPanelPleaseWait.AutoSize = True
        Me.DXPanelPleaseWait.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.DXPanelPleaseWait.Controls.Add(Me.DXLabelPleaseWait)
        Me.DXPanelPleaseWait.Dock = System.Windows.Forms.DockStyle.Left
        Me.DXPanelPleaseWait.Location = New System.Drawing.Point(56, 0)
        Me.DXPanelPleaseWait.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.DXPanelPleaseWait.MinimumSize = New System.Drawing.Size(4, 0)
        Me.DXPanelPleaseWait.Name = "DXPanelPleaseWait"
        Me.DXPanelPleaseWait.Size = New System.Drawing.Size(195, 24)
        Me.DXPanelPleaseWait.TabIndex = 15
        '
        'DXLabelPleaseWait
        '
        Me.DXLabelPleaseWait.Appearance.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.DXLabelPleaseWait.Appearance.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.DXLabelPleaseWait.Appearance.Options.UseBackColor = True
        Me.DXLabelPleaseWait.Appearance.Options.UseFont = True
        Me.DXLabelPleaseWait.Location = New System.Drawing.Point(10, 4)
        Me.DXLabelPleaseWait.Name = "DXLabelPleaseWait"
        Me.DXLabelPleaseWait.Size = New System.Drawing.Size(182, 13)
        Me.DXLabelPleaseWait.TabIndex = 16
        Me.DXLabelPleaseWait.Text = "Please wait while this list is updated..."
        '
        'SelectLicenseDialog
        '
        Me.Appearance.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.Appearance.Options.UseBackColor = True
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.ClientSize = New System.Drawing.Size(647, 293)
        Me.Location = New System.Drawing.Point(0, 0)
        Me.Name = "SelectLicenseDialog"
        Me.Controls.SetChildIndex(Me.DXPanelRoot, 0)
        CType(Me.DXPanelBottom, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanelBottom.ResumeLayout(False)
        Me.DXPanelBottom.PerformLayout()
        CType(Me.DXPanelMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanelMain.ResumeLayout(False)
        Me.DXPanelMain.PerformLayout()
        CType(Me.DXPanelRoot, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanelRoot.ResumeLayout(False)
        CType(Me.DXPanelSeparator, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TableLayoutPanelMain.ResumeLayout(False)
        Me.TableLayoutPanelMain.PerformLayout()
        CType(Me.PalGroupCryptlexLicenses, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PalGroupCryptlexLicenses.ResumeLayout(False)
        CType(Me.DXCheckedListCryptlexLicenses, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalGroupFlexeraLicenses, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PalGroupFlexeraLicenses.ResumeLayout(False)
        CType(Me.DXCheckedListLicenses, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXPanelSeparator2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXPanelPleaseWait, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanelPleaseWait.ResumeLayout(False)
        Me.DXPanelPleaseWait.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents TimerFirstUpdate As Timer
    Friend WithEvents DXDropDownButtonTools As DropDownButton
    Private WithEvents DXPanelSeparator As PanelControl
    Friend WithEvents TableLayoutPanelMain As TableLayoutPanel
    Friend WithEvents PalGroupCryptlexLicenses As CoreUI.PalGroupControl
    Friend WithEvents PalGroupFlexeraLicenses As CoreUI.PalGroupControl
    Private WithEvents DXPanelSeparator2 As PanelControl
    Private WithEvents DXPanelPleaseWait As PanelControl
    Friend WithEvents DXLabelPleaseWait As LabelControl
    Friend WithEvents DXCheckedListCryptlexLicenses As CheckedListBoxControl
    Friend WithEvents DXCheckedListLicenses As CheckedListBoxControl
End Class
