' Supplies the table UI's localized message and progress strings and its shared size limits, and
' adds a Ctrl+C copy to DevExpress text editors. Message and ProgressText turn an enum member's
' name into a resource key and ask the product context for the string, with up to three
' substitution arguments. DXGridActiveEditorEventHandler binds to an active editor through
' WithEvents and copies the editor's selected text, or all of its text, to the clipboard.
Imports Galvator.DT.Core

''' <summary>
''' The resource keys are built from member names, not numeric values. Renaming a member means
''' renaming its resource entry, while reordering members leaves lookups unchanged.
''' </summary>
Public Enum PalTableMessage
  AskConfirm_ExcessGraphs
  AskConfirm_ExcessColumns
  AskConfirm_ExcessRows
  AskConfirm_ConvertToValues
  AskConfirm_SimulationBindingNotFound
  AskConfirm_RemoveAnalysis
  AskConfirm_MergeCell
  AskConfirm_RemoveFirstDifferentCount
  ' Form messages
  Form_SaveChangesPrompt
  Form_SaveChanges
  Form_ChangesSaved
  Form_ChangesNotSaved
  Form_PrintNotReady
  Form_PrintReady
  Form_NothingToPrint
  ' Clipboard messages
  Export_ConfirmOverwriteInput
  Export_PastingData
  Export_PastingComplete
  Export_ClippingText
  ' Grid View Control messages
  Grid_ConfirmSpreadOutput
  Grid_ConflictingConfidenceLevels
  ' Importing messages
  Import_ExcelFileExtWARNING
  Import_FileLoadError
  Import_FileLoaded
  ' Tree control messages
  Tree_RelationshipsMaintained
  Tree_ConfirmResetAllGraphStyles
  Tree_NoChildren
  Tree_CannotRemoveVoseAdd
  Tree_AllNodeIsWhatYouExpect
  Tree_CouldntFindColForSelectedAggrMeasure
  Tree_CouldntFindColsForSimFuncs
  Tree_CouldntFindColsForSimResults
  Tree_NoFunctionsDefined
  ' Warning
  GridView_ThumbnailGraphWarning
  ' Copy, export and grid-size messages
  UnableToCopyCells
  UnableToCopyMergedCells
  MaxRowsToCopyExceeded
  MaxColumnsToCopyExceeded
  MaxRecordsToCopyExceeded
  UnknownClipboardCopyError
  ErrorMessageCopyToClipboard
  NoRowsAvailable
  NoDataText
  DataExportExcessiveData
  DataExportExcessiveStringLength
  cMaxNumItemsExceeded
  cGroupingNotAvailable
  MAX_ITERATION_NOTE
  MAX_COLUMNS_NOTE
  AllGridNoteHidden_Rows
  AllGridNoteHidden_Cols
  GridNumRecordsExceedsMaxRecords
  GridNumRecordsExceedsGroupFunctionalityMaxRecords
  GridTooManyRowsFmt
  GridTooManyColumnsFmt
  GridRowCountLimitExceedError
  GridColumnCountLimitExceedError
  tblLongOpNotComplete
  tblGeneralLongOpNotComplete
  Results_NumRecalcsWarning
  Results_NumInputsWarning
  Info_AccurateEstimate
End Enum

Public Enum PalTableProgressText
  GridView_RetrieveData
  GridView_SortData
  Cursor_WaitFontChange
  Cursor_DraggingColumns
  CopyingCells
  ProgressCaption_CopyingData
  ProgressText_CollectingAndFormattingSampleData
  ProgressText_ExportingData
  GeneratingPDFReport
  GeneratingPrintReport
  GeneratingExcelReport
  CreatingExcelWorkbook
End Enum

Public Interface PalITableProduct
End Interface


