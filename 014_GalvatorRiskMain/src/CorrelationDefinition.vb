' Builds, validates, writes and removes correlation definitions (correlation matrices and copulas)
' that live as cell blocks and defined names in an Excel workbook. The factory functions either
' read an existing block found by a model scan, or assemble a new definition from supplied values.
' Reading goes through InitializeExistingCopula or InitializeExistingCorrelationMatrix, which
' derive the dimensions, values and a status. WriteToModel deletes any persisted original, lays
' out and formats the block, creates defined names and hidden flag names, then writes the
' attachments; DeleteFromModel undoes this. The cell positions written by the WriteToModel helpers
' are the ones the initializers read back, and both sides use the same name prefixes, so the two
' sides must change together.
Imports Galvator.DT.Core
Imports Galvator.DT.Native
Imports Galvator.DT.ParseExcelFormula
Imports Galvator.DT.Reporting
Imports Galvator.DT.Simulation
Imports Galvator.DT.Simulation.Excel
Imports Galvator.DT.XLUtil
Imports System.Reflection
Imports Excel = Microsoft.Office.Interop.Excel

Partial Public Class CorrelationDefinition
    ''' <summary>
    ''' The context supplies the Excel application, language and model scan used by nearly every
    ''' method; it is set once at construction.
    ''' </summary>
    Private m_Context As RiskContext

#Region "Constructors and initializers"

    ''' <summary>
    ''' Only the shared factory functions call this private constructor; the string server built
    ''' here means every status text and written header uses the context's language.
    ''' </summary>
    Private Sub New(p_Context As RiskContext)
        m_Context = p_Context
        m_ResServer = New StringServer(LocalizedStringCategory.Correlation, "Correlation_CorrelationDefinition", p_Context.Language)
    End Sub

    ''' <summary>
    ''' Rebuilds a definition that a scan found already attached to inputs. The scan address is
    ''' resolved to a range, and that range's defined name, if any, replaces the scan id as the name
    ''' and decides worksheet versus workbook scope. The matrix or copula initializer then reads the
    ''' cells. Finally one attachment is created per scanned instance, the attachments are sorted,
    ''' and they set the type of correlated functions.
    ''' </summary>
    Public Shared Function CreateAttachedDefinitionFromScan(p_Context As RiskContext, _
                                                            p_NativeItem As ScanResults.Correlation) As CorrelationDefinition
        Dim ThisCorrelation As New CorrelationDefinition(p_Context)
        ThisCorrelation.ExcelRangeReferenceFromFormula = p_NativeItem.Address

        ' The scan id stays the name whenever the range has no defined name, and scope then keeps
        ' its False default.
        Dim UserDefinedNameMaybe As String = p_NativeItem.Id

        ' Under Resume Next, a failed resolve leaves ThisRange Nothing, and reading its Name then
        ' raises as well; the single Err check catches either error and leaves ThisExcelName
        ' Nothing. ThisRange may still be Nothing below, and both initializers accept that by
        ' skipping every range check.
        On Error Resume Next
        Dim ThisRange As Excel.Range = XLRange.FromFullyQualifiedString(ThisCorrelation.ExcelRangeReferenceFromFormula, p_Context.ExcelApplication)
        Dim ThisExcelName As Excel.Name = ThisRange.Name
        If Err.Number <> 0 Then
            ThisExcelName = Nothing  'if the range is not linked to a simulation in Excel, do a workaround!!!!
        End If
        On Error GoTo 0
        If ThisExcelName IsNot Nothing Then
            UserDefinedNameMaybe = XLRange.DequalifiedRangeReference(ThisExcelName.Name)
            ' Scope must be set before the initializer runs, because
            ' InitializeExistingCorrelationMatrix uses WorksheetScopeOfDefinedName to qualify the
            ' weights name and to choose where the formatted flag name is looked up.
            ThisCorrelation.WorksheetScopeOfDefinedName = XLWorksheet.ProvidesScopeForDefinedName(ThisRange.Parent, ThisExcelName)
            If UserDefinedNameMaybe.StartsWith(COPULA_HIDDEN_NAME_PREFIX) Then _
                StringUtil.RemoveLeadingString(UserDefinedNameMaybe, COPULA_HIDDEN_NAME_PREFIX)
        End If

        ' A scan type of None maps to CorrelationMethod.None and falls through to Case Else, so it
        ' throws here.
        Select Case GetCorrelationMethod(p_NativeItem.Type)
            Case CorrelationMethod.Matrix
                ThisCorrelation.m_ValidationStatus = ThisCorrelation.InitializeExistingCorrelationMatrix(ThisRange, UserDefinedNameMaybe)
            Case CorrelationMethod.Copula
                ThisCorrelation.m_ValidationStatus = ThisCorrelation.InitializeExistingCopula(ThisRange, UserDefinedNameMaybe)
            Case Else
                Throw New ArgumentOutOfRangeException(GetCorrelationMethod(p_NativeItem.Type).ToString)
        End Select
        ' The initializers install an empty attachment collection only when they run to their end.
        ' InitializeExistingCopula returns early with an invalid status before that point, which
        ' leaves m_Attachments Nothing; this line covers that case.
        If ThisCorrelation.m_Attachments Is Nothing Then ThisCorrelation.SetAttachments(New CorrelationAttachmentInstanceCollection)

        'now add CorrelationAttachmentInstances
        For i As Integer = 0 To p_NativeItem.Instances.Length - 1
            Dim ThisCorrelationInstance As ScanResults.CorrelationInstance = p_NativeItem.Instances(i)
            Dim Attachment As New CorrelationAttachmentInstance(p_Context, ThisCorrelationInstance)

            ' SetAttachments ran on an empty collection, so the type of correlated functions could
            ' not be taken from it then; the call after sorting recomputes it once inputs exist.
            ThisCorrelation.m_Attachments.Add(Attachment)
        Next i

        'sort attachments so things work out later!!!
        ThisCorrelation.m_Attachments.Sort()

        'now that we have the attachment, set the correlated function type from the codes in it
        ThisCorrelation.SetTypeOfCorrelatedFunctionsFromOneAttachment()

        Return ThisCorrelation
    End Function

    ''' <summary>
    ''' Maps the scan's correlation type to the method enum; any value other than the three listed
    ''' throws.
    ''' </summary>
    Private Shared Function GetCorrelationMethod(p_CorrType As DistributionCorrelationType) As CorrelationMethod
        Select Case p_CorrType
            Case DistributionCorrelationType.Corrmat : Return CorrelationMethod.Matrix
            Case DistributionCorrelationType.Copula : Return CorrelationMethod.Copula
            Case DistributionCorrelationType.None : Return CorrelationMethod.None
            Case Else
                Throw New ArgumentOutOfRangeException(CStr("DistributionCorrelationType"))
        End Select
    End Function

    ''' <summary>
    ''' Builds a definition from a caller-supplied range and name instead of scan instances, so no
    ''' attachments are added. On success the initializer leaves an empty collection; if the copula
    ''' initializer returns early, Attachments stays Nothing and the status carries the reason.
    ''' </summary>
    Public Shared Function CreateUnattachedDefinitionFromScan(p_Context As RiskContext, _
                                                              p_Name As String, _
                                                              p_ExcelRange As Excel.Range, _
                                                              p_CorrelationMethod As CorrelationMethod) _
                                                            As CorrelationDefinition

        Dim C As New CorrelationDefinition(p_Context)
        Select Case p_CorrelationMethod
            Case CorrelationMethod.Matrix : C.m_ValidationStatus = C.InitializeExistingCorrelationMatrix(p_ExcelRange, p_Name)
            Case CorrelationMethod.Copula : C.m_ValidationStatus = C.InitializeExistingCopula(p_ExcelRange, p_Name)
            Case Else
                Throw New ArgumentOutOfRangeException(p_CorrelationMethod.ToString)
        End Select
        Return C

    End Function

    ''' <summary>
    ''' Creates a new Archimedean copula in memory; cells are written only by WriteToModel.
    ''' p_ExcelRange is the expanded block including its header row and column, and it is shrunk to
    ''' the inner range here. The dimension count and single parameter are stored as given, with no
    ''' matrix. A non-Archimedean type throws before any field is set.
    ''' </summary>
    Public Shared Function CreateNewArchimedeanCopula(p_Context As RiskContext, _
                                                      p_Name As String, _
                                                      p_WorksheetScopeOfDefinedName As Boolean, _
                                                      p_ExcelRange As Excel.Range, _
                                                      p_CopulaType As CopulaType, _
                                                      p_NumDimensions As Integer, _
                                                      p_StandardParameter As Double, _
                                                      p_Attachments As CorrelationAttachmentInstanceCollection) _
                                                 As CorrelationDefinition
        Dim C As New CorrelationDefinition(p_Context)

        If CopulaCoreUtil.CopulaTypeClassification(p_CopulaType) <> CopulaClassification.Archimedean Then Throw New System.ArgumentException("CopulaType must be Archimedean.")
        C.m_ValidationStatus = CorrelationDefinitionStatus.ValidDefinition
        C.m_IsNewDefinition = True
        C.m_Name = p_Name
        C.WorksheetScopeOfDefinedName = p_WorksheetScopeOfDefinedName
        C.m_ExcelRange = ExcelRangeFromExpandedRange(p_ExcelRange, CorrelationMethod.Copula, False)
        C.m_ExcelRangeWithWeights = Nothing  '!!!actually, if object has 4 inputs, then weights can be asigned to gaussian or t copulas!!!
        C.m_CorrelationMethod = CorrelationMethod.Copula
        C.m_NumDimensions = p_NumDimensions
        C.m_CopulaType = p_CopulaType
        C.m_MatrixValues = Nothing
        C.m_AdjustmentWeightValues = Nothing
        C.m_CopulaStdParameter = p_StandardParameter
        C.m_EmpiricalCopulaSourceRange = Nothing
        C.m_CopulaEmpiricalInterpolationAllowed = False
        C.SetAttachments(p_Attachments)
        Return C
    End Function

    ''' <summary>
    ''' Same pattern as the Archimedean factory, but for elliptical types; the correlation matrix is
    ''' kept as passed. Only its diagonal and lower triangle are later written to cells.
    ''' </summary>
    Public Shared Function CreateNewEllipticalCopula(p_Context As RiskContext, _
                                                     p_Name As String, _
                                                     p_WorksheetScopeOfDefinedName As Boolean, _
                                                     p_ExcelRange As Excel.Range, _
                                                     p_CopulaType As CopulaType, _
                                                     p_MatrixValues(,) As Double, _
                                                     p_StandardParameter As Double, _
                                                     p_Attachments As CorrelationAttachmentInstanceCollection) _
                                                 As CorrelationDefinition
        Dim C As New CorrelationDefinition(p_Context)

        If CopulaCoreUtil.CopulaTypeClassification(p_CopulaType) <> CopulaClassification.Elliptical Then Throw New System.ArgumentException("CopulaType must be Elliptical.")
        C.m_ValidationStatus = CorrelationDefinitionStatus.ValidDefinition
        C.m_IsNewDefinition = True
        C.m_Name = p_Name
        C.WorksheetScopeOfDefinedName = p_WorksheetScopeOfDefinedName
        C.m_ExcelRange = ExcelRangeFromExpandedRange(p_ExcelRange, CorrelationMethod.Copula, False)
        C.m_ExcelRangeWithWeights = Nothing
        C.m_CorrelationMethod = CorrelationMethod.Copula
        ' The dimension count comes from the matrix's first upper bound: an array declared (3,3)
        ' has upper bound 3, which gives 4 dimensions.
        C.m_NumDimensions = p_MatrixValues.GetUpperBound(0) + 1
        C.m_CopulaType = p_CopulaType
        C.m_MatrixValues = p_MatrixValues
        C.m_AdjustmentWeightValues = Nothing
        C.m_CopulaStdParameter = p_StandardParameter
        C.m_EmpiricalCopulaSourceRange = Nothing
        C.m_CopulaEmpiricalInterpolationAllowed = False
        C.SetAttachments(p_Attachments)
        Return C

    End Function

    ''' <summary>
    ''' Create a new empirical copula that's not added to the a model
    ''' </summary>
    Public Shared Function CreateNewEmpiricalCopula(p_Context As RiskContext, _
                                                    p_Name As String, _
                                                    p_WorksheetScopeOfDefinedName As Boolean, _
                                                    p_ExcelRange As Excel.Range, _
                                                    p_SourceDataRange As Excel.Range, _
                                                    p_InterpolationAllowed As Boolean, _
                                                    p_Attachments As CorrelationAttachmentInstanceCollection) _
                                        As CorrelationDefinition

        ' The copula type is fixed to Empirical, and the standard parameter is unused and set to
        ' 0. WriteToModel later stores the source range as a RiskEmpiricalCopulaData formula in
        ' the block.
        Dim C As New CorrelationDefinition(p_Context)
        C.m_ValidationStatus = CorrelationDefinitionStatus.ValidDefinition
        C.m_IsNewDefinition = True
        C.m_Name = p_Name
        C.WorksheetScopeOfDefinedName = p_WorksheetScopeOfDefinedName
        C.m_ExcelRange = ExcelRangeFromExpandedRange(p_ExcelRange, CorrelationMethod.Copula, False)
        C.m_ExcelRangeWithWeights = Nothing
        C.m_CorrelationMethod = CorrelationMethod.Copula
        ' The dimension count equals the number of source columns, e.g. a 500-row by 3-column
        ' source gives a three-dimensional copula.
        C.m_NumDimensions = p_SourceDataRange.Columns.Count
        C.m_CopulaType = CopulaType.Empirical
        C.m_MatrixValues = Nothing
        C.m_AdjustmentWeightValues = Nothing
        C.m_CopulaStdParameter = 0
        C.m_EmpiricalCopulaSourceRange = p_SourceDataRange
        C.m_CopulaEmpiricalInterpolationAllowed = p_InterpolationAllowed
        C.SetAttachments(p_Attachments)
        Return C

    End Function

    ''' <summary>
    ''' Create a new copula that's not added to a model, from one that was taken from the API
    ''' </summary>
    Public Shared Function CreateNewCopulaFromObject(p_Context As RiskContext, _
                                                     p_Copula As Copula, _
                                                     p_Name As String, _
                                                     p_ExcelRange As Excel.Range, _
                                                     p_Attachments As CorrelationAttachmentInstanceCollection) As CorrelationDefinition
        ' Fields are copied from the copula object, and the standard argument is read only for
        ' types that have one, so m_CopulaStdParameter otherwise stays 0. Unlike the other
        ' new-copula factories, WorksheetScopeOfDefinedName keeps its False default and
        ' interpolation is allowed.
        Dim C As New CorrelationDefinition(p_Context)
        With C
            .m_ValidationStatus = CorrelationDefinitionStatus.ValidDefinition
            .m_IsNewDefinition = True
            .m_Name = p_Name
            .m_ExcelRange = ExcelRangeFromExpandedRange(p_ExcelRange, CorrelationMethod.Copula, False)
            .m_ExcelRangeWithWeights = Nothing
            .m_CorrelationMethod = CorrelationMethod.Copula
            .m_NumDimensions = p_Copula.NumDimensions
            .m_CopulaType = p_Copula.CopulaType
            If CopulaCoreUtil.CopulaHasStdArgument(p_Copula.CopulaType) Then .m_CopulaStdParameter = p_Copula.StandardArgument(0)
            If CopulaCoreUtil.CopulaTypeClassification(p_Copula.CopulaType) = CopulaClassification.Elliptical Then
                ' The matrix is rebuilt with ones on the diagonal and only the strictly lower
                ' triangle copied. For 3 dimensions that means entries (1,0), (2,0) and (2,1).
                ' Upper-triangle entries remain 0; the writers read only entries with col <= row.
                Dim Corr(.m_NumDimensions - 1, .m_NumDimensions - 1) As Double
                For i As Integer = 0 To .m_NumDimensions - 1
                    Corr(i, i) = 1
                    For j As Integer = 0 To i - 1
                        Corr(i, j) = p_Copula(i, j)
                    Next
                Next
                .m_MatrixValues = Corr
            End If
            .m_AdjustmentWeightValues = Nothing
            .m_EmpiricalCopulaSourceRange = Nothing
            .m_CopulaEmpiricalInterpolationAllowed = True
            .SetAttachments(p_Attachments)
        End With
        Return C
    End Function

    ''' <summary>
    ''' Creates a new correlation matrix. Whether p_ExcelRange includes the header row and column
    ''' depends on p_FormatLegacyCorrelationMatrix. With legacy formatting it is the expanded block
    ''' and is shrunk by one row and one column, e.g. A1:D4 becomes B2:D4; without it the range is
    ''' used unchanged. The weights range follows the same rule.
    ''' </summary>
    Public Shared Function CreateNewCorrelationMatrix(p_Context As RiskContext, _
                                                      p_TypeOfCorrelatedFunctions As TypeOfCorrelatedFunctions, _
                                                      p_Name As String, _
                                                      p_WorksheetScopeOfDefinedName As Boolean, _
                                                      p_NumDimensions As Integer, _
                                                      p_Attachments As CorrelationAttachmentInstanceCollection, _
                                                        Optional p_MatrixValues(,) As Double = Nothing, _
                                                        Optional p_ExcelRange As Excel.Range = Nothing, _
                                                        Optional p_AdjustmentWeightValues(,) As Double = Nothing, _
                                                        Optional p_ExcelRangeWithWeights As Excel.Range = Nothing, _
                                                        Optional p_FormatLegacyCorrelationMatrix As Boolean = True, _
                                                        Optional p_Description As String = "") _
                                                 As CorrelationDefinition
        Dim C As New CorrelationDefinition(p_Context)
        C.m_ValidationStatus = CorrelationDefinitionStatus.ValidDefinition
        C.m_IsNewDefinition = True
        C.m_TypeOfCorrelatedFunctions = p_TypeOfCorrelatedFunctions

        C.m_Name = p_Name
        C.WorksheetScopeOfDefinedName = p_WorksheetScopeOfDefinedName
        C.m_CorrelationMethod = CorrelationMethod.Matrix
        C.m_NumDimensions = p_NumDimensions
        ' SetAttachments runs after the type was set from the argument, and it overwrites that
        ' type whenever the collection can supply an attached input. Only an empty collection
        ' keeps p_TypeOfCorrelatedFunctions.
        C.SetAttachments(p_Attachments)
        C.m_ExcelRange = ExcelRangeFromExpandedRange(p_ExcelRange, CorrelationMethod.Matrix, p_FormatLegacyCorrelationMatrix)
        C.m_ExcelRangeWithWeights = ExcelRangeFromExpandedRange(p_ExcelRangeWithWeights, CorrelationMethod.Matrix, p_FormatLegacyCorrelationMatrix)
        With C
            ' With no matrix supplied, an n by n array of zeros is allocated; with zero dimensions
            ' MatrixValues stays Nothing. Missing weights are likewise replaced by a zero array
            ' below.
            If p_NumDimensions > 0 AndAlso p_MatrixValues Is Nothing Then
                ReDim p_MatrixValues(p_NumDimensions - 1, p_NumDimensions - 1)
            End If
            .m_MatrixValues = p_MatrixValues
            If p_AdjustmentWeightValues Is Nothing Then ReDim p_AdjustmentWeightValues(p_NumDimensions - 1, p_NumDimensions - 1)
            .m_AdjustmentWeightValues = p_AdjustmentWeightValues
            .FormatLegacyCorrelationMatrix = p_FormatLegacyCorrelationMatrix
            .Description = p_Description
        End With
        Return C
    End Function

