Imports Galvator.DecisionTools.Core

''' <summary>
''' A module, so its members are callable unqualified across the namespace, for example
''' GetResourceString in RiskDataViewer.
''' </summary>
Friend Module General
    Public Function UTStr(ByVal p_Text As String) As String
        Return p_Text
    End Function

#Region " String Server Convenience Wrapper Functions "
    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Wrapper for string server
    ''' </summary>
    ''' <param name="p_StringID"></param>
    ''' <param name="p_Arg0"></param>
    ''' <param name="p_Arg1"></param>
    ''' <param name="p_Arg2"></param>
    ''' <returns></returns>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Public ReadOnly Property GetResourceString(ByVal p_StringID As String, _
       Optional ByVal p_Arg0 As Object = Nothing, Optional ByVal p_Arg1 As Object = Nothing, _
       Optional ByVal p_Arg2 As Object = Nothing) As String
        Get
            ' Needs Root.Initialize to have run; until then StringServer is Nothing and this
            ' throws. Lookup cascades RiskDN, then Graph, then Core, with up to three format
            ' arguments.
            Return Root.StringServer.GetResourceString(p_StringID, p_Arg0, p_Arg1, p_Arg2)
        End Get
    End Property

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Wrapper for Core string server
    ''' </summary>
    ''' <param name="p_WhichString"></param>
    ''' <param name="p_Arg0"></param>
    ''' <param name="p_Arg1"></param>
    ''' <param name="p_Arg2"></param>
    ''' <returns></returns>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Public ReadOnly Property GetCommonString(ByVal p_WhichString As Galvator.DecisionTools.Core.CommonString, _
        Optional ByVal p_Arg0 As Object = Nothing, Optional ByVal p_Arg1 As Object = Nothing, Optional ByVal p_Arg2 As Object = Nothing) As String
        Get
            ' Same dependency on Initialize as GetResourceString.
            Return Root.StringServer.GetCommonString(p_WhichString, p_Arg0, p_Arg1, p_Arg2)
        End Get
    End Property

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Wrapper for message box - displays a program message.
    ''' </summary>
    ''' <param name="p_Message">Message to display</param>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Public Sub DisplayProgramMessage(ByVal p_Message As String)
        ' Owned by Excel's window with the "@RISK" caption, like every message and query in
        ' this module.
        ExcelUtil.ApplicationMsgBox(Root.ExcelApplication, p_Message, "@RISK")
    End Sub

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Display a program Yes-No query
    ''' </summary>
    ''' <param name="p_Message">Message to display</param>
    ''' <returns>Yes or No</returns>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Public Function DisplayProgramYesNoQuery(ByVal p_Message As String) As Boolean
        ' True only when the user answers Yes.
        Return ExcelUtil.ApplicationYesNoQuery(Root.ExcelApplication, p_Message, "@RISK")
    End Function

#End Region

#Region " Dialogs "
    ''' -----------------------------------------------------------------------------
    ''' <summary>
    '''     Display a dialog error
    ''' </summary>
    ''' <param name="p_OwnerForm"></param>
    ''' <param name="p_Error"></param>
    ''' <param name="p_ContextControl"></param>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Public Sub DisplayDialogError(ByVal p_OwnerForm As System.Windows.Forms.Form, ByVal p_Error As String, Optional ByVal p_ContextControl As System.Windows.Forms.Control = Nothing)
        Root.AppContext.DisplayDialogError(p_OwnerForm, p_Error, p_ContextControl, Nothing)
    End Sub

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    '''     Display a message
    ''' </summary>
    ''' <param name="p_OwnerForm"></param>
    ''' <param name="p_MessageText"></param>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Public Sub DisplayDialogMessage(ByVal p_OwnerForm As System.Windows.Forms.Form, ByVal p_MessageText As String)
        ' Reading Handle needs p_OwnerForm to be set; wrapping it makes the form the message
        ' box's owner.
        System.Windows.Forms.MessageBox.Show(New Galvator.DecisionTools.Core.WinWrapperX(p_OwnerForm.Handle), p_MessageText, "@RISK", System.Windows.Forms.MessageBoxButtons.OK)
    End Sub

    ''' <summary>
    ''' Display a Message Box query with OK - Cancel
    ''' </summary>
    ''' <param name="p_OwnerForm"></param>
    ''' <param name="p_Message"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function DisplayDialogOKCancelQuery(ByVal p_OwnerForm As System.Windows.Forms.Form, ByVal p_Message As String) As Boolean
        ' True only for OK; closing the box with Escape or the close button counts as Cancel.
        Return (System.Windows.Forms.MessageBox.Show(New Galvator.DecisionTools.Core.WinWrapperX(p_OwnerForm.Handle), p_Message, "@RISK", System.Windows.Forms.MessageBoxButtons.OKCancel) = System.Windows.Forms.DialogResult.OK)
    End Function

    ''' <summary>
    ''' Display a Message Box query with Yes - No
    ''' </summary>
    ''' <param name="p_OwnerForm"></param>
    ''' <param name="p_Message"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function DisplayDialogYesNoQuery(ByVal p_OwnerForm As System.Windows.Forms.Form, ByVal p_Message As String) As Boolean
        ' True only for Yes.
        Return (System.Windows.Forms.MessageBox.Show(New Galvator.DecisionTools.Core.WinWrapperX(p_OwnerForm.Handle), p_Message, "@RISK", System.Windows.Forms.MessageBoxButtons.YesNo) = System.Windows.Forms.DialogResult.Yes)
    End Function

    ''' <summary>
    ''' Display a Message Box query with Yes - No - Cancel
    ''' </summary>
    ''' <param name="p_OwnerForm"></param>
    ''' <param name="p_Message"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function DisplayDialogYesNoCancelQuery(ByVal p_OwnerForm As System.Windows.Forms.Form, ByVal p_Message As String) As System.Windows.Forms.DialogResult
        ' The caller gets the raw DialogResult; closing the box gives Cancel.
        Return System.Windows.Forms.MessageBox.Show(New Galvator.DecisionTools.Core.WinWrapperX(p_OwnerForm.Handle), p_Message, "@RISK", System.Windows.Forms.MessageBoxButtons.YesNoCancel)
    End Function
#End Region

#Region " Logging "
    ''' -----------------------------------------------------------------------------
    ''' <summary>
    '''     Write to the log file, creating if needed.
    ''' </summary>
    ''' <param name="p_TextToLog">The text to log</param>
    ''' <param name="p_NewHeading">Inserts a heading if true</param>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Public Sub WriteToLogFile(ByVal p_TextToLog As String, Optional ByVal p_NewHeading As Boolean = False)
        ' In VB, Nothing compares equal to "", so an unset path also turns logging off.
        If Root.LogFilePath = "" Then
            ' If no path specified, leave
            Return
        End If

        ' Any failure opening or writing, such as a locked file or a missing folder, is
        ' swallowed, so logging never throws into the caller.
        On Error Resume Next
        ' True appends to the file and creates it if missing. If the constructor fails,
        ' l_stream stays Nothing and the check below skips writing.
        Dim l_stream As System.IO.StreamWriter = _
            New System.IO.StreamWriter(Root.LogFilePath, True)

        If l_stream IsNot Nothing _
        Then
            If p_NewHeading Then
                ' The heading holds only the short time, no date.
                l_stream.WriteLine(vbCrLf & "****************  (" & DateTime.Now.ToShortTimeString & ")")
            End If
            l_stream.WriteLine(p_TextToLog)
            ' Close flushes the text. If a WriteLine failed, Resume Next still reaches here
            ' and the file is released.
            l_stream.Close()
            l_stream.Dispose()
        End If

        ' Restores normal error handling for the rest of the sub.
        On Error GoTo 0
    End Sub
#End Region
End Module
