Imports Galvator.Risk.Main
Imports Galvator.Risk.MainUI
Imports Galvator.Risk.ModelUI
Imports Galvator.DT.XLUtil
Imports Galvator.DT.CoreUI

''' <summary>
''' The <see cref="DialogController"/> for the <see cref="FitManagerDialog"/>.
''' </summary>
''' <remarks></remarks>
Partial Class FitManagerDialogController
    Inherits DialogController

    ''' <summary>
    ''' Holds the result of the dialog.  If it's <see cref="DialogResult.CreateNewFit"/> or <see cref="DialogResult.GotoExistingFit"/>, then the
    ''' caller of this dialog needs to perform the specified action.
    ''' </summary>
    ''' <remarks></remarks>
    Private m_DialogResult As DialogResult

    ''' <summary>
    ''' Holds whether to create a batch fit instead of a single fit.
    ''' </summary>
    ''' <remarks></remarks>
    Private m_CreateBatchFit As Boolean
    ' The fit chosen for the action that runs after the dialog closes (go to an existing fit).
    Private m_ActionFitDefinition As FitDefinition

    ''' <summary>
    ''' Holds the <see cref="IFitManagerDialog"/> view assigned to this controller.
    ''' </summary>
    Private WithEvents m_View As IFitManagerDialog

