Imports System.ComponentModel

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Public Class StressSubstitutionFunctionsDialog
    Inherits Galvator.DT.CoreUI.GalvatorDialog

    'Form overrides dispose to clean up the component list.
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
    Private components As IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.DXGridFunctions = New DevExpress.XtraGrid.GridControl()
        Me.DXGridViewFunctions = New DevExpress.XtraGrid.Views.Grid.GridView()
        CType(Me.DXPanelBottom, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXPanelMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelMain.SuspendLayout()
        CType(Me.DXPanelRoot, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelRoot.SuspendLayout()
        CType(Me.DXGridFunctions, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXGridViewFunctions, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'DXPanelBottom
        '
        Me.DXPanelBottom.Location = New System.Drawing.Point(5, 201)
        Me.DXPanelBottom.Size = New System.Drawing.Size(457, 24)
        Me.DXPanelBottom.TabIndex = 9
        '
        'DXPanelMain
        '
        Me.DXPanelMain.Controls.Add(Me.DXGridFunctions)
        Me.DXPanelMain.Size = New System.Drawing.Size(457, 191)
        Me.DXPanelMain.TabIndex = 2
        '
        'DXPanelRoot
        '
        Me.DXPanelRoot.Size = New System.Drawing.Size(467, 230)
        '
        'DXGridFunctions
        '
        Me.DXGridFunctions.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DXGridFunctions.Location = New System.Drawing.Point(0, 0)
        Me.DXGridFunctions.MainView = Me.DXGridViewFunctions
        Me.DXGridFunctions.Name = "DXGridFunctions"
        Me.DXGridFunctions.Size = New System.Drawing.Size(457, 191)
        Me.DXGridFunctions.TabIndex = 3
        Me.DXGridFunctions.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.DXGridViewFunctions})
        '
        'DXGridViewFunctions
        '
        Me.DXGridViewFunctions.GridControl = Me.DXGridFunctions
        Me.DXGridViewFunctions.Name = "DXGridViewFunctions"
        '
        'StressSubstitutionFunctionsDialog
        '
        Me.Appearance.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.Appearance.Options.UseBackColor = True
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(467, 230)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Sizable
        Me.Location = New System.Drawing.Point(0, 0)
        Me.Name = "StressSubstitutionFunctionsDialog"
        Me.Text = "StressSubstitutionFunctionsDialog"
        Me.Controls.SetChildIndex(Me.DXPanelRoot, 0)
        CType(Me.DXPanelBottom, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXPanelMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanelMain.ResumeLayout(False)
        CType(Me.DXPanelRoot, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanelRoot.ResumeLayout(False)
        CType(Me.DXGridFunctions, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXGridViewFunctions, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents DXGridFunctions As DevExpress.XtraGrid.GridControl
    Friend WithEvents DXGridViewFunctions As DevExpress.XtraGrid.Views.Grid.GridView
End Class