#End Region

#Region "Public properties"

    ''' <summary>
    ''' Holds the address string taken from the scan. MatchesExcelRangeReferenceFromFormula compares
    ''' against ExcelRange, not this text.
    ''' </summary>
    Public Property ExcelRangeReferenceFromFormula As String = ""

    ''' <summary>
    ''' True means the block uses the header row and column layout. It decides whether ExcelRange or
    ''' ExpandedRange is the block that is cleared, formatted and converted, and whether header
    ''' formulas and the top-left comment are written.
    ''' </summary>
    Public Property FormatLegacyCorrelationMatrix As Boolean = True
    Public Property Description As String = ""
    ''' <summary>
    ''' When True, the correlation's defined names (main, hidden flags and weights) are created,
    ''' looked up and deleted on the range's worksheet instead of on the workbook.
    ''' </summary>
    Public Property WorksheetScopeOfDefinedName As Boolean = False

    ''' <summary>
    ''' Prefixes for hidden defined names. The copula and matrix markers are written as numeric
    ''' Boolean True. The formatted name stores FormatLegacyCorrelationMatrix, which
    ''' InitializeExistingCorrelationMatrix reads before it falls back on checking cell text.
    ''' </summary>
    Public Const COPULA_HIDDEN_NAME_PREFIX As String = "_RiskCopula_"
    Public Const CORRMATRIX_HIDDEN_NAME_PREFIX As String = "_RiskCorrMatrix_"
    Public Const CORRMATRIX_FORMATTED_PREFIX As String = "_RiskCorrMatrixFormatted_"

    ''' <summary>
    ''' MaxNumAttachmentsInInterface returns 2000 for matrices and 1000 for copulas.
    ''' InitializeExistingCopula rejects any copula with more than 1000 dimensions.
    ''' </summary>
    Public Const MIN_NUM_DIMENSIONS_OF_CORR_MATRIX As Integer = 2
    Public Const MAX_NUM_DIMENSIONS_OF_CORR_MATRIX As Integer = 2000
    Public Const MAX_NUM_CORR_INSTANCES As Integer = 1000

    ''' <summary>
    ''' Set once by the factory that built the object. Definitions from the CreateNew functions
    ''' always start as ValidDefinition, while scanned ones may carry an invalid status.
    ''' </summary>
    Public ReadOnly Property ValidationStatus As CorrelationDefinitionStatus
        Get
            Return m_ValidationStatus
        End Get
    End Property

    ''' <summary>
    ''' Maps the status to localized text; statuses without a case fall back to the enum member's
    ''' name.
    ''' </summary>
    Public ReadOnly Property ValidationText As String
        Get
            Select Case m_ValidationStatus
                Case CorrelationDefinitionStatus.ValidDefinition : Return m_ResServer.ResourceString("CorrelationDefinition_StatusValidDefinition")
                Case CorrelationDefinitionStatus.InvalidCopulaType : Return m_ResServer.ResourceString("CorrelationDefinition_StatusInvalidCopulaType")
                Case CorrelationDefinitionStatus.InvalidRangeSize : Return m_ResServer.ResourceString("CorrelationDefinition_StatusInvalidRangeSize")
                Case CorrelationDefinitionStatus.InvalidDimensionality : Return m_ResServer.ResourceString("CorrelationDefinition_StatusInvalidDimensions")
                Case CorrelationDefinitionStatus.DimensionalityTooBig : Return m_ResServer.ResourceString("CorrelationDefinition_StatusTooManyDimensions")
                Case CorrelationDefinitionStatus.Unimplemented : Return m_ResServer.ResourceString("CorrelationDefinition_StatusValidDefinition")

                Case Else : Return m_ValidationStatus.ToString
            End Select
        End Get
    End Property

    Public ReadOnly Property IsNewDefinition As Boolean
        Get
            Return m_IsNewDefinition
        End Get
    End Property

    Public ReadOnly Property ExcelRange As Excel.Range
        Get
            Return m_ExcelRange
        End Get
    End Property

    Public ReadOnly Property ExcelRangeWithWeights As Excel.Range
        Get
            Return m_ExcelRangeWithWeights
        End Get
    End Property

    Public ReadOnly Property Name As String
        Get
            Return m_Name
        End Get
    End Property

    ''' <summary>
    ''' Returns the block including one header row above and one header column to the left, for
    ''' copulas and legacy-formatted matrices; non-legacy matrices have no headers, so ExcelRange
    ''' itself is returned. Example: ExcelRange B2:D4 becomes B1:D4 after the row step and A1:D4
    ''' after the column step. A range already in row 1 or column 1 gets no header on that side.
    ''' </summary>
    Public ReadOnly Property ExpandedRange As Excel.Range
        Get
            If ExcelRange Is Nothing Then Return Nothing
            If m_CorrelationMethod = CorrelationMethod.Matrix AndAlso (Not FormatLegacyCorrelationMatrix) Then Return ExcelRange
            Dim ThisExpandedRange As Excel.Range = ExcelRange
            If ExcelRange.Row > 1 Then
                ThisExpandedRange = XLRange.Offset(ThisExpandedRange, -1, 0)
                ThisExpandedRange = XLRange.Resize(ThisExpandedRange, ExcelRange.Rows.Count + 1)
            End If
            If ExcelRange.Column > 1 Then
                ThisExpandedRange = XLRange.Offset(ThisExpandedRange, 0, -1)
                ThisExpandedRange = XLRange.Resize(ThisExpandedRange, , ExcelRange.Columns.Count + 1)
            End If
            Return ThisExpandedRange
        End Get
    End Property

    ''' <summary>
    ''' Inverse of ExpandedRange: it drops the first row and column, so A1:D4 is resized to A1:C3
    ''' and then offset to B2:D4. A single cell maps to the cell diagonally below and right. Nothing
    ''' stays Nothing, and non-legacy matrices pass through unchanged.
    ''' </summary>
    Private Shared Function ExcelRangeFromExpandedRange(p_Range As Excel.Range, _
                                                        p_CorrelationMethod As CorrelationMethod, _
                                                        p_FormatLegacyCorrelationMatrix As Boolean) As Excel.Range
        If p_Range Is Nothing Then Return Nothing
        If p_CorrelationMethod = CorrelationMethod.Matrix AndAlso (Not p_FormatLegacyCorrelationMatrix) Then Return p_Range
        If p_Range.Cells.Count = 1 Then Return p_Range.Offset(1, 1)

        Return p_Range.Resize(p_Range.Rows.Count - 1, p_Range.Columns.Count - 1).Offset(1, 1)

    End Function

    ''' <summary>
    ''' Expands the weight range by the same rule as ExpandedRange. The row and column tests and the
    ''' new sizes come from ExcelRange, so the result has the coefficient block's header-including
    ''' size, placed at the weight block's position.
    ''' </summary>
    Public ReadOnly Property ExpandedRangeWithWeights As Excel.Range
        Get
            If ExcelRangeWithWeights Is Nothing Then Return Nothing
            If m_CorrelationMethod = CorrelationMethod.Matrix AndAlso (Not FormatLegacyCorrelationMatrix) Then Return ExcelRangeWithWeights
            Dim ExpandedRange As Excel.Range = ExcelRangeWithWeights
            If ExcelRange.Row > 1 Then
                ExpandedRange = XLRange.Offset(ExpandedRange, -1, 0)
                ExpandedRange = XLRange.Resize(ExpandedRange, ExcelRange.Rows.Count + 1)
            End If
            If ExcelRange.Column > 1 Then
                ExpandedRange = XLRange.Offset(ExpandedRange, 0, -1)
                ExpandedRange = XLRange.Resize(ExpandedRange, , ExcelRange.Columns.Count + 1)
            End If
            Return ExpandedRange
        End Get
    End Property

    ''' <summary>
    ''' Returns True when the definition block's sheet is protected from changes via code, or when
    ''' the attachment collection reports inputs on such sheets. Any error during either check is
    ''' swallowed and reported as False.
    ''' </summary>
    Public Function SomeInformationIsOnProtectedSheets() As Boolean

        Try
            If ExcelRange IsNot Nothing AndAlso XLWorksheet.IsProtectedFromChangesViaCode(ExcelRange.Parent) Then Return True
            If m_Attachments IsNot Nothing AndAlso m_Attachments.ThisCollectionHasInputsOnSheetsProtectedFromChangesViaCode(m_Context.ExcelApplication) Then Return True
        Catch ex As Exception

        End Try
        Return False

    End Function

    Public ReadOnly Property CorrelationMethod As CorrelationMethod
        Get
            Return m_CorrelationMethod
        End Get
    End Property

    Public ReadOnly Property CopulaType As CopulaType
        Get
            Return m_CopulaType
        End Get
    End Property

    Public ReadOnly Property MatrixValues As Double(,)
        Get
            Return m_MatrixValues
        End Get
    End Property

    Public ReadOnly Property AdjustmentWeightValues As Double(,)
        Get
            Return m_AdjustmentWeightValues
        End Get
    End Property

    Public ReadOnly Property CopulaStdParameter As Double
        Get
            Return m_CopulaStdParameter
        End Get
    End Property

    Public ReadOnly Property CopulaEmpiricalInterpolationAllowed As Boolean
        Get
            Return m_CopulaEmpiricalInterpolationAllowed
        End Get
    End Property

    Public ReadOnly Property NumDimensions As Integer
        Get
            Return m_NumDimensions
        End Get
    End Property

    Public Property EmpiricalCopulaSourceRange As Excel.Range
        Get
            Return m_EmpiricalCopulaSourceRange
        End Get
        Set(ByVal value As Excel.Range)
            m_EmpiricalCopulaSourceRange = value
        End Set
    End Property

    Public ReadOnly Property Attachments() As CorrelationAttachmentInstanceCollection
        Get
            Return m_Attachments
        End Get
    End Property

    Public ReadOnly Property TypeOfCorrelatedFunctions() As TypeOfCorrelatedFunctions
        Get
            Return m_TypeOfCorrelatedFunctions
        End Get
    End Property

    ''' <summary>
    ''' Takes the owning workbook from ExcelRange when there is one. Otherwise it uses the worksheet
    ''' of the first attached input of the first attachment. Any failure in that fallback, such as
    ''' having no attachments, yields Nothing.
    ''' </summary>
    Public ReadOnly Property ExcelWorkbook(p_RiskContext As RiskContext) As Excel.Workbook
        Get
            Dim rval As Excel.Workbook = Nothing
            If ExcelRange Is Nothing Then
                Try
                    rval = CType(m_Attachments(0).AttachedInputs(0).ExcelRangeFromRangeLocation(p_RiskContext.ExcelApplication).Worksheet.Parent, Excel.Workbook)
                Catch ex As Exception

                End Try
            Else
                rval = CType(ExcelRange.Worksheet.Parent, Excel.Workbook)
            End If
            Return rval
        End Get
    End Property
