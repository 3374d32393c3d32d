' Shared helpers for the progress and watcher windows. They compute the default placement of a
' form relative to the host window's screen, and turn numeric or enum values into localized
' display text through the global product context or a supplied one.
Imports Galvator.DT.Core
Imports Galvator.Risk.Main

Module Utilities

    ''' <summary>
    ''' Lifts the working area's bottom-left corner by the form height, so the form sits just above
    ''' the bottom edge of the screen showing p_ExcelHwnd.
    ''' </summary>
    Public Function DefaultFormLocation(ByVal p_ExcelHwnd As IntPtr, _
                                        ByVal p_FormHeight As Integer) As Point
        Dim l_WorkingArea As Rectangle = System.Windows.Forms.Screen.FromHandle(p_ExcelHwnd).WorkingArea
        Return New Point(l_WorkingArea.Left, l_WorkingArea.Bottom - p_FormHeight)
    End Function

    Public Function ConstraintSolver_ObjFuncValToDisplayString(ByVal p_Value As Double, _
                                                               ByVal p_AsAPhrase As Boolean) As String

        Dim l_StringServer As New StringServer(LocalizedStringCategory.Main, "", g_ProductContext.Language)

        ' The sentinel -1.001E+300 and both infinities map to the localized not-available text,
        ' the only use of l_StringServer.
        If p_Value = -1.001E+300 Or p_Value >= Double.PositiveInfinity Or p_Value <= Double.NegativeInfinity Then
            Return l_StringServer.ResourceString("ValueNA")
        End If

        ' Truncation is toward zero, so 2.9 shows as 2, and -0.5 becomes -0, which matches Case 0.
        p_Value = Math.Truncate(p_Value)

        ' Only a value of 1 uses the singular phrase; 0 and every other count share the plural
        ' key. With p_AsAPhrase False, just the number text is returned. NaN passes the check
        ' above and falls to Case Else.
        Select Case p_Value

            Case 0
                Return If(p_AsAPhrase, g_ProductContext.ResourceString(LocalizedStringCategory.OptWatcher, _
                                                                       "OptWatcher_Utilities_MultipleConstraintsMet", _
                                                                       CStr(p_Value)), CStr(p_Value))

            Case 1
                Return If(p_AsAPhrase, g_ProductContext.ResourceString(LocalizedStringCategory.OptWatcher, _
                                                                       "OptWatcher_Utilities_OneConstraintMet", _
                                                                       CStr(p_Value)), CStr(p_Value))

            Case Else
                Return If(p_AsAPhrase, g_ProductContext.ResourceString(LocalizedStringCategory.OptWatcher, _
                                                                       "OptWatcher_Utilities_MultipleConstraintsMet", _
                                                                       CStr(p_Value)), CStr(p_Value))

        End Select

    End Function

    ''' <summary>
    ''' Only AllTrials and ProgressSteps have text. Any other value throws
    ''' ArgumentOutOfRangeException, whose parameter name is read by reflection and gives "p_Value".
    ''' </summary>
    Public Function WatcherLogTrialsToDisplayString(ByVal p_Value As WatcherLogTrials, _
                                                    ByVal p_Context As ProductContext) As String
        Select Case p_Value
            Case WatcherLogTrials.AllTrials
                Return p_Context.ResourceString(LocalizedStringCategory.OptWatcher, _
                                                "OptWatcher_Utilities_LogTrials_AllTrials")

            Case WatcherLogTrials.ProgressSteps
                Return p_Context.ResourceString(LocalizedStringCategory.OptWatcher, _
                                                "OptWatcher_Utilities_LogTrials_ProgressSteps")

            Case Else
                Throw New ArgumentOutOfRangeException _
                    (System.Reflection.MethodBase.GetCurrentMethod.GetParameters()(0).Name)
        End Select
    End Function

End Module
