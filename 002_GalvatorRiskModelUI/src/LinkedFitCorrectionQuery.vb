Imports Galvator.DT.Core
Imports Galvator.Risk.Main

''' <summary>
''' Asks what to do with a cell linked to a fit that is missing or failed: Yes or No for this cell,
''' Yes to All or No to All for the rest of the update, or Cancel.
''' </summary>
Public Class LinkedFitCorrectionQuery
    Inherits DT.CoreUI.GalvatorDialog

    Private m_Answer As YesNoToAllQuery = YesNoToAllQuery.Cancel

    Public Sub New(ByVal p_Context As RiskContext, ByVal p_Query As String)
        MyBase.New(p_Context)
        Text = ProductInfo.ProductName(p_Context.Product)
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        ShowInTaskbar = False
        StartPosition = FormStartPosition.CenterParent
        AutoSize = True
        AutoSizeMode = AutoSizeMode.GrowAndShrink
        Dim l_Panel As New TableLayoutPanel With {.Dock = DockStyle.Fill, .ColumnCount = 1, .AutoSize = True, .Padding = New Padding(12)}
        l_Panel.Controls.Add(New Label With {.Text = p_Query, .AutoSize = True, .MaximumSize = New Size(420, 0), .Margin = New Padding(0, 0, 0, 12)})
        Dim l_Buttons As New FlowLayoutPanel With {.AutoSize = True, .FlowDirection = FlowDirection.LeftToRight, .WrapContents = False}
        AddButton(l_Buttons, p_Context.CommonString(CommonString.Yes), YesNoToAllQuery.Yes)
        AddButton(l_Buttons, "Yes to &All", YesNoToAllQuery.YesToAll)
        AddButton(l_Buttons, p_Context.CommonString(CommonString.No), YesNoToAllQuery.No)
        AddButton(l_Buttons, "No to A&ll", YesNoToAllQuery.NoToAll)
        CancelButton = AddButton(l_Buttons, p_Context.CommonString(CommonString.Cancel), YesNoToAllQuery.Cancel)
        l_Panel.Controls.Add(l_Buttons)
        Controls.Add(l_Panel)
    End Sub

    Private Function AddButton(ByVal p_Panel As FlowLayoutPanel, ByVal p_Caption As String, ByVal p_Answer As YesNoToAllQuery) As Button
        Dim l_Button As New Button With {.Text = p_Caption, .AutoSize = True}
        AddHandler l_Button.Click, Sub()
                                       m_Answer = p_Answer
                                       DialogResult = If(p_Answer = YesNoToAllQuery.Cancel, DialogResult.Cancel, DialogResult.OK)
                                   End Sub
        p_Panel.Controls.Add(l_Button)
        Return l_Button
    End Function

    ''' <summary>Shows the question over Excel and returns the answer (Cancel when the dialog is closed).</summary>
    Public Shared Function DisplayQuery(ByVal p_Context As RiskContext, ByVal p_Query As String) As YesNoToAllQuery
        Using l_Dialog As New LinkedFitCorrectionQuery(p_Context, p_Query)
            l_Dialog.ShowDialog(New DT.CoreUI.HwndWrapper(p_Context.ExcelHwnd))
            Return l_Dialog.m_Answer
        End Using
    End Function

End Class