#End Region

#Region "Class module variables for those public properties"

    ''' <summary>
    ''' Written only by the factories and initializers; the public properties expose these fields
    ''' read-only.
    ''' </summary>
    Dim m_ValidationStatus As CorrelationDefinitionStatus
    Dim m_IsNewDefinition As Boolean

    Private m_Name As String
    ''' <summary>
    ''' Inner range without headers; ExpandedRange derives the header-including block from it, and
    ''' WriteToModel_CopulaDefinitionRange replaces it with a resized range.
    ''' </summary>
    Private m_ExcelRange As Excel.Range
    Private m_ExcelRangeWithWeights As Excel.Range
    Private m_CorrelationMethod As CorrelationMethod
    Private m_NumDimensions As Integer
    Private m_CopulaType As CopulaType
    ''' <summary>
    ''' Square array indexed (row, col) from 0. The writers copy only entries with col &lt;= row, so
    ''' upper-triangle values never reach the cells.
    ''' </summary>
    Private m_MatrixValues(,) As Double
    ''' <summary>
    ''' Same shape as the coefficients. Only entries below the diagonal are written; the diagonal is
    ''' skipped.
    ''' </summary>
    Private m_AdjustmentWeightValues(,) As Double
    ''' <summary>
    ''' Parameter stored in the block for Archimedean copulas and for the t copula. NaN marks a cell
    ''' that could not be converted to a number.
    ''' </summary>
    Private m_CopulaStdParameter As Double
    Private m_EmpiricalCopulaSourceRange As Excel.Range
    Private m_CopulaEmpiricalInterpolationAllowed As Boolean
    Private m_Attachments As CorrelationAttachmentInstanceCollection
    Private m_ResServer As StringServer
    Private m_TypeOfCorrelatedFunctions As TypeOfCorrelatedFunctions

#End Region