#Region "Constructor"

    ''' <summary>
    ''' Constructor.
    ''' </summary>
    ''' <param name="p_Dialog"></param>
    ''' <remarks></remarks>
    Private Sub New(ByVal p_Dialog As FitManagerDialog)

        ' call the base class with the associated dialog type
        MyBase.New(p_Dialog)

        ' save the view
        m_View = p_Dialog

    End Sub

#End Region

#Region "Display"

    ''' <summary>
    ''' Instructs the controller to display the <see cref="FitManagerDialog"/>.
    ''' </summary>
    ''' <remarks></remarks>
    Public Shared Function Display() As DialogResult

        ' DisplayDialog acts on the chosen fit after the modal dialog closes but inside this
        ' Using block, so that work runs before disposal.
        Using Form As New FitManagerDialog(g_Context)

            ' wrap the view with the controller and have it invoke the view on our behalf
            Dim _Controller As New FitManagerDialogController(Form)
            Return _Controller.DisplayDialog()

        End Using

    End Function

    ''' <summary>
    ''' Displays the <see cref="FitManagerDialog"/> view to the user.
    ''' </summary>
    ''' <remarks></remarks>
    Private Function DisplayDialog() As DialogResult

        ' The fit list is filled from every known workbook before showing, and again after
        ' each delete.
        UpdateDialog()

        g_Context.Telemetry.RecordEvent_FitManager_Display()
        ' Cancel overrides whatever a handler stored. The GotoFit and CreateNewFit handlers
        ' set the result before closing with OK, so those paths keep their value.
        If g_Context.DisplayModalDialog(Me, Nothing, Nothing) = Windows.Forms.DialogResult.Cancel Then
            m_DialogResult = DialogResult.Close
        End If

        ' Functions with this dialog as host use the dialog result to act on a fit.
        Select Case m_DialogResult

            Case DialogResult.GotoExistingFit
                ' The existing fit stored by the GotoFit handler is run interactively with
                ' False.
                DistributionFitting.PerformFitInteractively(m_ActionFitDefinition, False, Nothing)

            Case DialogResult.CreateNewFit
                ' A1 is selected only when the active sheet is a worksheet; other sheet types
                ' keep their current selection.
                Dim _ActiveWS = TryCast(g_ExcelApplication.ActiveWorkbook.ActiveSheet, Microsoft.Office.Interop.Excel.Worksheet)
                If _ActiveWS IsNot Nothing Then XLRange.SetAsSelection(_ActiveWS.Range("A1"), False)

                ' Set up a callback to perform the fit on the selected range.
                Dim _PerformFitFromRange =
                    Sub(p_Range As Microsoft.Office.Interop.Excel.Range)

                        ' A Nothing range creates no fit.
                        If Not p_Range Is Nothing Then
                            Dim _Range As Microsoft.Office.Interop.Excel.Range = p_Range
                            ' The fit belongs to the workbook of the selected range, which may
                            ' differ from the active workbook.
                            Dim _SelectedWS As Microsoft.Office.Interop.Excel.Workbook = XLRange.ParentWorkbook(_Range)

                            ' Run the fit on a new fit definition for the selected range.
                            Dim _FitDefinition As New FitDefinition(DirectCast(g_Context, RiskContext), m_CreateBatchFit, _SelectedWS, _Range, False)
                            ' A new definition is run with True, unlike the existing-fit path.
                            ' m_CreateBatchFit is read when the callback runs.
                            DistributionFitting.PerformFitInteractively(_FitDefinition, True, Nothing)
                        End If
                    End Sub

                ' go display a dialog
                Call New ExcelRangeSelectorEventArgs(g_Context, _PerformFitFromRange, "", "", Nothing, Nothing).Invoke()

            ' Close needs no action, and the result is returned unchanged.
            Case DialogResult.Close

            Case Else
                ' A value outside the enum throws before anything is returned.
                Throw New ArgumentOutOfRangeException("DialogResult")

        End Select

        Return m_DialogResult

    End Function

    ''' <summary>
    ''' Configures the dialog.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub UpdateDialog()

        ' Configure the dialog's list of fits.
        m_View.ConfigureFits(g_Context.KnownWorkbooks.GetAllFitDefinitions())

    End Sub


    ''' <summary>
    ''' Selected a particular fit.
    ''' We select the fit range in the workbook.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub m_View_SelectedFitChanged() Handles m_View.SelectedFitChanged

        ' Any exception from reading or selecting the range is swallowed. A deleted range
        ' location is the expected cause.
        Try
            Dim _DataRange = m_View.SelectedFit.DataRange
            Dim _App = g_Context.ExcelApplication
            Dim _ActiveWorkbook = _App.ActiveWorkbook
            Dim _TSWorkbook = XLRange.ParentWorkbook(_DataRange)

            ' If the fit is in a different workbook and we can switch active workbooks via excel apis, 
            '  we do that. Otherwise we need to set the range and make the dialog modal again.
            Dim _CanSwitchWBs As Boolean = XLApplication.VersionNaive(_App) >= XLMajorVersion.Excel2013
            ' The selection is deferred through CloseTemporarily only on Excel 2013 or later
            ' and only when the fit's workbook is not the active one. Otherwise the range is
            ' selected directly with the dialog open.
            If _CanSwitchWBs AndAlso _ActiveWorkbook IsNot _TSWorkbook Then
                ' The fit is not in the active workbook eiher because we aren't on the fit's sheet
                ' or the fit is in  a different workbook.
                CloseTemporarily(Sub()
                                     XLRange.SetAsSelection(_DataRange, False)
                                 End Sub)
            Else
                'The fit is in the active workbook. set this as the selection and display the new state.
                XLRange.SetAsSelection(_DataRange, False)
            End If
        Catch ex As Exception
            ' Normal behavior to throw an exception when the range location has been deleted.
        End Try

    End Sub

    ''' <summary>
    ''' Selected create new fit.
    ''' Analysis Tools - We prepare to perform an interactive fit and close the dialog 
    ''' before the actual interactive fit dialog will show.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub m_View_CreateNewFit(ByVal p_BatchFit As Boolean) Handles m_View.CreateNewFit

        ' The result and batch flag are stored before Close, because DisplayDialog reads them
        ' after the modal call returns OK.
        m_DialogResult = DialogResult.CreateNewFit
        m_CreateBatchFit = p_BatchFit
        Me.Close(Windows.Forms.DialogResult.OK)

    End Sub

    ''' <summary>
    ''' Occurs when the user presses the Delete button.
    ''' </summary>
    ''' <param name="p_FitDefinition">The existing <see cref="FitDefinition"/> that the user is requesting to delete.</param>
    ''' <remarks></remarks>
    Private Sub m_View_DeleteFit(ByVal p_FitDefinition As FitDefinition) Handles m_View.DeleteFit

        Try
            ' The delete goes through the fit's own workbook. If it throws, the message is
            ' shown and the list is not repopulated.
            g_Context.KnownWorkbook(p_FitDefinition.ExcelWorkbook).FitDefinitionDelete(p_FitDefinition)

            ' Repopulate the list of fits again.
            UpdateDialog()

        Catch _E As Exception
            CType(g_Context, WinFormsProductContext).DisplayAppException(_E, "Unable to delete fit.", False)
        End Try

    End Sub

    ''' <summary>
    ''' Occurs when the user presses the Goto button.
    ''' </summary>
    ''' <param name="p_FitDefinition">The existing <see cref="FitDefinition"/> that the user is requesting to goto.</param>
    ''' <remarks></remarks>
    Private Sub m_View_GotoFit(ByVal p_FitDefinition As FitDefinition) Handles m_View.GotoFit

        ' The fit is stored before Close so that DisplayDialog can run it after the modal call
        ' returns.
        m_DialogResult = DialogResult.GotoExistingFit
        m_ActionFitDefinition = p_FitDefinition
        Me.Close(Windows.Forms.DialogResult.OK)

    End Sub

    ''' <summary>
    ''' The result we are sending back to the dialog's host.
    ''' </summary>
    ''' <remarks></remarks>
    Enum DialogResult

        ''' <summary>
        ''' The user wants to create a new fit definition.
        ''' </summary>
        ''' <remarks></remarks>
        CreateNewFit
        ''' <summary>
        ''' The user wants to goto an existing fit definition.
        ''' </summary>
        ''' <remarks></remarks>
        GotoExistingFit
        ''' <summary>
        ''' The user has closed the dialog.
        ''' </summary>
        ''' <remarks></remarks>
        Close

    End Enum

#End Region

End Class
