Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Excel
Imports Galvator.DT
Imports Galvator.DT.Core
Imports Galvator.DT.XLUtil
Imports System.Windows.Forms

''' <summary>
''' Class to catch application events.
''' </summary>
Friend Class ExcelEventHandler
    Implements IDisposable

#Region "Member Variables"
    Private m_Enabled As Boolean = False
    ''' <summary>
    ''' Declared WithEvents so the Handles clauses below attach to whatever Excel.Application is
    ''' assigned here. Assigning Nothing detaches every handler at once.
    ''' </summary>
    Private WithEvents m_EventCatcher As Excel.Application = Nothing
    Private m_DisposedValue As Boolean
#End Region
#Region "IDisposable"
#Region " IDisposable Support "
    ' Do not change or add Overridable to these methods.
    ' Put clean-up code in Dispose(ByVal disposing As Boolean).
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' Repeated Dispose calls do nothing. The only cleanup is dropping the application
        ' reference, which unhooks all event handlers.
        If Not Me.m_DisposedValue Then
            m_EventCatcher = Nothing
            m_DisposedValue = True
        End If
    End Sub

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region
#End Region
#Region "Constructors"
    Public Sub New()
        m_Enabled = False
        g_DebugLog.WriteText("ExcelEventHandler created", False)
    End Sub
#End Region
#Region "Public Properties"
    Overloads Property Enabled() As Boolean
        Get
            Return m_Enabled
        End Get
        Set(ByVal value As Boolean)
            m_Enabled = value

            ' Assigning the same application again does not attach the handlers twice, because
            ' a WithEvents assignment removes the handlers from the old value before adding
            ' them to the new one.
            If m_Enabled Then
                m_EventCatcher = g_ExcelApplication
            Else
                m_EventCatcher = Nothing
            End If
        End Set
    End Property
#End Region
#Region "Private Methods"
    Private Sub NewWorkbook(ByVal wb As Excel.Workbook) _
    Handles m_EventCatcher.NewWorkbook

        Try
            g_DebugLog.WriteText("** EVENT - NewWorkbook: " & wb.Name, True)
            g_Application.UpdateKnownWorkbooks(False, False)
        Catch e As Exception
            g_DebugLog.WriteText("Event Exception = " & e.Message, False)
        Finally
            ' Pairs with the indenting WriteText call at the start of the handler, and runs
            ' even when the handler throws.
            g_DebugLog.WriteCloseIndent()
        End Try
    End Sub

    Private Sub WorkbookOpen(ByVal wb As Workbook) _
    Handles m_EventCatcher.WorkbookOpen

        Try
            ' For some reason Workbook open events fire asynchronously and multiple times.
            System.Threading.Thread.Sleep(25)
            g_DebugLog.WriteText("** EVENT - WorkbookOpen: " & wb.Name, True)
            ' Add-ins, the add-in's own workbook, workbooks whose first window is hidden, and
            ' the startup helper workbook are rejected before the path is checked.
            If Not CanProcessWorkbookEvent(wb) Then Return

            ' A workbook without a path is not processed here. WorkbookActivate handles it
            ' later as a deferred open while it is not in KnownWorkbooks.
            If wb.Path = "" Then
                g_DebugLog.WriteText("Workbook path is blank.  Cannot process event.", False)
                Return
            End If

            If XLWorkbook.CheckIfPropertyAccessMarksWorkbookModified(wb, g_Context) Then
                g_DebugLog.WriteText("Bug 7587 applies.  Cannot process event.", False)
                Return
            End If

            ' Because the open event can arrive more than once, a workbook that is already
            ' registered is not processed a second time.
            If g_Context.KnownWorkbooks.Contains(wb) Then
                g_DebugLog.WriteText("Workbook already known.", False)
                Return
            End If

            g_Application.UpdateKnownWorkbooks(False, False)
            g_Application.ProcessOpenedWorkbook(wb)
        Catch e As Exception
            ' Open failures are shown to the user as well as logged. The other handlers only
            ' log.
            g_Context.DisplayAppException(e, _
                g_Context.ResourceString(LocalizedStringCategory.Manager, "Manager_Message_ErrorOpeningWorkbook", g_Context.ProductName, wb.Name, Nothing, Nothing), False)
            g_DebugLog.WriteText("Event Exception = " & e.Message, False)
        Finally
            g_DebugLog.WriteCloseIndent()
        End Try
    End Sub

    Private Sub WorkbookActivate(ByVal wb As Workbook) _
    Handles m_EventCatcher.WorkbookActivate
        ' While switching to Personal = TRUE, it is possible for a Weird
        ' workbook asynch event to be sent immediately before WorkbookDeactive 
        ' to the previous workbook.  However, workbook asynch events are also sent when other 
        ' workbooks are opened. Therefore, use the existence of wb in KnownWorkbooks 
        ' to determine if it should be opened, or be a "weird" event 
        ' that should be ignored.
        ' NOTE: important not to display dialogs at this point - can freeze PC.
        Try
            g_DebugLog.WriteText("** EVENT - WorkbookActivate: " & wb.Name, True)
            ' An unknown workbook is treated as a deferred open. A known one only refreshes
            ' the known list and the interface.
            If Not g_Context.KnownWorkbooks.Contains(wb) Then
                If Not CanProcessWorkbookEvent(wb) Then Return

                If wb.Path = "" Then
                    g_DebugLog.WriteText("Workbook path is blank.  STILL can't process event.", False)
                    Return
                End If

                g_DebugLog.WriteText("Deferred Workbook Open Event.", False)
                g_Application.UpdateKnownWorkbooks(True, False)
                g_Application.ProcessOpenedWorkbook(wb)
            Else
                g_Application.UpdateKnownWorkbooks(False, True)
                ' Skips updating open windows, requests the async ribbon refresh and allows
                ' Excel recalculation.
                g_ExcelInterface.Update(False, True, False)
            End If

        Catch e As Exception
            g_DebugLog.WriteText("Event Exception = " & e.Message, False)
        Finally
            g_DebugLog.WriteCloseIndent()
        End Try
    End Sub

    Private Sub WorkbookBeforeClose(ByVal wb As Workbook, ByRef Cancel As Boolean) _
    Handles m_EventCatcher.WorkbookBeforeClose
        Try
            g_DebugLog.WriteText("** EVENT - WorkbookBeforeClose: " & wb.Name, True)
            ' Only the add-in workbook closing triggers a refresh. Cancel is never set, so
            ' this handler never stops a close.
            If wb Is g_Context.AddinWorkbook Then
                g_Application.UpdateKnownWorkbooks(True, False)
            End If
        Catch e As Exception
            g_DebugLog.WriteText("Event Exception = " & e.Message, False)
        Finally
            g_DebugLog.WriteCloseIndent()
        End Try
    End Sub

    Private Sub WorkbookAfterSave(ByVal Wb As Workbook, ByVal Success As Boolean) _
    Handles m_EventCatcher.WorkbookAfterSave
        Try
            g_DebugLog.WriteText("** EVENT - WorkbookAfterSave: " & Wb.Name, True)

            ' Failed saves are ignored, so the recently-run list only changes after a
            ' successful save.
            If Not Success Then Return
            If Not CanProcessWorkbookEvent(Wb) Then Return

            ' Add to recently run workbooks.
            Dim workbook As Evolver.Main.EvolverWorkbook = g_Context.KnownWorkbooks.Item(Wb)
            ' Item can return Nothing for an unregistered workbook. Only workbooks with
            ' optimization results are added, and the list is written to the registry
            ' immediately.
            If workbook IsNot Nothing AndAlso
               workbook.HasOptimizationResults Then
                g_Context.RecentlyRunWorkbooks.AddWorkbook(Wb)
                g_Context.RecentlyRunWorkbooks.PersistToRegistry()
            End If
        Catch e As Exception
            g_DebugLog.WriteText("Event Exception = " & e.Message, False)
        Finally
            g_DebugLog.WriteCloseIndent()
        End Try
    End Sub

    Private Sub WindowActivate(ByVal wb As Workbook, ByVal Wn As Window) _
    Handles m_EventCatcher.WindowActivate
        Try
            g_DebugLog.WriteText("** EVENT - Window Activate: " & wb.Name, True)
            g_Application.UpdateKnownWorkbooks(False, False)
        Catch e As Exception
            g_DebugLog.WriteText("Event Exception = " & e.Message, False)
        Finally
            g_DebugLog.WriteCloseIndent()
        End Try
    End Sub

    ''' <summary>
    ''' Determines if the specified workbook should be processed by
    ''' WorkbookOpen, WorkbookActivate, or WorkbookAfterSave
    ''' </summary>
    Private Function CanProcessWorkbookEvent(ByVal p_Workbook As Workbook) As Boolean
        ' Checks run in order and the first match rejects the workbook. Only the first
        ' window's visibility is tested.
        If p_Workbook.IsAddin Then
            ' Ignore Addin opening
            CanProcessWorkbookEvent = False
        ElseIf p_Workbook Is g_Context.AddinWorkbook Then
            CanProcessWorkbookEvent = False
        ElseIf Not p_Workbook.Windows.Item(1).Visible Then
            CanProcessWorkbookEvent = False
        ElseIf p_Workbook.Name = "EvolverTempStartup.xls" Then
            CanProcessWorkbookEvent = False
        Else
            CanProcessWorkbookEvent = True
        End If
    End Function
#End Region
End Class
