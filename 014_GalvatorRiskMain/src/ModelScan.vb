' Scans the open workbooks for risk functions (distribution inputs, outputs and statistic
' functions) and for correlation definitions, and serves them by index, name, cell or category. In
' read-only mode each item is built on demand from the native ScanResults and held in a small
' bounded cache. In writable mode UpdateModel copies every scanned item into in-memory lists.
' UpdateFunctions, UpdateModelCorrelations and UpdateModelByCell(s) then patch those lists cell by
' cell as formulas change, instead of rescanning. Statistic functions share one index space
' ordered theoretical, then sim-result, then six-sigma. Shared helpers format cell addresses and
' evaluate formulas, restoring cell contents, sheet protection and recalc settings afterwards.
Imports Galvator.DT.ParseExcelFormula
Imports Galvator.DT.Core
Imports Galvator.DT.CoreUI
Imports Galvator.DT.Simulation.Excel
Imports Galvator.DT.Simulation
Imports Galvator.DT.XLUtil
Imports Galvator.DT.Native

Public Class ModelScan
  ' We put a cap on the cache used in GetScannedModelInput and
  ' GetScannedModelOutput and GetScannedModelStatFunction to make sure
  ' we don't run out of memory during long macros.
  Const CACHE_MAX_CAPACITY As Integer = 128

  ''' <summary>
  ''' Cell count above which UpdateModelByCells abandons the per-cell patching and performs one full
  ''' UpdateModel instead; 1000 cells are patched one by one, 1001 trigger a rescan.
  ''' </summary>
  Const MODELSCAN_THRESHOLD As Integer = 1000

  ''' <summary>
  ''' The scan runs inside the constructor, so construction can throw PalDisplayableException or
  ''' OperationCanceledException. With the default p_MakeReadOnly = True the inputs, outputs and
  ''' statistic lists stay empty and every lookup goes through the native scan.
  ''' </summary>
  Public Sub New(p_Context As RiskContext, p_IncludeCorrelations As Boolean, Optional p_MakeReadOnly As Boolean = True,
                 Optional p_ThrowExceptionIfSheetUnprotectionNeeded As Boolean = False, Optional p_ErrorScanningEnabled As Boolean = False, Optional p_IncludeSRAHiddenFunctions As Boolean = False)
    _Context = p_Context
    ' Every flag must be stored before UpdateModel runs, because UpdateModel reads IsReadOnly,
    ' ErrorScanningEnabled and m_IncludeHiddenSRAFunctions to decide what to build.
    _IsReadOnly = p_MakeReadOnly
    _ErrorScanningEnabled = p_ErrorScanningEnabled
    ' Created ahead of the scan because UpdateModel's error handler uses this string server to
    ' build its displayable message.
    m_StringServer = p_Context.CreateStringServer(LocalizedStringCategory.Application, GetType(ModelScan).Name)
    m_IncludeHiddenSRAFunctions = p_IncludeSRAHiddenFunctions
    UpdateModel(p_IncludeCorrelations, p_ThrowExceptionIfSheetUnprotectionNeeded)
  End Sub

  Public ReadOnly Property Context As RiskContext

  Public ReadOnly Property IsReadOnly As Boolean
    Get
      Return _IsReadOnly
    End Get
  End Property

  Public ReadOnly Property ErrorScanningEnabled As Boolean
    Get
      Return _ErrorScanningEnabled
    End Get
  End Property

  Public ReadOnly Property NativeScan As ScanResults
    Get
      Return m_NativeScan
    End Get
  End Property

  ''' <summary>
  ''' Writable mode counts the list, which grows and shrinks as cells are patched; read-only mode
  ''' reports the native scan's length, which never changes after construction.
  ''' </summary>
  Public ReadOnly Property NumInputs As Integer
    Get
      If Not IsReadOnly Then
        Return m_Inputs.Count
      End If

      Return m_NativeScan.Inputs.Length
    End Get
  End Property

  ''' <summary>
  ''' Returns -1 as a sentinel when error scanning is off. In read-only mode each input is
  ''' materialized through GetScannedModelInput, so on models with more than 128 inputs this
  ''' repeatedly fills and clears the input cache.
  ''' </summary>
  Public ReadOnly Property NumInputsWithErrors As Integer
    Get
      If Not ErrorScanningEnabled Then
        Return -1
      End If
      If IsReadOnly Then
        Return Enumerable.Range(0, NumInputs).Count(Function(l_Index) GetScannedModelInput(l_Index).HasErrors)
      End If
      Return m_Inputs.Where(Function(x) x.HasErrors).Count()
    End Get
  End Property

  Public ReadOnly Property NumOutputs As Integer
    Get
      If Not IsReadOnly Then
        Return m_Outputs.Count
      End If

      Return m_NativeScan.Outputs.Length
    End Get
  End Property

  Public ReadOnly Property NumOutputsWithErrors As Integer
    Get
      If Not ErrorScanningEnabled Then
        Return -1
      End If

      Throw New NotImplementedException("Error scanning is not supported currently.")
    End Get
  End Property

  Public ReadOnly Property NumStatFunctions As Integer
    Get
      If Not IsReadOnly Then
        Return m_StatFunctions.Count
      End If
      ' When hidden SRA functions are excluded, only the statistic functions listed in
      ' m_StatisticFuncsNonSRAIndices count. For example, 2 theoretical, 5 statistic of which 3
      ' are non-SRA, and 1 six-sigma give 2 + 3 + 1 = 6.
      Dim nonSraCount As Integer = If(m_IncludeHiddenSRAFunctions, m_NativeScan.StatisticFuncs.Length, m_StatisticFuncsNonSRAIndices.Length)
      Return m_NativeScan.TheoStatisticFuncs.Length + nonSraCount + m_NativeScan.SixSigmaFuncs.Length
    End Get
  End Property

  Public ReadOnly Property NumStatFunctions(ByVal p_StatCategory As StatFunctionCategory) As Integer
    Get
      If IsReadOnly Then

        ' Read-only mode answers per category straight from the native arrays, using the same SRA
        ' filtering as the combined count above.
        Select Case (p_StatCategory)
          Case StatFunctionCategory.SimResult
            Return If(m_IncludeHiddenSRAFunctions, m_NativeScan.StatisticFuncs.Length, m_StatisticFuncsNonSRAIndices.Length)
          Case StatFunctionCategory.SixSigma
            Return m_NativeScan.SixSigmaFuncs.Length
          Case StatFunctionCategory.Theoretical
            Return m_NativeScan.TheoStatisticFuncs.Length
          Case Else
            Throw New ArgumentOutOfRangeException("StatCategory")
        End Select
      End If
      ' Writable mode has no per-category arrays, so it walks the whole list and counts items
      ' whose Category matches. The cost is linear in the number of statistic functions.
      Dim l_Count As Integer = 0
      For l_SFIndex As Integer = 0 To m_StatFunctions.Count - 1
        If GetModelStatFunction(l_SFIndex).Category = p_StatCategory Then
          l_Count += 1
        End If
      Next
      Return l_Count
    End Get

  End Property

  Public ReadOnly Property NumCorrelationDefinitions As Integer
    Get
      Return m_CorrelationDefinitions.Count
    End Get
  End Property

  Public ReadOnly Property NumCorrelationInstances As Integer
    Get
      ' Sums attachments over all definitions, and a definition whose Attachments is Nothing adds
      ' zero. Unlike most correlation members this does not check m_CorrelationsHaveBeenScanned,
      ' so after a scan without correlations it returns 0.
      Dim l_NumCorrelationInstances As Integer = 0

      For Each l_CorrelationDefinition As CorrelationDefinition In m_CorrelationDefinitions
        If l_CorrelationDefinition.Attachments IsNot Nothing Then
          l_NumCorrelationInstances += l_CorrelationDefinition.Attachments.Count
        End If
      Next
      Return l_NumCorrelationInstances
    End Get
  End Property

  Public ReadOnly Property IsMultiWorkbookEnabled As Boolean
    Get
      ' Counts workbooks that appear in the scan, not all workbooks open in Excel.
      Return m_NativeScan.Workbooks.Length >= 2
    End Get
  End Property

  Public ReadOnly Property IsMultiWorksheetEnabled As Boolean
    Get
      ' True only when a single scanned workbook holds two or more worksheets. One sheet in each
      ' of two workbooks yields False here, although IsMultiWorkbookEnabled is True.
      For l_i As Integer = 0 To m_NativeScan.Workbooks.Length - 1
        If m_NativeScan.Workbooks(l_i).Worksheets.Length >= 2 Then Return True
      Next
      Return False
    End Get
  End Property

  Public ReadOnly Property NumWorkbooks As Integer
    Get
      Return m_NativeScan.Workbooks.Length
    End Get
  End Property

  Public ReadOnly Property NumWorksheets As Integer
    Get
      Dim l_NumWorksheets As Integer = 0
      For l_i As Integer = 0 To m_NativeScan.Workbooks.Length - 1
        l_NumWorksheets += m_NativeScan.Workbooks(l_i).Worksheets.Length
      Next
      Return l_NumWorksheets
    End Get
  End Property

  Public ReadOnly Property Workbooks As IEnumerable(Of Microsoft.Office.Interop.Excel.Workbook)
    Get
      ' Each scanned workbook name is resolved to a live Excel workbook. Names that no longer
      ' resolve, for example a closed workbook, are skipped, so this can return fewer items than
      ' NumWorkbooks.
      Dim l_Workbooks As New List(Of Microsoft.Office.Interop.Excel.Workbook)
      For l_IW As Integer = 0 To m_NativeScan.Workbooks.Length - 1
        Dim l_Workbook As Galvator.DT.Simulation.Excel.Workbook = m_NativeScan.Workbooks(l_IW)
        Dim l_XlWorkbook As Microsoft.Office.Interop.Excel.Workbook = XLWorkbook.FromName(Me.Context.ExcelApplication, l_Workbook.Name)
        If (l_XlWorkbook IsNot Nothing) Then
          l_Workbooks.Add(l_XlWorkbook)
        End If
      Next

      Return l_Workbooks
    End Get
  End Property

  Public ReadOnly Property HasInputCategoryNames(ByVal p_HeadingType As HeadingType) As Boolean
    Get
      ' Stops at the first input with a non-empty category for the heading type. If every input is
      ' checked and none has a category, including when there are no inputs, the result is False.
      For l_i As Integer = 0 To NumInputs - 1
        If Not String.IsNullOrEmpty(GetModelInput(l_i).Category(p_HeadingType)) Then Return True
      Next
      Return False
    End Get
  End Property

  Public ReadOnly Property HasOutputRangeNames(ByVal p_HeadingType As HeadingType) As Boolean
    Get
      For l_i As Integer = 0 To NumOutputs - 1
        If Not String.IsNullOrEmpty(GetModelOutput(l_i).RangeName(p_HeadingType)) Then Return True
      Next
      Return False
    End Get
  End Property

  ' Correlations
  Public ReadOnly Property HasCorrelations As Boolean
    Get
      Return m_CorrelationDefinitions.Count > 0
    End Get
  End Property

  Public Function GetModelInput(ByVal p_ItemIndex As Integer) As ModelInput
    ' Any exception, including an index outside the valid range, is swallowed and turns into
    ' Nothing. Callers must test the result instead of relying on an ArgumentOutOfRangeException.
    Try
      If IsReadOnly Then
        Return GetScannedModelInput(p_ItemIndex)
      End If
      Return m_Inputs(p_ItemIndex)
    Catch l_Exception As Exception
      Return Nothing
    End Try
  End Function

  Public Function GetModelInput(ByVal p_Name As String, Optional p_ReplaceBlankNamesWithCellAddress As Boolean = True) As ModelInput
    ' A linear search in which the first input whose name equals p_Name wins. An empty or null
    ' p_Name returns Nothing at once, and blank input names never match.
    If Not String.IsNullOrEmpty(p_Name) Then
      For item As Integer = 0 To NumInputs - 1
        Dim l_ModelInput As ModelInput = GetModelInput(item)
        Dim l_ModelInputName As String = l_ModelInput.Name(p_ReplaceBlankNamesWithCellAddress)
        If Not String.IsNullOrEmpty(l_ModelInputName) AndAlso l_ModelInputName = p_Name Then
          Return l_ModelInput
        End If
      Next
    End If
    Return Nothing
  End Function

  ' Outputs
  Public Function GetModelOutput(ByVal p_ItemIndex As Integer) As ModelOutput
    Try
      If IsReadOnly Then
        Return GetScannedModelOutput(p_ItemIndex)
      End If
      Return m_Outputs(p_ItemIndex)
    Catch l_Exception As Exception
      Return Nothing
    End Try
  End Function

  Public Function GetModelOutput(ByVal p_Name As String, Optional p_ReplaceBlankNamesWithCellAddress As Boolean = True) As ModelOutput
    ' A linear search over outputs in which the first match wins. Blank output names are skipped,
    ' so an empty p_Name can never match and the result is Nothing.
    For l_IO As Integer = 0 To NumOutputs - 1
      Dim l_ModelOutput As ModelOutput = GetModelOutput(l_IO)
      Dim l_ModelOutputName As String = l_ModelOutput.Name(p_ReplaceBlankNamesWithCellAddress)
      If Not String.IsNullOrEmpty(l_ModelOutputName) AndAlso l_ModelOutputName = p_Name Then
        Return l_ModelOutput
      End If
    Next
    Return Nothing
  End Function

  ' StatFunctions
  Public Overloads Function GetModelStatFunction(ByVal p_ItemIndex As Integer) As ModelStatFunction
    ' The index runs over the combined space of theoretical, then sim-result, then six-sigma
    ' functions. Out-of-range indices yield Nothing because the exception is swallowed.
    Try
      If IsReadOnly Then
        Return GetScannedModelStatFunction(p_ItemIndex)
      End If
      Return m_StatFunctions(p_ItemIndex)
    Catch l_Exception As Exception
      Return Nothing
    End Try
  End Function

  ' Given a category and index, return the ModelStatFunction.
  Public Overloads Function GetModelStatFunction(ByVal p_ItemIndex As Integer, ByVal p_StatCategory As StatFunctionCategory) As ModelStatFunction
    Try
      If IsReadOnly Then
        'Indices are assigned as theoretical, then sim-result, then six-sigma statistic functions
        Dim l_ScannedFunctionIndexToLookup As Integer = -1
        ' Converts a per-category index into the combined index. With 2 theoretical and 3 visible
        ' sim-result functions, SixSigma index 1 becomes 1 + 2 + 3 = 6. Sim-result index 0 becomes
        ' 2.
        Select Case p_StatCategory
          Case StatFunctionCategory.Theoretical
            l_ScannedFunctionIndexToLookup = p_ItemIndex
          Case StatFunctionCategory.SimResult
            l_ScannedFunctionIndexToLookup = (p_ItemIndex + m_NativeScan.TheoStatisticFuncs.Length)
          Case StatFunctionCategory.SixSigma
            l_ScannedFunctionIndexToLookup = (p_ItemIndex + m_NativeScan.TheoStatisticFuncs.Length + If(m_IncludeHiddenSRAFunctions, m_NativeScan.StatisticFuncs.Length, m_StatisticFuncsNonSRAIndices.Length))
          Case Else
            Throw New ArgumentOutOfRangeException("StatCategory")
        End Select

        Return GetScannedModelStatFunction(l_ScannedFunctionIndexToLookup)
      End If
      ' Starts at -1 so that the first matching item raises the count to 0 and is compared with
      ' p_ItemIndex = 0. The list is walked in order, so the Nth item of the category is returned,
      ' or Nothing if there are fewer.
      Dim l_Count As Integer = -1
      For l_SFIndex As Integer = 0 To m_StatFunctions.Count - 1
        Dim l_SF As ModelStatFunction = GetModelStatFunction(l_SFIndex)
        If l_SF.Category = p_StatCategory Then
          l_Count += 1
          If l_Count = p_ItemIndex Then
            Return l_SF
          End If
        End If
      Next
      Return Nothing
    Catch l_Exception As Exception
      Return Nothing
    End Try
  End Function

  ' Correlations

  Public Function GetModelCorrelationDefinition(ByVal p_ItemIndex As Integer) As CorrelationDefinition
    ' The guard sits outside the Try, so the "not scanned" PalException reaches the caller.
    ' Failures of the lookup itself only produce Nothing.
    If Not m_CorrelationsHaveBeenScanned Then
      Throw New PalException("Correlations have not been scanned.")
    End If
    Try
      Return m_CorrelationDefinitions(p_ItemIndex)
    Catch l_Exception As Exception
      Return Nothing
    End Try
  End Function

  'Gets the CorrelationDefinition that matches the excel formula for the given sheet, replaces
  '"GetCorrelationDefinitionsWithNameInWorkbook".  If any parsing fails, the input string will not match
  Public Function GetModelCorrelationDefinition(ByVal p_RangeReferenceFromFormula As String, ByVal worksheetContext As Microsoft.Office.Interop.Excel.Worksheet) As CorrelationDefinition
    If Not m_CorrelationsHaveBeenScanned Then
      Throw New PalException("Correlations have not been scanned.")
    End If
    Try
      ' Each definition decides for itself whether the formula text refers to it, relative to the
      ' given worksheet. List.Find returns the first definition that matches, or Nothing.
      Return m_CorrelationDefinitions.Find(Function(x) x.MatchesExcelRangeReferenceFromFormula(p_RangeReferenceFromFormula, worksheetContext))
    Catch l_Exception As Exception
      Return Nothing
    End Try
  End Function

  Public Function GetModelCorrelationDefinition(ByVal p_ExcelRange As Microsoft.Office.Interop.Excel.Range) As CorrelationDefinition
    If Not m_CorrelationsHaveBeenScanned Then
      Throw New PalException("Correlations have not been scanned.")
    End If
    Try
      ' Matches on overlap rather than equality. A range that touches any part of a definition's
      ' expanded range selects it, and the earliest such definition in the list wins.
      For Each correlation As CorrelationDefinition In m_CorrelationDefinitions
        If XLRange.Overlap(correlation.ExpandedRange, p_ExcelRange) Then
          Return (correlation)
        End If

      Next
      Return Nothing
    Catch l_Exception As Exception
      Return Nothing
    End Try
  End Function

  Public Function GetModelCorrelationInstance(ByVal p_ItemIndex As Integer) As CorrelationAttachmentInstance
    If Not m_CorrelationsHaveBeenScanned Then
      Throw New PalException("Correlations have not been scanned.")
    End If
    Try
      ' Instances are numbered in one flat sequence across definitions, in list order. If
      ' definition A has 2 attachments and B has 3, index 3 is B's second attachment.
      ' GetModelCorrelationInstanceIndexByModelInput uses the same numbering.
      Dim l_CorrIndex As Integer = 0
      For Each l_CorrDefinition As CorrelationDefinition In m_CorrelationDefinitions
        For Each l_CorrInstance As CorrelationAttachmentInstance In l_CorrDefinition.Attachments
          If (p_ItemIndex = l_CorrIndex) Then
            Return l_CorrInstance
          End If
          l_CorrIndex += 1
        Next
      Next
      Return Nothing
    Catch l_Exception As Exception
      Return Nothing
    End Try
  End Function

  Public Function GetModelInputIndicesByCorrelation(ByVal p_CorrInstance As CorrelationAttachmentInstance) As IEnumerable(Of Integer)
    If Not m_CorrelationsHaveBeenScanned Then
      Throw New PalException("Correlations have not been scanned.")
    End If
    Try
      Dim l_Indices As New List(Of Integer)
      ' Tests every model input against the instance, so the returned indices are in ascending
      ' input order. Any failure returns Nothing rather than a partial list.
      For l_i As Integer = 0 To NumInputs - 1
        Dim l_Input As ModelInput = GetModelInput(l_i)
        If p_CorrInstance.ContainsModelInput(l_Input) Then
          l_Indices.Add(l_i)
        End If
      Next
      Return l_Indices
    Catch l_Exception As Exception
      Return Nothing
    End Try
  End Function


  Public Function GetModelCorrelationInstanceIndexByModelInput(ByVal p_Input As ModelInput) As Integer
    If Not m_CorrelationsHaveBeenScanned Then
      Throw New PalException("Correlations have not been scanned.")
    End If
    Try
      ' Inputs without a correlation range are answered with -1 without walking the definitions.
      ' Otherwise the result is the flat instance index of the first instance containing the
      ' input, counted as in GetModelCorrelationInstance.
      If p_Input.GetCorrelationRange IsNot Nothing Then
        Dim l_CorrIndex As Integer = 0
        For Each l_CorrDefinition As CorrelationDefinition In m_CorrelationDefinitions
          For Each l_CorrInstance As CorrelationAttachmentInstance In l_CorrDefinition.Attachments
            If l_CorrInstance.ContainsModelInput(p_Input) Then
              Return l_CorrIndex
            End If
            l_CorrIndex += 1
          Next
        Next
      End If
      Return -1
    Catch l_Exception As Exception
      Return -1
    End Try
  End Function

  ' Edit functions throughout a model
  Public Function UpdateFunctions _
    (ByVal p_Indices As IEnumerable(Of Integer),
     ByVal p_UpdateType As FunctionUpdateType,
     Optional ByVal p_PropertyToEdit As DistributionProperty = DistributionProperty.Lock,
     Optional ByVal p_PropertyValue As Object = Nothing,
     Optional ByVal p_TurnOffExcelEvents As Boolean = True) _
     As Boolean
    ' Confirms the action with the user, edits or removes the risk function at each index in the
    ' workbook through FunctionUtilities, and in writable mode rescans the touched cells so that
    ' the lists match the sheets. Returns False when the user declines, when every item fails, or
    ' on an unexpected error. Returns True when at least one item succeeded.
    Try
      Dim l_Success As Boolean = False
      ' Chooses between the singular and plural wording of every confirmation message below.
      Dim l_IsSingleFunction As Boolean = (p_Indices.Count = 1)

      Dim l_stringServer As StringServer = Context.CreateStringServer(LocalizedStringCategory.Application, "ModelCommands")
      Dim l_MessageText As String
      Dim l_StatusBarText As String
      Select Case p_UpdateType
        Case FunctionUpdateType.EditDistributionProperty
          l_StatusBarText = l_stringServer.ResourceString("ExcelStatus_EditingDistributions")
          Select Case p_PropertyToEdit
            Case DistributionProperty.Lock
              ' For the toggle properties (Lock, Collect, MultiWay), a missing value is derived
              ' from the first index's current state. If that input is locked, every selected
              ' input is unlocked, whatever their own states.
              Dim l_Input As ModelInput = GetModelInput(p_Indices.FirstOrDefault())
              If p_PropertyValue Is Nothing Then
                p_PropertyValue = Not l_Input.Definition.Lock
              End If

              If CBool(p_PropertyValue) = True Then
                l_MessageText = If(l_IsSingleFunction,
                                   l_stringServer.ResourceString("Message_ConfirmLockDistribution"),
                                   l_stringServer.ResourceString("Message_ConfirmLockDistributions"))
              Else
                l_MessageText = If(l_IsSingleFunction,
                                   l_stringServer.ResourceString("Message_ConfirmUnlockDistribution"),
                                   l_stringServer.ResourceString("Message_ConfirmUnlockDistributions"))
              End If
            Case DistributionProperty.Collect
              Dim l_Input As ModelInput = GetModelInput(p_Indices.FirstOrDefault())
              If p_PropertyValue Is Nothing Then
                p_PropertyValue = Not l_Input.Definition.Collect
              End If
              If CBool(p_PropertyValue) = True Then
                l_MessageText = If(l_IsSingleFunction,
                                   l_stringServer.ResourceString("Message_ConfirmCollectDistribution"),
                                   l_stringServer.ResourceString("Message_ConfirmCollectDistributions"))
              Else
                l_MessageText = If(l_IsSingleFunction,
                                   l_stringServer.ResourceString("Message_ConfirmUncollectDistribution"),
                                   l_stringServer.ResourceString("Message_ConfirmUncollectDistributions"))
              End If
            ' Seed, Generator, StaticValue and Category take p_PropertyValue as supplied and only
            ' choose the message text.
            Case DistributionProperty.Seed
              l_MessageText = If(l_IsSingleFunction,
                                 l_stringServer.ResourceString("Message_ConfirmEditSeedOfDistribution"),
                                 l_stringServer.ResourceString("Message_ConfirmEditSeedOfDistributions"))
            Case DistributionProperty.Generator
              l_MessageText = If(l_IsSingleFunction,
                                 l_stringServer.ResourceString("Message_ConfirmEditGeneratorOfDistribution"),
                                 l_stringServer.ResourceString("Message_ConfirmEditGeneratorOfDistributions"))
            Case DistributionProperty.StaticValue
              l_MessageText = If(l_IsSingleFunction,
                                 l_stringServer.ResourceString("Message_ConfirmEditStaticValueOfDistribution"),
                                 l_stringServer.ResourceString("Message_ConfirmEditStaticValueOfDistributions"))
            Case DistributionProperty.Category
              l_MessageText = If(l_IsSingleFunction,
                                 l_stringServer.ResourceString("Message_ConfirmEditCategoryOfDistribution"),
                                 l_stringServer.ResourceString("Message_ConfirmEditCategoryOfDistributions"))
            Case DistributionProperty.MultiWay
              Dim l_Input As ModelInput = GetModelInput(p_Indices.FirstOrDefault())
              If p_PropertyValue Is Nothing Then
                p_PropertyValue = Not l_Input.IsMultiWay
              End If
              If CBool(p_PropertyValue) = True Then
                l_MessageText = If(l_IsSingleFunction,
                                   l_stringServer.ResourceString("Message_ConfirmMultiWayOnInput"),
                                   l_stringServer.ResourceString("Message_ConfirmMultiWayOnInputs"))
              Else
                l_MessageText = If(l_IsSingleFunction,
                                    l_stringServer.ResourceString("Message_ConfirmMultiWayOffInput"),
                                    l_stringServer.ResourceString("Message_ConfirmMultiWayOffInputs"))
              End If
            Case Else
              Throw New ArgumentException("PropertyToEdit is invalid.")
          End Select
        Case FunctionUpdateType.RemoveInput
          l_StatusBarText = l_stringServer.ResourceString("ExcelStatus_RemovingInputs")
          l_MessageText = If(l_IsSingleFunction,
                             l_stringServer.ResourceString("Message_ConfirmRemoveInput"),
                             l_stringServer.ResourceString("Message_ConfirmRemoveInputs"))
        Case FunctionUpdateType.RemoveOutput
          l_StatusBarText = l_stringServer.ResourceString("ExcelStatus_RemovingOutputs")
          l_MessageText = If(l_IsSingleFunction,
                             l_stringServer.ResourceString("Message_ConfirmRemoveOutput"),
                             l_stringServer.ResourceString("Message_ConfirmRemoveOutputs"))
        Case FunctionUpdateType.RemoveStatFunction
          l_StatusBarText = l_stringServer.ResourceString("ExcelStatus_RemovingStatisticFunctions")
          l_MessageText = If(l_IsSingleFunction,
                             l_stringServer.ResourceString("Message_ConfirmRemoveStatisticFunction"),
                             l_stringServer.ResourceString("Message_ConfirmRemoveStatisticFunctions"))
        Case FunctionUpdateType.RemoveCorrelation
          l_StatusBarText = l_stringServer.ResourceString("ExcelStatus_RemovingCorrelationFunctions")
          l_MessageText = If(l_IsSingleFunction,
                             l_stringServer.ResourceString("Message_ConfirmRemoveCorrelationFunction"),
                             l_stringServer.ResourceString("Message_ConfirmRemoveCorrelationFunctions"))
        Case Else
          Throw New ArgumentException("UpdateType is invalid.")
      End Select

      ' Declining leaves the workbook and the lists untouched and returns False, the initial value
      ' of l_Success.
      If Not Context.DisplayAppYesNoQuery(l_MessageText) Then
        Return l_Success
      End If

      Dim l_TotalNumToEdit As Integer = p_Indices.Count()
      ' Puts Excel into an update state that shows the status text, with events off unless the
      ' caller asks otherwise. The state is restored after the loop.
      Dim l_ReadyToUpdateInterfaceState As InterfaceState = XLApplication.SetInterfaceState(Context.ExcelApplication, l_StatusBarText, True, True, True, True, p_TurnOffExcelEvents, True)
      ' A cancellable progress window appears only for more than 25 items. l_NumEdited advances
      ' only while that window exists, since it feeds nothing but the percentage.
      Dim l_Progress As ISimpleProgressWindow = If(l_TotalNumToEdit > 25, Context.ShowSimpleProgressWindow(l_StatusBarText, Nothing, Nothing, Nothing, True), Nothing)
      Dim l_NumEdited As Integer = 0
      Dim l_NumSkipped As Integer = 0
      Dim l_UpdatedCells As New List(Of String)
      Dim l_UpdatedIndices As New List(Of Integer)

      ' Indices are processed from highest to lowest, over a materialized copy. Because
      ' l_UpdatedCells keeps only the first index seen per cell, the index recorded for a cell
      ' holding several functions is the highest one selected there.
      For Each l_Index As Integer In p_Indices.OrderByDescending(Of Integer)(Function(x) x).ToList()
        If l_Progress IsNot Nothing Then
          l_NumEdited += 1
          ' Cancelling stops the loop. Items already handled keep their changes and are still
          ' counted and rescanned below.
          If l_Progress.Canceled Then
            Exit For
          End If
          l_Progress.PercentDone = CInt(100 * l_NumEdited / l_TotalNumToEdit)
        End If

        Try
          Select Case (p_UpdateType)
            Case FunctionUpdateType.EditDistributionProperty
              Dim l_Input As ModelInput = GetModelInput(l_Index)
              ' Only writable scans record the cell, because read-only scans have no lists to
              ' patch. The full external address (workbook and sheet included) is used so that it
              ' can be resolved again through Application.Range.
              If FunctionUtilities.EditDistribution(Context, l_Input, p_PropertyToEdit, p_PropertyValue) AndAlso (Not IsReadOnly) Then
                Dim l_CellRange As String = l_Input.Cell.Address(False, False, Microsoft.Office.Interop.Excel.XlReferenceStyle.xlA1, True)
                If (Not l_UpdatedCells.Contains(l_CellRange)) Then
                  l_UpdatedCells.Add(l_CellRange)
                  l_UpdatedIndices.Add(l_Index)
                End If
              End If
            Case FunctionUpdateType.RemoveInput
              Dim l_Input As ModelInput = GetModelInput(l_Index)
              If FunctionUtilities.RemoveInput(Context, l_Input) AndAlso (Not IsReadOnly) Then
                ' Removing one element of a time series affects the whole array. Every element's
                ' cell is recorded, from last to first: if the first input is 10 and there are 4
                ' periods, the cells of inputs 13, 12, 11 and 10 are recorded in that order.
                If l_Input.IsTimeSeries Then
                  Dim l_FirstIndexOfTimeSeries As Integer = l_Input.FirstInputInTimeSeries
                  Dim l_LastIndexOfTimeSeries As Integer = l_FirstIndexOfTimeSeries + l_Input.NumTimePeriods - 1
                  'Iterate in reverse order to avoid updating the cell that all the time series get
                  'converted to.
                  For l_TimeSeriesIndex As Integer = l_LastIndexOfTimeSeries To l_FirstIndexOfTimeSeries Step -1
                    Dim l_CellRange As String = GetModelInput(l_TimeSeriesIndex).Cell.Address(False, False, Microsoft.Office.Interop.Excel.XlReferenceStyle.xlA1, True)
                    If (Not l_UpdatedCells.Contains(l_CellRange)) Then
                      l_UpdatedCells.Add(l_CellRange)
                      l_UpdatedIndices.Add(l_TimeSeriesIndex)
                    End If
                  Next
                Else
                  Dim l_CellRange As String = l_Input.Cell.Address(False, False, Microsoft.Office.Interop.Excel.XlReferenceStyle.xlA1, True)
                  If (Not l_UpdatedCells.Contains(l_CellRange)) Then
                    l_UpdatedCells.Add(l_CellRange)
                    l_UpdatedIndices.Add(l_Index)
                  End If
                End If
              End If
            Case FunctionUpdateType.RemoveOutput
              Dim l_Output As ModelOutput = GetModelOutput(l_Index)
              If FunctionUtilities.RemoveRiskOutput(Context, l_Output) AndAlso (Not IsReadOnly) Then
                Dim l_CellRange As String = l_Output.Cell.Address(False, False, Microsoft.Office.Interop.Excel.XlReferenceStyle.xlA1, True)
                If (Not l_UpdatedCells.Contains(l_CellRange)) Then
                  l_UpdatedCells.Add(l_CellRange)
                  l_UpdatedIndices.Add(l_Index)
                End If
              End If
            Case FunctionUpdateType.RemoveStatFunction
              Dim l_StatFunc As ModelStatFunction = GetModelStatFunction(l_Index)
              If FunctionUtilities.RemoveStatFunction(Context, l_StatFunc) AndAlso (Not IsReadOnly) Then
                Dim l_CellRange As String = l_StatFunc.Cell.Address(False, False, Microsoft.Office.Interop.Excel.XlReferenceStyle.xlA1, True)
                If (Not l_UpdatedCells.Contains(l_CellRange)) Then
                  l_UpdatedCells.Add(l_CellRange)
                  l_UpdatedIndices.Add(l_Index)
                End If

              End If
            Case FunctionUpdateType.RemoveCorrelation
              Dim l_Input As ModelInput = GetModelInput(l_Index)
              If FunctionUtilities.RemoveCorrelationFunction(l_Input) AndAlso (Not IsReadOnly) Then
                Dim l_CellRange As String = l_Input.Cell.Address(False, False, Microsoft.Office.Interop.Excel.XlReferenceStyle.xlA1, True)
                If (Not l_UpdatedCells.Contains(l_CellRange)) Then
                  l_UpdatedCells.Add(l_CellRange)
                  l_UpdatedIndices.Add(l_Index)
                End If

              End If
          End Select
        Catch l_Exception As Exception
          ' A failing item is counted and skipped, and the loop carries on with the remaining
          ' indices.
          l_NumSkipped += 1
        End Try
      Next

      ' The progress window is closed before the summary message is shown, so the message is not
      ' shown behind it.
      If l_Progress IsNot Nothing Then
        l_Progress.Close()
        l_Progress = Nothing
      End If

      If l_ReadyToUpdateInterfaceState IsNot Nothing Then
        l_ReadyToUpdateInterfaceState.Restore(Context.ExcelApplication, False)
        l_ReadyToUpdateInterfaceState = Nothing
      End If

      ' If every item failed the call reports failure. If only some failed it still reports
      ' success, but shows a warning listing no details.
      If l_NumSkipped > 0 Then
        Dim l_MsgText As String
        If l_TotalNumToEdit = l_NumSkipped Then
          l_MsgText = l_stringServer.ResourceString("Message_UnableToModifyFormulas")
          l_Success = False
        Else
          l_MsgText = l_stringServer.ResourceString("Message_UnableToModifyOneOrMoreFormulas")
          l_Success = True
        End If
        Context.DisplayAppMessage(l_MsgText, False, Nothing)
      Else
        l_Success = True
      End If

      If Not IsReadOnly Then
        ' Converts the recorded external addresses back into live ranges for the rescan.
        Dim l_UpdatedRanges() As Microsoft.Office.Interop.Excel.Range = l_UpdatedCells.Select(Function(x) Context.ExcelApplication.Range(x)).ToArray()

        ' Each update type rescans only the list it can affect, and the recorded indices become
        ' that list's start indices. Correlation removal rescans inputs only, because the
        ' correlation function sits in the input's formula.
        Select Case (p_UpdateType)
          Case FunctionUpdateType.EditDistributionProperty,
               FunctionUpdateType.RemoveInput,
               FunctionUpdateType.RemoveCorrelation
            UpdateModelByCells(l_UpdatedRanges, False, True, False, Nothing, l_UpdatedIndices, Nothing)
          Case FunctionUpdateType.RemoveOutput
            UpdateModelByCells(l_UpdatedRanges, True, False, False, l_UpdatedIndices, Nothing, Nothing)
          Case FunctionUpdateType.RemoveStatFunction
            UpdateModelByCells(l_UpdatedRanges, False, False, True, Nothing, Nothing, l_UpdatedIndices)
        End Select

      End If
      Return l_Success
    Catch l_Exception As Exception
      Return False
    End Try
  End Function

  ' Update the model scan with a change in correlations.
  Function UpdateModelCorrelations(Optional p_CorrelationToAdd As CorrelationDefinition = Nothing, Optional p_CorrelationToRemove As CorrelationDefinition = Nothing) As Boolean
    ' Only writable scans hold a mutable definition list, so read-only instances refuse.
    If IsReadOnly Then
      Throw New InvalidOperationException("Object is read-only.")
    End If

    Try
      Dim l_Index As Integer = -1
      Dim l_CellRangesToUpdate As New List(Of String)
      ' Collects, without duplicates, the full address of every input cell attached to a
      ' definition. For a time series attachment every cell of the array formula (CurrentArray) is
      ' added, so the whole series is rescanned.
      Dim AddToCellRangesToUpdate As New Action(Of CorrelationDefinition)(Sub(p_CorrDefinition As CorrelationDefinition)
        For Each l_Attachment As CorrelationAttachmentInstance In p_CorrDefinition.Attachments
          For Each l_AttachedInput As CorrelationAttachmentInput In l_Attachment.AttachedInputs
            Select Case (l_AttachedInput.TypeOfCorrelatedFunction)
              Case TypeOfCorrelatedFunctions.RegularDistribution
                Dim l_CellToAdd As String = l_AttachedInput.ExcelRangeFromRangeLocation(Context.ExcelApplication, True).Address(False, False, Microsoft.Office.Interop.Excel.XlReferenceStyle.xlA1, True)
                If (Not l_CellRangesToUpdate.Contains(l_CellToAdd)) Then
                  l_CellRangesToUpdate.Add(l_CellToAdd)
                End If

              Case TypeOfCorrelatedFunctions.TimeSeries
                Dim l_TimeSeriesRange As Microsoft.Office.Interop.Excel.Range = l_AttachedInput.ExcelRangeFromRangeLocation(Context.ExcelApplication, True)
                For Each l_Cell As Microsoft.Office.Interop.Excel.Range In l_TimeSeriesRange.CurrentArray
                  Dim l_CellRange As String = l_Cell.Address(False, False, Microsoft.Office.Interop.Excel.XlReferenceStyle.xlA1, True)
                  If (Not l_CellRangesToUpdate.Contains(l_CellRange)) Then
                    l_CellRangesToUpdate.Add(l_CellRange)
                  End If
                Next
            End Select

          Next
        Next
      End Sub)

      ' This is the same list object as m_CorrelationDefinitions, not a copy, so removals and
      ' inserts below change the scan's state directly.
      Dim l_Correlations As List(Of CorrelationDefinition) = m_CorrelationDefinitions
      If p_CorrelationToRemove IsNot Nothing Then
        ' The definition passed in may be a different object from the one held in the list. In
        ' that case the held definition whose expanded range overlaps it stands in for it.
        Dim l_CorrelationToRemove = If(l_Correlations.Contains(p_CorrelationToRemove), p_CorrelationToRemove, GetModelCorrelationDefinition(p_CorrelationToRemove.ExcelRange()))
        If l_CorrelationToRemove IsNot Nothing Then
          AddToCellRangesToUpdate.Invoke(l_CorrelationToRemove)
          l_Index = l_Correlations.IndexOf(l_CorrelationToRemove)
          l_Correlations.RemoveAt(l_Index)
        End If
      End If

      ' A definition already in the list is ignored. Otherwise any existing definition overlapping
      ' its range is replaced in place. l_Index also carries over from the removal step, so after
      ' "remove at 2, then add" the new definition is inserted at position 2 instead of appended.
      If p_CorrelationToAdd IsNot Nothing Then
        If Not l_Correlations.Contains(p_CorrelationToAdd) Then
          Dim l_ExistingCorrWithSameName As CorrelationDefinition = GetModelCorrelationDefinition(p_CorrelationToAdd.ExcelRange)
          If l_ExistingCorrWithSameName IsNot Nothing Then
            AddToCellRangesToUpdate.Invoke(l_ExistingCorrWithSameName)
            l_Index = l_Correlations.IndexOf(l_ExistingCorrWithSameName)
            l_Correlations.RemoveAt(l_Index)
          End If

          If l_Index >= 0 Then
            l_Correlations.Insert(l_Index, p_CorrelationToAdd)
          Else
            l_Correlations.Add(p_CorrelationToAdd)
          End If
          ' Add the corr instance.
          AddToCellRangesToUpdate.Invoke(p_CorrelationToAdd)
        End If

      End If

      ' Rescans only the inputs of the affected cells, with start indices defaulting to zero.
      ' Returns True only when at least one cell was collected.
      If l_CellRangesToUpdate.Count > 0 Then
        Dim l_RangesToUpdate() As Microsoft.Office.Interop.Excel.Range = l_CellRangesToUpdate.Select(Function(x) Context.ExcelApplication.Range(x)).ToArray()
        UpdateModelByCells(l_RangesToUpdate, False, True, False, Nothing, Nothing, Nothing)
        Return True
      End If
      Return False
    Catch l_Exception As Exception
      Return False
    End Try
  End Function

  ' The following functions update portions of the model that change during simulation
  Public Sub UpdateModelByCell(ByVal p_Cell As Microsoft.Office.Interop.Excel.Range,
                               Optional ByVal p_ScanOutputs As Boolean = True,
                               Optional ByVal p_ScanInputs As Boolean = True,
                               Optional ByVal p_ScanStatFuncs As Boolean = True,
                               Optional ByVal p_OutputStartIndex As Integer = 0,
                               Optional ByVal p_InputStartIndex As Integer = 0,
                               Optional ByVal p_StatFuncStartIndex As Integer = 0)
    ' Re-parses one cell and brings the outputs, inputs and statistic functions recorded for it
    ' into line with its current formula. The cell's existing entries, a contiguous run found near
    ' the start index, are overwritten in token order. Extra tokens are inserted after the run,
    ' and entries left over are deleted. A cell with no existing entries has its items appended.
    If IsReadOnly Then
      Throw New InvalidOperationException("Object is read-only.")
    End If
    Try
      Dim l_Formula As String = XLRange.GetFormulaXLocal(Me.Context, p_Cell, False)
      ' The parser is disposed when the Using block ends. Token positions are offsets into
      ' l_Formula, which is why the same local formula text is sliced for each item.
      Using Mgr As New ParsedExcelFormula(Me.Context.NativeContext, True, l_Formula)
        If (p_ScanOutputs) Then
          Dim l_OutputsToUpdateCol As IEnumerable(Of Integer) = GetModelIndicesByCell(p_Cell, RiskFunctionType.Output, p_OutputStartIndex)
          Dim l_ModelOutputsScanned As New List(Of Integer)
          Dim l_ModelOutputIndex As Integer = 0
          Dim l_OutputTokens() As ParsedExcelFormula.Token = Mgr.FilterTokens(ParsedExcelFormula.Token.TokenTypes.RiskOutputFunction)
          For Each l_Output As ParsedExcelFormula.Token In l_OutputTokens
            Try
              Dim l_TextSeg As New Galvator.DT.XLUtil.TextSegment(l_Output.Position.Start, l_Output.Position.Length)
              Dim l_OutputFormula As String = l_TextSeg.TextSubstring(l_Formula)
              Dim l_ScannedModelOutput As New UnscannedModelOutput(Context, p_Cell, l_TextSeg, l_OutputFormula)
              ' The cell had no recorded outputs, so the new one is appended at the end of the
              ' list rather than next to its neighbours.
              If l_OutputsToUpdateCol.Count = 0 Then
                m_Outputs.Add(l_ScannedModelOutput)
              Else
                If l_OutputsToUpdateCol.Count > l_ModelOutputIndex Then
                  Dim l_IndexToUpdate As Integer = l_OutputsToUpdateCol(l_ModelOutputIndex)
                  ' Tokens are matched to the existing run by position. The Nth output token in
                  ' the formula replaces the Nth recorded output of the cell.
                  m_Outputs(l_IndexToUpdate) = l_ScannedModelOutput
                  l_ModelOutputsScanned.Add(l_IndexToUpdate)
                Else
                  ' A token beyond the existing run is inserted just after its last index. With
                  ' recorded outputs 7 and 8 and a third token (index 2), the insert goes to 8 +
                  ' (2 - 2) + 1 = 9. Each later extra lands one slot further on.
                  Dim l_CurrentIndex As Integer = l_OutputsToUpdateCol.Last() + (l_ModelOutputIndex - l_OutputsToUpdateCol.Count) + 1
                  m_Outputs.Insert(l_CurrentIndex, l_ScannedModelOutput)
                End If
              End If
              ' The counter advances only after a successful add, so a token whose construction
              ' throws is skipped and the next token takes its slot.
              l_ModelOutputIndex += 1
            Catch l_Exception As Exception

            End Try
          Next
          ' Entries of the old run that were not overwritten no longer exist in the formula.
          ' Removing them from the highest index down keeps the lower indices valid while RemoveAt
          ' shifts the list.
          For l_ImportOutputsToDeleteIndex As Integer = l_OutputsToUpdateCol.Count() - 1 To 0 Step -1
            Dim l_RiskOutputIndex As Integer = l_OutputsToUpdateCol(l_ImportOutputsToDeleteIndex)
            If Not l_ModelOutputsScanned.Contains(l_RiskOutputIndex) Then
              m_Outputs.RemoveAt(l_RiskOutputIndex)
            End If
          Next

        End If

        If (p_ScanInputs) Then
          Dim l_InputsToUpdateCol As IEnumerable(Of Integer) = GetModelIndicesByCell(p_Cell, RiskFunctionType.Input, p_InputStartIndex)
          Dim l_ModelInputsScanned As New List(Of Integer)
          Dim l_ModelInputIndex As Integer = 0

          Dim l_InputTokenTypes As ParsedExcelFormula.Token.TokenTypes

          ' A formula with a time series function contributes only its time series tokens as
          ' inputs. Ordinary distribution tokens in the same formula are not recorded.
          If Mgr.HasTimeSeriesFunction Then
            l_InputTokenTypes = ParsedExcelFormula.Token.TokenTypes.RiskTimeSeriesFunction
          Else
            l_InputTokenTypes = ParsedExcelFormula.Token.TokenTypes.RiskDistributionFunction

          End If

          Dim l_InputTokens() As ParsedExcelFormula.Token = Mgr.FilterTokens(l_InputTokenTypes)
          For Each l_Input As ParsedExcelFormula.Token In l_InputTokens
            Try
              Dim l_TextSeg As New Galvator.DT.XLUtil.TextSegment(l_Input.Position.Start, l_Input.Position.Length)
              Dim l_InputFormula As String = l_TextSeg.TextSubstring(l_Formula)
              ' Array-entered time series formulas expand across several cells, and the parsed
              ' item is told its position so that it can work out which element of the series it
              ' is.
              Dim l_IsArray As Boolean = (p_Cell.HasArray AndAlso Mgr.HasTimeSeriesFunction)
              Dim l_ScannedModelInput As New UnscannedModelInput(Context, p_Cell, l_TextSeg, l_InputFormula, l_ModelInputIndex, l_IsArray)
              If l_InputsToUpdateCol.Count = 0 Then
                ' Later elements of a new time series are inserted at the start index plus their
                ' TimeSeriesIndex, for example 20 + 3 = 23, so that the series stays contiguous
                ' after its first element.
                If l_IsArray AndAlso l_ScannedModelInput.TimeSeriesIndex > 0 Then
                  Dim l_InsertIndex As Integer = p_InputStartIndex + l_ScannedModelInput.TimeSeriesIndex
                  m_Inputs.Insert(l_InsertIndex, l_ScannedModelInput)
                Else

                  m_Inputs.Add(l_ScannedModelInput)
                End If
              Else
                If l_InputsToUpdateCol.Count > l_ModelInputIndex Then
                  Dim l_IndexToUpdate As Integer = l_InputsToUpdateCol(l_ModelInputIndex)
                  m_Inputs(l_IndexToUpdate) = l_ScannedModelInput
                  l_ModelInputsScanned.Add(l_IndexToUpdate)
                Else
                  Dim l_CurrentIndex As Integer = l_InputsToUpdateCol.Last() + (l_ModelInputIndex - l_InputsToUpdateCol.Count) + 1
                  m_Inputs.Insert(l_CurrentIndex, l_ScannedModelInput)
                End If

              End If
              l_ModelInputIndex += 1
            Catch l_Exception As Exception

            End Try
          Next
          For l_ImportInputsToDeleteIndex As Integer = l_InputsToUpdateCol.Count() - 1 To 0 Step -1
            Dim l_RiskInputIndex As Integer = l_InputsToUpdateCol(l_ImportInputsToDeleteIndex)
            If Not l_ModelInputsScanned.Contains(l_RiskInputIndex) Then
              m_Inputs.RemoveAt(l_RiskInputIndex)
            End If
          Next

        End If


        If (p_ScanStatFuncs) Then
          Dim l_FunctionsToUpdateCol As IEnumerable(Of Integer) = GetModelIndicesByCell(p_Cell, RiskFunctionType.Statistic, p_StatFuncStartIndex)
          Dim l_StatFunctionsScanned As New List(Of Integer)
          ' Statistic tokens are gathered category by category in the same theoretical,
          ' sim-result, six-sigma order as the combined index. A single running counter spans all
          ' three, so replacement stays positional across categories.
          Dim l_TypesOfFuncs As New List(Of KeyValuePair(Of ParsedExcelFormula.Token.TokenTypes, StatFunctionCategory))
          l_TypesOfFuncs.Add(New KeyValuePair(Of ParsedExcelFormula.Token.TokenTypes, StatFunctionCategory)(
                             ParsedExcelFormula.Token.TokenTypes.RiskTheoStatisticFunction, StatFunctionCategory.Theoretical))
          l_TypesOfFuncs.Add(New KeyValuePair(Of ParsedExcelFormula.Token.TokenTypes, StatFunctionCategory)(
                             ParsedExcelFormula.Token.TokenTypes.RiskStatisticFunction, StatFunctionCategory.SimResult))
          l_TypesOfFuncs.Add(New KeyValuePair(Of ParsedExcelFormula.Token.TokenTypes, StatFunctionCategory)(
                             ParsedExcelFormula.Token.TokenTypes.RiskSixSigmaFunction, StatFunctionCategory.SixSigma))
          Dim l_ImportStatisticFunctionIndex As Integer = 0
          For Each l_StatFunction As KeyValuePair(Of ParsedExcelFormula.Token.TokenTypes, StatFunctionCategory) In l_TypesOfFuncs
            Dim l_StatTokens() As ParsedExcelFormula.Token = Mgr.FilterTokens(l_StatFunction.Key)
            For Each l_Function As ParsedExcelFormula.Token In l_StatTokens
              Try
                Dim l_TextSeg As New Galvator.DT.XLUtil.TextSegment(l_Function.Position.Start, l_Function.Position.Length)
                Dim l_FunctionFormula As String = l_TextSeg.TextSubstring(l_Formula)
                Dim l_ScannedModelStatFunction As New UnscannedModelStatFunction(Context, l_StatFunction.Value, p_Cell, l_TextSeg, l_FunctionFormula)
                If l_FunctionsToUpdateCol.Count = 0 Then
                  m_StatFunctions.Add(l_ScannedModelStatFunction)
                Else
                  If l_FunctionsToUpdateCol.Count > l_ImportStatisticFunctionIndex Then
                    Dim l_IndexToUpdate As Integer = l_FunctionsToUpdateCol(l_ImportStatisticFunctionIndex)
                    m_StatFunctions(l_IndexToUpdate) = l_ScannedModelStatFunction
                    l_StatFunctionsScanned.Add(l_IndexToUpdate)
                  Else
                    Dim l_CurrentIndex As Integer = l_FunctionsToUpdateCol.Last() + (l_ImportStatisticFunctionIndex - l_FunctionsToUpdateCol.Count) + 1
                    m_StatFunctions.Insert(l_CurrentIndex, l_ScannedModelStatFunction)
                  End If
                End If
                l_ImportStatisticFunctionIndex += 1
              Catch l_Exception As Exception

              End Try

            Next
          Next
          ' Same reverse removal as for outputs: stale statistic entries of this cell are dropped
          ' from the highest index down.
          For l_ImportStatFunctionsToDeleteIndex As Integer = l_FunctionsToUpdateCol.Count() - 1 To 0 Step -1
            Dim l_RiskStatFunctionIndex As Integer = l_FunctionsToUpdateCol(l_ImportStatFunctionsToDeleteIndex)
            If Not l_StatFunctionsScanned.Contains(l_RiskStatFunctionIndex) Then
              m_StatFunctions.RemoveAt(l_RiskStatFunctionIndex)
            End If
          Next
        End If


      End Using

    Catch l_Exception As Exception

    End Try

  End Sub

  ' The following functions update portions of the model that change during simulation
  Public Sub UpdateModelByCells(ByVal p_Cells As IEnumerable(Of Microsoft.Office.Interop.Excel.Range),
                                Optional ByVal p_ScanOutputs As Boolean = True,
                                Optional ByVal p_ScanInputs As Boolean = True,
                                Optional ByVal p_ScanStatFuncs As Boolean = True,
                                Optional ByVal p_OutputStartIndices As IEnumerable(Of Integer) = Nothing,
                                Optional ByVal p_InputStartIndices As IEnumerable(Of Integer) = Nothing,
                                Optional ByVal p_StatFuncStartIndices As IEnumerable(Of Integer) = Nothing)
    ' Only writable scans can be patched, so read-only instances refuse before the interface state
    ' is touched.
    If IsReadOnly Then
      Throw New InvalidOperationException("Object is read-only.")
    End If

    ' Shows the updating status and switches Excel into update mode. The Finally block restores
    ' this even when a cell fails or the full rescan throws.
    Dim l_ReadyToUpdateInterfaceState As InterfaceState = XLApplication.SetInterfaceState(Context.ExcelApplication,
                                                                    m_StringServer.ResourceString("ExcelStatus_UpdatingModelList"),
                                                                    True, True, True, True, True, False)

    Try
      Dim l_Count As Integer = p_Cells.Count

      ' For more than MODELSCAN_THRESHOLD cells one full rescan, correlations included, replaces
      ' the per-cell patching and ignores every start index.
      If l_Count > MODELSCAN_THRESHOLD Then
        ' Extreme numbers of changed cells trigger a full model scan for raw performance speedup.
        Me.UpdateModel(True, False)
      Else
        ' Missing start-index sequences default to zero for every cell, which makes
        ' UpdateModelByCell search the list from its beginning.
        If p_OutputStartIndices Is Nothing Then
          p_OutputStartIndices = Enumerable.Repeat(0, l_Count).ToArray()
        End If
        If p_InputStartIndices Is Nothing Then
          p_InputStartIndices = Enumerable.Repeat(0, l_Count).ToArray()
        End If
        If p_StatFuncStartIndices Is Nothing Then
          p_StatFuncStartIndices = Enumerable.Repeat(0, l_Count).ToArray()
        End If
        For l_Index As Integer = 0 To l_Count - 1
          'Update the status bar every 100 cells to reduce load on excel.
          If (l_Index Mod 100 = 0) Then
            Dim l_StatusBarText As String = m_StringServer.ResourceString("ExcelStatus_AtRISKFunctionsFound", CStr(l_Index), CStr(l_Count))
            XLApplication.SetStatusBar(Context.ExcelApplication, l_StatusBarText)
          End If
          ' Update the next formula cell.
          Me.UpdateModelByCell(p_Cells(l_Index), p_ScanOutputs, p_ScanInputs, p_ScanStatFuncs, p_OutputStartIndices(l_Index), p_InputStartIndices(l_Index), p_StatFuncStartIndices(l_Index))
        Next

      End If

    Catch l_Exception As Exception
      ' Errors occur during operations with temporary EXCEL_LAUNCHER workbooks.
    Finally
      If l_ReadyToUpdateInterfaceState IsNot Nothing Then
        l_ReadyToUpdateInterfaceState.Restore(Me.Context.ExcelApplication, False)
      End If
    End Try
  End Sub

  ' Name Ranges

