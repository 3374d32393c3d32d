Imports Galvator.DecisionTools.Core

Friend Class CorrelationScan

#Region "Fields"
  Public Const COPULA_HIDDEN_NAME_PREFIX As String = "_RiskCopula_"
  Private m_Definitions As List(Of CorrelationDefinition)
#End Region

#Region "Shared Methods"
  Public Shared Function UnusedDefaultName(p_CorrelationMethod As CorrelationMethod, p_Workbook As Microsoft.Office.Interop.Excel.Workbook) As String
    'pre: p_CorrelationMethod is either 'Corrmat' or 'Copula'
    ' p_Workbook does not need to be the active workbook
    'post: a default name for a new correlation definition is returned. The name is not yet taken by
    ' another correlation definition or by any other name in the workbook

    If p_CorrelationMethod <> CorrelationMethod.Copula Then
      Throw New NotImplementedException("Method only implemented for copulas.")
    End If

    ' At most 1000 candidate names are tried; if all are taken the empty string is returned, so
    ' callers must check for "".
    For i As Integer = 1 To 1000
      Dim NameToUse As String = GetResourceString("CopulaDefinition_DefaultName", i)
      If Not ExcelUtil.DefinedNameExists(p_Workbook, NameToUse, True) Then
        Return NameToUse
      End If
    Next
    Return ""
  End Function
#End Region

#Region "Constructors"

  Public Sub New(ByVal p_ExcelApplication As Microsoft.Office.Interop.Excel.Application, ByVal p_OkToCleanUpDuringScan As Boolean)
    'pre: p_ExcelApplication is a live link to the current excel session
    ' the total number of risk functions in correlation definitions does not exceed 1000 (throws an exception)
    ' the correlation name of the first correlatable risk input in a correlation range is a valid name (throws an exception)
    'post: a new correlation scan object containing a list of valid correlations has been returned

    m_Definitions = New List(Of CorrelationDefinition)

    Try
      ' The attached scan must run first, because the unattached scan skips any hidden copula
      ' name whose definition the attached scan has already added.
      ScanAttachedCorrelations(p_ExcelApplication, p_OkToCleanUpDuringScan)
      ScanUnattachedCorrelations(p_ExcelApplication, p_OkToCleanUpDuringScan)
    Catch
      Throw New OperationFailedException(GetResourceString("ExceptionText_UnableToScanModelCorrelations"))
    End Try
  End Sub
#End Region