Public Class PalTable
  Public Const DEFAULT_COLUMN_MIN_WIDTH As Integer = 50
  Public Const DEFAULT_COLUMN_MAX_WIDTH As Integer = 300

  Public Const DEFAULT_THUMBNAILGRAPH_HEIGHT As Integer = 50
  Public Const DEFAULT_MAX_ROWCOUNT_TO_COPY As Integer = 100000
  Public Const DEFAULT_MAX_COLUMNCOUNT_TO_COPY As Integer = 16000
  Public Const DEFAULT_MAX_ROWCOUNT_TO_DISPLAY As Integer = 1000000
  Public Const DEFAULT_MAX_COLUMNCOUNT_TO_DISPLAY As Integer = 16000
  Public Const DEFAULT_MAX_ROWCOUNT_TO_EXPORT As Integer = 1000000
  Public Const DEFAULT_MAX_COLUMNCOUNT_TO_EXPORT As Integer = 16000

  ' These two must be positive numbers
  Public Const HEADER_COLUMN_SLACK_FOR_COPY_AND_EXPORT_MAXIMUMS As Integer = 10
  Public Const HEADER_ROW_SLACK_FOR_COPY_AND_EXPORT_MAXIMUMS As Integer = 10

  Public Shared Function ProgressText(p_Context As WinFormsProductContext, p_Value As PalTableProgressText, Optional p_SubstitutionArg0 As String = Nothing, Optional p_SubstitutionArg1 As String = Nothing, Optional p_SubstitutionArg2 As String = Nothing) As String
    ' For example, GridView_SortData gives the key
    ' "DT.CoreUI.PalTable_ProgressText_GridView_SortData"; the fourth substitution slot is always
    ' passed as Nothing.
    Return p_Context.ResourceString(LocalizedStringCategory.TaskDialogContent, "DT.CoreUI.PalTable_ProgressText_" & p_Value.ToString, p_SubstitutionArg0, p_SubstitutionArg1, p_SubstitutionArg2, Nothing)
  End Function

  Public Shared Function Message(p_Context As WinFormsProductContext, p_Value As PalTableMessage, Optional p_SubstitutionArg0 As String = Nothing, Optional p_SubstitutionArg1 As String = Nothing, Optional p_SubstitutionArg2 As String = Nothing) As String
    ' For example, Form_ChangesSaved looks up "DT.CoreUI.PalTable_Message_Form_ChangesSaved" in
    ' the TaskDialogContent category, which ProgressText also uses.
    Return p_Context.ResourceString(LocalizedStringCategory.TaskDialogContent, "DT.CoreUI.PalTable_Message_" & p_Value.ToString, p_SubstitutionArg0, p_SubstitutionArg1, p_SubstitutionArg2, Nothing)
  End Function

End Class

Public Class DXGridActiveEditorEventHandler
  ''' <summary>
  ''' Because the field is WithEvents, assigning it attaches m_TextEdit_KeyDown; when the editor is
  ''' not a TextEdit, the field stays Nothing and no key handler is attached.
  ''' </summary>
  Private WithEvents m_TextEdit As DevExpress.XtraEditors.TextEdit

  Public Sub New(p_ActiveEditor As DevExpress.XtraEditors.BaseEdit)
    m_TextEdit = TryCast(p_ActiveEditor, DevExpress.XtraEditors.TextEdit)
  End Sub

  Private Sub m_TextEdit_KeyDown(sender As Object, e As KeyEventArgs) Handles m_TextEdit.KeyDown
    Try
      ' e.Control is also true while Shift or Alt is held, so Ctrl+Shift+C takes this path too.
      If e.Control AndAlso e.KeyCode = Keys.C Then
        ' The selection wins over the whole text, and when both are empty nothing is placed on the
        ' clipboard.
        If Not String.IsNullOrEmpty(m_TextEdit.SelectedText) Then
          My.Computer.Clipboard.SetText(m_TextEdit.SelectedText)
        ElseIf Not String.IsNullOrEmpty(m_TextEdit.Text) Then
          My.Computer.Clipboard.SetText(m_TextEdit.Text)
        End If
        ' The key is marked handled even when nothing was copied, so the editor's own Ctrl+C
        ' handling does not run afterwards.
        e.Handled = True
      End If
    Catch ex As Exception
    End Try
  End Sub
End Class