#Region "Constructor helpers"

    ''' <summary>
    ''' Reads an existing copula block. The type name sits in the block's first cell, and its
    ''' classification decides the layout. Archimedean blocks are one column of three cells: type,
    ''' dimensions, parameter. Elliptical blocks are n columns by n+1 rows, with the t parameter
    ''' beside the type and the matrix below it. Empirical blocks hold the interpolation flag and
    ''' the source-data formula below the type. Each failed check returns its status at once and
    ''' skips the attachment setup at the end.
    ''' </summary>
    Private Function InitializeExistingCopula(p_ExcelRange As Excel.Range, p_CorrelationName As String) As CorrelationDefinitionStatus
        m_IsNewDefinition = False
        m_ExcelRange = p_ExcelRange
        m_ExcelRangeWithWeights = Nothing
        m_Name = p_CorrelationName
        m_CorrelationMethod = CorrelationMethod.Copula
        m_MatrixValues = Nothing
        m_AdjustmentWeightValues = Nothing
        m_EmpiricalCopulaSourceRange = Nothing
        m_CopulaEmpiricalInterpolationAllowed = True

        ' A Nothing range skips all reading and checks and still returns ValidDefinition, with
        ' dimensions 0 and the copula type unset.
        If p_ExcelRange IsNot Nothing Then

            'First determine the type of the copula
            m_CopulaType = CopulaCoreUtil.CopulaTypeFromName(CStr(CType(m_ExcelRange.Cells(1, 1), Excel.Range).Value))
            If m_CopulaType = CopulaType.None Then
                Return CorrelationDefinitionStatus.InvalidCopulaType
            End If

            'test size and determine dimensionality
            Select Case CopulaCoreUtil.CopulaTypeClassification(CopulaType)
                Case CopulaClassification.Archimedean
                    If p_ExcelRange.Count <> 3 Then Return CorrelationDefinitionStatus.InvalidRangeSize
                    If p_ExcelRange.Columns.Count <> 1 Then Return CorrelationDefinitionStatus.InvalidRangeSize
                    ' Cells that are not whole numbers give 0 dimensions, e.g. 2.5 or text. The
                    ' general test below turns 0 into InvalidDimensionality.
                    m_NumDimensions = ValidateIntegerValue(CType(CType(p_ExcelRange.Cells(2, 1), Excel.Range).Value, Object), 0)
                    ' An unreadable parameter becomes NaN; it is not checked further here.
                    m_CopulaStdParameter = ValidateDoubleValue(CType(CType(p_ExcelRange.Cells(3, 1), Excel.Range).Value, Object), Double.NaN)

                Case CopulaClassification.Elliptical
                    ' Example: a t copula in a 3-column, 4-row block has 3 dimensions, with its
                    ' parameter in row 1 column 2 and a 3 by 3 matrix starting at row 2 column 1.
                    ' A 3-column, 3-row block fails with InvalidRangeSize.
                    m_NumDimensions = p_ExcelRange.Columns.Count
                    If p_ExcelRange.Rows.Count <> NumDimensions + 1 Then Return CorrelationDefinitionStatus.InvalidRangeSize
                    If CopulaType = CopulaType.t Then
                        m_CopulaStdParameter = ValidateDoubleValue(CType(p_ExcelRange.Cells(1, 2), Excel.Range).Value, Double.NaN)
                    End If
                    Dim ThisRange As Excel.Range = XLRange.Resize(CType(p_ExcelRange.Cells(2, 1), Excel.Range), m_NumDimensions, m_NumDimensions)
                    m_MatrixValues = XLRange.Get2DDoubleArray(ThisRange)

                Case CopulaClassification.Empirical
                    ' Interpolation defaults to True when the flag cell is unreadable. A source
                    ' formula that cannot be parsed leaves dimensions at 0, so the general test
                    ' below fails.
                    m_CopulaEmpiricalInterpolationAllowed = ValidateBooleanValue(CType(p_ExcelRange.Cells(2, 1), Excel.Range).Value, True)
                    m_EmpiricalCopulaSourceRange = ReadEmpiricalCopulaSourceRange(CType(p_ExcelRange.Cells(3, 1), Excel.Range))
                    If m_EmpiricalCopulaSourceRange IsNot Nothing Then
                        m_NumDimensions = m_EmpiricalCopulaSourceRange.Columns.Count
                    End If

            End Select

            'general tests
            If NumDimensions = 0 Then Return CorrelationDefinitionStatus.InvalidDimensionality
            ' The upper limit is MAX_NUM_CORR_INSTANCES, so 1001 dimensions gives
            ' DimensionalityTooBig.
            If NumDimensions > MAX_NUM_CORR_INSTANCES Then Return CorrelationDefinitionStatus.DimensionalityTooBig

        End If

        'initialize attachments collection
        Me.SetAttachments(New CorrelationAttachmentInstanceCollection)

        Return CorrelationDefinitionStatus.ValidDefinition

    End Function

    ''' <summary>
    ''' Accepts only a cell whose parsed formula contains exactly one function, named
    ''' RiskEmpiricalCopulaData, and returns the range of that function's first argument. Any other
    ''' function count or name returns Nothing.
    ''' </summary>
    Private Function ReadEmpiricalCopulaSourceRange(p_DefinitionCell As Excel.Range) As Excel.Range

        'must be =RiskEmpiricalCopulaData(somerange)
        If p_DefinitionCell Is Nothing Then Return Nothing

        Dim ParsableFormula As String = CStr(p_DefinitionCell.Formula)

        Dim ParsedFormula As New ParsedExcelFormula(m_Context.NativeContext, False, CStr(p_DefinitionCell.Formula))
        If ParsedFormula.Functions.Length <> 1 Then Return Nothing

        Dim ThisFunction As ParsedExcelFormula.Function = ParsedFormula.Functions(0)
        If StrComp(ThisFunction.Name, "RiskEmpiricalCopulaData") <> 0 Then Return Nothing

        ' A reference without a sheet resolves against the sheet that holds the definition cell.
        Return XLRange.FromUSEnglishString(ThisFunction.Arguments(0).Text, p_DefinitionCell.Worksheet)

    End Function


    ''' <summary>
    ''' Converts to Double first, so the text "3" and the number 3.0 both give 3. Fractions such as
    ''' 2.5, text that is not a number, and values outside the Integer range give p_ValueIfBad.
    ''' </summary>
    Private Function ValidateIntegerValue(p_Value As Object, p_ValueIfBad As Integer) As Integer
        Dim ThisReal As Double
        Try
            ThisReal = CDbl(p_Value)
        Catch ex As Exception
            Return p_ValueIfBad
        End Try
        If ThisReal <> Fix(ThisReal) Then Return p_ValueIfBad
        Try
            Return CInt(ThisReal)
        Catch ex As Exception
            Return p_ValueIfBad
        End Try
    End Function

    ''' <summary>
    ''' Conversion follows VB's CDbl rules, so numeric text converts too; anything CDbl rejects
    ''' yields the fallback.
    ''' </summary>
    Private Function ValidateDoubleValue(p_Value As Object, p_ValueIfBad As Double) As Double
        Try
            Return CDbl(p_Value)
        Catch ex As Exception
            Return p_ValueIfBad
        End Try
    End Function

    ''' <summary>
    ''' Conversion follows VB's CBool rules, so any nonzero number is True; values CBool rejects
    ''' yield the fallback.
    ''' </summary>
    Private Function ValidateBooleanValue(p_Value As Object, p_ValueIfBad As Boolean) As Boolean
        Try
            Return CBool(p_Value)
        Catch ex As Exception
            Return p_ValueIfBad
        End Try
    End Function


    ''' <summary>
    ''' Reads an existing correlation matrix. The range must be square and supplies the
    ''' coefficients. The method then looks for an n by n weights block, decides whether the block
    ''' uses the legacy header layout, and reads a description from a cell comment. A non-square
    ''' range is the only failure status here; dimension limits are not checked.
    ''' </summary>
    Private Function InitializeExistingCorrelationMatrix(p_ExcelRange As Excel.Range, p_CorrelationName As String) As CorrelationDefinitionStatus
        m_ExcelRange = p_ExcelRange
        m_Name = p_CorrelationName
        m_CorrelationMethod = CorrelationMethod.Matrix
        m_IsNewDefinition = False

        If p_ExcelRange IsNot Nothing Then

            m_NumDimensions = p_ExcelRange.Columns.Count
            If p_ExcelRange.Rows.Count <> NumDimensions Then Return CorrelationDefinitionStatus.InvalidRangeSize

            m_MatrixValues = XLRange.Get2DDoubleArray(p_ExcelRange)

            ' The weights block is found by name: the correlation name plus "_Weights", qualified
            ' with the sheet prefix under worksheet scope. A weights range of any other shape is
            ' ignored, and the weights stay all zeros.
            Dim ThisCellWeightRangeName As String = p_CorrelationName & "_Weights"
            If WorksheetScopeOfDefinedName Then ThisCellWeightRangeName = XLWorksheet.QualificationPrefix(p_ExcelRange.Worksheet) & ThisCellWeightRangeName
            Dim ThisCellWeightRange As Excel.Range = Nothing
            If XLWorkbook.DefinedNameExists(p_ExcelRange.Worksheet.Parent, ThisCellWeightRangeName, False) Then
                ThisCellWeightRange = XLWorkbook.DefinedNameGetRange(p_ExcelRange.Worksheet.Parent, ThisCellWeightRangeName)
                If ThisCellWeightRange IsNot Nothing Then
                    If ThisCellWeightRange.Columns.Count = m_NumDimensions AndAlso ThisCellWeightRange.Rows.Count = m_NumDimensions Then m_ExcelRangeWithWeights = ThisCellWeightRange
                End If
            End If

            'Initialize empty adjustment weights
            ReDim m_AdjustmentWeightValues(m_NumDimensions - 1, m_NumDimensions - 1)

            'Overwrite weights if present
            If m_ExcelRangeWithWeights IsNot Nothing Then m_AdjustmentWeightValues = XLRange.Get2DDoubleArray(m_ExcelRangeWithWeights)

            'Determine whether matrix is in old or new format, and determine the range value and the description and the description flag from an old or new correlation
            'first check for a formatted flag.
            Dim ThisFlagRangeName As String = CorrelationDefinition.CORRMATRIX_FORMATTED_PREFIX & m_Name
            ' The formatted flag name written by WriteToModel decides the layout when it exists,
            ' looked up in the scope that WorksheetScopeOfDefinedName selects. The cell contents
            ' are inspected only when the name is missing.
            If WorksheetScopeOfDefinedName AndAlso XLWorksheet.DefinedNameExists(p_ExcelRange.Worksheet, ThisFlagRangeName) Then
                FormatLegacyCorrelationMatrix = XLWorksheet.DefinedNameGetNumericBoolean(p_ExcelRange.Worksheet, ThisFlagRangeName)
            ElseIf (Not WorksheetScopeOfDefinedName) AndAlso XLWorkbook.DefinedNameExists(p_ExcelRange.Worksheet.Parent, ThisFlagRangeName) Then
                FormatLegacyCorrelationMatrix = XLWorkbook.DefinedNameGetNumericBoolean(p_ExcelRange.Worksheet.Parent, ThisFlagRangeName)
            Else

                'check corner cell for Risk (or RISKOPTIMIZER) flags
                If p_ExcelRange.Column > 1 And p_ExcelRange.Row > 1 Then

                    Dim ThisCornerCell As Excel.Range = CType(p_ExcelRange.Cells(1, 1), Excel.Range).Offset(-1, -1)

                    If ThisCornerCell.Comment IsNot Nothing Then 'if there's a comment, assume it's an MCS2004-generated correlation matrix and search for that string to set the flag
                        Dim s As String = ThisCornerCell.Comment.Text()
                        For Each t As Language In [Enum].GetValues(GetType(Language))
                            Try
                                Dim ThisStringServer As New StringServer(LocalizedStringCategory.Base, m_ResServer.ResourceKeyPrefix, t)
                                FormatLegacyCorrelationMatrix = (InStr(s, ThisStringServer.ResourceString("CorrMatrixComment_Flag")) > 0)
                                If FormatLegacyCorrelationMatrix Then GoTo AfterVariousTestsOfMatrixFormat
                            Catch ex As Exception

                            End Try
                        Next
                    Else 'check for RESS5 cell comment (which contained "Correlation(" and also the MCS2004 flag
                        Dim s As String = ThisCornerCell.Text.ToString
                        For Each t As Language In [Enum].GetValues(GetType(Language))
                            Try
                                Dim ThisStringServer As New StringServer(LocalizedStringCategory.Base, m_ResServer.ResourceKeyPrefix, t)
                                'RESS5 or RESS6
                                Dim DTFlagText As String = ThisStringServer.ResourceString("CorrMatrixTopLeftCell_FlagText")
                                'old correlation matrices always began this way, although stopped giving descriptions in 2005 with SCS
                                Dim CorrelationText As String = m_ResServer.ResourceString("Correlation")
                                ' The text test matches if the text contains any language's
                                ' top-left flag text, contains the comment flag in the current
                                ' language, or equals the localized correlation text ignoring
                                ' case. An error while loading a language's strings skips that
                                ' language.
                                FormatLegacyCorrelationMatrix = (InStr(s, DTFlagText) > 0) Or (InStr(s, m_ResServer.ResourceString("CorrMatrixComment_Flag")) > 0) Or (String.Compare(s, CorrelationText, True) = 0)
                                If FormatLegacyCorrelationMatrix Then GoTo AfterVariousTestsOfMatrixFormat
                            Catch ex As Exception

                            End Try
                        Next
                    End If
                Else
                    FormatLegacyCorrelationMatrix = False
                End If
            End If

' The match jumps and the normal fall-through both arrive here; the description lookup below
' depends on FormatLegacyCorrelationMatrix having been decided.
AfterVariousTestsOfMatrixFormat:

            Dim ThisDescriptionCell As Excel.Range = Nothing
            ' For legacy matrices the description comment is on the header corner, where
            ' FormatCorrelationMatrixTopLeftCell writes it. For other matrices it is on the first
            ' coefficient cell. The first language whose description flag yields non-empty text
            ' wins.
            If FormatLegacyCorrelationMatrix Then
                ThisDescriptionCell = CType(p_ExcelRange.Cells(1, 1), Excel.Range).Offset(-1, -1)
            Else
                ThisDescriptionCell = CType(p_ExcelRange.Cells(1, 1), Excel.Range)
            End If

            If ThisDescriptionCell.Comment IsNot Nothing Then 'look for a description in the correlation matrix
                Dim s As String = ThisDescriptionCell.Comment.Text
                For Each t As Language In [Enum].GetValues(GetType(Language))
                    Try
                        Dim ThisStringServer As New StringServer(LocalizedStringCategory.Base, m_ResServer.ResourceKeyPrefix, t)
                        Description = GetDescriptionFromCommentText(s, ThisStringServer.ResourceString("CorrMatrixComment_DescriptionFlag"))
                        If Description <> "" Then Exit For
                    Catch ex As Exception

                    End Try
                Next


            End If

        End If

        'initialize attachments collection
        Me.SetAttachments(New CorrelationAttachmentInstanceCollection)

        Return CorrelationDefinitionStatus.ValidDefinition

    End Function

    ''' <summary>
    ''' Returns the text after the flag, minus one separator character, trimmed. Example: an
    ''' 11-character comment with a 5-character flag at position 1 gives Right(text, 11 - 1 - 5),
    ''' the last 5 characters, skipping the single space FormatCorrelationMatrixTopLeftCell writes
    ''' after the flag. Everything after the flag is taken, because the description is the last line
    ''' written. Without the flag it returns an empty string.
    ''' </summary>
    Private Function GetDescriptionFromCommentText(ByVal p_CommentText As String, ByVal p_FlagText As String) As String

        If InStr(p_CommentText, p_FlagText) > 0 Then
            Return Right(p_CommentText, Len(p_CommentText) - InStr(p_CommentText, p_FlagText) - Len(p_FlagText)).Trim
        Else
            Return ""
        End If

    End Function

    ''' <summary>
    ''' Installs the collection, points its Parent back at this definition, and refreshes the type
    ''' of correlated functions. Callers must pass a collection, since its Parent is set
    ''' unconditionally.
    ''' </summary>
    Private Sub SetAttachments(p_Attachements As CorrelationAttachmentInstanceCollection)
        m_Attachments = p_Attachements
        p_Attachements.Parent = Me
        SetTypeOfCorrelatedFunctionsFromOneAttachment()
    End Sub

#End Region

#Region "Modifying to ExcelRange specified in the definition (or new default location on active worksheet)"

    ''' <summary>
    ''' Warning! Removes this correlation and its attachments from the spreadsheet.
    ''' </summary>
    Public Sub DeleteFromModel()

        ' Removes the attachments from input formulas first, then the definition's cells and
        ' names. With no ExcelRange, only names in the active workbook and active sheet that exist
        ' but no longer refer to a range are deleted, so a name still pointing at cells is kept.
        ' With a range, the block is cleared and names are deleted in the scope
        ' WorksheetScopeOfDefinedName selects. Matrices then also lose their weights block and
        ' weights name.
        Dim VisualFeedbackString As String
        If m_CorrelationMethod = CorrelationMethod.Copula Then
            VisualFeedbackString = m_ResServer.ResourceString("ExcelStatus_DeletingCopula")
        Else
            VisualFeedbackString = m_ResServer.ResourceString("ExcelStatus_DeletingMatrix")
        End If

        ' The interface state is restored in Finally, so status and screen settings come back even
        ' when a deletion throws.
        Dim ThisState As InterfaceState = XLApplication.SetInterfaceState(m_Context.ExcelApplication, VisualFeedbackString)
        Try
            m_Attachments.RemoveAttachmentsFromSpreadsheetFormulas(Me)

            If ExcelRange Is Nothing Then
                Dim WB As Excel.Workbook = CType(m_Context.ExcelApplication.ActiveWorkbook, Excel.Workbook)
                If WB IsNot Nothing Then

                    'Workbook-wide defined name for the correlation
                    If XLWorkbook.DefinedNameExists(WB, m_Name) AndAlso XLWorkbook.DefinedNameGetRange(WB, m_Name) Is Nothing Then
                        XLWorkbook.DefinedNameDeleteIfExists(WB, m_Name)
                        If m_CorrelationMethod = CorrelationMethod.Copula Then
                            XLWorkbook.DefinedNameDeleteIfExists(WB, COPULA_HIDDEN_NAME_PREFIX & m_Name)
                        Else
                            XLWorkbook.DefinedNameDeleteIfExists(WB, CORRMATRIX_HIDDEN_NAME_PREFIX & m_Name)
                            XLWorkbook.DefinedNameDeleteIfExists(WB, CORRMATRIX_FORMATTED_PREFIX & m_Name)
                        End If
                    End If
                End If

                'Worksheet-wide defined name for the correlation
                Dim ws As Excel.Worksheet = CType(m_Context.ExcelApplication.ActiveSheet, Excel.Worksheet)
                If ws IsNot Nothing Then
                    If XLWorksheet.DefinedNameExists(ws, m_Name) AndAlso XLWorksheet.DefinedNameGetRange(ws, m_Name) Is Nothing Then
                        XLWorksheet.DefinedNameDeleteIfExists(ws, m_Name)
                        If m_CorrelationMethod = CorrelationMethod.Copula Then
                            XLWorksheet.DefinedNameDeleteIfExists(ws, COPULA_HIDDEN_NAME_PREFIX & m_Name)
                        Else
                            XLWorksheet.DefinedNameDeleteIfExists(ws, CORRMATRIX_HIDDEN_NAME_PREFIX & m_Name)
                            XLWorksheet.DefinedNameDeleteIfExists(ws, CORRMATRIX_FORMATTED_PREFIX & m_Name)
                        End If
                    End If
                End If
            Else
                'clear cells
                If m_CorrelationMethod = CorrelationMethod.Matrix AndAlso (Not FormatLegacyCorrelationMatrix) Then
                    ExcelRange.Clear()
                Else
                    ExpandedRange.Clear()
                End If

                'delete defined names and all other spreadsheet information (name, cell comments, etc.)
                Dim ws As Excel.Worksheet = ExcelRange.Worksheet
                Dim wb As Excel.Workbook = ws.Parent

                'Worksheet-wide defined name for the correlation
                If WorksheetScopeOfDefinedName Then
                    XLWorksheet.DefinedNameDeleteIfExists(ws, m_Name)
                Else
                    XLWorkbook.DefinedNameDeleteIfExists(wb, m_Name)
                End If

                If m_CorrelationMethod = CorrelationMethod.Copula Then
                    If WorksheetScopeOfDefinedName Then
                        XLWorksheet.DefinedNameDeleteIfExists(ws, COPULA_HIDDEN_NAME_PREFIX & m_Name)
                    Else
                        XLWorkbook.DefinedNameDeleteIfExists(wb, COPULA_HIDDEN_NAME_PREFIX & m_Name)
                    End If
                Else
                    'CORRMATRIX_HIDDEN_NAME_PREFIX  --this is for defined name when hidden, above, and for hidden names used below
                    If WorksheetScopeOfDefinedName Then
                        XLWorksheet.DefinedNameDeleteIfExists(ws, CORRMATRIX_HIDDEN_NAME_PREFIX & m_Name)
                        XLWorksheet.DefinedNameDeleteIfExists(ws, CORRMATRIX_FORMATTED_PREFIX & m_Name)
                    Else
                        XLWorkbook.DefinedNameDeleteIfExists(wb, CORRMATRIX_HIDDEN_NAME_PREFIX & m_Name)
                        XLWorkbook.DefinedNameDeleteIfExists(wb, CORRMATRIX_FORMATTED_PREFIX & m_Name)
                    End If

                End If

            End If

            'delete correlation weight information if it exists
            If Me.CorrelationMethod = CorrelationMethod.Matrix Then
                Dim WeightNameMaybe As String = m_Name & "_Weights"
                ' Without a known weights range, the weights name is deleted from the active
                ' workbook and active sheet only when it no longer refers to cells.
                If m_ExcelRangeWithWeights Is Nothing Then
                    'Workbook-wide defined name for the weight
                    Dim WB As Excel.Workbook = CType(m_Context.ExcelApplication.ActiveWorkbook, Excel.Workbook)
                    If WB IsNot Nothing Then
                        If XLWorkbook.DefinedNameExists(WB, WeightNameMaybe) AndAlso XLWorkbook.DefinedNameGetRange(WB, WeightNameMaybe) Is Nothing Then
                            XLWorkbook.DefinedNameDeleteIfExists(WB, WeightNameMaybe)
                        End If
                    End If

                    'Worksheet-wide defined name for the weight
                    Dim ws As Excel.Worksheet = CType(m_Context.ExcelApplication.ActiveSheet, Excel.Worksheet)
                    If ws IsNot Nothing Then
                        If XLWorksheet.DefinedNameExists(ws, WeightNameMaybe) AndAlso XLWorksheet.DefinedNameGetRange(ws, WeightNameMaybe) Is Nothing Then
                            XLWorksheet.DefinedNameDeleteIfExists(ws, WeightNameMaybe)
                        End If
                    End If

                Else

                    'clear weight cells and comments, which are above this matrix
                    If FormatLegacyCorrelationMatrix Then
                        ExpandedRangeWithWeights.Clear()
                    Else
                        ExcelRangeWithWeights.Clear()
                    End If

                    If WorksheetScopeOfDefinedName Then
                        'Worksheet-wide defined name for the weight
                        XLWorksheet.DefinedNameDeleteIfExists(m_ExcelRangeWithWeights.Worksheet, WeightNameMaybe)
                    Else
                        'Workbook-wide defined name for the weight
                        XLWorkbook.DefinedNameDeleteIfExists(m_ExcelRangeWithWeights.Worksheet.Parent, WeightNameMaybe)
                    End If
                End If
            End If

        Finally
            If ThisState IsNot Nothing Then ThisState.Restore(m_Context.ExcelApplication, False)
        End Try

    End Sub

    ''' <summary>
    ''' Write new definition & attachments to model.  If p_Original is not nothing, delete it first.
    ''' Concerning what sets the position and size of a copula on a the spreadsheet: 
    ''' If a copula is an instance of a CorrelationDefinition, its position is stored in the Me.m_ExcelRange.  
    ''' If it's a member of a CorrelationAttachmentInstance (i.e. it's an empirical copula being applied to a univariate model), 
    ''' it's position and range are stored in CorrelationAttachmentInstance.m_ExpandedRangeLocation.
    ''' </summary>
    ''' <param name="p_Original"></param>
    Public Sub WriteToModel(p_Original As CorrelationDefinition)

        ' Preconditions: a range, a non-empty name and at least one dimension. Each failure throws
        ' before Excel is touched.
        If ExcelRange Is Nothing Then Throw New System.NullReferenceException("ExcelRange")
        If m_Name = "" Then Throw New InvalidOperationException("Name not specified")
        If NumDimensions = 0 Then Throw New InvalidOperationException("Invalid number of dimensions")

        Dim ThisState As InterfaceState = Nothing
        Try
            ThisState = XLApplication.SetInterfaceState(m_Context.ExcelApplication, If(Me.CorrelationMethod = CorrelationMethod.Copula, m_ResServer.ResourceString("ExcelStatus_WritingCopula"), m_ResServer.ResourceString("ExcelStatus_WritingMatrix")))

            ' The original is deleted first, so its cells, names and attachment formulas are gone
            ' before the new block is written, possibly at the same place or under the same name.
            ' An original that was never written to the workbook (IsNewDefinition) has nothing to
            ' delete.
            If p_Original IsNot Nothing AndAlso (Not p_Original.IsNewDefinition) Then p_Original.DeleteFromModel()

            WriteToModel_CopulaDefinitionRange()


            ' Attachment formulas are written last, after the block and its defined names exist.
            If m_Attachments IsNot Nothing Then m_Attachments.WriteAttachmentsToSpreadsheetFormulas(Me)
        Finally
            If ThisState IsNot Nothing Then ThisState.Restore(m_Context.ExcelApplication, False)
        End Try

    End Sub

    ''' <summary>
    ''' Resizes the block to the size CopulaUtil requires while keeping its header corner, then
    ''' formats it, clears values, writes headers and type-specific content, and creates the defined
    ''' names. ExcelRange sits one row down and one column right of ExpandedRange, so positions
    ''' written here map onto what InitializeExistingCopula reads: e.g. the type name written to
    ''' ExpandedRange(2,2) is read back as ExcelRange(1,1).
    ''' </summary>
    Private Sub WriteToModel_CopulaDefinitionRange()

        'Deal with the Excel range

        Dim NeededSize As RangeSize = CopulaUtil.RequiredSpreadsheetSize(Me.CorrelationMethod, Me.FormatLegacyCorrelationMatrix, Me.CopulaType, Me.NumDimensions)

        ' ExpandedRange is computed from the old ExcelRange, resized, and converted back, so
        ' m_ExcelRange takes the new size while staying anchored at the same corner. The weights
        ' range is resized to the same size.
        m_ExcelRange = ExcelRangeFromExpandedRange(XLRange.Resize(Me.ExpandedRange, NeededSize.NumRows, NeededSize.NumColumns), Me.CorrelationMethod, Me.FormatLegacyCorrelationMatrix)
        If Me.m_ExcelRangeWithWeights IsNot Nothing Then
            m_ExcelRangeWithWeights = ExcelRangeFromExpandedRange(XLRange.Resize(Me.ExpandedRangeWithWeights, NeededSize.NumRows, NeededSize.NumColumns), Me.CorrelationMethod, Me.FormatLegacyCorrelationMatrix)
        End If

        'format the ranges
        If Me.m_CorrelationMethod = CorrelationMethod.Copula Or Me.FormatLegacyCorrelationMatrix Then
            FormatCopulaTableOrCorrelationMatrix(Me.ExpandedRange, True)
            If Me.m_ExcelRangeWithWeights IsNot Nothing Then FormatCopulaTableOrCorrelationMatrix(Me.ExpandedRangeWithWeights, False)
        End If

        'Next clear content and reset with its new contents

        Me.ExpandedRange.ClearContents()

        ' ClearContents above removes values but keeps the formatting just applied. The leading
        ' apostrophe makes Excel store the title as text.
        If Me.CorrelationMethod = CorrelationMethod.Copula Then
            CType(Me.ExpandedRange.Cells(1, 1), Excel.Range).Value = "'" & m_ResServer.ResourceString("HeaderText_Main", Name)
            CType(Me.ExpandedRange.Cells(2, 1), Excel.Range).Value = m_ResServer.ResourceString("HeaderText_Type")
            CType(Me.ExpandedRange.Cells(2, 2), Excel.Range).Value = CopulaCoreUtil.CopulaName(Me.CopulaType)
        End If

        'begin branching on various copulas and their options
        If Me.CorrelationMethod = CorrelationMethod.Matrix Then
            WriteToModel_DefinitionRange_CorrelationMatrix()
            If Me.ExcelRangeWithWeights IsNot Nothing Then WriteToModel_DefinitionRange_WeightMatrix()
        Else
            Select Case CopulaCoreUtil.CopulaTypeClassification(Me.CopulaType)
                Case CopulaClassification.Archimedean : WriteToModel_CopulaDefinitionRange_Archimedean()
                Case CopulaClassification.Elliptical : WriteToModel_CopulaDefinitionRange_Elliptical()
                Case CopulaClassification.Empirical : WriteToModel_CopulaDefinitionRange_Empirical()
                Case Else
                    Throw New ArgumentOutOfRangeException("Copula.Classification")
            End Select
        End If

        'Establish defined names
        If m_Name <> "" AndAlso Not m_Name.Contains(":") Then

            ' A name containing a colon gets no defined names at all, hidden flags included.
            Dim ThisRange As Excel.Range = Nothing

            ThisRange = ExcelRange
            XLRange.CreateDefinedName(ThisRange, m_Name, True, WorksheetScopeOfDefinedName)
            If ExcelRangeWithWeights IsNot Nothing Then
                ThisRange = ExcelRangeWithWeights
                XLRange.CreateDefinedName(ThisRange, m_Name & "_Weights", True, WorksheetScopeOfDefinedName)
            End If
            ' The workbook comes from the weights range when one exists, otherwise from
            ' ExcelRange.
            Dim WB As Excel.Workbook = CType(ThisRange.Worksheet.Parent, Excel.Workbook)

            ' The copula marker and the matrix marker are True flags; the formatted flag records
            ' FormatLegacyCorrelationMatrix so InitializeExistingCorrelationMatrix can read the
            ' layout without inspecting cells.
            If Me.CorrelationMethod = CorrelationMethod.Copula Then
                'hidden name to mark that it's a copula
                If WorksheetScopeOfDefinedName Then
                    XLWorksheet.DefinedNameSetNumericBoolean(ExcelRange.Worksheet, COPULA_HIDDEN_NAME_PREFIX & m_Name, True)
                Else
                    XLWorkbook.DefinedNameSetNumericBoolean(WB, COPULA_HIDDEN_NAME_PREFIX & m_Name, True)
                End If
            Else
                'hidden names to mark that it's a correlation matrix
                If WorksheetScopeOfDefinedName Then
                    XLWorksheet.DefinedNameSetNumericBoolean(ExcelRange.Worksheet, CORRMATRIX_HIDDEN_NAME_PREFIX & m_Name, True)
                    XLWorksheet.DefinedNameSetNumericBoolean(ExcelRange.Worksheet, CORRMATRIX_FORMATTED_PREFIX & m_Name, Me.FormatLegacyCorrelationMatrix)
                Else
                    XLWorkbook.DefinedNameSetNumericBoolean(WB, CORRMATRIX_HIDDEN_NAME_PREFIX & m_Name, True)
                    XLWorkbook.DefinedNameSetNumericBoolean(WB, CORRMATRIX_FORMATTED_PREFIX & m_Name, Me.FormatLegacyCorrelationMatrix)
                End If
            End If
        End If

    End Sub


    ''' <summary>
    ''' Themes three parts of the block: row 1 as column headers, column 1 below row 1 as row
    ''' headers, and the rest as data. For A1:D4 these are A1:D1, A2:A4 and B2:D4. The block is
    ''' right-aligned, then row 1 is centered for copulas or left-aligned for matrices, and column 1
    ''' is left-aligned. The 0.000 number format applies only to coefficients.
    ''' </summary>
    Private Sub FormatCopulaTableOrCorrelationMatrix(ByVal p_ExcelRange As Excel.Range, ByVal p_CoefficientsNotWeights As Boolean)

        With p_ExcelRange
            Dim ColumnHeaders As Excel.Range = CType(.Rows(1), Excel.Range)
            Dim RowHeaders As Excel.Range = CType(.Columns(1), Excel.Range).Resize(.Rows.Count - 1, Missing.Value).Offset(1, 0)
            Dim DataArea As Excel.Range = CType(.Resize(.Rows.Count - 1, .Columns.Count - 1), Excel.Range).Offset(1, 1)
            ExcelReportThemes.ApplyThemeToTableTopHeader(ColumnHeaders, If(m_CorrelationMethod = CorrelationMethod.Copula, InsideBorderType.HorizontalAndVertical, InsideBorderType.HorizontalAndVertical), TableType.Model)
            ExcelReportThemes.ApplyThemeToTableLeftHeader(RowHeaders, InsideBorderType.HorizontalAndVertical, TableType.Model)
            ExcelReportThemes.ApplyThemeToTableInterior(DataArea, InsideBorderType.HorizontalAndVertical, TableType.Model)
            ExcelReportThemes.ApplyThemeToTableOutsideBorder(p_ExcelRange)

            With p_ExcelRange
                .Font.Size = 9 'something has been changing font size in initial formatting to 11 !!!

                .HorizontalAlignment = Excel.XlHAlign.xlHAlignRight
                If p_CoefficientsNotWeights Then .NumberFormat = "0.000"

                With CType(.Rows(1), Excel.Range)
                    If Me.CorrelationMethod = CorrelationMethod.Copula Then
                        .HorizontalAlignment = Excel.XlHAlign.xlHAlignCenter
                    Else
                        .HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft
                    End If
                End With

                'key info to the left
                CType(.Columns(1), Excel.Range).HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft
            End With
        End With

    End Sub


    ''' <summary>
    ''' Row 3 holds the interpolation flag and row 4 the source formula, both in column 2 of the
    ''' expanded block; these are ExcelRange cells (2,1) and (3,1), where InitializeExistingCopula
    ''' reads them. The source address is written relative to the block's sheet, which is the sheet
    ''' ReadEmpiricalCopulaSourceRange resolves it against. Without a source range, the formula cell
    ''' stays empty.
    ''' </summary>
    Private Sub WriteToModel_CopulaDefinitionRange_Empirical()

        CType(ExpandedRange.Cells(3, 1), Excel.Range).Value = m_ResServer.ResourceString("HeaderText_Interpolate")
        With CType(ExpandedRange.Cells(3, 2), Excel.Range)
            .Value = m_CopulaEmpiricalInterpolationAllowed
            .NumberFormat = "General" 'this line is a holdover from VBA, where it was important to remove text formatting so the value could be used in the formula. Don't know if it's important anymore...
        End With

        CType(ExpandedRange.Cells(4, 1), Excel.Range).Value = m_ResServer.ResourceString("HeaderText_SourceData")
        If m_EmpiricalCopulaSourceRange IsNot Nothing Then
            XLRange.SetFormulaX(m_Context, CType(ExpandedRange.Cells(4, 2), Excel.Range), _
                            "=RiskEmpiricalCopulaData(" & _
                            XLRange.DequalifiedAddress(m_EmpiricalCopulaSourceRange, ExpandedRange.Worksheet) & _
                            ")")
        End If
    End Sub

    ''' <summary>
    ''' The dimensions go to expanded (3,2) and the parameter to (4,2). With the type name above
    ''' them, this forms the three-cell single column that InitializeExistingCopula requires.
    ''' </summary>
    Private Sub WriteToModel_CopulaDefinitionRange_Archimedean()

        CType(ExpandedRange.Cells(3, 1), Excel.Range).Value = m_ResServer.ResourceString("HeaderText_Dimension")
        With CType(ExpandedRange.Cells(3, 2), Excel.Range)
            .Value = NumDimensions
            .NumberFormat = "General"
        End With

        CType(ExpandedRange.Cells(4, 1), Excel.Range).Value = m_ResServer.ResourceString("HeaderText_Parameter")
        CType(ExpandedRange.Cells(4, 2), Excel.Range).Value = m_CopulaStdParameter

    End Sub

    ''' <summary>
    ''' The t parameter goes to expanded (2,3), beside the type name, and reads back as
    ''' ExcelRange(1,2). The n by n matrix starts at expanded (3,2), which is ExcelRange(2,1). Only
    ''' entries with col &lt;= row are filled; the upper triangle is written as empty cells.
    ''' </summary>
    Private Sub WriteToModel_CopulaDefinitionRange_Elliptical()

        Dim n As Integer = NumDimensions
        If CopulaType = CopulaType.t Then
            With CType(ExpandedRange.Cells(2, 3), Excel.Range)
                .Value = m_CopulaStdParameter
                .NumberFormat = "General"  'see earlier note in similar code for a copula
            End With
        End If

        CType(ExpandedRange.Cells(3, 1), Excel.Range).Value = m_ResServer.ResourceString("HeaderText_Matrix")

        'a double bottom border above the coefficient range (in case this matrix is an occurence of a near-singular matrix)
        CType(ExpandedRange.Rows(2), Excel.Range).Borders(Excel.XlBordersIndex.xlEdgeBottom).LineStyle = Excel.XlLineStyle.xlDouble

        'Put matrix values directly into cells, as per legacy macros
        Dim ArrayToPaste(n - 1, n - 1) As Object
        For row As Integer = 0 To n - 1
            For col As Integer = 0 To row
                ArrayToPaste(row, col) = MatrixValues(row, col)
            Next
        Next row

        ' Example: for n = 3 with ExpandedRange A1:D5, resizing gives A1:C3, and offsetting by 2
        ' rows and 1 column gives B3:D5.
        CType(XLRange.Offset(XLRange.Resize(ExpandedRange, n, n), 2, 1), Excel.Range).Value = ArrayToPaste

    End Sub

    ''' <summary>
    ''' Writes the diagonal and lower triangle into the top-left n by n cells of ExcelRange;
    ''' upper-triangle cells receive empty values. Header formulas and the top-left comment are
    ''' added only for legacy-formatted matrices.
    ''' </summary>
    Private Sub WriteToModel_DefinitionRange_CorrelationMatrix()

        Dim n As Integer = NumDimensions

        Dim NewMatrix(n - 1, n - 1) As Object
        For row As Integer = 0 To n - 1
            For col As Integer = 0 To row
                NewMatrix(row, col) = MatrixValues(row, col)
            Next
        Next

        CType(XLRange.Resize(ExcelRange, n, n), Excel.Range).Value = NewMatrix 'we pass a 2-d array with the coefficients

        If FormatLegacyCorrelationMatrix Then FormatCorrelationMatrix(True) 'format them

    End Sub

    ''' <summary>
    ''' Same triangle as the coefficients, but the diagonal is skipped too, so only entries with col
    ''' &lt; row appear. For n = 3 these are (1,0), (2,0) and (2,1).
    ''' </summary>
    Private Sub WriteToModel_DefinitionRange_WeightMatrix()

        Dim n As Integer = NumDimensions

        Dim NewMatrix(n - 1, n - 1) As Object
        For row As Integer = 0 To n - 1
            For col As Integer = 0 To row
                If col <> row Then NewMatrix(row, col) = AdjustmentWeightValues(row, col)
            Next
        Next

        CType(XLRange.Resize(ExcelRangeWithWeights, n, n), Excel.Range).Value = NewMatrix 'we pass a 2-d array with the coefficients

        If FormatLegacyCorrelationMatrix Then FormatCorrelationMatrix(False) 'format it like the regular matrix

    End Sub

    ''' <summary>
    ''' Fills the header row and column with one formula per attached input of the first attachment,
    ''' so at least one attachment must exist. Each formula goes at offset CorrelationPosition from
    ''' the corner: position 2 lands in the third cell of both row 1 and column 1. Double quotes are
    ''' stripped from input names so the formula's string literal is not cut short.
    ''' </summary>
    Private Sub FormatCorrelationMatrix(ByVal p_CoefficientsNotWeights As Boolean)

        Dim n As Integer = Me.NumDimensions
        Dim FirstCell As Excel.Range = Nothing
        If p_CoefficientsNotWeights Then
            FirstCell = CType(ExpandedRange.Cells(1, 1), Excel.Range)
        Else
            FirstCell = CType(ExpandedRangeWithWeights.Cells(1, 1), Excel.Range)
        End If

        FormatCorrelationMatrixTopLeftCell(FirstCell, p_CoefficientsNotWeights)

        'create functions in row & column headers of the following form to hold the names of the various instances attached to correlations
        'if there is one attached input, formula is =INPUTNAME 
        'if there's more than one, formula is ="INPUTNAME"&CELL("address",INPUTLOCATION)
        'replicate this for the instance rows

        Dim ExpressionForAddress As String
        Dim HeaderName As String
        Dim Formula As String

        Dim i As Integer
        For i = 0 To Attachments(0).AttachedInputs.Count - 1
            ExpressionForAddress = "CELL(" & Chr(34) & "address" & Chr(34) & "," & _
              XLRange.DequalifiedAddress(Attachments(0).AttachedInputs(i).ExcelRangeFromRangeLocation(Nothing), ExcelRange.Worksheet) & ")"
            HeaderName = Attachments(0).AttachedInputs(i).Name(m_Context.ExcelApplication)
            Dim j As Integer = Attachments(0).AttachedInputs(i).CorrelationPosition
            If String.IsNullOrEmpty(HeaderName) Then
                ' Without an input name, the header shows only the input's cell address.
                Formula = "= " & ExpressionForAddress
            Else
                HeaderName = HeaderName.Trim
                HeaderName = Replace(HeaderName, Chr(34), "")
                Formula = "=" & m_ResServer.ResourceString("CorrMatrix_InputXInCellX", Chr(34) & HeaderName, Chr(34) & "&" & ExpressionForAddress)
            End If
            FirstCell.Offset(j, 0).Formula = Formula
            FirstCell.Offset(0, j).Formula = Formula
        Next i

    End Sub


    ''' <summary>
    ''' The legacy flag text in the corner cell and the comment written here are what
    ''' InitializeExistingCorrelationMatrix searches when no formatted flag name exists.
    ''' GetDescriptionFromCommentText parses the description line back. Old comments are cleared
    ''' first, so a non-legacy matrix without a description ends up with no comment.
    ''' </summary>
    Private Sub FormatCorrelationMatrixTopLeftCell(ByVal p_Cell As Excel.Range, ByVal p_CoefficientsNotWeights As Boolean)

        Dim s As String = Nothing
        With p_Cell
            If FormatLegacyCorrelationMatrix Then
                If p_CoefficientsNotWeights Then
                    .Value = "'" & m_ResServer.ResourceString("CorrMatrixTopLeftCell_FlagText")
                Else
                    .Value = "'" & m_ResServer.ResourceString("WeightsMatrixTopLeftCell_FlagText")
                End If
            End If
            .ClearComments()

            If FormatLegacyCorrelationMatrix OrElse Description <> "" Then
                s = If(p_CoefficientsNotWeights, m_ResServer.ResourceString("CorrMatrixComment_Flag"), m_ResServer.ResourceString("WeightsMatrixComment_Flag")) & " " & _
                                  Name & ControlChars.Lf & _
                                  m_ResServer.ResourceString("CorrMatrixComment_Updated") & ": " & DateTime.Now.ToLongDateString & " " & DateTime.Now.ToLongTimeString()
                ' The instances line names only the first attachment, and it appears only when
                ' there is more than one attachment.
                If Me.Attachments.Count > 1 Then s = s & ControlChars.Lf & m_ResServer.ResourceString("CorrMatrixComment_Instances", Attachments(0).DisplayName)
                If p_CoefficientsNotWeights AndAlso Description <> "" Then
                    s = s & ControlChars.Lf & m_ResServer.ResourceString("CorrMatrixComment_DescriptionFlag") & " " & Description
                End If
                .AddComment(s)
                .Comment.Shape.TextFrame.AutoSize = True
            End If
        End With

    End Sub

