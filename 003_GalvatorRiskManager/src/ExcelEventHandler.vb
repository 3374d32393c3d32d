' Relays events from the host Excel application to the RISK add-in's global objects, first
' filtering out add-ins, the add-in workbook, hidden workbooks and the startup workbook. Listening
' starts when Enabled is set to True, which binds the WithEvents field to the global Excel
' application; setting it to False clears the field, so no handler runs. Opened workbooks are
' either processed at once or handed to a deferred command when the interface is in blocking mode,
' and WorkbookActivate picks up workbooks that were skipped earlier. Save, close, sheet and
' selection events are forwarded to the interface, optimizer, SRA and cell-colouring components.
' Alt+Left and Alt+Right are bound through Excel's OnKey to macros in the add-in workbook, while
' NavigationKeyPressed invokes the stored delegate.
Imports Microsoft.Office.Interop

Imports Galvator.Risk.Main
Imports Galvator.Risk.Manager.DisplaySupport
Imports Galvator.Risk.SRA
Imports Galvator.DT.XLUtil
Imports Galvator.DT.Core
Imports Galvator.DT.Licensing
Imports Galvator.DT.DataViewer
Imports Galvator.DT.ParseExcelFormula

'///<summary>
'/// This class captures Excel events needed by RISK during runtime.
'///</summary>
Friend Class ExcelEventHandler : Implements IDisposable
    ''' <summary>
    ''' Signature of the callback held in NavigationKeyPressedHandler; NavigationKeyPressed passes
    ''' its p_Backwards argument into the parameter named p_ShiftDown.
    ''' </summary>
    Public Delegate Sub NavigationKeyEventHandler(ByVal p_ShiftDown As Boolean)

    ''' <summary>
    ''' Backing value for Enabled, also read by the NavigationKeyPressedHandler setter so the keys
    ''' are only bound while listening is on.
    ''' </summary>
    Private m_Enabled As Boolean = False

    ''' <summary>
    ''' Because the field is declared WithEvents, assigning the Excel application attaches every
    ''' Handles method in this class, and assigning Nothing detaches them all at once.
    ''' </summary>
    Private WithEvents m_EventCatcher As Excel.Application = Nothing
    Private m_NavigationKeyPressed As NavigationKeyEventHandler = Nothing
    ''' <summary>
    ''' Starts disabled, so no events arrive until Enabled is set to True.
    ''' </summary>
    Public Sub New()
        m_Enabled = False
        Globals.g_DebugLog.WriteText("ExcelEventHandler created", False)
    End Sub

    Private m_DisposedValue As Boolean
    ''' <summary>
    ''' The disposing flag is not consulted; both paths release the event source and the delegate,
    ''' which detaches all handlers.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If (Not m_DisposedValue) Then
            m_EventCatcher = Nothing
            m_NavigationKeyPressed = Nothing
        End If
        ' Set unconditionally, so a repeated Dispose call finds the flag already set and does
        ' nothing further.
        m_DisposedValue = True
    End Sub
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
    End Sub

    ' Setting this flag to true will turn the listening on.
    ' Setting this flag to false will detach the handlers.
    Public Property Enabled() As Boolean
        Get
            Return m_Enabled
        End Get
        Set(ByVal value As Boolean)
            ' m_Enabled must be updated before the handler is reassigned below, because that
            ' setter reads m_Enabled to decide whether to bind or clear the keys.
            m_Enabled = value

            If (m_Enabled) Then
                ' Set global event sinks.
                m_EventCatcher = Globals.g_ExcelApplication
            Else
                ' Remove global event sinks.
                m_EventCatcher = Nothing
            End If

            ' Reassigning the same delegate reruns the setter's OnKey logic: keys are bound when
            ' enabled and a delegate exists, and cleared otherwise.
            NavigationKeyPressedHandler = m_NavigationKeyPressed
        End Set
    End Property

    Private Sub NewWorkbook(ByVal wb As Excel.Workbook) Handles m_EventCatcher.NewWorkbook
        Try
            Globals.g_DebugLog.WriteText("** EVENT - NewWorkbook: " & wb.Name, True)
            Globals.g_Application.UpdateKnownWorkbooks(False, False)

            ' In blocking mode, processing is deferred to a named asynchronous command keyed by
            ' workbook name; in any other mode this handler only refreshes the known list.
            If (Globals.g_ExcelInterface.UIMode = InterfaceMode.Blocking) Then
                ' Call to defer processing.
                Command.ScheduleAsynCommand("RiskCommand_DeferredProcessOpenWorkbook", wb.Name)
            End If
        Catch ex As Exception
            Globals.g_DebugLog.WriteText("Event Exception = " & ex.Message, False)
        Finally
            ' Runs on every exit path, including exceptions, to close the log indent opened by the
            ' first WriteText call.
            Globals.g_DebugLog.WriteCloseIndent()
        End Try
    End Sub

    Private Sub WorkbookOpen(ByVal wb As Excel.Workbook) Handles m_EventCatcher.WorkbookOpen
        Try
            ' The following sleep seems to avoid the occasional issue
            ' opening workbooks with Excel 2007 and RISK where a workbook
            ' is left open but is empty of sheets (and RISK dialogs pop up
            ' with errors)
            System.Threading.Thread.Sleep(25)
            Globals.g_DebugLog.WriteText("** EVENT - WorkbookOpen: " & wb.Name, True)

            ' Each guard below exits early: filtered workbooks, workbooks with a blank path, ones
            ' where property access would mark them modified, and ones already known.
            ' WorkbookActivate later handles workbooks that are still unknown.
            If Not CanProcessWorkbookEvent(wb) Then
                Exit Sub
            End If

            If wb.Path = "" Then
                Globals.g_DebugLog.WriteText("Workbook path is blank.  Cannot process event.", False)
                Exit Sub
            End If

            ' Checked before anything reads further from the workbook, so that handling the event
            ' does not leave it flagged as modified.
            If (XLWorkbook.CheckIfPropertyAccessMarksWorkbookModified(wb, Globals.g_Context)) Then
                Globals.g_DebugLog.WriteText("Bug 7587 applies.  Cannot process event.", False)
                Exit Sub
            End If

            ' Keeps a workbook from being processed twice, for example after WorkbookActivate has
            ' already handled it.
            If (Globals.g_Context.KnownWorkbooks.Contains(wb)) Then
                Globals.g_DebugLog.WriteText("Workbook already known.", False)
                Exit Sub
            End If

            Globals.g_Application.UpdateKnownWorkbooks(False, False)

            ' IntPtr.Zero supplies no particular target window, unlike WindowDeactivate, which
            ' passes the second window's handle.
            Globals.g_Context.ReparentModelessWindowsIfAppropriate(False, IntPtr.Zero)

            If (Globals.g_ExcelInterface.UIMode = InterfaceMode.Blocking) Then
                ' Call to defer processing.
                Command.ScheduleAsynCommand("RiskCommand_DeferredProcessOpenWorkbook", wb.Name)
            Else
                ' Process the workbook event immediately.
                Globals.g_Application.ProcessOpenedWorkbook(wb)
            End If
        Catch ex As Exception
            ' The message shown to the user is built from a localized resource string containing
            ' the product name and the workbook name.
            Globals.g_Context.DisplayAppException(ex, Globals.g_Context.ResourceString(LocalizedStringCategory.String, "Manager_Message_ErrorOpeningWorkbook", Globals.g_Context.ProductName, wb.Name), False)
            Globals.g_DebugLog.WriteText("Event Exception = " & ex.Message, False)

        Finally
            Globals.g_DebugLog.WriteCloseIndent()
        End Try
    End Sub

    '/// <summary>
    '/// We are only interested in Activate event if the blocking flag has been
    '/// recently set, and hence a deferred process event was previously ignored.
    '/// </summary>
    '/// <param name="wb"></param>
    '/// <remarks></remarks>
    Private Sub WorkbookActivate(ByVal wb As Excel.Workbook) Handles m_EventCatcher.WorkbookActivate
        Try
            Globals.g_DebugLog.WriteText("** EVENT - WorkbookActivate: " & wb.Name, True)

            ' An unknown workbook is treated as an open event that was skipped or deferred and is
            ' processed here. A known workbook only has its list and interface state refreshed.
            If Not Globals.g_Context.KnownWorkbooks.Contains(wb) Then
                ' This is a newly opened workbook for which we need to
                ' check whether we are interested in it.
                If Not CanProcessWorkbookEvent(wb) Then
                    Exit Sub
                ElseIf (wb.Path = "") Then
                    Globals.g_DebugLog.WriteText("Workbook path is blank.  STILL can't process event.", False)
                    Exit Sub
                End If

                Globals.g_DebugLog.WriteText("Deferred Workbook Open Event.", False)

                ' Must perform the deferred processing from the ProcessOpenWorkbook event
                Globals.g_Application.UpdateKnownWorkbooks(True, False)
                Globals.g_Application.ProcessOpenedWorkbook(wb)
            Else
                ' Dialogs may have been made Modeless - so deactivate them
                Globals.g_Application.UpdateKnownWorkbooks(False, True)
                Globals.g_ExcelInterface.Update(False, True, False)
            End If

            Globals.g_Context.ReparentModelessWindowsIfAppropriate(False, IntPtr.Zero)

            ' The filter is checked again because a known workbook can still fail it, for example
            ' when its first window is hidden. Only workbooks that pass have the selection
            ' refreshed.
            If CanProcessWorkbookEvent(wb) Then
                Globals.g_ExcelInterface.ProcessSelectionChange(Globals.g_ExcelApplication.ActiveCell)
            End If
        Catch ex As Exception
            Globals.g_DebugLog.WriteText("Event Exception = " & ex.Message, False)

        Finally
            Globals.g_DebugLog.WriteCloseIndent()
        End Try
    End Sub

    Private Sub WorkbookBeforeClose(ByVal wb As Excel.Workbook, ByRef Cancel As Boolean) Handles m_EventCatcher.WorkbookBeforeClose
        Try
            Globals.g_DebugLog.WriteText("** EVENT - WorkbookBeforeClose: " & wb.Name, True)

            ' Stop all browsing to ensure that we won't display results of a workbook which
            ' is about to be closed.
            Globals.g_ExcelInterface.StopBrowsingResults(False)

            ' Closing the add-in workbook itself is treated as product shutdown: the list is
            ' refreshed and the workbooks still open are processed.
            If (wb Is Globals.g_Context.AddinWorkbook) Then
                Globals.g_Application.UpdateKnownWorkbooks(True, False)
                Globals.g_Application.ProcessWorkbooksOpenAtProductShutdown()
            End If

            ' Cancel is passed ByRef so the optimizer can veto the close. The null-conditional
            ' call skips this when no optimizer exists.
            Globals.g_RISKOptimizer?.HandleWorkbookBeforeCloseEvent(wb, Cancel)

            If SRAMain.IsSRAWorkbook(wb) Then
                If Not IsNothing(Globals.g_SRAMain) Then
                    Globals.g_SRAMain.HandleCloseWorkbook(wb)
                End If
            End If

        Catch ex As Exception
            Globals.g_DebugLog.WriteText("Event Exception = " & ex.Message, False)

        Finally
            Globals.g_DebugLog.WriteCloseIndent()
        End Try
    End Sub

    Private Sub WorkbookBeforeSave(ByVal Wb As Excel.Workbook, ByVal SaveAsUI As Boolean, ByRef Cancel As Boolean) Handles m_EventCatcher.WorkbookBeforeSave
        ' Declared outside the Try so the Finally block can restore the interface state on every
        ' exit path.
        Dim l_IState As InterfaceState = Nothing

        Try
            Globals.g_DebugLog.WriteText("** EVENT - WorkbookBeforeSave: " & Wb.Name, True)

            ' Starts as not cancelled; only an OperationCanceledException below sets it to True.
            Cancel = False
            If Not CanProcessWorkbookEvent(Wb) Then Exit Sub

            ' Add to end of WorkbookBeforeSave.
            l_IState = XLApplication.SetInterfaceState(Wb.Application, "", False, False, False, True, False, False)

            ' Probe: the add-in workbook's first sheet is renamed and the name read back. If the
            ' rename did not take effect, the workbook cannot be changed and the handler exits.
            ' For example, a sheet named Data becomes _RISKTEMP_, l_Allowed is True, and the name
            ' goes back to Data.
            Dim l_FirstSheet As Excel.Worksheet = CType(Manager.Globals.g_Context.AddinWorkbook.Worksheets(1), Excel.Worksheet)
            Dim l_OldName As String = l_FirstSheet.Name

            l_FirstSheet.Name = "_RISKTEMP_"

            ' Are changes to the shadow state allowed?
            Dim l_Allowed As Boolean = (l_FirstSheet.Name = "_RISKTEMP_")

            ' Put the name back the way it was.
            l_FirstSheet.Name = l_OldName

            ' Are shadow state changes disallowed?
            If Not l_Allowed Then
                ' Yes --> get outta Dodge — nothing to save, here.
                Globals.g_DebugLog.WriteText("Issue #2373 in effect --> Event aborted.", False)
                ' Exiting here still runs the Finally block, so the interface state set above is
                ' restored.
                Exit Sub
            End If

            ' Save additional workbook information here.
            Globals.g_Application.WriteWorkbookInformation(Wb)

            ' 'Save user color formatting preferences here if have
            ' any changes to be saved.

            If Globals.g_ExcelInterface?.UIMode = InterfaceMode.StandardOperation Then
                ' Colour preferences are saved only in standard operation mode; the
                ' null-conditional yields no match when no interface exists.
                Globals.g_ExcelInterface.ColorCellsManager.HandleBeforeSaveEvent(Wb)
            End If
        Catch op As OperationCanceledException
            ' Any step that throws OperationCanceledException cancels the save. Other exceptions
            ' are shown to the user, but Cancel stays False and the save goes ahead.
            Cancel = True
        Catch ex As Exception
            Globals.g_DebugLog.WriteText("Event Error = " & ex.Message, False)
            Globals.g_Context.DisplayAppException(ex)
        Finally
            ' reset interface states
            If l_IState IsNot Nothing Then
                l_IState.Restore(Wb.Application)
                l_IState = Nothing
            End If

            Globals.g_DebugLog.WriteCloseIndent()
        End Try
    End Sub

    Private Sub WorkbookAfterSave(ByVal Wb As Excel.Workbook, ByVal Success As Boolean) Handles m_EventCatcher.WorkbookAfterSave
        Try
            Globals.g_DebugLog.WriteText("** EVENT - WorkbookAfterSave: " & Wb.Name, True)

            ' A failed save records nothing, and filtered workbooks are skipped as in the other
            ' handlers.
            If Not Success Then Exit Sub
            If Not CanProcessWorkbookEvent(Wb) Then Exit Sub

            ' The Nothing check covers a workbook that has no RiskWorkbook entry in the known
            ' list.
            Dim wr As RiskWorkbook = Globals.g_Context.KnownWorkbooks.Item(Wb)
            ' check to see if this workbook has simulation results
            If wr IsNot Nothing Then
                If wr.HasSimulationResults = True Then
                    ' update the recently ran files
                    Globals.g_Context.RecentlyRunWorkbooks.AddWorkbook(Wb)
                    Globals.g_Context.RecentlyRunWorkbooks.PersistToRegistry()
                End If
            End If
        Catch ex As Exception
            Globals.g_DebugLog.WriteText("Event Exception = " & ex.Message, False)

        Finally
            Globals.g_DebugLog.WriteCloseIndent()
        End Try
    End Sub

    Private Sub WindowActivate(ByVal wb As Excel.Workbook, ByVal Wn As Excel.Window) Handles m_EventCatcher.WindowActivate
        Try
            Globals.g_DebugLog.WriteText("** EVENT - Window Activate: " & wb.Name, True)

            ' Dialogs may have been made Modeless - so deactivate them
            Globals.g_Application.UpdateKnownWorkbooks(False, False)

        Catch ex As Exception
            Globals.g_DebugLog.WriteText("Event Exception = " & ex.Message, False)

        Finally
            Globals.g_DebugLog.WriteCloseIndent()
        End Try
    End Sub
    '/// <summary>
    '/// If two windows are open in Excel 2013 or newer, move modeless windows to the correct screen.
    '/// </summary>
    '/// <param name="wb"></param>
    '/// <param name="Wn"></param>
    '/// <remarks></remarks>
    Private Sub WindowDeactivate(ByVal wb As Excel.Workbook, ByVal Wn As Excel.Window) Handles m_EventCatcher.WindowDeactivate
        Try
            Globals.g_DebugLog.WriteText("** EVENT: Window Deactivate - " & wb.Name, True)

            ' Only do this for multi-window excel 2013 or newer
            If (Globals.g_Context.ExcelMajorVersion >= 15) Then
                ' Excel's Windows collection is 1-based, so index 2 is the second window, and its
                ' Hwnd becomes the reparenting target. With a single window nothing is moved.
                If (Globals.g_ExcelApplication.Windows.Count >= 2) Then
                    Globals.g_Context.ReparentModelessWindowsIfAppropriate(False, New IntPtr(Globals.g_ExcelApplication.Windows(2).Hwnd))
                End If
            End If

        Catch ex As Exception
            Globals.g_DebugLog.WriteText("Event Exception = " & ex.Message, False)

        Finally
            Globals.g_DebugLog.WriteCloseIndent()
        End Try
    End Sub

    ''' <summary>
    ''' Cancel is never changed, so Excel still shows its context menu after the add-in's menu has
    ''' been prepared.
    ''' </summary>
    Private Sub SheetBeforeRightClick(ByVal Sh As Object, ByVal Target As Excel.Range, ByRef Cancel As Boolean) Handles m_EventCatcher.SheetBeforeRightClick
        Try
            Globals.g_DebugLog.WriteText("** EVENT - BeforeRightClick: " & Target.Address(, , Excel.XlReferenceStyle.xlA1, True), True)

            ' Display context menu - let selection be properly updated
            If Globals.g_ExcelInterface.ContextMenu IsNot Nothing Then
                Globals.g_ExcelInterface.ContextMenu.PrepareForDisplay()
            End If

        Catch ex As Exception
            Globals.g_DebugLog.WriteText("Event Exception = " & ex.Message, False)

        Finally
            Globals.g_DebugLog.WriteCloseIndent()
        End Try
    End Sub

    Private Sub SheetActivate(ByVal Sh As Object) Handles m_EventCatcher.SheetActivate
        Try
            Globals.g_DebugLog.WriteText("** EVENT - SheetActivate", True)
            ' Non-worksheet sheets, such as chart sheets, have no parent workbook lookup here and
            ' are ignored.
            If Not (TypeOf Sh Is Excel.Worksheet) Then
                Exit Sub
            End If
            Dim wb As Excel.Workbook = XLWorksheet.ParentWorkbook(CType(Sh, Excel.Worksheet))
            If Not CanProcessWorkbookEvent(wb) Then
                Exit Sub
            End If
            ' The active cell stands in for the selection, since this event supplies no range.
            Globals.g_ExcelInterface.ProcessSelectionChange(Globals.g_ExcelApplication.ActiveCell)
        Catch ex As Exception
            Globals.g_DebugLog.WriteText("Event Exception = " & ex.Message, False)

        Finally
            Globals.g_DebugLog.WriteCloseIndent()
        End Try
    End Sub

    Private Sub SheetSelectionChange(ByVal Sh As Object, ByVal target As Excel.Range) _
                                        Handles m_EventCatcher.SheetSelectionChange
        Try
            ' Continues only in Disabled or StandardOperation mode. In Blocking mode, for example,
            ' both inequalities are True, so the handler exits before logging.
            If (Globals.g_ExcelInterface.UIMode <> InterfaceMode.Disabled) And
              (Globals.g_ExcelInterface.UIMode <> InterfaceMode.StandardOperation) Then
                Exit Sub
            End If

            Globals.g_DebugLog.WriteText("** EVENT - SheetSelectionChange: " & target.Address(, , Excel.XlReferenceStyle.xlA1, True), True)
            If Not (TypeOf Sh Is Excel.Worksheet) Then Exit Sub

            Dim wb As Excel.Workbook = XLWorksheet.ParentWorkbook(CType(Sh, Excel.Worksheet))
            If Not CanProcessWorkbookEvent(wb) Then Exit Sub

            Globals.g_ExcelInterface.ProcessSelectionChange(target)

        Catch ex As Exception
            Globals.g_DebugLog.WriteText("Event Exception = " & ex.Message, False)

        Finally
            Globals.g_DebugLog.WriteCloseIndent()
        End Try
    End Sub

    Private Sub m_ExcelApplication_SheetChange(ByVal Sh As Object, ByVal Source As Excel.Range) Handles m_EventCatcher.SheetChange
        Try
            Globals.g_DebugLog.WriteText("** EVENT - SheetChange", True)

            ' Only interested in workbooks that have been opened with RISK
            If Not (TypeOf Sh Is Excel.Worksheet) Then Exit Sub
            Dim wb As Excel.Workbook = XLWorksheet.ParentWorkbook(CType(Sh, Excel.Worksheet))
            If Not CanProcessWorkbookEvent(wb) Then Exit Sub

            'Process cell formatting if necessary
            If Globals.g_Context.Preferences.CellFormatting.Enabled AndAlso
              Globals.g_ExcelInterface.ColorCellsManager IsNot Nothing Then
                Globals.g_ExcelInterface.ColorCellsManager.HandleWorksheetChange(Source)
            End If

            Globals.g_ExcelInterface.ProcessCellChange(Source)

        Catch ex As Exception
            Globals.g_DebugLog.WriteText("Event Exception = " & ex.Message, False)

        Finally
            Globals.g_DebugLog.WriteCloseIndent()
        End Try
    End Sub

    ''' <summary>
    ''' ElseIf stops at the first match: add-ins, the add-in workbook, workbooks whose first window
    ''' is hidden, and the named startup workbook are rejected. Every other workbook returns True.
    ''' </summary>
    Private Function CanProcessWorkbookEvent(ByVal p_Workbook As Excel.Workbook) As Boolean
        If p_Workbook.IsAddin Then
            Return False
        ElseIf p_Workbook Is Globals.g_Context.AddinWorkbook Then
            Return False
        ElseIf p_Workbook.Windows(1).Visible = False Then
            Return False
        ElseIf p_Workbook.Name = "RiskTempStartup.xls" Then
            Return False
        End If
        Return True
    End Function

