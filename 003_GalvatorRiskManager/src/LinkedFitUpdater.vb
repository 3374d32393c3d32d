' Re-fits the fit definitions that worksheet cells link to, and rewrites each cell record's
' function text with the new result. The constructor first removes dead fit definitions, then sets
' the error policy: the user is asked when alerts are on, otherwise every category is NoToAll.
' PeformUpdate takes each record through UpdateLinkedFit. That method checks the argument quoting,
' finds the definition by name in the cell's workbook, fits each definition only once through a
' cache, and picks a result by its selector. Failures go to two handlers, which either ask the
' user or apply a remembered to-all answer. The Finally releases the cache, so each instance
' serves one PeformUpdate call.
Imports Galvator.DT.Core
Imports Galvator.DT.CoreUI
Imports Galvator.DT.XLUtil.XLApplication
Imports Galvator.DT.XLUtil.XLRange

Friend Partial Class LinkedFitUpdater
    ''' <summary>
    ''' One linked cell's record. FitName and FitSelector are expected to keep their surrounding
    ''' double quotes. StrippedFunction is both read and rewritten, and RemoveLink is only ever set
    ''' to True here.
    ''' </summary>
    Public Class LinkedFitUpdateInfo
        Public Property CellLocation As Microsoft.Office.Interop.Excel.Range
        Public Property FitName As String
        Public Property FitSelector As String
        Public Property FitExtra As String
        Public Property StrippedFunction As String
        Public Property RemoveLink As Boolean
    End Class

    Private m_UpdateList As IEnumerable(Of LinkedFitUpdateInfo)
    ''' <summary>
    ''' The handlers take these properties ByRef. VB copies a ByRef property argument back after the
    ''' call, so a to-all answer stays in effect for later cells in the same category.
    ''' </summary>
    Private m_ErrorHandlingOptions As LinkedFitErrorHandlingOptions
    ''' <summary>
    ''' Created on the first cache miss and closed before any user query, so it can be shown again
    ''' several times in one pass.
    ''' </summary>
    Private m_ProgressWindow As ISimpleProgressWindow
    Private m_StringServer As StringServer
    ' Fit results per definition for this update; a definition whose fit failed holds Nothing.
    Private m_ResultCache As Dictionary(Of Risk.Main.FitDefinition, Risk.Main.FitResultCollection)

    Public Sub New(p_UpdateList As IEnumerable(Of LinkedFitUpdateInfo))
        Call g_Context.KnownWorkbooks.RemoveDeadFitDefinitions()

        m_UpdateList = p_UpdateList
        m_ResultCache = New Dictionary(Of Risk.Main.FitDefinition, Risk.Main.FitResultCollection)
        m_StringServer = g_Context.CreateStringServer(LocalizedStringCategory.LinkedFit, "Fitting_LinkedFitUpdater")
        m_ErrorHandlingOptions = New LinkedFitErrorHandlingOptions

        ' With alerts off no dialog may appear. Under NoToAll, bad or missing links are kept and
        ' failed fits are rewritten to #REF!.
        If g_Context.DisplayAlerts Then
            m_ErrorHandlingOptions.FitDoesNotExist = LinkedFitErrorHandling.Query
            m_ErrorHandlingOptions.FitFailure = LinkedFitErrorHandling.Query
            m_ErrorHandlingOptions.InvalidFitFormat = LinkedFitErrorHandling.Query
        Else
            m_ErrorHandlingOptions.FitDoesNotExist = LinkedFitErrorHandling.NoToAll
            m_ErrorHandlingOptions.FitFailure = LinkedFitErrorHandling.NoToAll
            m_ErrorHandlingOptions.InvalidFitFormat = LinkedFitErrorHandling.NoToAll
        End If
    End Sub

    ''' <summary>
    ''' If the user cancels, an OperationCanceledException ends the loop and propagates to the
    ''' caller. The Finally still runs, so screen updating is restored and the progress window is
    ''' closed.
    ''' </summary>
    Public Sub PeformUpdate()
        Try
            g_ExcelApplication.ScreenUpdating = False

            ' Update the fits.
            For Each update In m_UpdateList
                Call UpdateLinkedFit(update)
            Next
        Finally
            ' Clean up.
            m_ResultCache = Nothing
            ' Runs after the cache reference is dropped, so the fit results it held can be
            ' collected and finalized before the method returns.
            Call GCUtil.CollectAndRunFinalizers()

            If m_ProgressWindow IsNot Nothing Then
                m_ProgressWindow.Close()
                m_ProgressWindow = Nothing
            End If

            g_ExcelApplication.ScreenUpdating = True
        End Try
    End Sub

    ''' <summary>
    ''' The steps run in order: format check, definition lookup, fit, then result selection. Each
    ''' failure calls a handler and returns, so StrippedFunction gets the new distribution only on
    ''' success.
    ''' </summary>
    Private Sub UpdateLinkedFit(ByRef p_UpdateInfo As LinkedFitUpdateInfo)
        g_DebugLog.WriteText("UpdateLinkFit:", True)
        g_DebugLog.WriteText("Cell = " & p_UpdateInfo.CellLocation.Address(External:=True), False)
        g_DebugLog.WriteText("Function = " & p_UpdateInfo.StrippedFunction, False)

        SetStatusBar(g_ExcelApplication, m_StringServer.ResourceString("UpdatingLink", p_UpdateInfo.CellLocation.Address(External:=True), Nothing, Nothing))

        ' Make sure we have a valid formula format.
        If Not HasValidRiskFitFunctionFormat(p_UpdateInfo) Then
            Call HandleBadFitReferenceError(p_UpdateInfo, m_ErrorHandlingOptions.InvalidFitFormat, True)
            Return
        End If

        ' Make sure we can find the fit definition.
        Dim fitDefinition As Risk.Main.FitDefinition = Nothing

        Dim workbook = g_Context.KnownWorkbook(p_UpdateInfo.CellLocation.ParentWorkbook)
        If workbook IsNot Nothing Then
            ' The quotes were required by the format check and are removed only for the name
            ' lookup. For example, "Sales" with quotes looks up Sales.
            fitDefinition = workbook.FitDefinitionByName(StringUtil.RemoveSurroundingQuotes(p_UpdateInfo.FitName, False))
        End If

        If fitDefinition Is Nothing Then
            Call HandleBadFitReferenceError(p_UpdateInfo, m_ErrorHandlingOptions.FitDoesNotExist, False)
            Return
        End If

        ' Get the results from the cache if it is there.
        Dim results As Risk.Main.FitResultCollection = Nothing
        ' The definition object is the cache key, so several cells linked to one fit run it once.
        ' A failed fit caches Nothing, and later cells go straight to failure handling without
        ' fitting again.
        If Not m_ResultCache.TryGetValue(fitDefinition, results) Then
            ' Make sure the progress window is ready.

            If m_ProgressWindow Is Nothing Then
                ' Create the progress window.
                m_ProgressWindow = g_Context.ShowSimpleProgressWindow("Updating linked fits.", Nothing, Nothing, Nothing, False)
            End If

            ' A thrown exception leaves results as Nothing. That value is still cached below and
            ' is treated as a fit failure.
            Try
                ' Perform the fit.
                results = fitDefinition.PerformFit(True, Nothing, m_ProgressWindow)
            Catch ex As System.Exception
                ' Treat any exceptions due to a fit as a fit failure.
            End Try

            ' Place the results into our cache.
            m_ResultCache.Add(fitDefinition, results)
        End If

        ' Now, get the proper result from the results.
        Dim result As Risk.Main.FitResult = Nothing

        If results IsNot Nothing Then
            ' The selector is passed with its quotes still in place. No match, or a match whose
            ' ValidFit is False, both end in HandleBadFitResult.
            result = results.ItemByUDFSelector(p_UpdateInfo.FitSelector)
        End If

        If result IsNot Nothing AndAlso result.ValidFit = False Then
            result = Nothing
        End If

        ' If result is Nothing then we had an invalid fit.
        If result Is Nothing Then
            Call HandleBadFitResult(p_UpdateInfo, m_ErrorHandlingOptions.FitFailure)
            Return
        End If

        ' Otherwise, we got a valid fit.
        p_UpdateInfo.StrippedFunction = result.DistributionFunction(False)

        g_DebugLog.WriteText("Updated Function = " & p_UpdateInfo.StrippedFunction, False)
        g_DebugLog.WriteCloseIndent()
    End Sub

    ''' <summary>
    ''' Name and selector must each start and end with a double quote, and the extra argument must
    ''' be Nothing or empty. A value of one lone quote character passes both the StartsWith and
    ''' EndsWith checks.
    ''' </summary>
    Private Function HasValidRiskFitFunctionFormat(ByRef p_UpdateInfo As LinkedFitUpdateInfo) As Boolean
        With p_UpdateInfo
            ' All of the arguments MUST be in quotes.

            ' FitName.
            If Not .FitName.StartsWith("""") OrElse Not .FitName.EndsWith("""") Then Return False

            ' Selector.
            If Not .FitSelector.StartsWith("""") OrElse Not .FitSelector.EndsWith("""") Then Return False

            ' Extra argument.
            If Not String.IsNullOrEmpty(.FitExtra) Then Return False
        End With

        Return True
    End Function

    ''' <summary>
    ''' The legacy flag only chooses the message: invalid reference or missing fit. A Yes answer or
    ''' YesToAll sets RemoveLink. A No answer leaves the record as it is, and Cancel aborts the
    ''' whole pass.
    ''' </summary>
    Private Sub HandleBadFitReferenceError(ByRef p_UpdateInfo As LinkedFitUpdateInfo, ByRef p_ErrorHandling As LinkedFitErrorHandling, p_IsLegacyFitLinkError As Boolean)
        Dim cellAddress As String = p_UpdateInfo.CellLocation.ToDialogDisplayString

        Dim query As String
        If p_IsLegacyFitLinkError Then
            query = m_StringServer.ResourceString("CellHasInvalidReference", cellAddress, Nothing, Nothing)
        Else
            query = m_StringServer.ResourceString("CellReferencesAFitThatDoesNotExist", cellAddress, Nothing, Nothing)
        End If

        Dim removeLink As Boolean = False

        Select Case p_ErrorHandling
            Case LinkedFitErrorHandling.Query
                ' Close the simple progress dialog if active.
                If m_ProgressWindow IsNot Nothing Then
                    m_ProgressWindow.Close()
                    m_ProgressWindow = Nothing
                End If

                ' Only the to-all answers write back to p_ErrorHandling. Yes and No apply to this
                ' cell alone.
                Select Case Risk.ModelUI.LinkedFitCorrectionQuery.DisplayQuery(g_Context, query)
                    Case Risk.Main.YesNoToAllQuery.NoToAll
                        removeLink = False
                        p_ErrorHandling = LinkedFitErrorHandling.NoToAll

                    Case Risk.Main.YesNoToAllQuery.No
                        removeLink = False

                    Case Risk.Main.YesNoToAllQuery.Yes
                        removeLink = True

                    Case Risk.Main.YesNoToAllQuery.YesToAll
                        removeLink = True
                        p_ErrorHandling = LinkedFitErrorHandling.YesToAll

                    Case Risk.Main.YesNoToAllQuery.Cancel
                        Throw New System.OperationCanceledException

                    Case Else
                        Throw New System.ArgumentOutOfRangeException("ErrorResponseQuery")
                End Select

            Case LinkedFitErrorHandling.YesToAll
                removeLink = True

            Case LinkedFitErrorHandling.NoToAll
                removeLink = False

            Case Else
                Throw New System.ArgumentOutOfRangeException("ErrorHandling")
        End Select

        If removeLink Then
            p_UpdateInfo.RemoveLink = True
        End If
    End Sub

    ''' <summary>
    ''' Yes and YesToAll leave the function text unchanged. No and NoToAll replace its arguments
    ''' with #REF!, as done at the end of this method.
    ''' </summary>
    Private Sub HandleBadFitResult(ByRef p_UpdateInfo As LinkedFitUpdateInfo, ByRef p_ErrorHandling As LinkedFitErrorHandling)
        Dim changeErrorToRefError As Boolean

        Select Case p_ErrorHandling
            Case LinkedFitErrorHandling.Query
                ' Close the simple progress dialog if active.
                If m_ProgressWindow IsNot Nothing Then
                    m_ProgressWindow.Close()
                    m_ProgressWindow = Nothing
                End If

                Dim cellAddress As String = p_UpdateInfo.CellLocation.ToDialogDisplayString
                Dim query As String = m_StringServer.ResourceString("CellRefersToAFitThatCouldNotBeCalculated", cellAddress, Nothing, Nothing)
                ' Same answer mapping as for bad references. Cancel throws and ends the update
                ' through PeformUpdate's Finally.
                Select Case Risk.ModelUI.LinkedFitCorrectionQuery.DisplayQuery(g_Context, query)
                    Case Risk.Main.YesNoToAllQuery.NoToAll
                        changeErrorToRefError = False
                        p_ErrorHandling = LinkedFitErrorHandling.NoToAll

                    Case Risk.Main.YesNoToAllQuery.No
                        changeErrorToRefError = False

                    Case Risk.Main.YesNoToAllQuery.Yes
                        changeErrorToRefError = True

                    Case Risk.Main.YesNoToAllQuery.YesToAll
                        changeErrorToRefError = True
                        p_ErrorHandling = LinkedFitErrorHandling.YesToAll

                    Case Risk.Main.YesNoToAllQuery.Cancel
                        Throw New System.OperationCanceledException

                    Case Else
                        Throw New System.ArgumentOutOfRangeException("ErrorResponseQuery")
                End Select

            Case LinkedFitErrorHandling.YesToAll
                changeErrorToRefError = True

            Case LinkedFitErrorHandling.NoToAll
                changeErrorToRefError = False

            Case Else
                Throw New System.ArgumentOutOfRangeException("ErrorHandling")
        End Select

        ' For example, F(1,2) becomes F(#REF!). The index must be greater than zero, so text with
        ' no "(" or starting with "(" is left unchanged.
        If changeErrorToRefError = False Then
            ' We need to convert the #ERROR! to a #REF!.
            Dim openParenIndex = p_UpdateInfo.StrippedFunction.IndexOf("(")
            If openParenIndex > 0 Then
                p_UpdateInfo.StrippedFunction = p_UpdateInfo.StrippedFunction.Substring(0, openParenIndex) & "(#REF!)"
            End If
        End If
    End Sub

    ''' <summary>
    ''' Query asks about each cell. The to-all values come only from a user's answer, or from the
    ''' constructor when alerts are off, and are then applied without asking.
    ''' </summary>
    Private Enum LinkedFitErrorHandling
        Query
        NoToAll
        YesToAll
    End Enum

    ''' <summary>
    ''' Each error category has its own policy, so a to-all answer for one kind of error does not
    ''' change how the others are handled.
    ''' </summary>
    Private Structure LinkedFitErrorHandlingOptions
        Public Property FitDoesNotExist As LinkedFitErrorHandling
        Public Property FitFailure As LinkedFitErrorHandling
        Public Property InvalidFitFormat As LinkedFitErrorHandling
    End Structure
End Class