#End Region

#Region "Overall correlation function type for the correlation definition"

    ''' <summary>
    ''' The type comes from a single attached input; when the collection supplies none, the current
    ''' value is kept.
    ''' </summary>
    Private Sub SetTypeOfCorrelatedFunctionsFromOneAttachment()
        Dim AttachedInput As CorrelationAttachmentInput = m_Attachments.GetOneAttachedInput
        If AttachedInput IsNot Nothing Then m_TypeOfCorrelatedFunctions = AttachedInput.TypeOfCorrelatedFunction
    End Sub

#End Region

#Region "Limits on number of attachments"

    ''' <summary>
    ''' Returns 2 for both methods; the argument is not consulted.
    ''' </summary>
    Public Shared Function MinNumAttachmentsInInterface(p_CorrelationMethod As CorrelationMethod) As Integer
        Return 2
    End Function

    Public Shared Function MaxNumAttachmentsInInterface(p_CorrelationMethod As CorrelationMethod) As Integer
        If p_CorrelationMethod = CorrelationMethod.Copula Then
            Return MAX_NUM_CORR_INSTANCES
        Else
            Return MAX_NUM_DIMENSIONS_OF_CORR_MATRIX
        End If
    End Function

#End Region

#Region "Find automatic names for new instances"

    ''' <summary>
    ''' Looks up a label for each new attachment list from the cell of its first input: the instance
    ''' label when instances are in rows, otherwise the variable label. The result is
    ''' all-or-nothing: one name per list in order, or Nothing as soon as any list lacks a non-empty
    ''' label. An empty outer list also returns Nothing.
    ''' </summary>
    Public Shared Function FindAutomaticNamesOfNewInstances(ByVal p_ExcelApplication As Excel.Application, _
                                                ByVal p_NewAttachmentLists As List(Of List(Of CorrelationAttachmentInput)), _
                                                ByVal p_InstancesInRows As Boolean) As List(Of String)

        Dim AutomaticInstanceNames As List(Of String) = Nothing
        For IAttach As Integer = 0 To p_NewAttachmentLists.Count - 1
            Dim InstanceLabelCell As Excel.Range = Nothing
            Dim VariableLabelCell As Excel.Range = Nothing
            Dim SimulationFunctionMessage As String = Nothing
            Dtools.RiskFindLabel(p_NewAttachmentLists(IAttach)(0).ExcelRangeFromRangeLocation(p_ExcelApplication), SimulationFunctionMessage, InstanceLabelCell, VariableLabelCell)
            If p_InstancesInRows Then
                If (InstanceLabelCell IsNot Nothing) AndAlso (Not XLRange.IsEmpty(InstanceLabelCell)) Then
                    If AutomaticInstanceNames Is Nothing Then AutomaticInstanceNames = New List(Of String)
                    AutomaticInstanceNames.Add(InstanceLabelCell.Value2.ToString)
                Else
                    AutomaticInstanceNames = Nothing
                    Exit For
                End If
            Else
                If (VariableLabelCell IsNot Nothing) AndAlso (Not XLRange.IsEmpty(VariableLabelCell)) Then
                    If AutomaticInstanceNames Is Nothing Then AutomaticInstanceNames = New List(Of String)
                    AutomaticInstanceNames.Add(VariableLabelCell.Value2.ToString)
                Else
                    AutomaticInstanceNames = Nothing
                    Exit For
                End If
            End If

        Next
        Return AutomaticInstanceNames

    End Function

#End Region

#Region "Test proposed selected range in Excel against the type of dialog requested"

    ''' <summary>
    ''' Decides whether the selected range can open the requested dialog, showing a message when it
    ''' cannot. An existing definition is checked against the dialog directly. Otherwise candidate
    ''' attachments are built twice: once as regular distributions with the requested method, and
    ''' once as time series with the matrix method. Whichever suits the dialog is returned through
    ''' the ByRef outputs. A True result can leave both outputs unassigned when nothing correlatable
    ''' was found.
    ''' </summary>
    Public Shared Function TestCompatibilityOfSelectedRangeWithTypeOfRequestedCorrelationDialog_ShowMessages(ByVal p_Context As RiskContext, ByVal p_SelectedRange As Excel.Range, _
                                                                    ByVal p_RequestedCorrelationMethod As CorrelationMethod, _
                                                                    ByVal p_RequestedTypeOfCorrelatedFunctions As TypeOfCorrelatedFunctions, _
                                                                    ByVal p_PermitSwitchToOtherCorrelationMethod As Boolean, _
                                                                    ByRef p_AttachmentListThatsOK As List(Of CorrelationAttachmentInput), _
                                                                    ByRef p_CorrelationDefinitionThatsOK As CorrelationDefinition) As Boolean

        Dim ExistingDefinition As CorrelationDefinition = Nothing
        Dim NewRegularCorrelationAttachments As List(Of CorrelationAttachmentInput) = Nothing
        Dim NewTimeSeriesMatrix As CorrelationDefinition = Nothing 'tentatively names to test for future 
        Dim NewTimeSeriesAttachments As List(Of CorrelationAttachmentInput) = Nothing

        'see if range is an existing definition or an independent plausible attachment, pass the dialog's requested method to discriminate
        ExistingDefinition = p_Context.ModelScan.GetModelCorrelationDefinition(p_SelectedRange)
        If ExistingDefinition IsNot Nothing Then
            If ExistingDefinition.TestCompatibilityWithTypeOfRequestedCorrelationDialog_ShowMessages(p_RequestedCorrelationMethod, p_RequestedTypeOfCorrelatedFunctions) Then
                p_CorrelationDefinitionThatsOK = ExistingDefinition
                Return True
            Else
                Return False
            End If
        Else
            'tentitively create new corr. definitions for regular distributions and for time series, then figure out
            'which of them is legit for the requested dialog

            Dim NewMatrix As CorrelationDefinition = Nothing 'tentatively names to test for future 
            Dim NewNotInStatObjectExcludeMessage As String = Nothing
            Dim NewTimeSeriesNotInStatObjectExcludeMessage As String = Nothing

            ' Both construction calls use the attachment limit of the requested method, so a
            ' copula request also caps the time-series candidates at 1000.
            NewRegularCorrelationAttachments = p_Context.ModelScan.ConstructNewCorrelationAttachments(p_RequestedCorrelationMethod, TypeOfCorrelatedFunctions.RegularDistribution, p_SelectedRange, 1, MaxNumAttachmentsInInterface(p_RequestedCorrelationMethod), False, NewMatrix, NewNotInStatObjectExcludeMessage)
            NewTimeSeriesAttachments = p_Context.ModelScan.ConstructNewCorrelationAttachments(CorrelationMethod.Matrix, TypeOfCorrelatedFunctions.TimeSeries, p_SelectedRange, 1, MaxNumAttachmentsInInterface(p_RequestedCorrelationMethod), False, NewTimeSeriesMatrix, NewTimeSeriesNotInStatObjectExcludeMessage)

            Dim ThisServer As New StringServer(LocalizedStringCategory.Correlation, "Correlation_CorrelationDefinition", p_Context.Language)

            'if p_RequestedCorrelationMethod = copula, or matrix with p_RequestedTypeOfCorrelatedFunctions = regular distribution, test the regular attachments.
            'otherwise test the time series attachments.
            If p_RequestedCorrelationMethod = CorrelationMethod.Copula OrElse (p_RequestedCorrelationMethod = CorrelationMethod.Matrix AndAlso _
                         p_RequestedTypeOfCorrelatedFunctions = TypeOfCorrelatedFunctions.RegularDistribution) Then

                ' Order in the regular branch: an exclusion message wins over any candidate. Next
                ' comes a built definition, refused when its method differs from the request and
                ' switching is not permitted. Then bare attachments are accepted. Last, finding
                ' only time-series candidates points the user to the time-series command.
                If Not String.IsNullOrEmpty(NewNotInStatObjectExcludeMessage) Then
                    'DISPLAY A USER MESSAGE, A REGULAR FUNCTIONS CANNOT BE CORRELATED BECAUSE IT DOES NOT HAVE ARGUMENTS IN STATISTICS OBJECT FUNCTIONS.
                    p_Context.DisplayAppMessage(ThisServer.ResourceString("FunctionCannotBeCorrelated", NewNotInStatObjectExcludeMessage))
                    Return False
                ElseIf NewMatrix IsNot Nothing Then
                    'This is what we've been hoping for. Either return NewMatrix as object for selection (if kosher) or display an error message and return nothing.
                    If (Not p_PermitSwitchToOtherCorrelationMethod) AndAlso p_RequestedCorrelationMethod <> NewMatrix.CorrelationMethod Then
                        If NewMatrix.CorrelationMethod = CorrelationMethod.Matrix Then
                            p_Context.DisplayAppMessage(ThisServer.ResourceString("UseMatrixCommand"))
                        Else
                            p_Context.DisplayAppMessage(ThisServer.ResourceString("UseCopulaCommand"))
                        End If
                        Return False
                    Else
                        p_CorrelationDefinitionThatsOK = NewMatrix
                        p_AttachmentListThatsOK = NewRegularCorrelationAttachments
                        Return True
                    End If
                ElseIf NewRegularCorrelationAttachments IsNot Nothing AndAlso NewRegularCorrelationAttachments.Count > 0 Then
                    p_AttachmentListThatsOK = NewRegularCorrelationAttachments
                    Return True
                ElseIf NewTimeSeriesMatrix IsNot Nothing OrElse (NewTimeSeriesAttachments IsNot Nothing AndAlso NewTimeSeriesAttachments.Count > 0) Then
                    'DISPLAY A USER MESSAGE, A TIME SERIES REGULAR FUNCTIONS CANNOT BE CORRELATED WITH REGULAR DISTRIBUTIONS
                    p_Context.DisplayAppMessage(ThisServer.ResourceString("UseTimeSeriesCorrelationCommand"))
                    Return False
                Else
                    Return True
                End If
            Else

                ' Order in the time-series branch: a time-series definition, then time-series
                ' attachments. A regular definition or regular attachments each get a message
                ' naming the matching command and return False.
                If NewTimeSeriesMatrix IsNot Nothing Then
                    p_CorrelationDefinitionThatsOK = NewTimeSeriesMatrix
                    p_AttachmentListThatsOK = NewTimeSeriesAttachments
                    Return True
                ElseIf NewTimeSeriesAttachments IsNot Nothing AndAlso NewTimeSeriesAttachments.Count > 0 Then
                    p_AttachmentListThatsOK = NewTimeSeriesAttachments
                    Return True
                ElseIf NewMatrix IsNot Nothing Then
                    If NewMatrix.CorrelationMethod = CorrelationMethod.Matrix Then
                        p_Context.DisplayAppMessage(ThisServer.ResourceString("UseMatrixCommand"))
                    Else
                        p_Context.DisplayAppMessage(ThisServer.ResourceString("UseCopulaCommand"))
                    End If

                    Return False

                ElseIf NewRegularCorrelationAttachments IsNot Nothing AndAlso NewRegularCorrelationAttachments.Count > 0 Then
                    p_Context.DisplayAppMessage(ThisServer.ResourceString("UseMatrixOrCopulaCommand"))
                    Return False
                Else
                    Return True
                End If

            End If

        End If


    End Function

    ''' <summary>
    ''' Requires the same method. For matrices, a known type of correlated functions must also match
    ''' the dialog's, so a time-series matrix opened from the regular-distribution matrix dialog is
    ''' rejected with a message. An Unspecified type matches either matrix dialog, and copulas
    ''' ignore the type.
    ''' </summary>
    Public Function TestCompatibilityWithTypeOfRequestedCorrelationDialog_ShowMessages(ByVal p_CorrelationMethod As CorrelationMethod, ByVal p_TypeOfCorrelatedFunctionsInRequestedDialog As TypeOfCorrelatedFunctions) As Boolean

        If (p_CorrelationMethod <> Me.CorrelationMethod) OrElse _
            p_CorrelationMethod = CorrelationMethod.Matrix AndAlso Me.TypeOfCorrelatedFunctions <> TypeOfCorrelatedFunctions.Unspecified AndAlso p_TypeOfCorrelatedFunctionsInRequestedDialog <> Me.TypeOfCorrelatedFunctions Then
            TellUserWhichCorrelationDialogToUseForSelectedMatrix(m_Context, Me.CorrelationMethod, Me.TypeOfCorrelatedFunctions)
            Return False
        Else
            Return True
        End If
    End Function


    ''' <summary>
    ''' When the string parses as a range relative to worksheetContext, the ranges are compared.
    ''' Otherwise the string, stripped of any sheet qualification, is compared to Name ignoring
    ''' case, so a sheet-qualified reference to this correlation's name matches.
    ''' </summary>
    Public Function MatchesExcelRangeReferenceFromFormula(ByVal s As String, ByVal worksheetContext As Excel.Worksheet) As Boolean

        'this functions attempts to determine whether a string taken from a formula argument matches an existing correlation.
        'For now it just tests whether the range given in the string is the same as the correlation
        Dim SpecifiedRange As Excel.Range = XLRange.FromUSEnglishString(s, worksheetContext)
        If SpecifiedRange Is Nothing Then
            'see if there are matches of the name in the string
            Return String.Compare(XLRange.DequalifiedRangeReference(s), Name, True) = 0

        Else
            Return XLRange.Equivalent(SpecifiedRange, Me.ExcelRange)
        End If

    End Function

    ''' <summary>
    ''' Copulas always get the copula message. Matrices get the time-series message only for
    ''' TimeSeries, and the matrix message for every other type, including the default.
    ''' </summary>
    Public Shared Sub TellUserWhichCorrelationDialogToUseForSelectedMatrix(ByVal p_Context As RiskContext, ByVal p_CorrelationMethod As CorrelationMethod, Optional ByVal p_SpecifiedType As TypeOfCorrelatedFunctions = TypeOfCorrelatedFunctions.Unspecified)

        Dim ThisServer As New StringServer(LocalizedStringCategory.Correlation, "Correlation_CorrelationDefinition", p_Context.Language)

        If p_CorrelationMethod = CorrelationMethod.Copula Then
            p_Context.DisplayAppMessage(ThisServer.ResourceString("UseCopulaCommandToEdit"))
        Else
            Select Case p_SpecifiedType
                Case TypeOfCorrelatedFunctions.TimeSeries
                    p_Context.DisplayAppMessage(ThisServer.ResourceString("UseTimeSeriesCorrelationCommandToEdit"))
                Case Else
                    p_Context.DisplayAppMessage(ThisServer.ResourceString("UseMatrixCommandToEdit"))
            End Select
        End If
    End Sub

