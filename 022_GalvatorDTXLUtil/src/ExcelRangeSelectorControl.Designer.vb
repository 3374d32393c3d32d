<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class ExcelRangeSelectorControl
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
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
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ExcelRangeSelectorControl))
        Me.DXDefaultExcelRangeSelector = New DevExpress.XtraEditors.SimpleButton()
        Me.DXMultipleExcelRangeSelector = New DevExpress.XtraEditors.SimpleButton()
        Me.EditTimer = New System.Windows.Forms.Timer(Me.components)
        Me.DXMainPopup = New Galvator.DT.XLUtil.ExcelRangeSelectorPopupContainerEdit()
        CType(Me.DXMainPopup.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'DXDefaultExcelRangeSelector
        '
        Me.DXDefaultExcelRangeSelector.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DXDefaultExcelRangeSelector.Margin = New System.Windows.Forms.Padding(1, 0, 1, 0)
        Me.DXDefaultExcelRangeSelector.ImageOptions.Image = CType(resources.GetObject("DXDefaultExcelRangeSelector.ImageOptions.Image"), System.Drawing.Image)
        Me.DXDefaultExcelRangeSelector.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.DXDefaultExcelRangeSelector.Location = New System.Drawing.Point(83, 0)
        Me.DXDefaultExcelRangeSelector.Name = "DXDefaultExcelRangeSelector"
        Me.DXDefaultExcelRangeSelector.Size = New System.Drawing.Size(22, 20)
        Me.DXDefaultExcelRangeSelector.TabIndex = 1
        '
        'DXMultipleExcelRangeSelector
        '
        Me.DXMultipleExcelRangeSelector.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DXMultipleExcelRangeSelector.Margin = New System.Windows.Forms.Padding(1, 0, 1, 0)
        Me.DXMultipleExcelRangeSelector.ImageOptions.Image = CType(resources.GetObject("DXMultipleExcelRangeSelector.ImageOptions.Image"), System.Drawing.Image)
        Me.DXMultipleExcelRangeSelector.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.DXMultipleExcelRangeSelector.Location = New System.Drawing.Point(107, 0)
        Me.DXMultipleExcelRangeSelector.Name = "DXMultipleExcelRangeSelector"
        Me.DXMultipleExcelRangeSelector.Size = New System.Drawing.Size(22, 20)
        Me.DXMultipleExcelRangeSelector.TabIndex = 2
        '
        'EditTimer
        '
        '
        'DXMainPopup
        '
        Me.DXMainPopup.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DXMainPopup.Margin = New System.Windows.Forms.Padding(0)
        Me.DXMainPopup.CustomWidth = 0
        Me.DXMainPopup.Location = New System.Drawing.Point(0, 0)
        Me.DXMainPopup.Name = "DXMainPopup"
        Me.DXMainPopup.Properties.AutoHeight = False
        Me.DXMainPopup.Size = New System.Drawing.Size(82, 20)
        Me.DXMainPopup.StartingPoint = New System.Drawing.Point(0, 0)
        Me.DXMainPopup.TabIndex = 0
        '
        'ExcelRangeSelectorControl
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.Controls.Add(Me.DXMultipleExcelRangeSelector)
        Me.Controls.Add(Me.DXDefaultExcelRangeSelector)
        Me.Controls.Add(Me.DXMainPopup)
        Me.MinimumSize = New System.Drawing.Size(80, 20)
        Me.Name = "ExcelRangeSelectorControl"
        Me.Size = New System.Drawing.Size(130, 20)
        CType(Me.DXMainPopup.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents DXMainPopup As ExcelRangeSelectorPopupContainerEdit
    Friend WithEvents DXDefaultExcelRangeSelector As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents DXMultipleExcelRangeSelector As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents EditTimer As System.Windows.Forms.Timer
End Class