#Region "Xl_ExcelNames"

  ' Return a list of all the Input Category names, in no particular order, that can be found
  ' in the list of inputs in this scan.  Column or row header cells are used to determine
  ' names.  
  Public Function GetInputCategoryNames(ByVal p_HeadingType As HeadingType) As IEnumerable(Of String)
    ' Distinct, non-empty category names in the order first met. Duplicates are filtered with a
    ' linear Contains, so the cost grows with the number of inputs times the number of distinct
    ' names.
    Dim l_CategoryNames As List(Of String) = New List(Of String)
    For l_IInput As Integer = 0 To NumInputs - 1
      Dim l_CategoryName As String = GetModelInput(l_IInput).Category(p_HeadingType)
      If Not String.IsNullOrEmpty(l_CategoryName) AndAlso Not l_CategoryNames.Contains(l_CategoryName) Then
        l_CategoryNames.Add(l_CategoryName)
      End If
    Next
    Return l_CategoryNames
  End Function

  Public Function GetTimeSeriesInputsIntersectingRange(ByVal p_Range As Microsoft.Office.Interop.Excel.Range) As List(Of ModelInput)
    Dim l_TimeSeriesInputs As New List(Of ModelInput)

    ' Only the first element of each series (TimeSeriesIndex 0) is tested, using the series' whole
    ' range, so each time series appears at most once however many of its cells the range covers.
    For l_IInput As Integer = 0 To NumInputs - 1
      Dim l_Input As ModelInput = GetModelInput(l_IInput)
      If l_Input.TimeSeriesIndex = 0 AndAlso XLRange.Overlap(l_Input.GetTimeSeriesRange(), p_Range) Then l_TimeSeriesInputs.Add(l_Input)
    Next

    Return l_TimeSeriesInputs
  End Function

  ' If there are outputs present that are in a range currently, send a list of the distinct
  ' output range names, in no particular order, for outputs 
  ' **that are currently in named ranges in this scan.**
  Public Function GetOutputRangeNames(ByVal p_HeadingType As HeadingType) As IEnumerable(Of String)
    Dim l_RangeNames As List(Of String) = New List(Of String)
    Dim l_OutputName As String
    ' Distinct names are collected in the order first seen. Read-only scans stop at the first
    ' output with a blank name, as the comment below explains.
    For l_IOutput As Integer = 0 To NumOutputs - 1
      l_OutputName = GetModelOutput(l_IOutput).RangeName(p_HeadingType)
      If String.IsNullOrEmpty(l_OutputName) Then
        If Not IsReadOnly Then
          ' Continue searching for more outputs with names if our model is writable.
          ' This is because the output names are user-defined and could be located anywhere.
          ' However, if the model scan is read-only, then we may stop searching once an empty label is found.
          ' The reason for this is that we find output names by searching for the closest header-like string in the given direction.
          ' As soon as we reach the first blank, no more names will be found.
          Continue For
        End If
        Exit For
      End If
      If Not l_RangeNames.Contains(l_OutputName) Then
        l_RangeNames.Add(l_OutputName)
      End If
    Next
    Return l_RangeNames
  End Function

  Public Function GetOutputsInRange(ByVal p_RangeName As String) As IEnumerable(Of ModelOutput)
    Dim l_OutputsInRange As List(Of ModelOutput) = New List(Of ModelOutput)
    For l_IOutput As Integer = 0 To NumOutputs - 1
      Dim l_ModelOutput As ModelOutput = GetModelOutput(l_IOutput)
      ' Always compares the user-defined range name, whatever heading type other members were
      ' asked about.
      If l_ModelOutput.RangeName(HeadingType.UserDefined) = p_RangeName Then
        l_OutputsInRange.Add(l_ModelOutput)
      End If
    Next
    Return l_OutputsInRange
  End Function