#Region "Private Methods"
  Private Sub ScanAttachedCorrelations(ByVal p_ExcelApplication As Microsoft.Office.Interop.Excel.Application, ByVal p_OkToCleanUpDuringScan As Boolean)
    'pre: p_ExcelApplication is a live link to the current Excel session
    ' corr_AttachedCorrelations is the same for this workbook as this function was last time it was run
    'post: names of active correlations on the spreadsheet are returned
    ' the total number of risk functions in correlation definitions does not exceed 1000 (throws an exception)

    ' Scan model information
    Dtools.PerformModelScan()
    ' Scan data is a flat string array read in order by CorrInfo; its worksheet is the one
    ' holding the active cell, and disposing CorrInfo releases that worksheet.
    Using CorrInfo As New CorrelationScanConstructorInfo(Dtools.RiskFindCorrelations(), CType(p_ExcelApplication.ActiveCell.Parent, Microsoft.Office.Interop.Excel.Worksheet))

      ' Scan number of correlations on sheet
      Dim NumCorrelations As Integer = CorrInfo.GetInteger()

      ' Scan each correlation
      For i As Integer = 0 To NumCorrelations - 1
        'pre: index i into correlation data string array steps through each value, starting correctly at the beginning of the array
        Try
          ' Each definition reads its own entries from CorrInfo; a definition that throws is
          ' skipped, and a Nothing result is not added.
          Dim CorrDefinition As CorrelationDefinition = CorrelationDefinition.CreateAttachedDefinitionFromScan(CorrInfo)
          If CorrDefinition IsNot Nothing Then
            m_Definitions.Add(CorrDefinition)
          End If
        Catch ex As Exception
          ' Skip correlation if error occurred
        End Try
      Next
    End Using
  End Sub

  Private Sub ScanUnattachedCorrelations(ByVal p_ExcelApplication As Microsoft.Office.Interop.Excel.Application, ByVal p_OkToCleanUpDuringScan As Boolean)
    'pre: p_ExcelApplication is a live link to the current Excel session
    'post: names of unattached copulas on the spreadsheet are returned

    For Each WB As Microsoft.Office.Interop.Excel.Workbook In p_ExcelApplication.Workbooks
      For Each Nm As Microsoft.Office.Interop.Excel.Name In WB.Names
        Dim NameText As String = Nm.Name

        ' StartsWith is case-sensitive, so names whose prefix differs only in case are ignored.
        If NameText.StartsWith(COPULA_HIDDEN_NAME_PREFIX) Then
          ' The stripped text is the visible copula name, e.g. "_RiskCopula_Copula1" gives
          ' "Copula1".
          NameText = NameText.Replace(COPULA_HIDDEN_NAME_PREFIX, "")
          'pre: name is a stale copula hidden name
          'post: stale name is deleted, unless the definition is partially overwriting the name

          If DefinitionWithNameInWorkbook(NameText, WB) Is Nothing Then
            ' Only reached for hidden names with no definition already found in this workbook.
            Dim NewDefinition As CorrelationDefinition = CreateUnattachedDefinition(WB, NameText, p_OkToCleanUpDuringScan, CorrelationMethod.Copula)
            If NewDefinition IsNot Nothing Then
              m_Definitions.Add(NewDefinition)
            End If
          End If
        End If
      Next
    Next
  End Sub

  Private Function CreateUnattachedDefinition(ByVal p_Workbook As Microsoft.Office.Interop.Excel.Workbook, ByVal p_Name As String, ByVal p_OKToDeleteStaleNames As Boolean, ByVal p_CorrelationMethod As CorrelationMethod) As CorrelationDefinition
    'pre: p_Workbook is a valid workbook object containing a valid hidden name
    ' p_Name is a valid defined name within p_Workbook
    'post: a new unattached correlation definition object describing the unattached correlation defined by
    ' p_Name has been returned, or Nothing on a failure.

    If p_Workbook Is Nothing Then Throw New ArgumentNullException("Workbook")
    If p_Name = "" Then Throw New ArgumentException("Name")
    If p_CorrelationMethod <> CorrelationMethod.Copula Then Throw New NotImplementedException("Method only implemented for copulas.")

    If Not ExcelUtil.DefinedNameExists(p_Workbook, p_Name, True) Then
      ' Stale names are removed only when the caller allows cleanup; either way no definition is
      ' returned for them.
      If p_OKToDeleteStaleNames Then
        Try
          p_Workbook.Names.Item(COPULA_HIDDEN_NAME_PREFIX & p_Name).Delete()
          p_Workbook.Names.Item(p_Name).Delete()
        Catch ex As Exception
          ' Don't throw an error if the copula name delete fails
        End Try
      End If
      Return Nothing
    End If

    Dim HiddenDefinitionRange As Microsoft.Office.Interop.Excel.Range = Nothing

    ' A name that does not refer to a range makes RefersToRange throw, and that name yields
    ' Nothing.
    Try
      HiddenDefinitionRange = p_Workbook.Names.Item(p_Name).RefersToRange
    Catch
      Return Nothing
    End Try

    Return CorrelationDefinition.CreateUnattachedDefinitionFromScan(p_Name, HiddenDefinitionRange, p_CorrelationMethod)
  End Function
#End Region

#Region "Properties"
  Public ReadOnly Property Definitions() As List(Of CorrelationDefinition)
    Get
      Return m_Definitions
    End Get
  End Property

  Default Public ReadOnly Property DefinitionByName(ByVal p_Name As String) As CorrelationDefinition
    Get
      ' This match is case-sensitive and spans all workbooks, unlike
      ' DefinitionWithNameInWorkbook. It returns Nothing when nothing matches.
      Return m_Definitions.Find(Function(x) x.Name = p_Name)
    End Get
  End Property
#End Region

