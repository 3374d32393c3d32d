' Shows the fitting dialog for a FitDefinition and turns the modal result into a
' FitDefinitionDialogResult for the caller to act on. Display refuses up front when
' predefined-distribution fitting is not licensed. DisplayDialog loads the definition, decides
' whether deletion is offered, and on OK writes the edited state back into the same object and
' hands out the view's prevalidated FitInput. The delete handler closes the form with Abort, which
' maps to DeleteFitDefinition. Both defaults handlers build throwaway FitDefinition objects, so
' the definition being edited is untouched.
Imports Galvator.Risk.Main
Imports Galvator.Risk.MainUI
Imports Galvator.DT.XLUtil
Imports Galvator.DT.Native
Imports Galvator.DT.CoreUI
Imports Galvator.DT.Core

#Region "FitDefinitionDialogController"
''' <summary>
'''     Controls interaction with the fitting dialog.
''' </summary>
''' <remarks></remarks>
Partial Friend Class FitDefinitionDialogController
    Inherits DialogController

#Region "Constructors"
    ''' <summary>
    '''     Constructs the dialog.
    ''' </summary>
    ''' <param name="p_FitDefinition">Fit definition to configure</param>
    ''' <remarks></remarks>
    Public Shared Function Display(ByVal p_FitDefinition As FitDefinition,
                                   ByRef p_ValidatedFitInput As FitInput,
                                   ByVal p_Parent As System.Windows.Forms.Form) _
    As FitDefinitionDialogResult
        Using l_Form = New ModelUI.FitDefinitionDialog(g_Context)
            ' This check runs before any controller exists; the Using block still disposes the
            ' form on this early return.
            If Not g_Context.PackFeatureIsLicensed(PackFeature.DistributionFitting) AndAlso p_FitDefinition.FitMethod = FitMethod.PredefinedDistributions Then
                g_Context.DisplayAppMessage(l_Form.Localizer.Message("CannotDisplayDialogForPredefinedDistributions", Nothing, Nothing, Nothing), False, Nothing)
                Return FitDefinitionDialogResult.ValidationFailedBeforeDisplaying
            End If

            Dim l_Controller As New FitDefinitionDialogController(l_Form)
            Return l_Controller.DisplayDialog(p_FitDefinition, p_ValidatedFitInput, p_Parent)
        End Using
    End Function

    'Should not be called via public constructor.
    Private Sub New(ByVal p_Dialog As ModelUI.FitDefinitionDialog)
        MyBase.New(p_Dialog)
        m_View = p_Dialog
    End Sub
#End Region

#Region "Private members"
    Private WithEvents m_View As IFitDefinitionDialog
    Private m_DeleteExistingFit As Boolean = False
    ''' <summary>
    ''' Set by DisplayDialog; the defaults handlers read DataSource and BatchFit from it, so they
    ''' depend on DisplayDialog having run first.
    ''' </summary>
    Private m_FitDefinition As FitDefinition = Nothing
#End Region

#Region "FitDefinitionDialogController overrides"
    Private Function DisplayDialog(ByVal p_FitDefinition As FitDefinition,
                                   ByRef p_ValidatedFitInput As FitInput,
                                   ByVal p_Parent As System.Windows.Forms.Form) _
    As FitDefinitionDialogResult
        m_FitDefinition = p_FitDefinition
        ' Cleared first so the caller receives Nothing for every outcome other than OK.
        p_ValidatedFitInput = Nothing
        ' Deletion is offered only for dataset-sourced fits already registered in their workbook's
        ' FitDefinitions; a definition not yet in that collection cannot be deleted.
        m_View.Configuration.FitIsDeletable = (p_FitDefinition.DataSource = FitDataSource.Datasets AndAlso
                                               g_Context.KnownWorkbook(p_FitDefinition.ExcelWorkbook).FitDefinitions.Contains(p_FitDefinition))
        m_View.SetDialogState(p_FitDefinition, False)
        Dim l_DialogResult = g_Context.DisplayModalDialog(Me, p_Parent, Nothing)
        Select Case l_DialogResult
            Case DialogResult.OK
                ' The view state is written into the caller's own FitDefinition before the
                ' prevalidated input is read out.
                m_View.GetDialogState(p_FitDefinition, False)

                p_ValidatedFitInput = m_View.PrevalidatedFitInput

                Return FitDefinitionDialogResult.PerformFit

            Case DialogResult.Cancel
                Return FitDefinitionDialogResult.Cancel

            Case DialogResult.Abort
                Return FitDefinitionDialogResult.DeleteFitDefinition

            ' Any other result, such as closing the window, is treated like Cancel.
            Case Else
                Return FitDefinitionDialogResult.Cancel
        End Select
    End Function
#End Region

    Private Sub m_View_DeleteFit() Handles m_View.DeleteFit
        ' Assigning DialogResult ends the modal loop; DisplayDialog maps Abort to
        ' DeleteFitDefinition.
        Me.Form.DialogResult = Windows.Forms.DialogResult.Abort
    End Sub

    Private Sub m_View_DisplayExcelRangeSelector(ByVal p_Args As ExcelRangeSelectorEventArgs) _
    Handles m_View.DisplayExcelRangeSelector

        MyBase.CloseTemporarilyToDisplayRangeSelector(p_Args)
    End Sub

    Private Sub m_View_SetAsDefaults() Handles m_View.SetAsDefaults
        Try
            ' Keeps the current DataSource and BatchFit but receives the view state in a fresh
            ' object, so saving defaults never alters the definition being edited.
            Dim l_FitDefinition = New FitDefinition(g_Context, m_FitDefinition.DataSource, Nothing,
                                                    Nothing, m_FitDefinition.BatchFit, True)

            m_View.GetDialogState(l_FitDefinition, True)

            l_FitDefinition.SaveAsDefaults()
        Catch ex As Exception
            g_Context.DisplayAppException(ex, "Unable to set fitting defaults.", False)
        End Try
    End Sub

    Private Sub m_View_ResetToDefaults() Handles m_View.ResetToDefaults
        Try
            ' Builds a definition with no data source, loads it into the view, and then saves it
            ' as defaults too. Reset therefore also overwrites the stored defaults.
            Dim l_FitDefinition = New FitDefinition(g_Context, Nothing, Nothing,
                                                    Nothing, m_FitDefinition.BatchFit, False)

            m_View.SetDialogState(l_FitDefinition, True)

            l_FitDefinition.SaveAsDefaults()
        Catch ex As Exception
            g_Context.DisplayAppException(ex, "Unable to reset to defaults.", False)
        End Try
    End Sub

    Friend Enum FitDefinitionDialogResult
        DeleteFitDefinition
        PerformFit
        Cancel
        ValidationFailedBeforeDisplaying
    End Enum
End Class

#End Region
