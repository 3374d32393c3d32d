' Lets the user edit one substitution formula for each stress-analysis input, shown as rows of an
' unbound grid with a location column and a formula column. SetDialogState builds the private
' record array and sets the grid's row count. The grid then reads and writes those records through
' CustomUnboundColumnData, and GetDialogState hands new objects built from them back to the
' caller. The ellipsis button raises ShowFunctionWizard with a callback that stores the wizard's
' result in the focused row. OK closes the dialog only when every row holds a non-blank formula
' that parses.
Imports System.Linq
Imports Galvator.DT.Core
Imports Galvator.DT.CoreUI
Imports Galvator.Risk.Main
Imports Galvator.Risk.MainUI
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.Utils
Imports DevExpress.XtraGrid.Columns
Imports System

''' <summary>
''' A dialog for editing the substitution functions used by a stress analysis.
''' </summary>
Partial Public Class StressSubstitutionFunctionsDialog
    Inherits GalvatorDialog
    Implements IStressSubstitutionFunctionsDialog

    ''' <summary>
    ''' Used both as grid field names and as localization keys, so they must match the Select Case
    ''' branches in CustomUnboundColumnData.
    ''' </summary>
    Private Const COLUMN_LOCATION As String = "Location"
    Private Const COLUMN_SUBSTITUTIONFUNCTION As String = "SubstitutionFunction"

    ''' <summary>
    ''' Declared WithEvents so FunctionWizardButton_Click is wired to it once
    ''' ApplyDefaultsGridValues creates it.
    ''' </summary>
    Private WithEvents m_FunctionWizardButton As EditorButton

    ''' <summary>
    ''' The handler gets the cell, the starting formula and a callback it calls with the chosen
    ''' formula.
    ''' </summary>
    Private Event ShowFunctionWizard(ByVal p_CellAddress As Microsoft.Office.Interop.Excel.Range, ByVal p_Formula As String, ByVal p_FunctionWizardCallback As Action(Of String)) Implements IStressSubstitutionFunctionsDialog.ShowFunctionWizard

    ''' <summary>
    ''' Gives RiskContext-typed access to the base context; the DirectCast throws if the base holds
    ''' another context type.
    ''' </summary>
    Private ReadOnly Shadows Property Context() As RiskContext
        Get
            Return DirectCast(MyBase.Context, RiskContext)
        End Get
    End Property

    Public Sub New(ByVal p_Context As RiskContext)

        MyBase.New(p_Context)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Localizer.SetWindowCaption(Nothing, Nothing, Nothing, Nothing)

        ' Set initial default grid values.
        ApplyDefaultsGridValues()

        'Design Issue - desired control: green question mark in the corner
        HelpButtonVisible = False

    End Sub


#Region "Apply Defaults"

    Private Sub ApplyDefaultsGridValues()

        DXGridUtil.ApplyGridViewDefaults(DXGridViewFunctions, True, True, True, True)

        ' Starts with zero rows; SetDialogState later casts DataSource back to UnboundSource to
        ' set the real count, so it depends on this call.
        DXGridUtil.AttachUnboundSource(DXGridViewFunctions, 0)

        ' Opens the editor on the first mouse press so one click on a formula cell can reach the
        ' ellipsis button.
        DXGridViewFunctions.OptionsBehavior.EditorShowMode = EditorShowMode.MouseDown

        '
        ' COLUMN_LOCATION
        '
        DXGridUtil.AddUnboundGridColumn(DXGridViewFunctions,
            COLUMN_LOCATION, Localizer.GridColumnHeader(DXGridFunctions, COLUMN_LOCATION, Nothing, Nothing, Nothing),
            DevExpress.Data.UnboundColumnType.String,
            0, False, False, False, False, False, False, True, False,
            HorzAlignment.Default, HorzAlignment.Default, True, False, False)

        '
        ' COLUMN_SUBSTITUTIONFUNCTION
        '
        Dim l_ColumnDerivedFromCopula As DevExpress.XtraGrid.Columns.GridColumn = DXGridUtil.AddUnboundGridColumn(DXGridViewFunctions,
            COLUMN_SUBSTITUTIONFUNCTION, Localizer.GridColumnHeader(DXGridFunctions, COLUMN_SUBSTITUTIONFUNCTION, Nothing, Nothing, Nothing),
            DevExpress.Data.UnboundColumnType.String,
            0, False, True, False, False, False, False, True, False,
            HorzAlignment.Default, HorzAlignment.Default, True, False, False)


        ' The repository item's default buttons are cleared so this ellipsis is the only button,
        ' and ShowAlways keeps it visible without editing.
        m_FunctionWizardButton = New EditorButton(ButtonPredefines.Ellipsis)
        m_FunctionWizardButton.ToolTip = Localizer.RepositoryButtonToolTip("DXGridFunctionsFunctionWizardButton", Nothing, Nothing, Nothing, Nothing)
        Dim l_RepositoryItemGridFunctions As New RepositoryItemButtonEdit()
        l_RepositoryItemGridFunctions.Buttons.Clear()
        l_RepositoryItemGridFunctions.Buttons.Add(m_FunctionWizardButton)
        l_ColumnDerivedFromCopula.ColumnEdit = l_RepositoryItemGridFunctions
        l_ColumnDerivedFromCopula.ShowButtonMode = ShowButtonModeEnum.ShowAlways


        ' An empty array keeps Count at 0 before SetDialogState, so the bounds check in
        ' CustomUnboundColumnData rejects every row.
        ReDim m_GridRecords(-1)

    End Sub
#End Region

#Region "OnEvent"

    Protected Overrides Sub OnShown(ByVal e As EventArgs)

        MyBase.OnShown(e)

        ' Column widths are fitted only once the form is shown.
        DXGridUtil.ApplyBestFit(DXGridViewFunctions, GridBestFitMode.Fast, -1, COLUMN_SUBSTITUTIONFUNCTION, 0, 300)
    End Sub

    Private Sub DXGridViewFunctions_CustomUnboundColumnData(ByVal sender As Object, ByVal e As CustomColumnDataEventArgs) Handles DXGridViewFunctions.CustomUnboundColumnData

        ' Called to manage changed data in the dialogue's local records 

        Dim l_Record As Integer = e.ListSourceRowIndex

        ' Indexes outside the records are ignored, so the grid gets no value for them.
        If l_Record >= 0 AndAlso l_Record < m_GridRecords.Count Then

            If e.IsGetData Then
                Select Case e.Column.FieldName
                    Case COLUMN_LOCATION
                        Dim l_Location As String = Galvator.DT.XLUtil.XLRange.ToDialogDisplayString(m_GridRecords(l_Record).Cell)
                        ' Positions 1 and lower show the plain location; position 3 appends " (3)"
                        ' to it.
                        If m_GridRecords(l_Record)?.DistributionPosition > 1 Then l_Location = l_Location & " (" & m_GridRecords(l_Record)?.DistributionPosition & ")"
                        e.Value = l_Location

                    Case COLUMN_SUBSTITUTIONFUNCTION
                        e.Value = m_GridRecords(l_Record).SubstitutionFunctionIndividualLocal

                End Select
            ElseIf e.IsSetData Then
                ' A Nothing value is dropped, so the record keeps its previous formula.
                If e.Value IsNot Nothing Then
                    Select Case e.Column.FieldName
                        Case COLUMN_SUBSTITUTIONFUNCTION
                            m_GridRecords(l_Record).SubstitutionFunctionIndividualLocal = CStr(e.Value)
                    End Select
                End If
            End If
        End If

    End Sub

    Private Sub FunctionWizardButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles m_FunctionWizardButton.Click
        ' -
        ' - Get the row data
        ' -
        Dim l_RowIndex As Integer = DXGridViewFunctions.ViewRowHandleToDataSourceIndex(DXGridViewFunctions.FocusedRowHandle)

        ' Commits any text still in the editor, so the wizard starts from what the user typed.
        DXGridViewFunctions.PostEditor()

        Dim l_CellAddress As Microsoft.Office.Interop.Excel.Range = m_GridRecords(l_RowIndex).Cell
        Dim l_OldFormula As String = m_GridRecords(l_RowIndex).SubstitutionFunctionIndividualLocal

        '
        ' - Fall back to the cell's formula if the substitution function is not valid
        '
        If Not (ValidateFormulaBasicCorrectness(l_OldFormula)) Then
            ' A formula that fails to parse is replaced by the cell's own formula as the wizard's
            ' start.
            l_OldFormula = m_GridRecords(l_RowIndex).FormulaLocal
        End If

        'check formula to have = off front of formula, if missing add it.
        If Not (l_OldFormula.Trim.StartsWith("=")) Then
            ' For example "SUM(A1)" becomes "=SUM(A1)"; a value that already starts with "=" is
            ' kept as is.
            l_OldFormula = "=" + l_OldFormula
        End If

        ' Captures l_RowIndex, so the result goes to the row that was focused when the button was
        ' clicked.
        Dim l_NewFunction = Sub(p_NewFunction As String)

                                ' Closes the open editor first so it cannot post its old text over
                                ' the new value.
                                DXGridViewFunctions.HideEditor()

                                ' The leading "=" is removed so the stored value has the same form
                                ' as one typed in the grid.
                                m_GridRecords(l_RowIndex).SubstitutionFunctionIndividualLocal = StringUtil.RemoveLeadingString(p_NewFunction, "=")
                                ' -
                                ' - Update the grid
                                ' -
                                DXGridFunctions.RefreshDataSource()

                            End Sub

        ' Processing continues here only after the handlers return; the callback may be called
        ' during or after them.
        RaiseEvent ShowFunctionWizard(l_CellAddress, l_OldFormula, l_NewFunction)

    End Sub


#End Region

#Region "Set/Get"

    ''' <summary>
    ''' Records owned by the dialog; grid edits change these until GetDialogState.
    ''' </summary>
    Private m_GridRecords() As StressAnalysisSetup.AnalysisInput

    Public Sub SetDialogState(p_Settings() As Risk.Main.StressAnalysisSetup.AnalysisInput) Implements MainUI.IStressSubstitutionFunctionsDialog.SetDialogState

        ' Builds a new AnalysisInput from each input, then sizes the grid to match.
        m_GridRecords = p_Settings.Select(Function(x) New StressAnalysisSetup.AnalysisInput(x)).ToArray
        DirectCast(DXGridFunctions.DataSource, DevExpress.Data.UnboundSource).SetRowCount(m_GridRecords.Length)

    End Sub

    Public Sub GetDialogState(ByRef p_Settings() As StressAnalysisSetup.AnalysisInput) Implements MainUI.IStressSubstitutionFunctionsDialog.GetDialogState

        ' Returns new objects built from the records, so the caller's array is replaced, not
        ' changed in place.
        p_Settings = m_GridRecords.Select(Function(x) New StressAnalysisSetup.AnalysisInput(x)).ToArray

    End Sub