#End Region

#Region "possible utilities to change elsewhere & move here with overload"

    ''' <summary>
    ''' Produces a formula fragment for an instance name: integer text is returned bare, other text
    ''' is wrapped in double quotes, and Nothing or empty gives an empty string. Example: 12 stays
    ''' 12, while Year 1 becomes "Year 1" with quotes.
    ''' </summary>
    Public Shared Function StringToInstanceNameFormula(ByVal p_String As String) As String
        If p_String Is Nothing OrElse p_String.Length = 0 Then
            Return ""
        ElseIf StringUtil.IsInteger(p_String) Then
            Return p_String
        Else
            Return (Chr(34) & p_String & Chr(34))
        End If
    End Function

    ''' <summary>
    ''' Tries numbered default names from 1 up to MAX_NUM_CORR_INSTANCES and returns the first with
    ''' no defined name in the workbook. If all 1000 are taken it returns an empty string, which
    ''' WriteToModel rejects.
    ''' </summary>
    Public Shared Function UnusedDefaultCorrelationName(ByVal p_Context As RiskContext, p_CorrelationMethod As CorrelationMethod, ByVal p_Workbook As Excel.Workbook) As String
        Dim ThisServer As New StringServer(LocalizedStringCategory.Correlation, "Correlation_CorrelationDefinition", p_Context.Language)
        For i As Integer = 1 To MAX_NUM_CORR_INSTANCES
            Dim ThisString As String
            If p_CorrelationMethod = CorrelationMethod.Matrix Then
                ThisString = ThisServer.ResourceString("DefaultMatrixName", i.ToString)
            Else
                ThisString = ThisServer.ResourceString("DefaultCopulaName", i.ToString)
            End If

            If Not XLWorkbook.DefinedNameExists(p_Workbook, ThisString, True) Then Return ThisString

        Next
        Return "" 'shouldn't get here
    End Function


    ''' <summary>
    ''' Deletes the correlation's names at workbook scope only, using the same prefixes
    ''' WriteToModel_CopulaDefinitionRange creates; worksheet-scoped names are left in place.
    ''' </summary>
    Public Shared Sub DeleteDefinedNames(ByVal p_Workbook As Excel.Workbook, ByVal p_CorrelationName As String, ByVal p_CorrelationMethod As CorrelationMethod)
        XLWorkbook.DefinedNameDeleteIfExists(p_Workbook, p_CorrelationName)
        If p_CorrelationMethod = CorrelationMethod.Copula Then
            XLWorkbook.DefinedNameDeleteIfExists(p_Workbook, COPULA_HIDDEN_NAME_PREFIX & p_CorrelationName)
        Else
            XLWorkbook.DefinedNameDeleteIfExists(p_Workbook, CORRMATRIX_HIDDEN_NAME_PREFIX & p_CorrelationName)
            XLWorkbook.DefinedNameDeleteIfExists(p_Workbook, CORRMATRIX_FORMATTED_PREFIX & p_CorrelationName)
        End If
    End Sub

#End Region

End Class
