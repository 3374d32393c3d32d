' Collects a Y range and an X range for a scatter graph and resolves each into simulated result
' references. Clicking either edit reads its range and raises QueryModelReferences, which passes
' the range and the matching field by reference so the handler can fill them. The range the
' handler returns is then written back to the edit. OK closes the dialog only when both edits
' validate, and GetDialogState then returns the Y references followed by the X ones.
Imports Galvator.Risk.Main
Imports Galvator.Risk.MainUI
Imports DT = Galvator.DT
Public Class ScatterGraphSelectorDialog
    Inherits DT.CoreUI.GalvatorDialog
    Implements IScatterGraphSelectorDialog

#Region " Constructors "

    Sub New(ByVal p_Context As Main.RiskContext)
        MyBase.New(p_Context)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        'Configure the graph scatter selector dialog to display a text edit with excel support for custom display
        ExcelTextEditY.Manager().ConfigureForExcelRangeSupport(p_Context, Localizer.ControlText(DXLabelY),
            True, True, False, False, 1, 1, False, False)
        ' Set up the same way as the Y edit except for the seventh argument, which is 1 for Y and
        ' Integer.MaxValue for X.
        ExcelTextEditX.Manager().ConfigureForExcelRangeSupport(p_Context, Localizer.ControlText(DXLabelX),
            True, True, False, False, 1, Integer.MaxValue, False, False)

        Localizer.SetWindowCaption()
        Localizer.SetControlText(DXLabelHeader)
        Localizer.SetControlText(DXLabelY)
        Localizer.SetControlText(DXLabelX)
    End Sub

#End Region

#Region " Public interface "
    Public ReadOnly Property Context As RiskContext
        Get
            Return CType(MyBase.Context(), RiskContext)
        End Get
    End Property

    Public Sub GetDialogState(ByRef p_References As IEnumerable(Of SimulatedResultReference)) _
        Implements IScatterGraphSelectorDialog.GetDialogState
        Dim tReferences As New List(Of SimulatedResultReference)
        ' Both fields start as Nothing and are only set through the click handlers, and AddRange
        ' throws on Nothing.
        tReferences.AddRange(m_ResultsY)
        tReferences.AddRange(m_ResultsX)
        p_References = tReferences
    End Sub

    Private Function Validate() As Boolean
        If Not ExcelTextEditY.Manager().ValidateInteractive("") Then
            Return False
        End If
        If Not ExcelTextEditX.Manager().ValidateInteractive("") Then
            Return False
        End If
        Return True
    End Function
#End Region

    Private m_ResultsY As IEnumerable(Of SimulatedResultReference)
    Private m_ResultsX As IEnumerable(Of SimulatedResultReference)

    Protected Overrides Sub OnHelpClick(sender As Object, e As EventArgs)
        MyBase.OnHelpClick(sender, e)
        Context.DisplayHelp(HelpContext.ScatterGraphWindow)
    End Sub

    Protected Overrides Sub OnOKClick(ByVal sender As Object, ByVal e As System.EventArgs)
        MyBase.OnOKClick(sender, e)
        ' DialogResult.None keeps the dialog open so the user can correct an invalid range.
        DialogResult = If(Validate(), DialogResult.OK, DialogResult.None)
    End Sub

    ''' <summary>
    ''' The range and the references are ByRef, so a handler can replace both.
    ''' </summary>
    Public Event QueryModelReferences(p_IsYScatter As Boolean, ByRef pXLRange As Microsoft.Office.Interop.Excel.Range, ByRef p_References As IEnumerable(Of SimulatedResultReference)) Implements IScatterGraphSelectorDialog.QueryModelReferences

    Private Sub ExcelTextEditY_Click(sender As Object, e As EventArgs) Handles ExcelTextEditY.Click
        Dim tXLRange As Microsoft.Office.Interop.Excel.Range = ExcelTextEditY.Manager().ReadRangeFromControl()
        ' m_ResultsY is passed ByRef, so the handler's references are stored straight into the
        ' field.
        RaiseEvent QueryModelReferences(True, tXLRange, m_ResultsY)
        ' Writes back the range the handler may have replaced.
        ExcelTextEditY.Manager().WriteRangeToControl(tXLRange)
    End Sub

    Private Sub ExcelTextEditX_Click(sender As Object, e As EventArgs) Handles ExcelTextEditX.Click
        Dim tXLRange As Microsoft.Office.Interop.Excel.Range = ExcelTextEditX.Manager().ReadRangeFromControl()
        RaiseEvent QueryModelReferences(False, tXLRange, m_ResultsX)
        ExcelTextEditX.Manager().WriteRangeToControl(tXLRange)
    End Sub
End Class