#End Region

#Region "Validation"

    ''' <summary>
    ''' Stops at the first failing row and shows the error against that row's formula cell.
    ''' </summary>
    Private Function ValidateDialogInteractive() As Boolean

        'Validate the local grid entries for functions
        For l_record As Integer = 0 To m_GridRecords.Count - 1
            If String.IsNullOrWhiteSpace(m_GridRecords(l_record).SubstitutionFunctionIndividualLocal) Then
                Context.DisplayFormError(Me, Localizer.Message("EmptyFormula", Nothing, Nothing, Nothing), DXGridFunctions, Nothing, COLUMN_SUBSTITUTIONFUNCTION, l_record)
                Return False
            Else
                If Not ValidateFormulaBasicCorrectness(m_GridRecords(l_record).SubstitutionFunctionIndividualLocal) Then
                    Context.DisplayFormError(Me, Localizer.Message("InvalidFormula", Nothing, Nothing, Nothing), DXGridFunctions, Nothing, COLUMN_SUBSTITUTIONFUNCTION, l_record)
                    Return False
                End If
            End If
        Next

        Return True

    End Function

    Private Function ValidateFormulaBasicCorrectness(ByVal p_Formula As String) As Boolean

        Try
            ' A formula counts as valid if the parser can be built; the parsed object is disposed
            ' at once because only success matters.
            Call New DT.ParseExcelFormula.ParsedExcelFormula(Context.NativeContext, True, p_Formula).Dispose()
        Catch ex As Exception
            ' Any exception, whatever its type, counts as an invalid formula.
            Return False
        End Try

        Return True

    End Function

#End Region

#Region "Event Handlers"

    Protected Overrides Sub OnOKClick(sender As Object, e As EventArgs)

        ' The base handler runs first; DialogResult is set after it only if validation passes.
        MyBase.OnOKClick(sender, e)

        ' If validation fails, the user is still in the modal dialog
        If Me.ValidateDialogInteractive() Then
            ' Without this assignment the modal dialog stays open with the error showing.
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
        End If
    End Sub

    Protected Overrides Sub OnHelpClick(sender As Object, e As EventArgs)

        ' Opens the help topic for this dialog, although the help button is hidden in the
        ' constructor.
        Me.Context.DisplayHelp(HelpContext.SolveSubstitutionFunctionsDialog)

    End Sub

#End Region

End Class