#Region "Application Events"
    Private Sub m_ExcelApplication_AfterCalculate() Handles m_EventCatcher.AfterCalculate
        Globals.g_DebugLog.WriteText("** EVENT - AfterCalculate", False)

        ' No Try block here; the null-conditional skips the Gantt update when no SRA instance
        ' exists.
        Globals.g_SRAMain?.UpdateGanttWindows()
    End Sub

    Public Property NavigationKeyPressedHandler() As NavigationKeyEventHandler
        Get
            Return m_NavigationKeyPressed
        End Get
        Set(ByVal value As NavigationKeyEventHandler)
            m_NavigationKeyPressed = value

            Try
                ' In OnKey syntax % means Alt, and the second argument names a macro as
                ' workbook!macro in the add-in workbook. Calling OnKey with only the key restores
                ' Excel's default behaviour. Any exception from these calls is swallowed, so
                ' assigning the handler never throws.
                If (m_NavigationKeyPressed IsNot Nothing) AndAlso m_Enabled Then
                    Globals.g_ExcelApplication.OnKey("%{RIGHT}", Globals.g_Context.AddinWorkbook.Name & "!RiskEvent_ForwardNavigationKeyPressed")
                    Globals.g_ExcelApplication.OnKey("%{LEFT}", Globals.g_Context.AddinWorkbook.Name & "!RiskEvent_BackwardNavigationKeyPressed")
                Else
                    Globals.g_ExcelApplication.OnKey("%{LEFT}")
                    Globals.g_ExcelApplication.OnKey("%{RIGHT}")
                End If
            Catch ex As Exception
            End Try
        End Set
    End Property

    Public Sub NavigationKeyPressed(ByVal p_Backwards As Boolean)
        ' Invokes the stored delegate directly with the direction flag.
        m_NavigationKeyPressed(p_Backwards)
    End Sub
#End Region

End Class
