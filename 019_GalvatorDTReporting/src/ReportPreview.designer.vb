<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ReportPreview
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
        Me.DXDocumentViewer = New DevExpress.XtraPrinting.Preview.DocumentViewer()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.TableLayoutPanel2 = New System.Windows.Forms.TableLayoutPanel()
        Me.PalGroupControlPageMargins = New Galvator.DT.CoreUI.PalGroupControl()
        Me.TableLayoutPanel4 = New System.Windows.Forms.TableLayoutPanel()
        Me.PalTLPLabel_MarginTop = New Galvator.DT.CoreUI.PalTLPLabel()
        Me.PalTextEdit_MarginLeft = New Galvator.DT.CoreUI.PalTextEdit()
        Me.PalTextEdit_MarginRight = New Galvator.DT.CoreUI.PalTextEdit()
        Me.PalTextEdit_MarginTop = New Galvator.DT.CoreUI.PalTextEdit()
        Me.PalTextEdit_MarginBottom = New Galvator.DT.CoreUI.PalTextEdit()
        Me.PalTLPLabel_MarginLeft = New Galvator.DT.CoreUI.PalTLPLabel()
        Me.PalTLPLabel_MarginRight = New Galvator.DT.CoreUI.PalTLPLabel()
        Me.PalTLPLabel_MarginBottom = New Galvator.DT.CoreUI.PalTLPLabel()
        Me.PalGroupControl_PageScale = New Galvator.DT.CoreUI.PalGroupControl()
        Me.TableLayoutPanel5 = New System.Windows.Forms.TableLayoutPanel()
        Me.PalTLPLabel_PagesWideDescription = New Galvator.DT.CoreUI.PalTLPLabel()
        Me.PalTextEdit_PagesWide = New DevExpress.XtraEditors.SpinEdit()
        Me.PalTLPLabel_ScaleDescription = New Galvator.DT.CoreUI.PalTLPLabel()
        Me.PalTextEdit_ZoomScale = New DevExpress.XtraEditors.SpinEdit()
        Me.PalRadioGroup_Scale = New Galvator.DT.CoreUI.PalRadioGroup()
        Me.PalGroupControlPaper = New Galvator.DT.CoreUI.PalGroupControl()
        Me.TableLayoutPanel3 = New System.Windows.Forms.TableLayoutPanel()
        Me.PalTextEdit_PaperHeight = New Galvator.DT.CoreUI.PalTextEdit()
        Me.PalTLPLabel_PaperSize = New Galvator.DT.CoreUI.PalTLPLabel()
        Me.PalTLPLabel_PaperWidth = New Galvator.DT.CoreUI.PalTLPLabel()
        Me.PalTLPLabel_PaperHeight = New Galvator.DT.CoreUI.PalTLPLabel()
        Me.PalTLPLabel_PageOrientation = New Galvator.DT.CoreUI.PalTLPLabel()
        Me.PalEnumCombo_PaperSize = New Galvator.DT.CoreUI.PalEnumCombo()
        Me.PalTextEdit_PaperWidth = New Galvator.DT.CoreUI.PalTextEdit()
        Me.TableLayoutPanel6 = New System.Windows.Forms.TableLayoutPanel()
        Me.PalTLPCheckEditLandscapeOrientation = New Galvator.DT.CoreUI.PalTLPCheckEdit()
        Me.PalTLPCheckEditPortraitOrientation = New Galvator.DT.CoreUI.PalTLPCheckEdit()
        Me.PreviewBar2 = New DevExpress.XtraPrinting.Preview.PreviewBar()
        Me.DXSimpleButton_NextPage = New DevExpress.XtraEditors.SimpleButton()
        Me.DXPanelSeparator3 = New DevExpress.XtraEditors.PanelControl()
        Me.DXSimpleButton_PreviousPage = New DevExpress.XtraEditors.SimpleButton()
        CType(Me.DXPanelBottom, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelBottom.SuspendLayout()
        CType(Me.DXPanelMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelMain.SuspendLayout()
        CType(Me.DXPanelRoot, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelRoot.SuspendLayout()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.TableLayoutPanel2.SuspendLayout()
        CType(Me.PalGroupControlPageMargins, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PalGroupControlPageMargins.SuspendLayout()
        Me.TableLayoutPanel4.SuspendLayout()
        CType(Me.PalTextEdit_MarginLeft.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalTextEdit_MarginRight.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalTextEdit_MarginTop.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalTextEdit_MarginBottom.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalGroupControl_PageScale, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PalGroupControl_PageScale.SuspendLayout()
        Me.TableLayoutPanel5.SuspendLayout()
        CType(Me.PalTextEdit_PagesWide.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalTextEdit_ZoomScale.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalRadioGroup_Scale.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalGroupControlPaper, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PalGroupControlPaper.SuspendLayout()
        Me.TableLayoutPanel3.SuspendLayout()
        CType(Me.PalTextEdit_PaperHeight.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalEnumCombo_PaperSize.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalTextEdit_PaperWidth.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TableLayoutPanel6.SuspendLayout()
        CType(Me.PalTLPCheckEditLandscapeOrientation.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalTLPCheckEditPortraitOrientation.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXPanelSeparator3, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'DXPanelBottom
        '
        Me.DXPanelBottom.Controls.Add(Me.DXSimpleButton_PreviousPage)
        Me.DXPanelBottom.Controls.Add(Me.DXPanelSeparator3)
        Me.DXPanelBottom.Controls.Add(Me.DXSimpleButton_NextPage)
        Me.DXPanelBottom.Location = New System.Drawing.Point(5, 469)
        Me.DXPanelBottom.Size = New System.Drawing.Size(1001, 24)
        Me.DXPanelBottom.TabIndex = 44
        Me.DXPanelBottom.Controls.SetChildIndex(Me.DXSimpleButton_NextPage, 0)
        Me.DXPanelBottom.Controls.SetChildIndex(Me.DXPanelSeparator3, 0)
        Me.DXPanelBottom.Controls.SetChildIndex(Me.DXSimpleButton_PreviousPage, 0)
        '
        'DXPanelMain
        '
        Me.DXPanelMain.Controls.Add(Me.TableLayoutPanel1)
        Me.DXPanelMain.Location = New System.Drawing.Point(5, 2)
        Me.DXPanelMain.Size = New System.Drawing.Size(1001, 461)
        '
        'DXPanelRoot
        '
        Me.DXPanelRoot.Size = New System.Drawing.Size(1011, 497)
        '
        'DXDocumentViewer
        '
        Me.DXDocumentViewer.AutoSize = True
        Me.DXDocumentViewer.AutoZoom = True
        Me.DXDocumentViewer.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DXDocumentViewer.IsMetric = False
        Me.DXDocumentViewer.Location = New System.Drawing.Point(323, 3)
        Me.DXDocumentViewer.Name = "DXDocumentViewer"
        Me.DXDocumentViewer.Size = New System.Drawing.Size(675, 455)
        Me.DXDocumentViewer.TabIndex = 43
        Me.DXDocumentViewer.Zoom = 2.0!
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.ColumnCount = 2
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 320.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel1.Controls.Add(Me.DXDocumentViewer, 1, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.TableLayoutPanel2, 0, 0)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 1
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(1001, 461)
        Me.TableLayoutPanel1.TabIndex = 3
        '
        'TableLayoutPanel2
        '
        Me.TableLayoutPanel2.ColumnCount = 1
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel2.Controls.Add(Me.PalGroupControlPageMargins, 0, 1)
        Me.TableLayoutPanel2.Controls.Add(Me.PalGroupControl_PageScale, 0, 2)
        Me.TableLayoutPanel2.Controls.Add(Me.PalGroupControlPaper, 0, 0)
        Me.TableLayoutPanel2.Dock = System.Windows.Forms.DockStyle.Top
        Me.TableLayoutPanel2.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel2.Margin = New System.Windows.Forms.Padding(0)
        Me.TableLayoutPanel2.Name = "TableLayoutPanel2"
        Me.TableLayoutPanel2.RowCount = 4
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 39.7711!))
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 26.89557!))
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 101.0!))
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 33.33333!))
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel2.Size = New System.Drawing.Size(320, 452)
        Me.TableLayoutPanel2.TabIndex = 4
        '
        'PalGroupControlPageMargins
        '
        Me.PalGroupControlPageMargins.Controls.Add(Me.TableLayoutPanel4)
        Me.PalGroupControlPageMargins.CustomHeaderButtonsLocation = DevExpress.Utils.GroupElementLocation.AfterText
        Me.PalGroupControlPageMargins.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalGroupControlPageMargins.Location = New System.Drawing.Point(3, 142)
        Me.PalGroupControlPageMargins.Name = "PalGroupControlPageMargins"
        Me.PalGroupControlPageMargins.Padding = New System.Windows.Forms.Padding(7, 5, 7, 5)
        Me.PalGroupControlPageMargins.Size = New System.Drawing.Size(314, 83)
        Me.PalGroupControlPageMargins.TabIndex = 20
        Me.PalGroupControlPageMargins.Text = "Page Margins"
        '
        'TableLayoutPanel4
        '
        Me.TableLayoutPanel4.ColumnCount = 4
        Me.TableLayoutPanel4.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 90.0!))
        Me.TableLayoutPanel4.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 69.0!))
        Me.TableLayoutPanel4.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel4.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 69.0!))
        Me.TableLayoutPanel4.Controls.Add(Me.PalTLPLabel_MarginTop, 0, 1)
        Me.TableLayoutPanel4.Controls.Add(Me.PalTextEdit_MarginLeft, 1, 0)
        Me.TableLayoutPanel4.Controls.Add(Me.PalTextEdit_MarginRight, 3, 0)
        Me.TableLayoutPanel4.Controls.Add(Me.PalTextEdit_MarginTop, 1, 1)
        Me.TableLayoutPanel4.Controls.Add(Me.PalTextEdit_MarginBottom, 3, 1)
        Me.TableLayoutPanel4.Controls.Add(Me.PalTLPLabel_MarginLeft, 0, 0)
        Me.TableLayoutPanel4.Controls.Add(Me.PalTLPLabel_MarginRight, 2, 0)
        Me.TableLayoutPanel4.Controls.Add(Me.PalTLPLabel_MarginBottom, 2, 1)
        Me.TableLayoutPanel4.Dock = System.Windows.Forms.DockStyle.Top
        Me.TableLayoutPanel4.Location = New System.Drawing.Point(9, 28)
        Me.TableLayoutPanel4.Name = "TableLayoutPanel4"
        Me.TableLayoutPanel4.RowCount = 2
        Me.TableLayoutPanel4.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel4.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel4.Size = New System.Drawing.Size(296, 49)
        Me.TableLayoutPanel4.TabIndex = 21
        '
        'PalTLPLabel_MarginTop
        '
        Me.PalTLPLabel_MarginTop.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.PalTLPLabel_MarginTop.Location = New System.Drawing.Point(3, 32)
        Me.PalTLPLabel_MarginTop.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.PalTLPLabel_MarginTop.Name = "PalTLPLabel_MarginTop"
        Me.PalTLPLabel_MarginTop.Size = New System.Drawing.Size(22, 13)
        Me.PalTLPLabel_MarginTop.TabIndex = 28
        Me.PalTLPLabel_MarginTop.Text = "Top:"
        '
        'PalTextEdit_MarginLeft
        '
        Me.PalTextEdit_MarginLeft.Location = New System.Drawing.Point(93, 3)
        Me.PalTextEdit_MarginLeft.Name = "PalTextEdit_MarginLeft"
        Me.PalTextEdit_MarginLeft.Properties.Mask.EditMask = "0.00''"
        Me.PalTextEdit_MarginLeft.Properties.Mask.MaskType = DevExpress.XtraEditors.Mask.MaskType.Numeric
        Me.PalTextEdit_MarginLeft.Properties.Mask.UseMaskAsDisplayFormat = True
        Me.PalTextEdit_MarginLeft.Size = New System.Drawing.Size(63, 20)
        Me.PalTextEdit_MarginLeft.TabIndex = 23
        '
        'PalTextEdit_MarginRight
        '
        Me.PalTextEdit_MarginRight.Location = New System.Drawing.Point(230, 3)
        Me.PalTextEdit_MarginRight.Name = "PalTextEdit_MarginRight"
        Me.PalTextEdit_MarginRight.Properties.Mask.EditMask = "0.00''"
        Me.PalTextEdit_MarginRight.Properties.Mask.MaskType = DevExpress.XtraEditors.Mask.MaskType.Numeric
        Me.PalTextEdit_MarginRight.Properties.Mask.UseMaskAsDisplayFormat = True
        Me.PalTextEdit_MarginRight.Size = New System.Drawing.Size(63, 20)
        Me.PalTextEdit_MarginRight.TabIndex = 26
        '
        'PalTextEdit_MarginTop
        '
        Me.PalTextEdit_MarginTop.Location = New System.Drawing.Point(93, 29)
        Me.PalTextEdit_MarginTop.Name = "PalTextEdit_MarginTop"
        Me.PalTextEdit_MarginTop.Properties.Mask.EditMask = "0.00''"
        Me.PalTextEdit_MarginTop.Properties.Mask.MaskType = DevExpress.XtraEditors.Mask.MaskType.Numeric
        Me.PalTextEdit_MarginTop.Properties.Mask.UseMaskAsDisplayFormat = True
        Me.PalTextEdit_MarginTop.Size = New System.Drawing.Size(63, 20)
        Me.PalTextEdit_MarginTop.TabIndex = 29
        '
        'PalTextEdit_MarginBottom
        '
        Me.PalTextEdit_MarginBottom.Location = New System.Drawing.Point(230, 29)
        Me.PalTextEdit_MarginBottom.Name = "PalTextEdit_MarginBottom"
        Me.PalTextEdit_MarginBottom.Properties.Mask.EditMask = "0.00''"
        Me.PalTextEdit_MarginBottom.Properties.Mask.MaskType = DevExpress.XtraEditors.Mask.MaskType.Numeric
        Me.PalTextEdit_MarginBottom.Properties.Mask.UseMaskAsDisplayFormat = True
        Me.PalTextEdit_MarginBottom.Size = New System.Drawing.Size(63, 20)
        Me.PalTextEdit_MarginBottom.TabIndex = 32
        '
        'PalTLPLabel_MarginLeft
        '
        Me.PalTLPLabel_MarginLeft.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.PalTLPLabel_MarginLeft.Location = New System.Drawing.Point(3, 6)
        Me.PalTLPLabel_MarginLeft.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.PalTLPLabel_MarginLeft.Name = "PalTLPLabel_MarginLeft"
        Me.PalTLPLabel_MarginLeft.Size = New System.Drawing.Size(23, 13)
        Me.PalTLPLabel_MarginLeft.TabIndex = 22
        Me.PalTLPLabel_MarginLeft.Text = "Left:"
        '
        'PalTLPLabel_MarginRight
        '
        Me.PalTLPLabel_MarginRight.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.PalTLPLabel_MarginRight.Location = New System.Drawing.Point(162, 6)
        Me.PalTLPLabel_MarginRight.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.PalTLPLabel_MarginRight.Name = "PalTLPLabel_MarginRight"
        Me.PalTLPLabel_MarginRight.Size = New System.Drawing.Size(29, 13)
        Me.PalTLPLabel_MarginRight.TabIndex = 25
        Me.PalTLPLabel_MarginRight.Text = "Right:"
        '
        'PalTLPLabel_MarginBottom
        '
        Me.PalTLPLabel_MarginBottom.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.PalTLPLabel_MarginBottom.Location = New System.Drawing.Point(162, 32)
        Me.PalTLPLabel_MarginBottom.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.PalTLPLabel_MarginBottom.Name = "PalTLPLabel_MarginBottom"
        Me.PalTLPLabel_MarginBottom.Size = New System.Drawing.Size(38, 13)
        Me.PalTLPLabel_MarginBottom.TabIndex = 31
        Me.PalTLPLabel_MarginBottom.Text = "Bottom:"
        '
        'PalGroupControl_PageScale
        '
        Me.PalGroupControl_PageScale.Controls.Add(Me.TableLayoutPanel5)
        Me.PalGroupControl_PageScale.CustomHeaderButtonsLocation = DevExpress.Utils.GroupElementLocation.AfterText
        Me.PalGroupControl_PageScale.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalGroupControl_PageScale.Location = New System.Drawing.Point(3, 236)
        Me.PalGroupControl_PageScale.Name = "PalGroupControl_PageScale"
        Me.PalGroupControl_PageScale.Padding = New System.Windows.Forms.Padding(7, 5, 7, 5)
        Me.PalGroupControl_PageScale.Size = New System.Drawing.Size(314, 93)
        Me.PalGroupControl_PageScale.TabIndex = 34
        Me.PalGroupControl_PageScale.Text = "Scale"
        '
        'TableLayoutPanel5
        '
        Me.TableLayoutPanel5.ColumnCount = 3
        Me.TableLayoutPanel5.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 90.0!))
        Me.TableLayoutPanel5.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 69.0!))
        Me.TableLayoutPanel5.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel5.Controls.Add(Me.PalTLPLabel_PagesWideDescription, 2, 1)
        Me.TableLayoutPanel5.Controls.Add(Me.PalTextEdit_PagesWide, 1, 1)
        Me.TableLayoutPanel5.Controls.Add(Me.PalTLPLabel_ScaleDescription, 2, 0)
        Me.TableLayoutPanel5.Controls.Add(Me.PalTextEdit_ZoomScale, 1, 0)
        Me.TableLayoutPanel5.Controls.Add(Me.PalRadioGroup_Scale, 0, 0)
        Me.TableLayoutPanel5.Dock = System.Windows.Forms.DockStyle.Top
        Me.TableLayoutPanel5.Location = New System.Drawing.Point(9, 28)
        Me.TableLayoutPanel5.Margin = New System.Windows.Forms.Padding(7, 3, 7, 3)
        Me.TableLayoutPanel5.Name = "TableLayoutPanel5"
        Me.TableLayoutPanel5.RowCount = 2
        Me.TableLayoutPanel5.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 52.0!))
        Me.TableLayoutPanel5.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 48.0!))
        Me.TableLayoutPanel5.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel5.Size = New System.Drawing.Size(296, 58)
        Me.TableLayoutPanel5.TabIndex = 35
        '
        'PalTLPLabel_PagesWideDescription
        '
        Me.PalTLPLabel_PagesWideDescription.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.PalTLPLabel_PagesWideDescription.Location = New System.Drawing.Point(162, 36)
        Me.PalTLPLabel_PagesWideDescription.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.PalTLPLabel_PagesWideDescription.Name = "PalTLPLabel_PagesWideDescription"
        Me.PalTLPLabel_PagesWideDescription.Size = New System.Drawing.Size(54, 13)
        Me.PalTLPLabel_PagesWideDescription.TabIndex = 42
        Me.PalTLPLabel_PagesWideDescription.Text = "pages wide"
        '
        'PalTextEdit_PagesWide
        '
        Me.PalTextEdit_PagesWide.EditValue = New Decimal(New Integer() {1, 0, 0, 0})
        Me.PalTextEdit_PagesWide.Location = New System.Drawing.Point(93, 33)
        Me.PalTextEdit_PagesWide.Name = "PalTextEdit_PagesWide"
        Me.PalTextEdit_PagesWide.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.PalTextEdit_PagesWide.Properties.EditValueChangedFiringMode = DevExpress.XtraEditors.Controls.EditValueChangedFiringMode.Buffered
        Me.PalTextEdit_PagesWide.Properties.Mask.MaskType = DevExpress.XtraEditors.Mask.MaskType.None
        Me.PalTextEdit_PagesWide.Properties.MaxValue = New Decimal(New Integer() {20, 0, 0, 0})
        Me.PalTextEdit_PagesWide.Properties.MinValue = New Decimal(New Integer() {1, 0, 0, 0})
        Me.PalTextEdit_PagesWide.Size = New System.Drawing.Size(63, 20)
        Me.PalTextEdit_PagesWide.TabIndex = 40
        '
        'PalTLPLabel_ScaleDescription
        '
        Me.PalTLPLabel_ScaleDescription.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.PalTLPLabel_ScaleDescription.Location = New System.Drawing.Point(162, 6)
        Me.PalTLPLabel_ScaleDescription.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.PalTLPLabel_ScaleDescription.Name = "PalTLPLabel_ScaleDescription"
        Me.PalTLPLabel_ScaleDescription.Size = New System.Drawing.Size(80, 13)
        Me.PalTLPLabel_ScaleDescription.TabIndex = 39
        Me.PalTLPLabel_ScaleDescription.Text = "% of normal size"
        '
        'PalTextEdit_ZoomScale
        '
        Me.PalTextEdit_ZoomScale.EditValue = New Decimal(New Integer() {100, 0, 0, 0})
        Me.PalTextEdit_ZoomScale.Location = New System.Drawing.Point(93, 3)
        Me.PalTextEdit_ZoomScale.Name = "PalTextEdit_ZoomScale"
        Me.PalTextEdit_ZoomScale.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.PalTextEdit_ZoomScale.Properties.EditValueChangedFiringMode = DevExpress.XtraEditors.Controls.EditValueChangedFiringMode.Buffered
        Me.PalTextEdit_ZoomScale.Properties.Mask.MaskType = DevExpress.XtraEditors.Mask.MaskType.None
        Me.PalTextEdit_ZoomScale.Properties.MaxValue = New Decimal(New Integer() {300, 0, 0, 0})
        Me.PalTextEdit_ZoomScale.Properties.MinValue = New Decimal(New Integer() {1, 0, 0, 0})
        Me.PalTextEdit_ZoomScale.Size = New System.Drawing.Size(63, 20)
        Me.PalTextEdit_ZoomScale.TabIndex = 37
        '
        'PalRadioGroup_Scale
        '
        Me.PalRadioGroup_Scale.Dock = System.Windows.Forms.DockStyle.Left
        Me.PalRadioGroup_Scale.Location = New System.Drawing.Point(0, 0)
        Me.PalRadioGroup_Scale.Margin = New System.Windows.Forms.Padding(0)
        Me.PalRadioGroup_Scale.Name = "PalRadioGroup_Scale"
        Me.PalRadioGroup_Scale.Properties.Appearance.BackColor = System.Drawing.Color.Transparent
        Me.PalRadioGroup_Scale.Properties.Appearance.Options.UseBackColor = True
        Me.PalRadioGroup_Scale.Properties.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.PalRadioGroup_Scale.Properties.ColumnIndent = 0
        Me.PalRadioGroup_Scale.Properties.Columns = 1
        Me.PalRadioGroup_Scale.Properties.Items.AddRange(New DevExpress.XtraEditors.Controls.RadioGroupItem() {New DevExpress.XtraEditors.Controls.RadioGroupItem(Nothing, "Adjust to"), New DevExpress.XtraEditors.Controls.RadioGroupItem(Nothing, "Fit to")})
        Me.TableLayoutPanel5.SetRowSpan(Me.PalRadioGroup_Scale, 2)
        Me.PalRadioGroup_Scale.Size = New System.Drawing.Size(90, 58)
        Me.PalRadioGroup_Scale.TabIndex = 36
        '
        'PalGroupControlPaper
        '
        Me.PalGroupControlPaper.Controls.Add(Me.TableLayoutPanel3)
        Me.PalGroupControlPaper.CustomHeaderButtonsLocation = DevExpress.Utils.GroupElementLocation.AfterText
        Me.PalGroupControlPaper.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalGroupControlPaper.Location = New System.Drawing.Point(3, 3)
        Me.PalGroupControlPaper.Name = "PalGroupControlPaper"
        Me.PalGroupControlPaper.Padding = New System.Windows.Forms.Padding(7, 5, 7, 5)
        Me.PalGroupControlPaper.Size = New System.Drawing.Size(314, 125)
        Me.PalGroupControlPaper.TabIndex = 5
        Me.PalGroupControlPaper.Text = "Paper"
        '
        'TableLayoutPanel3
        '
        Me.TableLayoutPanel3.ColumnCount = 4
        Me.TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 90.0!))
        Me.TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 69.0!))
        Me.TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 69.0!))
        Me.TableLayoutPanel3.Controls.Add(Me.PalTextEdit_PaperHeight, 3, 1)
        Me.TableLayoutPanel3.Controls.Add(Me.PalTLPLabel_PaperSize, 0, 0)
        Me.TableLayoutPanel3.Controls.Add(Me.PalTLPLabel_PaperWidth, 0, 1)
        Me.TableLayoutPanel3.Controls.Add(Me.PalTLPLabel_PaperHeight, 2, 1)
        Me.TableLayoutPanel3.Controls.Add(Me.PalTLPLabel_PageOrientation, 0, 2)
        Me.TableLayoutPanel3.Controls.Add(Me.PalEnumCombo_PaperSize, 1, 0)
        Me.TableLayoutPanel3.Controls.Add(Me.PalTextEdit_PaperWidth, 1, 1)
        Me.TableLayoutPanel3.Controls.Add(Me.TableLayoutPanel6, 1, 2)
        Me.TableLayoutPanel3.Dock = System.Windows.Forms.DockStyle.Top
        Me.TableLayoutPanel3.Location = New System.Drawing.Point(9, 28)
        Me.TableLayoutPanel3.Name = "TableLayoutPanel3"
        Me.TableLayoutPanel3.RowCount = 3
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel3.Size = New System.Drawing.Size(296, 92)
        Me.TableLayoutPanel3.TabIndex = 6
        '
        'PalTextEdit_PaperHeight
        '
        Me.PalTextEdit_PaperHeight.Location = New System.Drawing.Point(230, 29)
        Me.PalTextEdit_PaperHeight.Name = "PalTextEdit_PaperHeight"
        Me.PalTextEdit_PaperHeight.Properties.Mask.EditMask = "##0''"
        Me.PalTextEdit_PaperHeight.Properties.Mask.MaskType = DevExpress.XtraEditors.Mask.MaskType.Numeric
        Me.PalTextEdit_PaperHeight.Properties.Mask.UseMaskAsDisplayFormat = True
        Me.PalTextEdit_PaperHeight.Size = New System.Drawing.Size(63, 20)
        Me.PalTextEdit_PaperHeight.TabIndex = 14
        '
        'PalTLPLabel_PaperSize
        '
        Me.PalTLPLabel_PaperSize.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.PalTLPLabel_PaperSize.Location = New System.Drawing.Point(3, 6)
        Me.PalTLPLabel_PaperSize.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.PalTLPLabel_PaperSize.Name = "PalTLPLabel_PaperSize"
        Me.PalTLPLabel_PaperSize.Size = New System.Drawing.Size(23, 13)
        Me.PalTLPLabel_PaperSize.TabIndex = 7
        Me.PalTLPLabel_PaperSize.Text = "Size:"
        '
        'PalTLPLabel_PaperWidth
        '
        Me.PalTLPLabel_PaperWidth.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.PalTLPLabel_PaperWidth.Location = New System.Drawing.Point(3, 32)
        Me.PalTLPLabel_PaperWidth.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.PalTLPLabel_PaperWidth.Name = "PalTLPLabel_PaperWidth"
        Me.PalTLPLabel_PaperWidth.Size = New System.Drawing.Size(32, 13)
        Me.PalTLPLabel_PaperWidth.TabIndex = 10
        Me.PalTLPLabel_PaperWidth.Text = "Width:"
        '
        'PalTLPLabel_PaperHeight
        '
        Me.PalTLPLabel_PaperHeight.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.PalTLPLabel_PaperHeight.Location = New System.Drawing.Point(162, 32)
        Me.PalTLPLabel_PaperHeight.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.PalTLPLabel_PaperHeight.Name = "PalTLPLabel_PaperHeight"
        Me.PalTLPLabel_PaperHeight.Size = New System.Drawing.Size(35, 13)
        Me.PalTLPLabel_PaperHeight.TabIndex = 13
        Me.PalTLPLabel_PaperHeight.Text = "Height:"
        '
        'PalTLPLabel_PageOrientation
        '
        Me.PalTLPLabel_PageOrientation.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.PalTLPLabel_PageOrientation.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalTLPLabel_PageOrientation.Location = New System.Drawing.Point(3, 58)
        Me.PalTLPLabel_PageOrientation.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.PalTLPLabel_PageOrientation.Name = "PalTLPLabel_PageOrientation"
        Me.PalTLPLabel_PageOrientation.Size = New System.Drawing.Size(58, 13)
        Me.PalTLPLabel_PageOrientation.TabIndex = 16
        Me.PalTLPLabel_PageOrientation.Text = "Orientation:"
        '
        'PalEnumCombo_PaperSize
        '
        Me.TableLayoutPanel3.SetColumnSpan(Me.PalEnumCombo_PaperSize, 3)
        Me.PalEnumCombo_PaperSize.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalEnumCombo_PaperSize.Location = New System.Drawing.Point(93, 3)
        Me.PalEnumCombo_PaperSize.Name = "PalEnumCombo_PaperSize"
        Me.PalEnumCombo_PaperSize.Properties.AutoComplete = False
        Me.PalEnumCombo_PaperSize.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.PalEnumCombo_PaperSize.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.PalEnumCombo_PaperSize.SelectedEnum = -2147483648
        Me.PalEnumCombo_PaperSize.Size = New System.Drawing.Size(200, 20)
        Me.PalEnumCombo_PaperSize.TabIndex = 8
        '
        'PalTextEdit_PaperWidth
        '
        Me.PalTextEdit_PaperWidth.Location = New System.Drawing.Point(93, 29)
        Me.PalTextEdit_PaperWidth.Name = "PalTextEdit_PaperWidth"
        Me.PalTextEdit_PaperWidth.Properties.Mask.EditMask = "#0''"
        Me.PalTextEdit_PaperWidth.Properties.Mask.MaskType = DevExpress.XtraEditors.Mask.MaskType.Numeric
        Me.PalTextEdit_PaperWidth.Properties.Mask.UseMaskAsDisplayFormat = True
        Me.PalTextEdit_PaperWidth.Size = New System.Drawing.Size(63, 20)
        Me.PalTextEdit_PaperWidth.TabIndex = 11
        '
        'TableLayoutPanel6
        '
        Me.TableLayoutPanel6.AutoSize = True
        Me.TableLayoutPanel6.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.TableLayoutPanel6.ColumnCount = 2
        Me.TableLayoutPanel3.SetColumnSpan(Me.TableLayoutPanel6, 3)
        Me.TableLayoutPanel6.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel6.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel6.Controls.Add(Me.PalTLPCheckEditLandscapeOrientation, 1, 0)
        Me.TableLayoutPanel6.Controls.Add(Me.PalTLPCheckEditPortraitOrientation, 0, 0)
        Me.TableLayoutPanel6.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel6.Location = New System.Drawing.Point(90, 52)
        Me.TableLayoutPanel6.Margin = New System.Windows.Forms.Padding(0)
        Me.TableLayoutPanel6.Name = "TableLayoutPanel6"
        Me.TableLayoutPanel6.RowCount = 1
        Me.TableLayoutPanel6.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel6.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel6.Size = New System.Drawing.Size(206, 40)
        Me.TableLayoutPanel6.TabIndex = 17
        '
        'PalTLPCheckEditLandscapeOrientation
        '
        Me.PalTLPCheckEditLandscapeOrientation.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalTLPCheckEditLandscapeOrientation.Location = New System.Drawing.Point(106, 4)
        Me.PalTLPCheckEditLandscapeOrientation.Margin = New System.Windows.Forms.Padding(3, 4, 3, 3)
        Me.PalTLPCheckEditLandscapeOrientation.Name = "PalTLPCheckEditLandscapeOrientation"
        Me.PalTLPCheckEditLandscapeOrientation.Properties.Caption = "Landscape"
        Me.PalTLPCheckEditLandscapeOrientation.Properties.CheckBoxOptions.Style = CType(2, DevExpress.XtraEditors.Controls.CheckBoxStyle)
        Me.PalTLPCheckEditLandscapeOrientation.Properties.RadioGroupIndex = 1
        Me.PalTLPCheckEditLandscapeOrientation.Size = New System.Drawing.Size(97, 20)
        Me.PalTLPCheckEditLandscapeOrientation.TabIndex = 19
        Me.PalTLPCheckEditLandscapeOrientation.TabStop = False
        '
        'PalTLPCheckEditPortraitOrientation
        '
        Me.PalTLPCheckEditPortraitOrientation.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalTLPCheckEditPortraitOrientation.Location = New System.Drawing.Point(3, 4)
        Me.PalTLPCheckEditPortraitOrientation.Margin = New System.Windows.Forms.Padding(3, 4, 3, 3)
        Me.PalTLPCheckEditPortraitOrientation.Name = "PalTLPCheckEditPortraitOrientation"
        Me.PalTLPCheckEditPortraitOrientation.Properties.Caption = "Portrait"
        Me.PalTLPCheckEditPortraitOrientation.Properties.CheckBoxOptions.Style = CType(2, DevExpress.XtraEditors.Controls.CheckBoxStyle)
        Me.PalTLPCheckEditPortraitOrientation.Properties.RadioGroupIndex = 1
        Me.PalTLPCheckEditPortraitOrientation.Size = New System.Drawing.Size(97, 20)
        Me.PalTLPCheckEditPortraitOrientation.TabIndex = 18
        Me.PalTLPCheckEditPortraitOrientation.TabStop = False
        '
        'PreviewBar2
        '
        Me.PreviewBar2.BarName = "Status Bar"
        Me.PreviewBar2.CanDockStyle = DevExpress.XtraBars.BarCanDockStyle.Bottom
        Me.PreviewBar2.DockCol = 0
        Me.PreviewBar2.DockRow = 0
        Me.PreviewBar2.DockStyle = DevExpress.XtraBars.BarDockStyle.Bottom
        Me.PreviewBar2.OptionsBar.AllowQuickCustomization = False
        Me.PreviewBar2.OptionsBar.DrawDragBorder = False
        Me.PreviewBar2.OptionsBar.UseWholeRow = True
        Me.PreviewBar2.Text = "Status Bar"
        '
        'DXSimpleButton_NextPage
        '
        Me.DXSimpleButton_NextPage.Dock = System.Windows.Forms.DockStyle.Right
        Me.DXSimpleButton_NextPage.Location = New System.Drawing.Point(890, 0)
        Me.DXSimpleButton_NextPage.Name = "DXSimpleButton_NextPage"
        Me.DXSimpleButton_NextPage.Size = New System.Drawing.Size(24, 24)
        Me.DXSimpleButton_NextPage.TabIndex = 47
        '
        'DXPanelSeparator3
        '
        Me.DXPanelSeparator3.AutoSize = True
        Me.DXPanelSeparator3.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.DXPanelSeparator3.Dock = System.Windows.Forms.DockStyle.Right
        Me.DXPanelSeparator3.Location = New System.Drawing.Point(886, 0)
        Me.DXPanelSeparator3.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.DXPanelSeparator3.MinimumSize = New System.Drawing.Size(4, 0)
        Me.DXPanelSeparator3.Name = "DXPanelSeparator3"
        Me.DXPanelSeparator3.Size = New System.Drawing.Size(4, 24)
        Me.DXPanelSeparator3.TabIndex = 50
        '
        'DXSimpleButton_PreviousPage
        '
        Me.DXSimpleButton_PreviousPage.Dock = System.Windows.Forms.DockStyle.Right
        Me.DXSimpleButton_PreviousPage.Location = New System.Drawing.Point(862, 0)
        Me.DXSimpleButton_PreviousPage.Name = "DXSimpleButton_PreviousPage"
        Me.DXSimpleButton_PreviousPage.Size = New System.Drawing.Size(24, 24)
        Me.DXSimpleButton_PreviousPage.TabIndex = 46
        '
        'ReportPreview
        '
        Me.Appearance.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.Appearance.Options.UseBackColor = True
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1011, 497)
        Me.Location = New System.Drawing.Point(0, 0)
        Me.MinimumSize = New System.Drawing.Size(1013, 529)
        Me.Name = "ReportPreview"
        Me.Text = "Report Preview"
        Me.Controls.SetChildIndex(Me.DXPanelRoot, 0)
        CType(Me.DXPanelBottom, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanelBottom.ResumeLayout(False)
        Me.DXPanelBottom.PerformLayout()
        CType(Me.DXPanelMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanelMain.ResumeLayout(False)
        CType(Me.DXPanelRoot, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanelRoot.ResumeLayout(False)
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel1.PerformLayout()
        Me.TableLayoutPanel2.ResumeLayout(False)
        CType(Me.PalGroupControlPageMargins, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PalGroupControlPageMargins.ResumeLayout(False)
        Me.TableLayoutPanel4.ResumeLayout(False)
        Me.TableLayoutPanel4.PerformLayout()
        CType(Me.PalTextEdit_MarginLeft.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalTextEdit_MarginRight.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalTextEdit_MarginTop.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalTextEdit_MarginBottom.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalGroupControl_PageScale, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PalGroupControl_PageScale.ResumeLayout(False)
        Me.TableLayoutPanel5.ResumeLayout(False)
        Me.TableLayoutPanel5.PerformLayout()
        CType(Me.PalTextEdit_PagesWide.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalTextEdit_ZoomScale.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalRadioGroup_Scale.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalGroupControlPaper, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PalGroupControlPaper.ResumeLayout(False)
        Me.TableLayoutPanel3.ResumeLayout(False)
        Me.TableLayoutPanel3.PerformLayout()
        CType(Me.PalTextEdit_PaperHeight.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalEnumCombo_PaperSize.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalTextEdit_PaperWidth.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TableLayoutPanel6.ResumeLayout(False)
        CType(Me.PalTLPCheckEditLandscapeOrientation.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalTLPCheckEditPortraitOrientation.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXPanelSeparator3, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents DXDocumentViewer As DevExpress.XtraPrinting.Preview.DocumentViewer

    Friend WithEvents TableLayoutPanel1 As TableLayoutPanel
    Friend WithEvents TableLayoutPanel2 As TableLayoutPanel
    Friend WithEvents PreviewBar2 As DevExpress.XtraPrinting.Preview.PreviewBar
    Friend WithEvents PalGroupControlPaper As CoreUI.PalGroupControl
    Friend WithEvents TableLayoutPanel3 As TableLayoutPanel
    Friend WithEvents PalTLPLabel_PaperSize As CoreUI.PalTLPLabel
    Friend WithEvents PalTLPLabel_PaperWidth As CoreUI.PalTLPLabel
    Friend WithEvents PalTLPLabel_PaperHeight As CoreUI.PalTLPLabel
    Friend WithEvents PalTLPLabel_PageOrientation As CoreUI.PalTLPLabel
    Friend WithEvents PalEnumCombo_PaperSize As CoreUI.PalEnumCombo
    Friend WithEvents PalTextEdit_PaperHeight As CoreUI.PalTextEdit
    Friend WithEvents PalTextEdit_PaperWidth As CoreUI.PalTextEdit
    Friend WithEvents PalGroupControlPageMargins As CoreUI.PalGroupControl
    Friend WithEvents TableLayoutPanel4 As TableLayoutPanel
    Friend WithEvents PalTLPLabel_MarginTop As CoreUI.PalTLPLabel
    Friend WithEvents PalTextEdit_MarginLeft As CoreUI.PalTextEdit
    Friend WithEvents PalTextEdit_MarginRight As CoreUI.PalTextEdit
    Friend WithEvents PalTextEdit_MarginTop As CoreUI.PalTextEdit
    Friend WithEvents PalTextEdit_MarginBottom As CoreUI.PalTextEdit
    Friend WithEvents PalTLPLabel_MarginLeft As CoreUI.PalTLPLabel
    Friend WithEvents PalTLPLabel_MarginRight As CoreUI.PalTLPLabel
    Friend WithEvents PalTLPLabel_MarginBottom As CoreUI.PalTLPLabel
    Friend WithEvents PalGroupControl_PageScale As CoreUI.PalGroupControl
    Friend WithEvents TableLayoutPanel5 As TableLayoutPanel
    Friend WithEvents PalTLPLabel_ScaleDescription As CoreUI.PalTLPLabel
    Friend WithEvents PalTextEdit_ZoomScale As DevExpress.XtraEditors.SpinEdit
    Friend WithEvents DXSimpleButton_NextPage As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents DXSimpleButton_PreviousPage As DevExpress.XtraEditors.SimpleButton
    Private WithEvents DXPanelSeparator3 As DevExpress.XtraEditors.PanelControl
    Friend WithEvents PalTLPLabel_PagesWideDescription As CoreUI.PalTLPLabel
    Friend WithEvents PalTextEdit_PagesWide As DevExpress.XtraEditors.SpinEdit
    Friend WithEvents PalRadioGroup_Scale As CoreUI.PalRadioGroup
    Friend WithEvents TableLayoutPanel6 As TableLayoutPanel
    Friend WithEvents PalTLPCheckEditLandscapeOrientation As CoreUI.PalTLPCheckEdit
    Friend WithEvents PalTLPCheckEditPortraitOrientation As CoreUI.PalTLPCheckEdit
End Class