#End Region

  ' Take a list of function indices and remove them from the list if they are embedded within 
  ' the formula of a function belonging to said list.
  Public Function RemoveEmbeddedItems(ByVal p_Indices As IEnumerable(Of Integer), ByVal p_FunctionType As RiskFunctionType) As IEnumerable(Of Integer)

    ' Works on a copy, so the caller's sequence is untouched. Each index is compared only with the
    ' entries before it in the copy, stopping at the first one in a different cell, so embedded
    ' functions are found only when indices for the same cell are adjacent and the outer one comes
    ' first.
    Dim l_Result As New List(Of Integer)(p_Indices)

    Select Case p_FunctionType
      Case RiskFunctionType.Input:

        For lIndex As Integer = l_Result.Count - 1 To 0 Step -1

          Dim l_CurFunctionIndex As Integer = l_Result(lIndex)
          Dim l_CurInput As ModelInput = GetModelInput(l_CurFunctionIndex)

          ' Time series elements are reduced to the series' first index. For [11, 12] in a series
          ' starting at 10, 12 becomes 10 and 11 is then dropped because 10 is already present,
          ' leaving [10].
          If l_CurInput.IsTimeSeries Then
            If l_CurInput.TimeSeriesIndex <> 0 Then
              Dim l_FirstIndexOfTimeSeries As Integer = l_CurInput.FirstInputInTimeSeries
              If (l_Result.Contains(l_FirstIndexOfTimeSeries)) Then
                l_Result.RemoveAt(lIndex)
              Else
                l_Result(lIndex) = l_FirstIndexOfTimeSeries
              End If
            End If
          Else

            For l_PreceedingFunctionIndex As Integer = lIndex - 1 To 0 Step -1
              Dim l_PreceedingFunctionIndexInGroup As Integer = l_Result(l_PreceedingFunctionIndex)
              Dim l_PreceedingFunction As ModelInput = GetModelInput(l_PreceedingFunctionIndexInGroup)

              If Not XLRange.Equivalent(l_CurInput.Cell, l_PreceedingFunction.Cell()) Then
                Exit For
              End If

              ' If index 4's formula segment spans characters 0 to 30 of cell A1 and index 5's
              ' spans 10 to 20 of the same cell, 5 is nested inside 4 and is removed.
              If l_PreceedingFunction.FormulaSegment.Encompasses(l_CurInput.FormulaSegment) Then
                l_Result.RemoveAt(lIndex)
                Exit For
              End If
            Next
          End If
        Next
      ' Statistic functions use the same adjacency-and-encompass rule as plain inputs, with no
      ' time series handling.
      Case RiskFunctionType.Statistic:

        For lIndex As Integer = l_Result.Count - 1 To 0 Step -1

          Dim l_CurFunctionIndex As Integer = l_Result(lIndex)
          Dim l_CurStatFunc As ModelStatFunction = GetModelStatFunction(l_CurFunctionIndex)

          For l_PreceedingFunctionIndex As Integer = lIndex - 1 To 0 Step -1
            Dim l_PreceedingFunctionIndexInGroup As Integer = l_Result(l_PreceedingFunctionIndex)
            Dim l_PreceedingFunction As ModelStatFunction = GetModelStatFunction(l_PreceedingFunctionIndexInGroup)

            If Not XLRange.Equivalent(l_CurStatFunc.Cell(), l_PreceedingFunction.Cell()) Then
              Exit For
            End If

            If l_PreceedingFunction.FormulaSegment.Encompasses(l_CurStatFunc.FormulaSegment) Then
              l_Result.RemoveAt(lIndex)
              Exit For
            End If
          Next

        Next
      ' Outputs use the same rule. Only outputs of the same cell whose formula segments nest are
      ' collapsed.
      Case RiskFunctionType.Output:

        For lIndex As Integer = l_Result.Count - 1 To 0 Step -1

          Dim l_CurFunctionIndex As Integer = l_Result(lIndex)
          Dim l_CurOutput As ModelOutput = GetModelOutput(l_CurFunctionIndex)

          For l_PreceedingFunctionIndex As Integer = lIndex - 1 To 0 Step -1
            Dim l_PreceedingFunctionIndexInGroup As Integer = l_Result(l_PreceedingFunctionIndex)
            Dim l_PreceedingFunction As ModelOutput = GetModelOutput(l_PreceedingFunctionIndexInGroup)

            If Not XLRange.Equivalent(l_CurOutput.Cell(), l_PreceedingFunction.Cell()) Then
              Exit For
            End If

            If l_PreceedingFunction.FormulaSegment.Encompasses(l_CurOutput.FormulaSegment) Then
              l_Result.RemoveAt(lIndex)
              Exit For
            End If
          Next

        Next

      Case Else
        Throw New ArgumentException("FunctionType is invalid.")
    End Select

    Return l_Result

  End Function

