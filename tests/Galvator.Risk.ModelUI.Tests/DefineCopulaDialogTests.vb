Imports System.Windows.Forms

''' <summary>The copula and correlation matrix dialog as 003's DefineCopulaDialogController sets it up.</summary>
Public Class DefineCopulaDialogTests

    <Fact>
    Public Sub NewClaytonCopulaShowsItsNameAndParameterAndRefusesOKWithoutALocation()
        Dim l_Context = NewRiskContext()
        ' The context gets its simulation settings before any correlation definition is built on
        ' it.
        l_Context.SimulationSettings = New SimulationSettings(l_Context)
        Dim l_Instances As New CorrelationAttachmentInstanceCollection
        l_Instances.Add(New CorrelationAttachmentInstance(l_Context, "Instance 1"))
        ' A new Clayton copula over 3 variables with parameter 2.0, attached to the single
        ' instance.
        Dim l_Definition = CorrelationDefinition.CreateNewArchimedeanCopula(l_Context, "NewCopula1", False, Nothing, CopulaType.Clayton, 3, 2.0, l_Instances)
        Using l_Dialog As New DefineCopulaDialog(l_Context, CorrelationMethod.Copula, TypeOfCorrelatedFunctions.RegularDistribution)
            l_Dialog.SetUpDialogBeforeDisplaying(l_Definition)
            l_Dialog.Show()
            ' Only the end of the caption is checked, since text may come before it.
            Assert.EndsWith("Define Copula", l_Dialog.Text)
            Assert.Equal("NewCopula1", l_Dialog.PalTextEditName.Text)
            ' Clayton's parameter 2 is in range, so no error text is shown.
            Assert.Equal(2D, CDbl(l_Dialog.DXSpinEditStdParameter.Value))
            Assert.False(l_Dialog.TLPanelErrorText.Visible)
            ' With the proposed location cleared, OK is refused (the dialog result stays None).
            l_Dialog.ExcelTextEditLocation.Text = ""
            Dim l_Shown As New List(Of String)
            ' Controls.Find searches nested controls when its second argument is True; the first
            ' match is clicked. Assert.Null checks that no exception escaped while the windows
            ' were being closed.
            Assert.Null(ClosingWindows(Sub() CType(l_Dialog.Controls.Find("DXButtonOK", True)(0), IButtonControl).PerformClick(), l_Shown))
            Assert.Equal(DialogResult.None, l_Dialog.DialogResult)
        End Using
    End Sub

    <Fact>
    Public Sub ToolsMenuOffersAdjustmentWeightsOnlyForACorrelationMatrixAndTickingThemShowsTheWeightsView()
        Dim l_Context = NewRiskContext()
        l_Context.SimulationSettings = New SimulationSettings(l_Context)
        Dim l_Instances As New CorrelationAttachmentInstanceCollection
        l_Instances.Add(New CorrelationAttachmentInstance(l_Context, "Instance 1"))
        Dim l_Counts As New List(Of Integer)
        ' Both methods go through the same setup, and their menu item counts are collected for the
        ' final comparison.
        For Each l_Method In {CorrelationMethod.Copula, CorrelationMethod.Matrix}
            Dim l_Definition = If(l_Method = CorrelationMethod.Matrix,
                CorrelationDefinition.CreateNewCorrelationMatrix(l_Context, TypeOfCorrelatedFunctions.RegularDistribution, "NewMatrix1", False, 3, l_Instances),
                CorrelationDefinition.CreateNewArchimedeanCopula(l_Context, "NewCopula1", False, Nothing, CopulaType.Clayton, 3, 2.0, l_Instances))
            Using l_Dialog As New DefineCopulaDialog(l_Context, l_Method, TypeOfCorrelatedFunctions.RegularDistribution)
                l_Dialog.SetUpDialogBeforeDisplaying(l_Definition)
                l_Dialog.Show()
                Dim l_Menu = CType(l_Dialog.DXDropDownButtonTools.DropDownControl, DevExpress.Utils.Menu.DXPopupMenu)
                ' The popup is shown and hidden once before its items are counted.
                l_Menu.ShowPopup(l_Dialog, Drawing.Point.Empty)
                l_Menu.HidePopup()
                l_Counts.Add(l_Menu.Items.Count)
                If l_Method = CorrelationMethod.Matrix Then
                    ' The second menu item exists only for the matrix method, where the count is
                    ' 2.
                    Dim l_UseWeights = CType(l_Menu.Items(1), DevExpress.Utils.Menu.DXMenuCheckItem)
                    Assert.False(l_UseWeights.Checked)
                    l_UseWeights.Checked = True
                    Assert.True(l_Dialog.DXCheckButtonWeightsView.Visible)
                    ' All-zero weights go without a question, back to the coefficients view.
                    l_UseWeights.Checked = False
                    Assert.False(l_Dialog.DXCheckButtonWeightsView.Visible)
                End If
            End Using
        Next
        ' Loop order gives the counts {1, 2}: one tools item for the copula and two for the
        ' matrix.
        Assert.Equal(New Integer() {1, 2}, l_Counts.ToArray())
    End Sub

End Class