#Region "Public Methods"
  ''' <summary>
  ''' List order decides which definition wins when several overlap p_Range.
  ''' </summary>
  Public Function DefinitionIntersectingRange(ByVal p_Range As Microsoft.Office.Interop.Excel.Range) As CorrelationDefinition
    'pre: p_Range is a valid worksheet range
    'post: the first correlation definition found to intersect with p_Range is returned

    For Each CorrelationDefinition As CorrelationDefinition In m_Definitions
      If ExcelUtil.RangesOverlap(CorrelationDefinition.ExpandedRange, p_Range) Then
        Return CorrelationDefinition
      End If
    Next
    Return Nothing
  End Function

  Public Function DefinitionContainingCell(ByVal p_Cell As Microsoft.Office.Interop.Excel.Range) As CorrelationDefinition
    'pre: p_Cell is a valid worksheet range
    ' if p_Cell specifys more than one cell or range, only the upper left cell is used
    'post: the first correlation definition found to intersect with p_Cell is returned

    p_Cell = p_Cell.Cells(1)

    For Each CorrelationDefinition As CorrelationDefinition In m_Definitions
      If ExcelUtil.RangesOverlap(CorrelationDefinition.ExpandedRange, p_Cell) Then
        Return CorrelationDefinition
      End If
    Next
    Return Nothing
  End Function

  Public Function DefinitionWithNameInWorkbook(ByVal p_NameToFind As String, ByVal p_Workbook As Microsoft.Office.Interop.Excel.Workbook) As CorrelationDefinition
    'pre: p_NameToFind is a valid defined name in p_Workbook
    'post: the first correlation within p_Workbook with p_NameToFind referred to is returned

    For Each CorrelationDefinition As CorrelationDefinition In m_Definitions
      ' Names are compared ignoring case, and workbooks are compared by name rather than by
      ' object.
      If UCase(CorrelationDefinition.Name) = UCase(p_NameToFind) AndAlso _
         CType(CorrelationDefinition.ExcelRange.Worksheet.Parent, Microsoft.Office.Interop.Excel.Workbook).Name = p_Workbook.Name Then
        Return CorrelationDefinition
      End If
    Next
    Return Nothing
  End Function

  Public Function ConstructNewAttachments(ByVal p_Range As Microsoft.Office.Interop.Excel.Range, ByVal p_StartPosition As Integer, ByVal p_MaximumAllowedPosition As Integer, ByVal p_UseOnlyFirstRiskInputInEachCell As Boolean, ByRef p_ExistingCorrelation As CorrelationDefinition) As List(Of CorrelationAttachmentInput)
    'pre: p_Range is a valid, non-overlapping range
    ' p_StartPosition is the starting position for the attachment
    ' p_MaximumAllowed position is the maximum allowed position in the correlation
    'post: a list of correlation attachment inputs as deciphered by p_Range is returned, starting at p_StartPosition
    ' can throw exceptions; caller should handle those

    Dim ConstructedList As New List(Of CorrelationAttachmentInput)
    Dim Count As Integer = 0

    For Each Cell As Microsoft.Office.Interop.Excel.Range In p_Range.Cells
      'pre: Cell is every cell in the range, one by one, starting with cell 1
      Count += 1
      ' At most 1000 cells are examined; later cells in p_Range are ignored.
      If Count > 1000 Then Exit For

      Dim Pf As New ParsedExcelFormula(CStr(Cell.Formula), False, 0)

      If Pf.RiskInputFunctions.Count > 0 Then
        Dim LastFunctionIndex As Integer = Pf.RiskInputFunctions.Count() - 1
        ' With this flag only the first input is looked at, so a cell whose first input is not
        ' correlatable contributes nothing.
        If p_UseOnlyFirstRiskInputInEachCell Then LastFunctionIndex = 0

        For RiskInput As Integer = 0 To LastFunctionIndex
          'pre: RiskInput is every risk input on this cell, start with the first one
          Dim PRI As ParsedRiskInput = Pf.RiskInputFunctions.Item(RiskInput)

          If PRI.Correlatable Then
            'pre: the risk input is a 'correlatable' input, -> dists all but output
            ' PRI has not yet been added as an attachment / does not yet exist as an attached correlation in the model
            ' this cell is valid for correlation

            If p_ExistingCorrelation Is Nothing Then
              'pre: an existing correlation that this attachment set may already be attached to has not yet been identified
              ' the first risk input on this cell is probabilistic and correlatable
              Dim CorrelationName As String = PRI.CorrelationName

              ' Only the first correlatable input with a correlation name sets
              ' p_ExistingCorrelation. After that, because the argument is ByRef, the caller
              ' sees the match, or Nothing if no definition has that name.
              If CorrelationName <> "" Then
                'pre: the risk input has a correlation name
                'post: p_ExistingCorrelation has been set if a correlation with the specified name already exists
                p_ExistingCorrelation = Me.DefinitionByName(CorrelationName)
              End If
            End If
            Dim ResolvedFormula As String = Dtools.ResolveFormula(Cell, PRI.Text, True, False)
            ' The external address carries workbook and sheet; RiskInput is the input's index
            ' within the cell.
            Dim NewAttachmentInput As New CorrelationAttachmentInput(Cell.Address(, , Microsoft.Office.Interop.Excel.XlReferenceStyle.xlA1, True), RiskInput, p_StartPosition, ResolvedFormula, Nothing)

            ConstructedList.Add(NewAttachmentInput)
            p_StartPosition += 1
            ' Positions are numbered consecutively. For example, start 3 and maximum 5 give at
            ' most three attachments, at 3, 4 and 5. Returning here drops any remaining inputs
            ' of the current cell.
            If p_StartPosition > p_MaximumAllowedPosition Then Return ConstructedList
          End If
        Next
      End If
    Next
    Return ConstructedList
  End Function
#End Region

End Class