#Region "Non GUI members below"

  ''' <summary>
  ''' Supplies localized status and error text for this class. It is set in the constructor before
  ''' the first scan.
  ''' </summary>
  Private m_StringServer As StringServer
  Private m_NativeScan As ScanResults = Nothing 'Contains input and output data from current model scan.
  ''' <summary>
  ''' The three item lists are filled only in writable mode. In read-only mode they stay empty, and
  ''' every count and lookup goes to m_NativeScan instead.
  ''' </summary>
  Private m_Inputs As List(Of ModelInput)
  Private m_Outputs As List(Of ModelOutput)
  Private m_StatFunctions As List(Of ModelStatFunction)
  ''' <summary>
  ''' Recreated on every UpdateModel, even when correlations are not scanned. The correlation
  ''' lookups check m_CorrelationsHaveBeenScanned rather than whether this list is empty.
  ''' </summary>
  Private m_CorrelationDefinitions As List(Of CorrelationDefinition)
  ''' <summary>
  ''' Set only by a scan that includes correlations. Most correlation lookups throw PalException
  ''' while it is False.
  ''' </summary>
  Private m_CorrelationsHaveBeenScanned As Boolean
  ''' <summary>
  ''' Filled only when error scanning is enabled. GetScannedModelInput matches entries to inputs
  ''' through their Index.
  ''' </summary>
  Private m_InputErrors As IEnumerable(Of Galvator.DT.Simulation.Excel.RunningExcelSimLibContext.DistributionErrInfo)

  Private Sub UpdateModel(ByVal p_IncludeCorrelations As Boolean, ByVal p_ThrowExceptionIfSheetUnprotectionNeeded As Boolean)
    ' Runs a full rescan. It resets the lists, asks the native layer to scan, wraps the results,
    ' optionally collects attached then unattached correlations, caches error info and the non-SRA
    ' indices, and in writable mode rebuilds the lists from the scan. The order matters, because
    ' the list rebuild reads m_StatisticFuncsNonSRAIndices.
    Try
      Context.DebugLog.WriteText("ModelScan.UpdateModel - Entered", False)
      ' When the caller wants an exception instead of an unprotection prompt, the protected-sheet
      ' manager is armed for this scan and reset in Finally.
      If (p_ThrowExceptionIfSheetUnprotectionNeeded) Then
        Context.ProtectedSheetManager.AutoCancelConfigure()
      End If

      'Completely rescans everything in the workbook.
      'Stores indexes of all inputs, outputs, statfuncs in the workbook.

      m_Inputs = New List(Of ModelInput)
      m_Outputs = New List(Of ModelOutput)
      m_StatFunctions = New List(Of ModelStatFunction)
      m_CorrelationDefinitions = New List(Of CorrelationDefinition)

      Dtools.PerformModelScan(p_IncludeCorrelations)

      m_NativeScan = New ScanResults(Context.NativeContext)

      If p_IncludeCorrelations Then
        m_CorrelationsHaveBeenScanned = True
        ' Attached correlations are collected first so that the unattached pass can skip names
        ' already claimed by them.
        ScanAttachedCorrelations(m_NativeScan.Correlations)
        ScanUnattachedCorrelations(Context, True)
      End If

      If ErrorScanningEnabled Then
        m_InputErrors = m_NativeScan.GetInputErrors()
      End If

      if( Not m_IncludeHiddenSRAFunctions) Then
        ' Must be set before any statistic function is materialized, since the counts and
        ' GetScannedModelStatFunction index through it whenever hidden SRA functions are excluded.
        m_StatisticFuncsNonSRAIndices = m_NativeScan.GetStatisticFunctionsNonSraIndices()
      End If 

      If (Not IsReadOnly) Then
        ' Cache keys are plain indices, so entries from a previous scan would map to the wrong
        ' items now. They are cleared before the lists are rebuilt.
        m_CachedInputs.Clear()
        m_CachedOutputs.Clear()
        m_CachedStatFunctions.Clear()

        For l_IInput As Integer = 0 To m_NativeScan.Inputs.Length - 1
          m_Inputs.Add(GetScannedModelInput(l_IInput))
        Next

        For l_IOutput As Integer = 0 To m_NativeScan.Outputs.Length - 1
          m_Outputs.Add(GetScannedModelOutput(l_IOutput))
        Next

        ' The loop bound is the combined statistic count. With 2 theoretical, 3 visible sim-result
        ' and 1 six-sigma function it runs l_IStat = 0 to 5.
        For l_IStat As Integer = 0 To m_NativeScan.TheoStatisticFuncs.Length + If(m_IncludeHiddenSRAFunctions, m_NativeScan.StatisticFuncs.Length, m_StatisticFuncsNonSRAIndices.Length) + m_NativeScan.SixSigmaFuncs.Length - 1
          m_StatFunctions.Add(GetScannedModelStatFunction(l_IStat))
        Next
      End If

    Catch l_Exception As DtoolsException
      ' Native scan failures become one displayable message: a localized header, a blank line,
      ' then the native error text.
      Throw New PalDisplayableException(m_StringServer.ResourceString("Message_UnableToScan") & vbCrLf & vbCrLf & l_Exception.Message)
    Catch l_Exception As OperationCanceledException
      ' With the auto-cancel mode armed, a cancelled unprotection is passed to the manager, which
      ' can raise its own exception. Otherwise the cancellation is rethrown.
      If (p_ThrowExceptionIfSheetUnprotectionNeeded) Then
        Context.ProtectedSheetManager.AutoCancelThrowExceptionIfOccurred()
        Return
      Else
        Throw l_Exception
      End If

    Catch l_Exception As Exception
      Throw l_Exception
    Finally
      If (p_ThrowExceptionIfSheetUnprotectionNeeded) Then
        Context.ProtectedSheetManager.AutoCancelReset()
      End If
      Context.DebugLog.WriteText("ModelScan.UpdateModel - Exited", False)
    End Try
  End Sub


  ' Create new regular attached correlations that have not yet been assigned definitions off a list of correlation instances
  ' Note that regular correlatons are attached if they have a doubly attached list of corr instances
  Private Sub ScanAttachedCorrelations(ByVal p_Correlations As ScanResults.CorrelationsList)
    ' The bound comes from m_NativeScan.Correlations while p_Correlations is indexed, and these
    ' are the same object when called from UpdateModel. The first exception ends the whole pass
    ' and keeps the definitions added so far.
    For l_ICorrelation As Integer = 0 To m_NativeScan.Correlations.Length - 1
      Try
        Dim l_Correlation As ScanResults.Correlation = p_Correlations(l_ICorrelation)
        ' This routine adds new regular attached correlations that have not yet been assigned definitions
        Dim l_CorrelationDefinition As CorrelationDefinition =
          CorrelationDefinition.CreateAttachedDefinitionFromScan(Context, l_Correlation)
        ' A definition comes back as Nothing when the scanned correlation yields none, and only
        ' non-null results are added.
        If l_CorrelationDefinition IsNot Nothing Then
          m_CorrelationDefinitions.Add(l_CorrelationDefinition)
        End If
      Catch l_Exception As Exception
        ' Errors occur during operations with temporary EXCEL_LAUNCHER workbooks.
        Exit For
      End Try
    Next
  End Sub

  ' Routine called after a scan is done to clean up/delete any unattached names that are not
  ' assigned to a correlation.  Can be called by macro if desired to force cleanup of stale
  ' no-longer-used-corr names.
  Private Sub ScanUnattachedCorrelations(ByVal p_Context As RiskContext, ByVal p_OkToCleanUpDuringScan As Boolean)
    ' Searches the defined names of every open workbook, not just scanned ones. A name carrying
    ' either correlation prefix, with no scanned definition of the stripped name in that workbook,
    ' becomes an unattached definition of the matching method (copula or matrix).
    For Each l_Workbook As Microsoft.Office.Interop.Excel.Workbook In p_Context.ExcelApplication.Workbooks
      For Each l_Name As Microsoft.Office.Interop.Excel.Name In l_Workbook.Names
        Dim l_NameAsString As String = XLRange.DequalifiedRangeReference(l_Name.Name)
        If l_NameAsString.StartsWith("_RiskCopula_") Then
          l_NameAsString = l_NameAsString.Replace("_RiskCopula_", "")
          ' Name matching here is case-insensitive and tied to the workbook through
          ' CorrelationDefinitionWithNameInWorkbook, so a same-named correlation in another
          ' workbook does not hide this one.
          If CorrelationDefinitionWithNameInWorkbook(l_NameAsString, l_Workbook) Is Nothing Then
            Dim l_CorrDefinition As CorrelationDefinition =
              CreateUnattachedDefinition(l_Workbook, l_NameAsString, p_OkToCleanUpDuringScan, CorrelationMethod.Copula)
            If l_CorrDefinition IsNot Nothing Then
              m_CorrelationDefinitions.Add(l_CorrDefinition)
            End If
          End If
        End If

        If l_NameAsString.StartsWith("_RiskCorrMatrix_") Then
          l_NameAsString = l_NameAsString.Replace("_RiskCorrMatrix_", "")
          If CorrelationDefinitionWithNameInWorkbook(l_NameAsString, l_Workbook) Is Nothing Then
            Dim l_CorrDefinition As CorrelationDefinition =
              CreateUnattachedDefinition(l_Workbook, l_NameAsString, p_OkToCleanUpDuringScan, CorrelationMethod.Matrix)
            If l_CorrDefinition IsNot Nothing Then
              m_CorrelationDefinitions.Add(l_CorrDefinition)
            End If
          End If
        End If

      Next
    Next
  End Sub

  ' Create a new definition object that does not have a doubly attached correlation.  This should only be for names
  ' that have no instances.  Clean up the name if bad data.
  Private Function CreateUnattachedDefinition(ByVal p_Workbook As Microsoft.Office.Interop.Excel.Workbook,
                                              ByVal p_Name As String,
                                              ByVal p_OKToDeleteStaleNames As Boolean,
                                              ByVal p_CorrelationMethod As CorrelationMethod) As CorrelationDefinition
    '------------ bug checks
    If p_Workbook Is Nothing Then
      Throw New ArgumentNullException("Workbook")
    End If
    ' An empty name is rejected up front.
    If p_Name = "" Then
      Throw New ArgumentException("Name")
    End If
    '-------------------


    If Not XLWorkbook.DefinedNameExists(p_Workbook, p_Name, True) Then
      If p_OKToDeleteStaleNames Then
        CorrelationDefinition.DeleteDefinedNames(p_Workbook, p_Name, p_CorrelationMethod)
      End If
      Return Nothing
    End If
    Dim l_RefersTo As Microsoft.Office.Interop.Excel.Range = Nothing
    Try
      ' RefersToRange throws when the name does not refer to a cell range, and such names are
      ' skipped by returning Nothing.
      l_RefersTo = p_Workbook.Names.Item(p_Name).RefersToRange
    Catch l_Exception As Exception
      Return Nothing
    End Try
    Return CorrelationDefinition.CreateUnattachedDefinitionFromScan(Context, p_Name, l_RefersTo, p_CorrelationMethod)
  End Function

  ''' <summary>
  ''' One cache per item kind, keyed by index in the native scan. Each is emptied completely on
  ''' reaching CACHE_MAX_CAPACITY entries, so repeated calls return the same object only while it
  ''' stays cached.
  ''' </summary>
  Private m_CachedInputs As New Dictionary(Of Integer, ScannedModelInput)
  Private m_CachedOutputs As New Dictionary(Of Integer, ScannedModelOutput)
  Private m_CachedStatFunctions As New Dictionary(Of Integer, ScannedModelStatFunction)

  ' Retrieves the ModelInput from the list of inputs at the given index from the
  ' cache, else creating it.
  Friend Function GetScannedModelInput(ByVal p_ItemIndex As Integer) As ScannedModelInput
    ' Valid indices run from 0 to Inputs.Length - 1, and anything else throws. GetModelInput turns
    ' that exception into Nothing.
    If p_ItemIndex < 0 _
      Or (p_ItemIndex > m_NativeScan.Inputs.Length - 1) Then
      Throw New ArgumentOutOfRangeException("ItemIndex")

    End If

    Dim l_CacheKey As Integer = p_ItemIndex
    Dim l_ScannedInput As ScannedModelInput = Nothing

    ' Check if we already have the item cached away.

    If (m_CachedInputs.TryGetValue(l_CacheKey, l_ScannedInput)) Then
      Return l_ScannedInput
    Else
      ' Create a new item.
      l_ScannedInput = If(ErrorScanningEnabled,
      New ScannedModelInput(Context, m_NativeScan.Inputs(l_CacheKey),
                            m_InputErrors.FirstOrDefault(Function(x) (x.Index = l_CacheKey))),
      New ScannedModelInput(Context, m_NativeScan.Inputs(l_CacheKey), Nothing))

      ' Cache the item.
      If (m_CachedInputs.Count >= CACHE_MAX_CAPACITY) Then

        ' The cache is cleared entirely rather than evicting a single entry. Asking for a 129th
        ' distinct index empties it and starts again with just that item.
        m_CachedInputs.Clear()
      End If

      m_CachedInputs.Add(l_CacheKey, l_ScannedInput)
      Return l_ScannedInput
    End If
  End Function

  ' Retrieves the ModelOutput from the list of outputs at the given index from the
  ' cache, else creating it.
  Friend Function GetScannedModelOutput(ByVal p_ItemIndex As Integer) As ScannedModelOutput
    ' Same range check as for inputs, against the native output array.
    If p_ItemIndex < 0 _
      Or (p_ItemIndex > m_NativeScan.Outputs.Length - 1) Then
      Throw New ArgumentOutOfRangeException("ItemIndex")

    End If

    Dim l_CacheKey As Integer = p_ItemIndex
    Dim l_ScannedOutput As ScannedModelOutput = Nothing

    ' Check if we already have the item cached away.

    If (m_CachedOutputs.TryGetValue(l_CacheKey, l_ScannedOutput)) Then
      Return l_ScannedOutput
    Else
      ' Create a new item.
      l_ScannedOutput = New ScannedModelOutput(Context, m_NativeScan.Outputs(p_ItemIndex))

      ' Cache the item.
      If (m_CachedOutputs.Count >= CACHE_MAX_CAPACITY) Then

        ' Same eviction as for inputs: a full output cache is emptied before the new item is
        ' added.
        m_CachedOutputs.Clear()
      End If

      m_CachedOutputs.Add(l_CacheKey, l_ScannedOutput)
      Return l_ScannedOutput
    End If
  End Function


  ' Retrieves the ModelStatFunction from the list of statistic functions
  ' at the given index from the cache, else creating it.
  Friend Function GetScannedModelStatFunction(ByVal p_ItemIndex As Integer) As ScannedModelStatFunction
    ' Sim-result functions visible in this scan, either all of them or only the non-SRA ones. This
    ' count sets where the six-sigma block begins in the combined index.
    Dim l_StatFunctionCount As Integer = If(m_IncludeHiddenSRAFunctions, m_NativeScan.StatisticFuncs.Length, m_StatisticFuncsNonSRAIndices.Length)
    ' Valid indices run from 0 to theoretical + visible sim-result + six-sigma - 1. With 2 + 3 + 2
    ' functions that is 0 to 6.
    If p_ItemIndex < 0 _
      Or (p_ItemIndex > m_NativeScan.TheoStatisticFuncs.Length + l_StatFunctionCount + m_NativeScan.SixSigmaFuncs.Length - 1) Then
      Throw New ArgumentOutOfRangeException("ItemIndex")
    End If

    Dim l_CacheKey As Integer = p_ItemIndex
    Dim l_ScannedStatFunc As ScannedModelStatFunction = Nothing

    ' Check if we already have the item cached away.
    If (m_CachedStatFunctions.TryGetValue(l_CacheKey, l_ScannedStatFunc)) Then
      Return l_ScannedStatFunc
    Else
      ' The ordering of Theoretical, SimResult and SixSigma functions is
      ' necessarily the same as the underlying scan data
      If p_ItemIndex < m_NativeScan.TheoStatisticFuncs.Length Then
        l_ScannedStatFunc = New ScannedModelStatFunction(Context, m_NativeScan.TheoStatisticFuncs(p_ItemIndex))
      ElseIf p_ItemIndex < m_NativeScan.TheoStatisticFuncs.Length + l_StatFunctionCount Then
        ' With hidden SRA functions excluded, the position within the sim-result block is mapped
        ' through the index table. With 2 theoretical and non-SRA indices [0, 3, 4], combined
        ' index 3 becomes position 1, which is StatisticFuncs(3).
        Dim l_IndexWithinArray As Integer = If(
          m_IncludeHiddenSRAFunctions,
          p_ItemIndex - m_NativeScan.TheoStatisticFuncs.Length,
          m_StatisticFuncsNonSRAIndices(p_ItemIndex - m_NativeScan.TheoStatisticFuncs.Length))
        l_ScannedStatFunc = New ScannedModelStatFunction(Context, m_NativeScan.StatisticFuncs(l_IndexWithinArray))
      Else
        ' The remainder indexes the six-sigma array. In the example above, combined index 5 gives
        ' 5 - 2 - 3 = 0.
        Dim l_IndexWithinArray As Integer =
          (p_ItemIndex - m_NativeScan.TheoStatisticFuncs.Length - l_StatFunctionCount)
        l_ScannedStatFunc = New ScannedModelStatFunction(Context, m_NativeScan.SixSigmaFuncs(l_IndexWithinArray))
      End If

      ' Cache the item.
      If (m_CachedStatFunctions.Count >= CACHE_MAX_CAPACITY) Then

        m_CachedStatFunctions.Clear()
      End If

      m_CachedStatFunctions.Add(l_CacheKey, l_ScannedStatFunc)
      Return l_ScannedStatFunc
    End If
  End Function

  Friend Function GetModelIndicesByCell(ByVal p_Cell As Microsoft.Office.Interop.Excel.Range,
                                         ByVal p_FunctionType As RiskFunctionType,
                                         Optional p_StartIndex As Integer = 0) As IEnumerable(Of Integer)
    ' Returns, in ascending order, the indices of the items of one kind that live in p_Cell.
    ' Read-only mode walks every native cell of every live workbook and collects the native Index
    ' values, ignoring p_StartIndex. Writable mode finds the contiguous run of matching entries
    ' around p_StartIndex in the list.
    Dim l_ModelFunctionIndices As New List(Of Integer)
    If (IsReadOnly) Then
      For l_WorkbookIndex As Integer = 0 To m_NativeScan.Workbooks.Length - 1
        Dim l_Workbook As Galvator.DT.Simulation.Excel.Workbook = m_NativeScan.Workbooks(l_WorkbookIndex)
        Dim l_XlWorkbook As Microsoft.Office.Interop.Excel.Workbook = XLWorkbook.FromName(Me.Context.ExcelApplication, l_Workbook.Name)
        ' Workbooks in the scan that are no longer open are skipped, so their functions are never
        ' matched.
        If (l_XlWorkbook Is Nothing) Then
          Continue For
        End If
        For l_WorksheetIndex As Integer = 0 To l_Workbook.Worksheets.Length - 1
          Dim l_Worksheet As Galvator.DT.Simulation.Excel.Worksheet = l_Workbook.Worksheets(l_WorksheetIndex)
          For l_RangeIndex As Integer = 0 To l_Worksheet.Cells.Length - 1
            Dim l_NativeRange As Galvator.DT.Simulation.Excel.Cell = l_Worksheet.Cells(l_RangeIndex)
            Dim l_NativeXLRange As Microsoft.Office.Interop.Excel.Range = XLRange.FromFullyQualifiedString(l_NativeRange.FullyQualifiedAddress, Me.Context.ExcelApplication)
            If XLRange.Equivalent(l_NativeXLRange, p_Cell) Then
              Select Case (p_FunctionType)
                Case RiskFunctionType.Input
                  For l_InputIndex As Integer = 0 To l_NativeRange.Inputs.Length - 1
                    l_ModelFunctionIndices.Add(l_NativeRange.Inputs(l_InputIndex).Index)
                  Next
                Case RiskFunctionType.Output
                  For l_OutputIndex As Integer = 0 To l_NativeRange.Outputs.Length - 1
                    l_ModelFunctionIndices.Add(l_NativeRange.Outputs(l_OutputIndex).Index)
                  Next
                Case RiskFunctionType.Statistic
                  For l_StatFuncIndex As Integer = 0 To l_NativeRange.CellRefFuncs.Length - 1
                    ' Cell-reference functions of other token types are left out, and only the
                    ' three statistic categories contribute indices.
                    Select Case (l_NativeRange.CellRefFuncs(l_StatFuncIndex).TokenType)
                      Case ParsedExcelFormula.Token.TokenTypes.RiskTheoStatisticFunction,
                           ParsedExcelFormula.Token.TokenTypes.RiskStatisticFunction,
                           ParsedExcelFormula.Token.TokenTypes.RiskSixSigmaFunction
                        ' Valid functions, fall through at end of loop body
                      Case Else
                        Continue For
                    End Select
                    l_ModelFunctionIndices.Add(l_NativeRange.CellRefFuncs(l_StatFuncIndex).Index)
                  Next
                Case Else
                  Throw New ArgumentException("FunctionType is invalid.")
              End Select

            End If
          Next
        Next
      Next
    Else
      Select Case (p_FunctionType)
        Case RiskFunctionType.Input
          ' Walks backward from just before the start index while entries belong to the same cell,
          ' inserting at the front to keep ascending order. If the cell's entries are 5 to 7 and
          ' the start is 6, this picks up 5.
          For i As Integer = p_StartIndex - 1 To 0 Step -1
            If (XLRange.Equivalent(m_Inputs(i).Cell, p_Cell)) Then
              l_ModelFunctionIndices.Insert(0, i)
            Else
              Exit For
            End If
          Next

          ' Walks forward from the start index. Non-matching entries are skipped until the first
          ' match, then the first non-match ends the run. From start 0 with the cell's entries at
          ' 5 to 7 the result is 5, 6, 7, stopping at 8.
          For i As Integer = p_StartIndex To m_Inputs.Count - 1
            If (XLRange.Equivalent(m_Inputs(i).Cell, p_Cell)) Then
              l_ModelFunctionIndices.Add(i)
            ElseIf (l_ModelFunctionIndices.Count > 0) Then
              ' No need checking after we encounter a cell that isn't equivalent.
              Exit For
            End If
          Next
        Case RiskFunctionType.Output
          For i As Integer = p_StartIndex - 1 To 0 Step -1
            If (XLRange.Equivalent(m_Outputs(i).Cell, p_Cell)) Then
              l_ModelFunctionIndices.Insert(0, i)
            Else
              Exit For
            End If
          Next

          For i As Integer = p_StartIndex To m_Outputs.Count - 1
            If (XLRange.Equivalent(m_Outputs(i).Cell, p_Cell)) Then
              l_ModelFunctionIndices.Add(i)
            ElseIf (l_ModelFunctionIndices.Count > 0) Then
              ' No need checking after we encounter a cell that isn't equivalent.
              Exit For
            End If
          Next
        Case RiskFunctionType.Statistic
          For i As Integer = p_StartIndex - 1 To 0 Step -1
            If (XLRange.Equivalent(m_StatFunctions(i).Cell, p_Cell)) Then
              l_ModelFunctionIndices.Insert(0, i)
            Else
              Exit For
            End If
          Next

          For i As Integer = p_StartIndex To m_StatFunctions.Count - 1
            If (XLRange.Equivalent(m_StatFunctions(i).Cell, p_Cell)) Then
              l_ModelFunctionIndices.Add(i)
            ElseIf (l_ModelFunctionIndices.Count > 0) Then
              ' No need checking after we encounter a cell that isn't equivalent.
              Exit For
            End If
          Next
        Case Else
          Throw New ArgumentException("FunctionType is invalid.")
      End Select

    End If

    Return l_ModelFunctionIndices
  End Function

  Friend Function GetModelInputIndex(ByVal p_Input As ModelInput) As Integer
    ' Read-only scans keep no lists, so they report -1 rather than a position.
    If IsReadOnly Then
      Return -1
    End If
    Return m_Inputs.IndexOf(p_Input)
  End Function

  Friend Function GetModelOutputIndex(ByVal p_Output As ModelOutput) As Integer
    If IsReadOnly Then
      Return -1
    End If
    Return m_Outputs.IndexOf(p_Output)
  End Function

  Friend Function GetModelStatFunctionIndex(ByVal p_StatFunction As ModelStatFunction) As Integer
    If IsReadOnly Then
      Return -1
    End If
    Return m_StatFunctions.IndexOf(p_StatFunction)
  End Function

  'Returns true if any correlation definitions have more than one instance
  Public ReadOnly Property SomeCorrelationsHaveMultipleInstances As Boolean
    Get
      ' True as soon as any definition has two or more attachment instances. Definitions without
      ' an attachments collection are skipped.
      If Not m_CorrelationsHaveBeenScanned Then
        Throw New PalException("Correlations have not been scanned.")
      End If
      For Each l_CorrelationDefinition As CorrelationDefinition In m_CorrelationDefinitions
        If l_CorrelationDefinition.Attachments IsNot Nothing AndAlso l_CorrelationDefinition.Attachments.Count > 1 Then
          Return True
        End If
      Next
      Return False
    End Get
  End Property

  Public Function CorrelationDefinitionFromInputRange(ByVal p_Range As Microsoft.Office.Interop.Excel.Range) As CorrelationDefinition
    If Not m_CorrelationsHaveBeenScanned Then
      Throw New PalException("Correlations have not been scanned.")
    End If
    ' Returns the first definition that has an attached input resolving to exactly p_Range
    ' (equivalence, not overlap). Definitions or instances with no attachment collections are
    ' skipped.
    For Each l_CorrelationDefinition As CorrelationDefinition In m_CorrelationDefinitions
      If l_CorrelationDefinition.Attachments IsNot Nothing Then
        For Each l_CorrelationInstance As CorrelationAttachmentInstance In l_CorrelationDefinition.Attachments
          If l_CorrelationInstance.AttachedInputs IsNot Nothing Then
            For Each l_CorrelationInput As CorrelationAttachmentInput In l_CorrelationInstance.AttachedInputs
              If (XLRange.Equivalent(l_CorrelationInput.ExcelRangeFromRangeLocation(Context.ExcelApplication, True),
                                     p_Range)) Then
                Return l_CorrelationDefinition
              End If
            Next
          End If
        Next
      End If
    Next

    Return Nothing
  End Function

  Public Function CorrelationDefinitionWithNameInWorkbook(ByVal p_NameToFind As String,
                                                          ByVal p_Workbook As Microsoft.Office.Interop.Excel.Workbook) _
                                                          As CorrelationDefinition
    If Not m_CorrelationsHaveBeenScanned Then
      Throw New PalException("Correlations have not been scanned.")
    End If
    For Each l_CorrelationDefinition As CorrelationDefinition In m_CorrelationDefinitions
      ' Names are compared in upper case, so the match ignores letter case. A definition whose
      ' workbook cannot be resolved matches any workbook, and otherwise the workbook names must be
      ' equal.
      If UCase(l_CorrelationDefinition.Name) = UCase(p_NameToFind) Then

        Dim l_Workbook As Microsoft.Office.Interop.Excel.Workbook = l_CorrelationDefinition.ExcelWorkbook(Context)

        If l_Workbook Is Nothing Then Return l_CorrelationDefinition
        If l_Workbook.Name = p_Workbook.Name Then
          Return l_CorrelationDefinition
        End If
      End If
    Next
    Return Nothing
  End Function

  Friend Function NativeCellAddressDisplayText(ByVal p_NativeCell As Galvator.DT.Simulation.Excel.Cell, ByVal p_Qualification As ExcelCellAddressQualification) As String
    ' Formats a scanned cell's address at the requested qualification, and any failure yields
    ' "#REF!". The Auto levels are resolved from the scan itself: several scanned workbooks give
    ' workbook form, else a scanned workbook with several sheets gives sheet form, else the bare
    ' cell address.
    Try
      If p_NativeCell Is Nothing Then
        Throw New ArgumentNullException("NativeCell")
      End If

      Dim l_Range As Microsoft.Office.Interop.Excel.Range = XLRange.FromFullyQualifiedString(p_NativeCell.FullyQualifiedAddress, Me.Context.ExcelApplication)

      If (p_Qualification = ExcelCellAddressQualification.AutoWorkbook) Then
        If (Me.IsMultiWorkbookEnabled) Then
          ' Display workbook if there are multiple workbooks.
          p_Qualification = ExcelCellAddressQualification.Workbook
        Else
          ' Otherwise, display no workbook...
          p_Qualification = ExcelCellAddressQualification.AutoWorksheet
        End If
      End If
      If (p_Qualification = ExcelCellAddressQualification.AutoWorksheet) Then
        If (Me.IsMultiWorksheetEnabled) Then
          ' Display worksheet if there are multiple worksheets.
          p_Qualification = ExcelCellAddressQualification.Worksheet
        Else
          ' Otherwise, display no worksheet...
          p_Qualification = ExcelCellAddressQualification.Cell
        End If
      End If
      Dim l_Address As String = Nothing
      Dim l_Worksheet As String = Nothing
      Dim l_Workbook As String = Nothing

      ' When the live range cannot be resolved, the address and parent names come from the native
      ' cell instead.
      If (l_Range Is Nothing) Then
        l_Address = p_NativeCell.Address
      Else
        l_Address = l_Range.Address(False, False, Microsoft.Office.Interop.Excel.XlReferenceStyle.xlA1)
      End If

      If (p_Qualification = ExcelCellAddressQualification.Worksheet Or
          p_Qualification = ExcelCellAddressQualification.Workbook Or
          p_Qualification = ExcelCellAddressQualification.OnlyWorksheet) Then
        If (l_Range Is Nothing) Then
          l_Worksheet = p_NativeCell.ParentWorksheet().Name()
        Else
          l_Worksheet = XLRange.ParentWorksheet(l_Range).Name()
        End If
      End If
      If (p_Qualification = ExcelCellAddressQualification.Workbook Or
          p_Qualification = ExcelCellAddressQualification.OnlyWorkbook) Then
        If (l_Range Is Nothing) Then
          l_Workbook = p_NativeCell.ParentWorksheet().ParentWorkbook().Name()
        Else
          l_Workbook = XLRange.ParentWorkbook(l_Range).Name()
        End If
      End If

      Select Case (p_Qualification)
        Case ExcelCellAddressQualification.Cell
          Return l_Address
        Case ExcelCellAddressQualification.Worksheet
          ' The sheet name (quoted as SurroundInSingleQuotes decides) comes before the address,
          ' joined by "!".
          Return String.Format("{1}!{0}", l_Address, StringUtil.SurroundInSingleQuotes(l_Worksheet, True))
        Case ExcelCellAddressQualification.Workbook
          ' Workbook form puts the workbook in brackets before the sheet name, quotes the pair,
          ' then appends "!" and the address.
          Return String.Format("{1}!{0}", l_Address, StringUtil.SurroundInSingleQuotes(String.Format("[{1}]{0}", l_Worksheet, l_Workbook), True))
        Case ExcelCellAddressQualification.OnlyWorksheet
          Return l_Worksheet
        Case ExcelCellAddressQualification.OnlyWorkbook
          Return l_Workbook
        Case Else
          ' Qualifications not handled above, which are left as the Auto values only if none of
          ' the branches resolved them, produce "X".
          Return "X"
      End Select

    Catch l_Exception As Exception
      Return "#REF!"
    End Try
  End Function

  Friend Shared Function ExcelCellAddressDisplayText(ByVal p_Cell As Microsoft.Office.Interop.Excel.Range, ByVal p_Qualification As ExcelCellAddressQualification) As String
    ' Same formatting as NativeCellAddressDisplayText, but the Auto levels use live Excel counts:
    ' every workbook open in the application, and every sheet of the cell's workbook, whether
    ' scanned or not.
    Try
      If p_Cell Is Nothing Then
        Throw New ArgumentNullException("Cell")
      End If

      If (p_Qualification = ExcelCellAddressQualification.AutoWorkbook) Then
        If (p_Cell.Worksheet.Application.Workbooks.Count > 1) Then
          ' Display workbook if there are multiple workbooks.
          p_Qualification = ExcelCellAddressQualification.Workbook
        Else
          ' Otherwise, display no workbook...
          p_Qualification = ExcelCellAddressQualification.AutoWorksheet
        End If
      End If
      If (p_Qualification = ExcelCellAddressQualification.AutoWorksheet) Then
        If (XLRange.ParentWorkbook(p_Cell).Worksheets.Count > 1) Then
          ' Display worksheet if there are multiple worksheets.
          p_Qualification = ExcelCellAddressQualification.Worksheet
        Else
          ' Otherwise, display no worksheet...
          p_Qualification = ExcelCellAddressQualification.Cell
        End If
      End If
      Dim l_Address As String = Nothing
      Dim l_Worksheet As String = Nothing
      Dim l_Workbook As String = Nothing

      l_Address = p_Cell.Address(False, False, Microsoft.Office.Interop.Excel.XlReferenceStyle.xlA1)

      If (p_Qualification = ExcelCellAddressQualification.Worksheet Or
          p_Qualification = ExcelCellAddressQualification.Workbook Or
          p_Qualification = ExcelCellAddressQualification.OnlyWorksheet) Then
        l_Worksheet = XLRange.ParentWorksheet(p_Cell).Name()
      End If
      If (p_Qualification = ExcelCellAddressQualification.Workbook Or
          p_Qualification = ExcelCellAddressQualification.OnlyWorkbook) Then
        l_Workbook = XLRange.ParentWorkbook(p_Cell).Name()
      End If

      Select Case (p_Qualification)
        Case ExcelCellAddressQualification.Cell
          Return l_Address
        Case ExcelCellAddressQualification.Worksheet
          Return String.Format("{1}!{0}", l_Address, StringUtil.SurroundInSingleQuotes(l_Worksheet, True))
        Case ExcelCellAddressQualification.Workbook
          Return String.Format("{1}!{0}", l_Address, StringUtil.SurroundInSingleQuotes(String.Format("[{1}]{0}", l_Worksheet, l_Workbook), True))
        Case ExcelCellAddressQualification.OnlyWorksheet
          Return l_Worksheet
        Case ExcelCellAddressQualification.OnlyWorkbook
          Return l_Workbook
        Case Else
          Return "X"
      End Select

    Catch l_Exception As Exception
      Return "#REF!"
    End Try
  End Function

  Friend Shared Function EvaluateFormula(ByVal p_Context As RiskContext, ByVal p_Cell As Microsoft.Office.Interop.Excel.Range,
                                         ByVal p_Formula As String, Optional ByVal p_FormulaIsLocal As Boolean = True) As String
    ' The evaluate flag is switched on for the duration and its previous value restored in
    ' Finally, so nested calls keep the outer state.
    Dim l_WasDoingEvaluate As Boolean = Dtools.RiskDoingEvaluate(True)

    Try
      Dim l_TranslatedFormula As String

      If p_FormulaIsLocal Then
        ' Local formulas are translated before evaluation, while non-local ones are passed to
        ' Worksheet.Evaluate unchanged.
        l_TranslatedFormula = p_Context.ExcelLocalization.TranslateFormula(p_Formula)
      Else
        l_TranslatedFormula = p_Formula
      End If

      Dim l_Result As Object = XLRange.ParentWorksheet(p_Cell).Evaluate(l_TranslatedFormula)

      Dim l_EvaluatedStringValue As String

      ' Results map to text as follows: an Excel error becomes the localized error text, numbers
      ' use CStr, an array result contributes only its first element, and anything else is
      ' formatted as an Excel text argument. Any exception yields Nothing.
      If XLApplication.IsExcelErrorValue(l_Result) Then
        l_EvaluatedStringValue = p_Context.ExcelLocalization.ValueErrorText
      ElseIf IsNumeric(l_Result) Then
        l_EvaluatedStringValue = CStr(l_Result)
      ElseIf IsArray(l_Result) Then
        Dim l_Values As Array = DirectCast(l_Result, Array)
        l_EvaluatedStringValue = l_Values.Cast(Of Object)().First().ToString()
      Else
        l_EvaluatedStringValue = StringUtil.FormatExcelTextArgument(CStr(l_Result))
      End If

      Return l_EvaluatedStringValue
    Catch l_Exception As Exception
      Return Nothing
    Finally
      Dtools.RiskDoingEvaluate(l_WasDoingEvaluate)
    End Try
  End Function

  ''' <summary>
  ''' Evaluate the given formula as if it were in the cell, using default standard recalc settings.  If recalcs == 1, no random samples are used.
  ''' </summary>
  ''' <param name="p_Formula">A formula</param>
  Friend Shared Function EvaluateFormula(ByVal p_Context As RiskContext, ByVal p_Cell As Microsoft.Office.Interop.Excel.Range,
                                         ByVal p_Formula As String, ByVal p_FormulaIsLocal As Boolean,
                                         ByVal p_StaticValueType As StaticValueType, Optional ByVal p_Recalculations As Integer = 1, Optional ByVal p_WriteFormulaToCell As Boolean = False) As Double()
    ' Recalc settings are read first so they can be put back afterwards. The new settings use
    ' random samples only when more than one recalculation is requested, for example 1
    ' recalculation gives 0 and 5 give 1.
    Dim l_ExistingExcelRecalcSettings As RskLib.RSK5_NORMAL_EXCEL_RECALC_SETTINGS = RskLib.RSK5_GetNormalExcelRecalcSettings(p_Context.HVars)
    Dim l_NewExcelRecalcSettings As RskLib.RSK5_NORMAL_EXCEL_RECALC_SETTINGS

    l_NewExcelRecalcSettings.Percentile = p_Context.SimulationSettings.StdRecalcWithoutRiskStaticPercentile
    l_NewExcelRecalcSettings.UseRandomSamples = If(p_Recalculations > 1, 1, 0)

    ' Maps the static value type onto the native sampling type, and an unknown type throws before
    ' any settings are changed.
    Select Case p_StaticValueType
      Case StaticValueType.CorrectedExpectedValue
        l_NewExcelRecalcSettings.StaticValuesSamplingType = RskLib.SamplingTypes.CorrectedExpectedValue
      Case StaticValueType.TrueExpectedValue
        l_NewExcelRecalcSettings.StaticValuesSamplingType = RskLib.SamplingTypes.TrueExpectedValue
      Case StaticValueType.Mode
        l_NewExcelRecalcSettings.StaticValuesSamplingType = RskLib.SamplingTypes.PDF_MODE
      Case StaticValueType.Percentile
        l_NewExcelRecalcSettings.StaticValuesSamplingType = RskLib.SamplingTypes.PDF_P_TO_X
      Case Else
        Throw New InvalidOperationException("Unexpected Standard Recalc Mode")
    End Select

    ' The native settings are written, and later restored, only when at least one of the three
    ' fields differs, which avoids needless native calls.
    Dim l_UsingNewSettings As Boolean = (Not l_NewExcelRecalcSettings.UseRandomSamples = l_ExistingExcelRecalcSettings.UseRandomSamples) _
                      Or (Not l_NewExcelRecalcSettings.StaticValuesSamplingType = l_ExistingExcelRecalcSettings.StaticValuesSamplingType) _
                      Or (Not l_NewExcelRecalcSettings.Percentile = l_ExistingExcelRecalcSettings.Percentile)

    If (l_UsingNewSettings) Then
      RskLib.RSK5_SetNormalExcelRecalcSettings(p_Context.HVars, l_NewExcelRecalcSettings)
    End If

    Dim l_WasDoingEvaluate As Boolean = Dtools.RiskDoingEvaluate(True)
    ' Delegates the evaluation loop with a 3-second time cap.
    Dim l_EvaluateResults As Double() = EvaluateFormula(p_Context, p_Cell, p_Formula, p_FormulaIsLocal, p_Recalculations, 3, p_WriteFormulaToCell)
    Dtools.RiskDoingEvaluate(l_WasDoingEvaluate)

    If (l_UsingNewSettings) Then
      RskLib.RSK5_SetNormalExcelRecalcSettings(p_Context.HVars, l_ExistingExcelRecalcSettings)
    End If
    Return l_EvaluateResults
  End Function

  Private Shared Function EvaluateFormula(ByVal p_Context As RiskContext, ByVal p_Cell As Microsoft.Office.Interop.Excel.Range,
                                         ByVal p_Formula As String, ByVal p_FormulaIsLocal As Boolean, Optional ByVal p_Recalculations As Integer = 1, Optional ByVal p_TimeOutInSeconds As Integer = 3, Optional ByVal p_WriteFormulaToCell As Boolean = False) As Double()

    ' One slot per recalculation. A count of 0 gives an empty array, and the loop then does not
    ' run.
    Dim l_Results As Double() = New Double(0 To p_Recalculations - 1) {}

    Dim l_OriginalFormula As String = Nothing
    Dim l_EvaluatedFormula As String = Nothing
    Dim l_SheetWasProtected As Boolean = False
    Dim l_OriginalFormulaWasWritten As Boolean = False
    Try
      Dim l_Worksheet As Microsoft.Office.Interop.Excel.Worksheet = Galvator.DT.XLUtil.XLRange.ParentWorksheet(p_Cell)

      If p_WriteFormulaToCell Then
        ' When writing into the cell, the sheet is unprotected first if code cannot change it.
        ' l_SheetWasProtected records whether protection must be put back in Finally.
        l_SheetWasProtected = XLWorksheet.IsProtectedFromChangesViaCode(l_Worksheet) AndAlso p_Context.ProtectedSheetManager.UnprotectSheet(l_Worksheet, Nothing)
        l_OriginalFormula = XLRange.GetFormulaXLocal(p_Context, p_Cell, False)
        ' SetFormulaXLocal needs the local form, so US formulas are translated to local here, and
        ' a missing leading "=" is added so that Excel treats the text as a formula.
        l_EvaluatedFormula = If(p_FormulaIsLocal, p_Formula, p_Context.ExcelLocalization.TranslateFormula(p_Formula, TranslateFormulaMode.USToLocal))
        If Not l_EvaluatedFormula.StartsWith("=") Then
          l_EvaluatedFormula = "=" + l_EvaluatedFormula
        End If
        XLRange.SetFormulaXLocal(p_Context, p_Cell, l_EvaluatedFormula)
        l_OriginalFormulaWasWritten = True
      Else
        ' Without writing, Worksheet.Evaluate is used, so local formulas are translated and
        ' non-local ones pass through.
        l_EvaluatedFormula = If(p_FormulaIsLocal, p_Context.ExcelLocalization.TranslateFormula(p_Formula), p_Formula)
      End If

      Dim l_MaxTime As TimeSpan = System.TimeSpan.FromSeconds(p_TimeOutInSeconds)
      Dim l_Watch As Stopwatch = Stopwatch.StartNew
      ' The first pass uses the current values. Every later pass recalculates the sheet first so
      ' random samples change. Written formulas are read back from Value2 and unwritten ones are
      ' evaluated.
      For l_EvaluationIndex As Integer = 0 To l_Results.Length - 1
        If l_EvaluationIndex > 0 Then
          l_Worksheet.Calculate()
        End If
        Dim l_RawResult As Object = If(p_WriteFormulaToCell, p_Cell.Value2, l_Worksheet.Evaluate(l_EvaluatedFormula))
        ' Excel errors and non-numeric results are stored as NaN, so the array always holds one
        ' Double per completed pass.
        l_Results(l_EvaluationIndex) = If(Not XLApplication.IsExcelErrorValue(l_RawResult) AndAlso IsNumeric(l_RawResult), CDbl(l_RawResult), Double.NaN)

        ' After any pass that reaches the time cap, the array is cut to the passes done. If 10 are
        ' requested and the cap is hit after the 4th, ReDim Preserve l_Results(3) returns 4
        ' values.
        If l_Watch.Elapsed >= l_MaxTime Then
          ReDim Preserve l_Results(l_EvaluationIndex)
          Exit For
        End If
      Next

      Return l_Results
    Catch l_Exception As Exception
      'Something went wrong
      'This could be I/O error in test mode because there's a text engine
      'that doesn't understand the formula being evaluated.
      p_Context.DebugLog.WriteText("EvaluateFormula failed with error: " & l_Exception.Message, False)
      Return Nothing
    Finally
      ' Restores the cell's original formula only if it was actually overwritten, then the sheet
      ' protection. Both run even when evaluation failed and Nothing was returned.
      If l_OriginalFormulaWasWritten Then
        XLRange.SetFormulaXLocal(p_Context, p_Cell, l_OriginalFormula)
      End If
      If l_SheetWasProtected Then
        p_Context.ProtectedSheetManager.RestoreSheetProtection(True)
      End If
    End Try

  End Function

  Public Function ConstructNewCorrelationAttachments(ByVal p_CorrelationMethod As CorrelationMethod,
                                                     ByVal p_TypeOfCorrelatedFunctions As TypeOfCorrelatedFunctions,
                                                     ByVal p_Range As Microsoft.Office.Interop.Excel.Range,
                                                     ByVal p_StartPosition As Integer,
                                                     ByVal p_MaximumAllowedPosition As Integer,
                                                     ByVal p_UseOnlyFirstRiskInputInEachCell As Boolean,
                                                     ByRef p_ExistingCorrelation As CorrelationDefinition,
                                                     ByRef p_NonCorrelatableFunctionFound As String) As List(Of CorrelationAttachmentInput)
    ' Dispatches on the kind of function being correlated. Only the regular-distribution path
    ' checks the formulas for an existing correlation name and reports non-correlatable functions.
    Select Case (p_TypeOfCorrelatedFunctions)
      Case TypeOfCorrelatedFunctions.RegularDistribution
        Return ConstructNewRegularDistributionCorrelationAttachments(p_CorrelationMethod, p_Range, p_StartPosition, p_MaximumAllowedPosition,
                                                                     p_UseOnlyFirstRiskInputInEachCell, True,
                                                                     p_ExistingCorrelation, p_NonCorrelatableFunctionFound)
      Case TypeOfCorrelatedFunctions.TimeSeries
        Return ConstructNewTimeSeriesCorrelationAttachments(p_CorrelationMethod, p_Range, p_StartPosition, p_MaximumAllowedPosition,
                                                            p_UseOnlyFirstRiskInputInEachCell, p_ExistingCorrelation)
      Case Else
        Throw New ArgumentOutOfRangeException("p_TypeOfCorrelatedFunctions")
    End Select
  End Function

  Public Function ConstructNewRegularDistributionCorrelationAttachments(ByVal p_CorrelationMethod As CorrelationMethod,
                                                                        ByVal p_Range As Microsoft.Office.Interop.Excel.Range,
                                                                        ByVal p_StartPosition As Integer,
                                                                        ByVal p_MaximumAllowedPosition As Integer,
                                                                        ByVal p_UseOnlyFirstRiskInputInEachCell As Boolean,
                                                                        ByVal p_CheckExistingCorrelation As Boolean,
                                                                        ByRef p_ExistingCorrelation As CorrelationDefinition,
                                                                        ByRef p_NoncorrelatableFunctionFound As String) As List(Of CorrelationAttachmentInput)

    ' Builds one attachment per distribution function found in the range's cells, numbering
    ' positions from p_StartPosition. It stops at the interface's per-method limit (counted in
    ' cells), at p_MaximumAllowedPosition, or after a splice function in a cell. The ByRef outputs
    ' report an existing correlation and the first non-correlatable function.
    Dim l_NewAttachmentsList As New List(Of CorrelationAttachmentInput)
    Dim l_NumAttachmentsOnLoop As Integer = 0

    Dim l_UIState As InterfaceState = Nothing
    ' Cleared up front so that the caller can read it as "nothing non-correlatable found" unless
    ' the loop sets it.
    p_NoncorrelatableFunctionFound = Nothing
    Try
      ' Switches Excel into update mode for the loop. The Finally block restores it even when
      ' parsing throws, and the exception is rethrown.
      l_UIState = XLApplication.SetInterfaceState(Context.ExcelApplication, "", True, True, True, True, True, False)
      For Each l_Cell As Microsoft.Office.Interop.Excel.Range In p_Range.Cells
        l_NumAttachmentsOnLoop += 1

        ' The counter advances for every cell, including cells without risk functions, so the
        ' limit caps the number of cells visited, not the number of attachments.
        If l_NumAttachmentsOnLoop > CorrelationDefinition.MaxNumAttachmentsInInterface(p_CorrelationMethod) Then Exit For

        Dim l_Formula As New ParsedExcelFormula(Context.NativeContext, False, XLRange.GetFormulaX(Context, l_Cell, True))
        If l_Formula.RiskDistributionFunctions.Length > 0 Then

          Dim l_End As Integer = l_Formula.RiskDistributionFunctions.Length - 1
          ' When only the first function per cell is wanted, the loop covers index 0 alone.
          If p_UseOnlyFirstRiskInputInEachCell Then l_End = 0

          For ll_Dist As Integer = 0 To l_End
            Dim l_RiskFunction As ParsedExcelFormula.RiskDistributionFunction = l_Formula.RiskDistributionFunctions(ll_Dist)

            '1. Handle case in which there is a risk function that's not correlatable.
            If Not ParsedExcelFormulaHelper.InputCorrelatable(l_RiskFunction) Then
              ' Only the first non-correlatable function's name is kept. Any such function ends
              ' the scan of its own cell, but later cells are still processed.
              If Not p_NoncorrelatableFunctionFound Is Nothing Then
                Exit For
              End If

              p_NoncorrelatableFunctionFound = l_RiskFunction.Name
              Exit For

            End If

            '2.  If existing correlations not checked yet, check if this input already has a defined correlation, if not check whether it's attached
            If p_CheckExistingCorrelation AndAlso p_ExistingCorrelation Is Nothing Then
              'find whether the input function already has a defined correlation group name, then find whether it has been attached
              Dim l_DefinedCorrelationName As String = ParsedExcelFormulaHelper.InputCorrelationName(l_RiskFunction)
              ' The correlation name inside the function is resolved against the range's
              ' worksheet. Once any existing definition is found, later functions are no longer
              ' checked.
              If Not l_DefinedCorrelationName = "" Then p_ExistingCorrelation = Me.GetModelCorrelationDefinition(l_DefinedCorrelationName, CType(p_Range.Parent, Microsoft.Office.Interop.Excel.Worksheet))

            End If

            Dim l_FormulaTextAsString As String =
                      Dtools.ResolveFormulaNet(l_Cell, l_RiskFunction.Text, False, True, True, True, False)
            ' Each attachment records the cell's full external address, the function's position
            ' within the cell's formula, its attachment position and the resolved function text.
            Dim l_NewAttachment As New CorrelationAttachmentInput(l_Cell.Address(, , Microsoft.Office.Interop.Excel.XlReferenceStyle.xlA1, True), _
                              ll_Dist, _
                              p_StartPosition, _
                              l_FormulaTextAsString, _
                              Nothing, TypeOfCorrelatedFunctions.RegularDistribution)
            l_NewAttachmentsList.Add(l_NewAttachment)
            p_StartPosition += 1
            ' p_StartPosition is ByVal, so incrementing it here does not change the caller's
            ' value. The method returns as soon as the next position would pass the maximum.
            If p_StartPosition > p_MaximumAllowedPosition Then
              Return l_NewAttachmentsList
            End If

            ' A splice function ends the scan of its cell, so functions after it in the same
            ' formula are not attached.
            If ParsedExcelFormulaHelper.InputIsRiskSplice(l_RiskFunction) Then Exit For
          Next
        End If

      Next
    Catch l_Exception As Exception
      Throw
    Finally
      If l_UIState IsNot Nothing Then l_UIState.Restore(Context.ExcelApplication, True)

    End Try
    Return l_NewAttachmentsList

  End Function

  Public Function ConstructNewTimeSeriesCorrelationAttachments(ByVal p_CorrelationMethod As CorrelationMethod,
                                                               ByVal p_Range As Microsoft.Office.Interop.Excel.Range,
                                                               ByVal p_StartPosition As Integer,
                                                               ByVal p_MaximumAllowedPosition As Integer,
                                                               ByVal p_UseOnlyFirstRiskInputInEachCell As Boolean,
                                                               ByRef p_ExistingCorrelation As CorrelationDefinition) As List(Of CorrelationAttachmentInput)


    ' Builds one attachment per time series that intersects the range, with the same cell-limit
    ' and position-cap rules as the regular path.
    Dim l_NewAttachmentsList As New List(Of CorrelationAttachmentInput)
    Dim l_NumAttachmentsOnLoop As Integer = 0

    ' Each series is represented only by its first element, so a series covering several selected
    ' cells is attached once.
    Dim l_TimeSeriesInputs As List(Of ModelInput) = Me.GetTimeSeriesInputsIntersectingRange(p_Range)
    For Each l_Input As ModelInput In l_TimeSeriesInputs

      l_NumAttachmentsOnLoop += 1
      If l_NumAttachmentsOnLoop > CorrelationDefinition.MaxNumAttachmentsInInterface(p_CorrelationMethod) Then
        Exit For
      End If

      ' Keeps looking up an existing definition for each series until one is found, matching the
      ' series' whole range exactly.
      If p_ExistingCorrelation Is Nothing Then _
        p_ExistingCorrelation = Me.CorrelationDefinitionFromInputRange(l_Input.GetTimeSeriesRange)

      ' For a time series input, attach all indexes at the cell.
      ' We are embedding the anchored address of the timeseries instead of an arbitrary cell's address.
      Dim l_NewAttachment As New CorrelationAttachmentInput(l_Input.GetTimeSeriesRange().Address(, , Microsoft.Office.Interop.Excel.XlReferenceStyle.xlA1, True), _
                        l_Input.InputIndexInFormula, _
                        p_StartPosition, _
                        "", _
                        Nothing, TypeOfCorrelatedFunctions.TimeSeries)
      l_NewAttachmentsList.Add(l_NewAttachment)

      p_StartPosition += 1

      ' Returns as soon as the next position would pass the maximum, as in the
      ' regular-distribution path.
      If p_StartPosition > p_MaximumAllowedPosition Then
        ' Attaching reaches cap
        Return l_NewAttachmentsList

      End If
    Next


    Return l_NewAttachmentsList

  End Function

  Public ReadOnly Property NumStatFunctionsWithErrors As Integer
    Get
      ' Returns -1 as a sentinel while error scanning is disabled, matching the other error
      ' counts.
      If Not ErrorScanningEnabled Then
        Return -1
      End If

      Throw New NotImplementedException("Error scanning is not supported currently.")
    End Get
  End Property

  ''' <summary>
  ''' Positions in StatisticFuncs of the functions that are not SRA, in scan order. The array is set
  ''' only when hidden SRA functions are excluded, and every sim-result lookup then maps through it.
  ''' </summary>
  Private m_StatisticFuncsNonSRAIndices As Integer()
  Private _IsReadOnly As Boolean
  Private _ErrorScanningEnabled As Boolean
  ''' <summary>
  ''' Chooses whether the sim-result block holds every StatisticFuncs entry or only the non-SRA ones
  ''' listed in m_StatisticFuncsNonSRAIndices.
  ''' </summary>
  Private m_IncludeHiddenSRAFunctions As Boolean

#End Region

End Class
