' Wraps a copula or correlation-matrix definition held in an Excel worksheet block, together with
' the attachments that tie it to formulas. Definitions come from scanned sheet ranges through the
' Initialize functions, or from scratch or a Copula object through the CreateNew factories, which
' mark them as new. WriteToModel first deletes the original block if it already existed in the
' sheet, then lays out and formats a fresh block and writes the attachments. The named range it
' creates is the same block the Initialize functions later read back. Only the copula method is
' written; the matrix initializers just return Unimplemented.
Imports MO = Microsoft.Office.Interop.Excel

Imports Galvator.DecisionTools.Core

''' <summary>
''' The constructor is private, so instances come only from the shared factory functions. Dispose
''' releases the two COM range references this object holds.
''' </summary>
Friend Class CorrelationDefinition
    Implements IDisposable

    ' -----------------------------------------------------------------------------------
    ' Member variables
    ' -----------------------------------------------------------------------------------

    Private m_ValidationStatus As CorrelationDefinitionStatus
    ''' <summary>
    ''' True for a definition built in memory that has no block in the sheet yet; WriteToModel
    ''' deletes an original from the sheet only when this is False.
    ''' </summary>
    Private m_IsNewDefinition As Boolean
    Private m_Name As String
    ''' <summary>
    ''' For a definition read from the sheet this is the named range without its header row and
    ''' label column; for a written one it is resized to the full block including both.
    ''' </summary>
    Private m_ExcelRange As MO.Range
    Private m_CorrelationMethod As CorrelationMethod

    ''' <summary>
    ''' Zero means unread or invalid; InitializeExistingCopula reports InvalidDimensionality for it,
    ''' and WriteToModel refuses to write it.
    ''' </summary>
    Private m_NumDimensions As Integer
    Private m_CopulaType As CopulaType
    ''' <summary>
    ''' Square matrix with rows and columns indexed from 0; only the lower triangle and diagonal are
    ''' written to the sheet.
    ''' </summary>
    Private m_MatrixValues As Double(,)
    ''' <summary>
    ''' NaN when the cell read from the sheet does not convert to a number; left at 0 when a copula
    ''' type has no standard argument.
    ''' </summary>
    Private m_CopulaStdParameter As Double
    ''' <summary>
    ''' Data range named in the RiskEmpiricalCopulaData formula of an empirical copula; its column
    ''' count gives the dimensionality.
    ''' </summary>
    Private m_EmpiricalCopulaSourceRange As MO.Range
    Private m_CopulaEmpiricalInterpolationAllowed As Boolean

    ''' <summary>
    ''' Nothing for a matrix definition created through CreateUnattachedDefinitionFromScan, so users
    ''' test it before use.
    ''' </summary>
    Private m_Attachments As CorrelationAttachmentInstanceCollection

    ' -----------------------------------------------------------------------------------
    ' Constructors
    ' -----------------------------------------------------------------------------------

    Public Shared Function CreateAttachedDefinitionFromScan(ByVal p_ScanInfo As CorrelationScanConstructorInfo) _
            As CorrelationDefinition

        ' Builds a definition from scanned data: the range, then the correlation method, then an
        ' attachment count followed by the attachments, all taken from the same scan info object.
        Dim CorrMethod As CorrelationMethod
        Dim SpreadsheetName As String
        Dim ExcelName As MO.Name
        Dim NumAttachments As Integer
        Dim Definition As New CorrelationDefinition
        Dim ExcelRange As MO.Range
        Dim Attachment As CorrelationAttachmentInstance

        ' The range is taken from the scan info before its method and attachment count.
        ExcelRange = p_ScanInfo.GetRange

        ' Read the defined name associated with the definition, if any.
        ' (The range may just have been selected, and thus it may have
        ' no associated spreadsheet range name.)

        SpreadsheetName = ""
        ' Reading Range.Name raises a COM error when no defined name covers exactly this range, so
        ' the error is trapped and the name treated as absent.
        On Error Resume Next
        ExcelName = ExcelRange.Name
        If Err.Number <> 0 Then ExcelName = Nothing
        On Error GoTo 0
        If ExcelName IsNot Nothing Then
            SpreadsheetName = ExcelName.Name

            ' WriteToModel_CopulaDefinitionRange also creates a marker name with this prefix, so a
            ' prefixed name is handed to RemoveLeadingString along with the prefix.
            If SpreadsheetName.StartsWith("_RiskCopula_") Then
                Core.StringUtil.RemoveLeadingString(SpreadsheetName, "_RiskCopula_")
            End If
        End If

        ' Create the CorrelationDefinition itself.

        CorrMethod = p_ScanInfo.GetCorrelationMethod()

        ' An invalid sheet layout does not throw; it is recorded in m_ValidationStatus for the
        ' caller to check, and only an unknown method throws.
        Select Case CorrMethod
            Case CorrelationMethod.Copula
                Definition.m_ValidationStatus = Definition.InitializeExistingCopula( _
                            ExcelRange, _
                            SpreadsheetName)

            Case CorrelationMethod.Matrix
                Definition.m_ValidationStatus = Definition.InitializeExistingCorrelationMatrix( _
                            ExcelRange, _
                            SpreadsheetName)

            Case Else
                Throw New EnumerationException(CorrMethod)
        End Select

        ' Create the Attachments.

        Definition.m_Attachments = New CorrelationAttachmentInstanceCollection

        ' This replaces the empty collection that InitializeExistingCopula creates, so the
        ' attachments come only from the scan; a count of 0 leaves the collection empty.
        NumAttachments = p_ScanInfo.GetInteger()

        For A As Integer = 0 To NumAttachments - 1
            Attachment = New CorrelationAttachmentInstance(p_ScanInfo)
            Definition.m_Attachments.Add(Attachment)
        Next
        ' Sorting happens once, after every attachment has been added.
        Definition.m_Attachments.Sort()

        Return Definition
    End Function

    ''' <summary>
    ''' Same reading as the attached variant, but no attachments are read; a copula keeps the empty
    ''' collection set by InitializeExistingCopula, while a matrix leaves Attachments as Nothing.
    ''' </summary>
    Public Shared Function CreateUnattachedDefinitionFromScan( _
                ByVal p_Name As String, _
                ByVal p_ExcelRange As MO.Range, _
                ByVal p_CorrelationMethod As CorrelationMethod) As CorrelationDefinition
        Dim Definition As New CorrelationDefinition

        Select Case p_CorrelationMethod
            Case CorrelationMethod.Copula
                Definition.m_ValidationStatus = Definition.InitializeExistingCopula(p_ExcelRange, p_Name)

            Case CorrelationMethod.Matrix
                Definition.m_ValidationStatus = Definition.InitializeExistingCorrelationMatrix(p_ExcelRange, p_Name)

            Case Else
                Throw New EnumerationException(p_CorrelationMethod)
        End Select

        Return Definition
    End Function

    ''' <summary>
    ''' Builds an in-memory Archimedean copula that has no matrix or source data; the copula type is
    ''' checked first, so a non-Archimedean type throws before any field is set.
    ''' </summary>
    Public Shared Function CreateNewArchimedeanCopula( _
                ByVal p_Name As String, _
                ByVal p_ExcelRange As MO.Range, _
                ByVal p_CopulaType As CopulaType, _
                ByVal p_NumDimensions As Integer, _
                ByVal p_StandardParameter As Double, _
                ByVal p_Attachments As CorrelationAttachmentInstanceCollection) As CorrelationDefinition
        Dim Definition As New CorrelationDefinition

        ' Any other classification is rejected here rather than producing a block layout that does
        ' not match the type.
        If CopulaUtil.CopulaTypeClassification(p_CopulaType) <> CopulaClassification.Archimedean Then _
            Throw New ArgumentException("CopulaType must be Archimedean.")

        With Definition
            .m_ValidationStatus = CorrelationDefinitionStatus.ValidDefinition
            .m_IsNewDefinition = True
            .m_Name = p_Name
            .m_ExcelRange = p_ExcelRange
            .m_CorrelationMethod = CorrelationMethod.Copula

            .m_NumDimensions = p_NumDimensions
            .m_CopulaType = p_CopulaType
            .m_MatrixValues = Nothing
            .m_CopulaStdParameter = p_StandardParameter
            .m_EmpiricalCopulaSourceRange = Nothing
            .m_CopulaEmpiricalInterpolationAllowed = False

            .m_Attachments = p_Attachments
        End With

        Return Definition
    End Function

    ''' <summary>
    ''' Builds an in-memory elliptical copula whose dimensionality is taken from the matrix rather
    ''' than passed in.
    ''' </summary>
    Public Shared Function CreateNewEllipticalCopula( _
                    ByVal p_Name As String, _
                    ByVal p_ExcelRange As MO.Range, _
                    ByVal p_CopulaType As CopulaType, _
                    ByVal p_MatrixValues As Double(,), _
                    ByVal p_StandardParameter As Double, _
                    ByVal p_Attachments As CorrelationAttachmentInstanceCollection) _
                        As CorrelationDefinition

        Dim Definition As New CorrelationDefinition

        If CopulaUtil.CopulaTypeClassification(p_CopulaType) <> CopulaClassification.Elliptical Then _
            Throw New ArgumentException("CopulaType must be Elliptical.")

        With Definition
            .m_ValidationStatus = CorrelationDefinitionStatus.ValidDefinition
            .m_IsNewDefinition = True
            .m_Name = p_Name
            .m_ExcelRange = p_ExcelRange
            .m_CorrelationMethod = CorrelationMethod.Copula

            ' The matrix's first dimension sets the count; for example, a 3x3 array has upper
            ' bound 2, giving 3 dimensions.
            .m_NumDimensions = p_MatrixValues.GetUpperBound(0) + 1
            .m_CopulaType = p_CopulaType
            .m_MatrixValues = p_MatrixValues
            .m_CopulaStdParameter = p_StandardParameter
            .m_EmpiricalCopulaSourceRange = Nothing
            .m_CopulaEmpiricalInterpolationAllowed = False

            .m_Attachments = p_Attachments
        End With

        Return Definition
    End Function

    ''' <summary>
    ''' Builds an in-memory empirical copula; the type is forced to Empirical and the standard
    ''' parameter to 0.0.
    ''' </summary>
    Public Shared Function CreateNewEmpiricalCopula( _
                ByVal p_Name As String, _
                ByVal p_ExcelRange As MO.Range, _
                ByVal p_SourceDataRange As MO.Range, _
                ByVal p_InterpolationAllowed As Boolean, _
                ByVal p_Attachments As CorrelationAttachmentInstanceCollection) _
                        As CorrelationDefinition

        Dim Definition As New CorrelationDefinition

        With Definition
            .m_ValidationStatus = CorrelationDefinitionStatus.ValidDefinition
            .m_IsNewDefinition = True
            .m_Name = p_Name
            .m_ExcelRange = p_ExcelRange
            .m_CorrelationMethod = CorrelationMethod.Copula

            ' Each column of the source data is one dimension; for example, data in 4 columns
            ' gives 4.
            .m_NumDimensions = p_SourceDataRange.Columns.Count
            .m_CopulaType = CopulaType.Empirical
            .m_MatrixValues = Nothing
            .m_CopulaStdParameter = 0.0
            .m_EmpiricalCopulaSourceRange = p_SourceDataRange
            .m_CopulaEmpiricalInterpolationAllowed = p_InterpolationAllowed

            .m_Attachments = p_Attachments
        End With

        Return Definition
    End Function

    ''' <summary>
    ''' Copies the type, dimensions, standard argument and, for elliptical types, the matrix out of
    ''' an existing Copula object.
    ''' </summary>
    Public Shared Function CreateNewCopulaFromObject( _
                       ByVal p_Copula As Copula, _
                       ByVal p_Name As String, _
                       ByVal p_ExcelRange As MO.Range, _
                       ByVal p_Attachments As CorrelationAttachmentInstanceCollection) _
           As CorrelationDefinition

        Dim Definition As New CorrelationDefinition
        Dim MatrixValues As Double(,)
        Dim I, J As Integer

        With Definition
            .m_ValidationStatus = CorrelationDefinitionStatus.ValidDefinition
            .m_IsNewDefinition = True
            .m_Name = p_Name
            .m_ExcelRange = p_ExcelRange
            .m_CorrelationMethod = CorrelationMethod.Copula

            .m_NumDimensions = p_Copula.NumDimensions
            .m_CopulaType = p_Copula.CopulaType

            ' The standard parameter is copied only for types that have one; otherwise the field
            ' keeps its default of 0.
            If CopulaUtil.CopulaHasStdArgument(p_Copula.CopulaType) Then _
                    .m_CopulaStdParameter = p_Copula.StandardArgument(0)

            ' Only the lower triangle is copied and the diagonal is set to 1; the upper cells stay
            ' 0, which the elliptical writer never reads.
            If CopulaUtil.CopulaTypeClassification(p_Copula.CopulaType) = CopulaClassification.Elliptical Then
                MatrixValues = New Double(.m_NumDimensions - 1, .m_NumDimensions - 1) {}
                For I = 0 To .m_NumDimensions - 1
                    MatrixValues(I, I) = 1
                    ' J runs only below I; for example, with 3 dimensions the entries (1,0), (2,0)
                    ' and (2,1) are copied.
                    For J = 0 To I - 1
                        MatrixValues(I, J) = p_Copula.MatrixArgument(I, J)
                    Next J
                Next I

                .m_MatrixValues = MatrixValues
            End If

            .m_EmpiricalCopulaSourceRange = Nothing
            ' Interpolation is always allowed here because a Copula object carries no such
            ' setting.
            .m_CopulaEmpiricalInterpolationAllowed = True

            .m_Attachments = p_Attachments
        End With

        Return Definition
    End Function

    ''' <summary>
    ''' Private, so that only the factories and scan functions above can create and fill instances.
    ''' </summary>
    Private Sub New()

    End Sub

    ' -----------------------------------------------------------------------------------
    ' Data Retrieval
    ' -----------------------------------------------------------------------------------

    Private Function InitializeExistingCopula( _
                    ByVal p_ExcelRange As MO.Range, _
                    ByVal p_CorrelationName As String) As CorrelationDefinitionStatus

        ' Initialize fields read by subsequent functions.
        m_IsNewDefinition = False
        ' The range is the named block that excludes the header row and label column, so its cell
        ' (1,1) is the copula type name written by WriteToModel_CopulaDefinitionRange.
        m_ExcelRange = p_ExcelRange
        m_Name = p_CorrelationName
        m_CorrelationMethod = CorrelationMethod.Copula
        m_MatrixValues = Nothing
        m_EmpiricalCopulaSourceRange = Nothing
        m_CopulaEmpiricalInterpolationAllowed = True

        ' (First line:) Read Copula type.
        m_CopulaType = CopulaUtil.CopulaTypeFromName( _
                                CStr(m_ExcelRange.Cells(1, 1).Value))
        ' An unrecognized name in the first cell stops reading at once, leaving the dimensions at
        ' 0 and Attachments unset.
        If m_CopulaType = CopulaType.Unknown Then _
                Return CorrelationDefinitionStatus.InvalidCopulaType

        Select Case CopulaUtil.CopulaTypeClassification(CopulaType)
            ' Archimedean copula: 
            ' (Second line:) Read dimensionality.
            ' (Third line:) Read standard parameter, if any.
            Case CopulaClassification.Archimedean
                ' The block must be exactly one column of three cells: type, dimension and
                ' parameter. Any other shape is reported as InvalidRangeSize.
                If p_ExcelRange.Count <> 3 Or p_ExcelRange.Columns.Count <> 1 Then _
                        Return CorrelationDefinitionStatus.InvalidRangeSize

                ' A non-integer or unreadable dimension falls back to 0, which the check below
                ' turns into InvalidDimensionality.
                m_NumDimensions = ValidateIntegerValue( _
                            p_ExcelRange.Cells(2, 1).Value, 0)
                m_CopulaStdParameter = ValidateDoubleValue( _
                            p_ExcelRange.Cells(3, 1).Value, Double.NaN)

            ' Elliptical copula:
            ' (First line, second column:) Standard parameter, if any.
            ' (Subsequent lines): A correlation matrix, r.c.  
            Case CopulaClassification.Elliptical
                ' The column count is the dimensionality, and one type row sits above the matrix;
                ' for example, 3 columns require 4 rows.
                m_NumDimensions = p_ExcelRange.Columns.Count

                If p_ExcelRange.Rows.Count <> NumDimensions + 1 Then _
                        Return CorrelationDefinitionStatus.InvalidRangeSize

                If CopulaType = CopulaType.GumbelHougaardAMH Then
                    m_CopulaStdParameter = ValidateDoubleValue( _
                            p_ExcelRange.Cells(1, 2).Value, Double.NaN)
                End If

                ' The matrix starts one row below the type cell and is read as NumDimensions by
                ' NumDimensions values.
                m_MatrixValues = ExcelUtil.RangeGet2DDoubleArray( _
                            ExcelUtil.RangeResize(p_ExcelRange.Cells(2, 1), m_NumDimensions, m_NumDimensions))

            ' Empirical Copula: 
            ' (Second line:) Interpolation allowed.
            ' (Third line:) Source data for values, n.c.
            ' In spreadsheet, is formula containing a reference to the source.
            Case CopulaClassification.Empirical
                ' An unreadable flag defaults to True.
                m_CopulaEmpiricalInterpolationAllowed = ValidateBooleanValue( _
                            p_ExcelRange.Cells(2, 1).Value, True)
                m_EmpiricalCopulaSourceRange = ReadEmpiricalCopulaSourceRange( _
                            p_ExcelRange.Cells(3, 1))

                ' When the formula cannot be resolved, the dimensions stay at 0 and the definition
                ' becomes InvalidDimensionality.
                If m_EmpiricalCopulaSourceRange IsNot Nothing Then _
                        m_NumDimensions = m_EmpiricalCopulaSourceRange.Columns.Count
        End Select

        ' Zero is rejected, and so is any count above 1000, which is the same upper bound
        ' UserCommand_DefineCopula passes to ConstructNewAttachments.
        If NumDimensions = 0 Then _
                Return CorrelationDefinitionStatus.InvalidDimensionality

        If NumDimensions > 1000 Then _
                Return CorrelationDefinitionStatus.DimensionalityTooBig

        ' Initialize fields for which no existing definition is read.
        m_Attachments = New CorrelationAttachmentInstanceCollection

        Return CorrelationDefinitionStatus.ValidDefinition
    End Function

    ''' <summary>
    ''' Recovers the source data range from a formula such as =RiskEmpiricalCopulaData(range), which
    ''' WriteToModel_CopulaDefinitionRange_Empirical writes. It returns Nothing for a missing cell,
    ''' for a formula with other than exactly one function, or for a different function name.
    ''' </summary>
    Private Function ReadEmpiricalCopulaSourceRange(ByVal p_DefinitionCell As MO.Range) As MO.Range
        Dim DefinitionString As String
        Dim ParsedDefinition As ParsedExcelFormula
        Dim CopulaFunction As ParsedFunction
        Dim FunctionName As String
        Dim SourceRangeString As String
        Dim ExcelRange As MO.Range

        If p_DefinitionCell Is Nothing Then _
            Return Nothing

        DefinitionString = CStr(p_DefinitionCell.Formula)

        ParsedDefinition = New ParsedExcelFormula(CStr(p_DefinitionCell.Formula), False, 0)
        ' A formula that nests or combines several function calls is not treated as a definition.
        If ParsedDefinition.Functions.Count <> 1 Then Return Nothing

        CopulaFunction = ParsedDefinition.Functions(0)
        FunctionName = CopulaFunction.FunctionName
        ' StrComp uses the module's comparison mode, which is binary unless Option Compare Text is
        ' set.
        If StrComp(FunctionName, "RiskEmpiricalCopulaData") <> 0 Then Return Nothing

        ' The first argument's text is the source address. It is resolved against the
        ' definition's own sheet, the sheet writing dequalifies it against.
        SourceRangeString = CopulaFunction.Arguments(0).Text
        ' The address text is resolved against the cell's own worksheet.
        ExcelRange = ExcelUtil.RangeFromString(SourceRangeString, _
                    DirectCast(p_DefinitionCell.Worksheet, MO.Worksheet))

        Return ExcelRange
    End Function

    ''' <summary>
    ''' Converts a cell value to an integer, returning the fallback for anything that is not a whole
    ''' number in Integer range. For example, 4.0 gives 4, 2.5 gives the fallback, and an empty cell
    ''' (Nothing) converts to 0.
    ''' </summary>
    Private Function ValidateIntegerValue(ByVal p_Value As Object, ByVal p_ValueIfBad As Integer) As Integer
        Dim ValueDouble As Double

        Try
            ValueDouble = CDbl(p_Value)
        Catch Ex As Exception
            Return p_ValueIfBad
        End Try

        ' Values with a fractional part are rejected rather than rounded by CInt.
        If ValueDouble <> Fix(ValueDouble) Then Return p_ValueIfBad

        Try
            ' Whole numbers outside Integer range overflow in CInt and fall back.
            Return CInt(ValueDouble)
        Catch Ex As Exception
            Return p_ValueIfBad
        End Try
    End Function

    ''' <summary>
    ''' Converts a cell value to Double; non-numeric text throws inside CDbl and yields the
    ''' fallback, such as NaN for the standard parameter.
    ''' </summary>
    Private Function ValidateDoubleValue(ByVal p_Value As Object, ByVal p_ValueIfBad As Double) As Double
        Try
            Return CDbl(p_Value)
        Catch Ex As Exception
            Return p_ValueIfBad
        End Try
    End Function

    ''' <summary>
    ''' CBool accepts numbers and "True"/"False" text; any other text throws and gives the fallback.
    ''' </summary>
    Private Function ValidateBooleanValue(ByVal p_Value As Object, ByVal p_ValueIfBad As Boolean) As Boolean
        Try
            Return CBool(p_Value)
        Catch Ex As Exception
            Return p_ValueIfBad
        End Try
    End Function

    ''' <summary>
    ''' Records the range, name and matrix method for a new definition, marks it new, and returns
    ''' Unimplemented without reading any values.
    ''' </summary>
    Private Function InitializeNewCorrelationMatrix( _
                        ByVal p_ExcelRange As MO.Range, _
                        ByVal p_CorrelationName As String) As CorrelationDefinitionStatus
        m_ExcelRange = p_ExcelRange
        m_Name = p_CorrelationName
        m_CorrelationMethod = CorrelationMethod.Matrix

        m_IsNewDefinition = True
        Return CorrelationDefinitionStatus.Unimplemented
    End Function

    ''' <summary>
    ''' Same as the new-matrix version, but marks the definition as existing; its dimensions stay 0
    ''' and Attachments is left Nothing.
    ''' </summary>
    Private Function InitializeExistingCorrelationMatrix( _
                        ByVal p_ExcelRange As MO.Range, _
                        ByVal p_CorrelationName As String) As CorrelationDefinitionStatus
        m_ExcelRange = p_ExcelRange
        m_Name = p_CorrelationName
        m_CorrelationMethod = CorrelationMethod.Matrix

        m_IsNewDefinition = False
        Return CorrelationDefinitionStatus.Unimplemented
    End Function

    ' -----------------------------------------------------------------------------------
    ' Object Lifetime 
    ' -----------------------------------------------------------------------------------

    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' Only the two COM range references are released; the attachments and matrix are left to
        ' the garbage collector.
        If Not Me.disposedValue Then
            If m_ExcelRange IsNot Nothing Then
                System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ExcelRange)
                m_ExcelRange = Nothing
            End If

            If m_EmpiricalCopulaSourceRange IsNot Nothing Then
                System.Runtime.InteropServices.Marshal.ReleaseComObject(m_EmpiricalCopulaSourceRange)
                m_EmpiricalCopulaSourceRange = Nothing
            End If
        End If
        ' Setting the flag makes later calls skip the releases, so repeated Dispose calls do not
        ' release a COM object twice.
        Me.disposedValue = True
    End Sub

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Suppressing finalization is harmless here because the class defines no finalizer.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    ' IDisposable
    Private disposedValue As Boolean ' To detect redundant calls

    ' -----------------------------------------------------------------------------------
    ' Properties
    ' -----------------------------------------------------------------------------------

    Public ReadOnly Property ValidationStatus() As CorrelationDefinitionStatus
        Get
            Return m_ValidationStatus
        End Get
    End Property

    ''' <summary>
    ''' Maps each status to a localized resource message and falls back to the enum's name for any
    ''' status not listed.
    ''' </summary>
    Public ReadOnly Property ValidationText() As String
        Get
            Select Case m_ValidationStatus
                Case CorrelationDefinitionStatus.ValidDefinition
                    Return GetResourceString("CorrelationDefinitionStatus_ValidDefinition")

                Case CorrelationDefinitionStatus.InvalidCopulaType
                    Return GetResourceString("CorrelationDefinitionStatus_InvalidCopulaType")

                Case CorrelationDefinitionStatus.InvalidRangeSize
                    Return GetResourceString("CorrelationDefinitionStatus_InvalidRangeSize")

                Case CorrelationDefinitionStatus.InvalidDimensionality
                    Return GetResourceString("CorrelationDefinitionStatus_InvalidDimensions")

                Case CorrelationDefinitionStatus.DimensionalityTooBig
                    Return GetResourceString("CorrelationDefinitionStatus_TooManyDimensions")

                Case CorrelationDefinitionStatus.Unimplemented
                    Return GetResourceString("CorrelationDefinitionStatus_ValidDefinition")

                Case Else
                    Return m_ValidationStatus.ToString
            End Select
        End Get
    End Property

    Public ReadOnly Property IsNewDefinition() As Boolean
        Get
            Return m_IsNewDefinition
        End Get
    End Property

    Public ReadOnly Property ExcelRange() As MO.Range
        Get
            Return m_ExcelRange
        End Get
    End Property

    Public ReadOnly Property Name() As String
        Get
            Return m_Name
        End Get
    End Property

    ' Parent range of objects owned by this distribution.
    Public ReadOnly Property ExpandedRange() As MO.Range
        Get
            ' Grows the stored range by one row up and one column left, where they exist, so a
            ' scanned named block also covers the header row and label column that
            ' WriteToModel_CopulaDefinitionRange laid out.
            Dim MODefinitionRange As MO.Range
            MODefinitionRange = m_ExcelRange

            If MODefinitionRange Is Nothing Then Return Nothing

            ' For example, a 3x1 block starting at row 5, column 3 becomes 4 rows from row 4; at
            ' row 1 there is no row above, so the range is not extended.
            If m_ExcelRange.Row > 1 Then
                MODefinitionRange = ExcelUtil.RangeOffset(MODefinitionRange, -1, 0)
                MODefinitionRange = ExcelUtil.RangeResize(MODefinitionRange, m_ExcelRange.Rows.Count + 1)
            End If

            ' The resize keeps the row count and only widens by one column.
            If m_ExcelRange.Column > 1 Then
                MODefinitionRange = ExcelUtil.RangeOffset(MODefinitionRange, 0, -1)
                MODefinitionRange = ExcelUtil.RangeResize(MODefinitionRange, , m_ExcelRange.Columns.Count + 1)
            End If

            Return MODefinitionRange
        End Get
    End Property

    ' Correlation method: Copula or correlation matrix.
    Public ReadOnly Property CorrelationMethod() As CorrelationMethod
        Get
            Return m_CorrelationMethod
        End Get
    End Property

    ' Copula. Not valid if a correlation matrix was defined.
    Public ReadOnly Property CopulaType() As CopulaType
        Get
            Return m_CopulaType
        End Get
    End Property

    ' Matrix values, for an Elliptical Copula. Nothing if not an elliptical copula.
    Public ReadOnly Property MatrixValues() As Double(,)
        Get
            Return m_MatrixValues
        End Get
    End Property

    ' Standard Parameter, for certain Copulas.
    Public ReadOnly Property CopulaStdParameter() As Double
        Get
            Return m_CopulaStdParameter
        End Get
    End Property

    ' Empirical Copula Interpolation Allowed, for Empirical Copulas.
    Public ReadOnly Property CopulaEmpiricalInterpolationAllowed() As Boolean
        Get
            Return m_CopulaEmpiricalInterpolationAllowed
        End Get
    End Property

    ' Empirical Copula data, as Excel range expression that should be the right-hand
    ' side of a parameter to a fitting Empirical Copula.
    Public Property EmpiricalCopulaSourceRange() As MO.Range
        Get
            Return m_EmpiricalCopulaSourceRange
        End Get
        Set(ByVal value As MO.Range)
            m_EmpiricalCopulaSourceRange = value
        End Set
    End Property

    Public ReadOnly Property NumDimensions() As Integer
        Get
            Return m_NumDimensions
        End Get
    End Property

    Public ReadOnly Property Attachments() As CorrelationAttachmentInstanceCollection
        Get
            Return m_Attachments
        End Get
    End Property

    ' -----------------------------------------------------------------------------------
    ' Modify Worksheet
    ' -----------------------------------------------------------------------------------

    ' Delete a correlation definition from the spreadsheet, including its
    ' attachments, the expanded definition range and its defined names.

    Public Sub DeleteFromModel()
        ' Removes the attachment tags first, then clears the expanded block, then deletes both the
        ' plain name and the prefixed marker name.
        Dim WorkSheet As MO.Worksheet
        Dim WorkBook As MO.Workbook
        Dim PreviousScreenUpdating As Boolean
        Dim PreviousCalculation As MO.XlCalculation

        ' A definition without a range has nothing in the sheet, so the call does nothing.
        If ExcelRange Is Nothing Then Return

        ' Save the screen updating and calculation settings, so that they
        ' are restored after the clearing.

        PreviousScreenUpdating = Root.ExcelApplication.ScreenUpdating
        PreviousCalculation = Root.ExcelApplication.Calculation

        Try
            ' Clear the attachments.  This will delete the definition names
            ' that are attached, so these names will not be deleted
            ' by a Clear command.

            WorkSheet = m_ExcelRange.Worksheet
            ' A worksheet's Parent is its workbook, which owns the defined names deleted below.
            WorkBook = DirectCast(WorkSheet.Parent, MO.Workbook)

            If Attachments IsNot Nothing Then
                Attachments.RemoveAttachmentsFromSpreadsheetFormulas(Me)
            End If

            ' Clear the whole definition range, including any left over
            ' definition names.

            ExpandedRange.Clear()
            ' Both names are deleted because WriteToModel_CopulaDefinitionRange creates both.
            ExcelUtil.DefinedNameDelete(WorkBook, Name)
            ExcelUtil.DefinedNameDelete(WorkBook, "_RiskCopula_" & Name)
        Finally
            Root.ExcelApplication.ScreenUpdating = PreviousScreenUpdating
            Root.ExcelApplication.Calculation = PreviousCalculation
        End Try

    End Sub

    ' Writing the definition to the spreadsheet and adjusting the
    ' CorrelationDefinition object so it reflects the new values written
    ' to the spreadsheet:  
    '   * Delete the original definition from the model, if it existed there.
    ' CorrelationDefinition will then reflect what is now in the model.

    Public Sub WriteToModel(ByVal p_Original As CorrelationDefinition)
        ' Requires a range, a non-empty name, a non-zero dimension count and the copula method,
        ' and checks them in that order before touching the sheet.
        Dim PreviousScreenUpdating As Boolean
        Dim PreviousCalculation As MO.XlCalculation

        ' The range is the anchor for the block's top-left cell, so without it nothing can be
        ' written.
        If ExcelRange Is Nothing Then _
                Throw New NullReferenceException("ExcelRange")

        If m_Name = "" Then _
                Throw New OperationFailedException("Name not specified")

        If NumDimensions = 0 Then _
                Throw New OperationFailedException("Invalid number of dimensions")

        If CorrelationMethod <> CorrelationMethod.Copula Then _
                Throw New NotImplementedException("WriteToModel is not yet implemented for this correlation method.")

        ' Save the screen updating and calculation settings, so that they
        ' are restored after the writing.

        PreviousScreenUpdating = Root.ExcelApplication.ScreenUpdating
        PreviousCalculation = Root.ExcelApplication.Calculation

        Try

            ' The original is deleted before writing because clearing its expanded range
            ' afterwards would wipe any cells the new block shares with it. A new original has no
            ' block to delete.
            If p_Original IsNot Nothing AndAlso Not p_Original.IsNewDefinition Then
                ' Prepare for writing by deleting the original objects.
                p_Original.DeleteFromModel()
            End If

            ' Write the copula definition itself into the model.
            WriteToModel_CopulaDefinitionRange()

            ' Write the attachment tags themselves to the model 
            ' and update the associated objects.
            If m_Attachments IsNot Nothing Then
                ' Attachments are written after the block and names exist, and they receive this
                ' object as the definition to attach to.
                m_Attachments.WriteAttachmentsToSpreadsheetFormulas(Me)
            End If
        Finally
            Root.ExcelApplication.ScreenUpdating = PreviousScreenUpdating
            Root.ExcelApplication.Calculation = PreviousCalculation
        End Try
    End Sub

    ''' <summary>
    ''' Resizes the range to the layout CopulaUtil requires, formats it, clears its contents, then
    ''' writes the header, the type and the type-specific rows. Finally it defines the name over the
    ''' block minus the header row and label column, which is the range InitializeExistingCopula
    ''' reads back.
    ''' </summary>
    Private Sub WriteToModel_CopulaDefinitionRange()
        Dim Size As ExcelUtil.RangeSize

        ' The size depends on both the type and the dimensions, and the resize replaces
        ' m_ExcelRange, so the ExcelRange property afterwards returns the full block.
        Size = CopulaUtil.RequiredSpreadsheetSize(CopulaType, NumDimensions)
        m_ExcelRange = ExcelUtil.RangeResize(ExcelRange, Size.NumRows, Size.NumColumns)

        With ExcelRange
            ' Initialize the formatting for the entire distribution.
            .Font.Size = 9
            .BorderAround(MO.XlLineStyle.xlContinuous, _
                          MO.XlBorderWeight.xlThin, _
                          MO.XlColorIndex.xlColorIndexAutomatic)
            .Borders(MO.XlBordersIndex.xlInsideHorizontal).Weight = _
                          MO.XlBorderWeight.xlHairline
            .Borders(MO.XlBordersIndex.xlInsideVertical).Weight = _
                          MO.XlBorderWeight.xlHairline
            .HorizontalAlignment = MO.XlHAlign.xlHAlignRight
            .Interior.Color = &HCCFFFF
            .NumberFormat = "0.000"

            ' Initialize the "real" header line, which is in the row of
            ' the range.

            With .Rows(1)
                With .Borders(MO.XlBordersIndex.xlEdgeBottom)
                    .LineStyle = MO.XlLineStyle.xlContinuous
                    .Weight = MO.XlBorderWeight.xlThin
                End With
                .HorizontalAlignment = MO.XlHAlign.xlHAlignCenter
                .Interior.Color = RGB(&HC0, &HC0, &HC0)
            End With

            ' Initialize the first column of the definition, the
            ' parameter names.

            With .Columns(1)
                .HorizontalAlignment = MO.XlHAlign.xlHAlignLeft
                .Interior.Color = RGB(&HC0, &HC0, &HC0)
            End With
        End With

        ' Initialize the cells containing the header and the
        ' copula type.  This step deletes any formula
        ' from the range.

        ExcelRange.ClearContents()

        ' The leading apostrophe makes Excel store the header as text, even if it looks like a
        ' number or formula.
        ExcelRange.Cells(1, 1).Value = "'" & GetResourceString("CopulaDefinition_HeaderText_Main", Name)
        ExcelRange.Cells(2, 1).Value = GetResourceString("CopulaDefinition_HeaderText_Type")
        ExcelRange.Cells(2, 2).Value = CopulaUtil.CopulaName(CopulaType)

        ' Initialize the rest of the character string
        Select Case CopulaUtil.CopulaTypeClassification(CopulaType)
            ' Each writer fills rows 3 onward (and, for elliptical types, row 2 column 3) in the
            ' positions its matching branch in InitializeExistingCopula reads.
            Case CopulaClassification.Archimedean
                WriteToModel_CopulaDefinitionRange_Archimedean()
            Case CopulaClassification.Elliptical
                WriteToModel_CopulaDefinitionRange_Elliptical()
            Case CopulaClassification.Empirical
                WriteToModel_CopulaDefinitionRange_Empirical()
            Case Else
                Throw New EnumerationException("Copula.Classification")
        End Select

        ' If a name was supplied create a defined name for the copula.
        ' This name covers the cells below the header row and to the
        ' right of the label column.

        Dim DefinitionRange As MO.Range
        Dim WorkBook As MO.Workbook

        If m_Name <> "" Then
            ' Dropping the last row and column and then shifting by (1,1) gives the block below
            ' row 1 and right of column 1; for example, a 4x2 Archimedean block yields a 3x1 named
            ' range.
            DefinitionRange = ExcelUtil.RangeOffset( _
                                ExcelUtil.RangeResize(ExcelRange, _
                                        Size.NumRows - 1, Size.NumColumns - 1), _
                                1, 1)
            ExcelUtil.RangeCreateDefinedName(DefinitionRange, m_Name, True)

            WorkBook = DirectCast(DefinitionRange.Worksheet.Parent, MO.Workbook)
            ' The marker name holds the constant "=1" and is hidden;
            ' CreateAttachedDefinitionFromScan strips this prefix when it meets the marker.
            WorkBook.Names.Add("_RiskCopula_" & m_Name, "=1", False)
        End If
    End Sub

    ''' <summary>
    ''' Row 3 holds the interpolation flag and row 4 the source formula, which become rows 2 and 3
    ''' of the named range.
    ''' </summary>
    Private Sub WriteToModel_CopulaDefinitionRange_Empirical()

        ExcelRange.Cells(3, 1).Value = GetResourceString("CopulaDefinition_HeaderText_Interpolate")
        With ExcelRange.Cells(3, 2)
            ' The General format overrides the block's 0.000 number format so the Boolean displays
            ' as written.
            .Value = m_CopulaEmpiricalInterpolationAllowed
            .NumberFormat = "General"
        End With

        ExcelRange.Cells(4, 1).Value = GetResourceString("CopulaDefinition_HeaderText_SourceData")
        If m_EmpiricalCopulaSourceRange IsNot Nothing Then
            ' The address is written relative to the definition's worksheet, and
            ' ReadEmpiricalCopulaSourceRange resolves it against that same sheet; a missing source
            ' leaves the cell empty.
            ExcelRange.Cells(4, 2).Formula = "=RiskEmpiricalCopulaData(" & _
                            ExcelUtil.RangeDequalifiedAddress(EmpiricalCopulaSourceRange, _
                                        ExcelRange.Worksheet, False, True) & _
                            ")"
        End If
    End Sub

    ''' <summary>
    ''' The dimension goes in row 3 and the parameter in row 4, matching the three-cell column that
    ''' InitializeExistingCopula expects.
    ''' </summary>
    Private Sub WriteToModel_CopulaDefinitionRange_Archimedean()

        ExcelRange.Cells(3, 1).Value = GetResourceString("CopulaDefinition_HeaderText_Dimension")
        With ExcelRange.Cells(3, 2)
            ' General format keeps the integer from showing with the block's three decimals.
            .Value = NumDimensions
            .NumberFormat = "General"
        End With

        ExcelRange.Cells(4, 1).Value = GetResourceString("CopulaDefinition_HeaderText_Parameter")
        ExcelRange.Cells(4, 2).Value = m_CopulaStdParameter
    End Sub

    ''' <summary>
    ''' Writes the optional parameter beside the type and the lower triangle of the matrix under a
    ''' double border.
    ''' </summary>
    Private Sub WriteToModel_CopulaDefinitionRange_Elliptical()
        Dim I, J As Integer
        Dim NumDimensions As Integer
        Dim DefinitionRange As MO.Range
        Dim MatrixArray As Object(,)

        NumDimensions = Me.NumDimensions

        ' For this type the parameter goes in column 3 of the type row, which is cell (1,2) of the
        ' named range read back.
        If CopulaType = CopulaType.GumbelHougaardAMH Then
            With ExcelRange.Cells(2, 3)
                .Value = m_CopulaStdParameter
                .NumberFormat = "General"
            End With
        End If

        ExcelRange.Cells(3, 1).Value = GetResourceString("CopulaDefinition_HeaderText_Matrix")
        ExcelRange.Rows(2).Borders(MO.XlBordersIndex.xlEdgeBottom).LineStyle = _
                                  MO.XlLineStyle.xlDouble

        ' An Object array is used so that the unset upper-triangle entries stay Nothing and are
        ' written as empty cells.
        MatrixArray = New Object(NumDimensions - 1, NumDimensions - 1) {}
        For I = 0 To NumDimensions - 1
            ' J stops at I; for example, with 3 dimensions 6 of the 9 cells receive values.
            For J = 0 To I
                MatrixArray(I, J) = m_MatrixValues(I, J)
            Next J
        Next I

        ' The matrix starts two rows down and one column right, below the type row and beside the
        ' label column.
        DefinitionRange = ExcelUtil.RangeResize(ExcelRange, NumDimensions, NumDimensions)
        DefinitionRange = ExcelUtil.RangeOffset(DefinitionRange, 2, 1)
        DefinitionRange.Value = MatrixArray
    End Sub

    ' -----------------------------------------------------------------------------------
    ' User Command Functions
    ' -----------------------------------------------------------------------------------

    ' Define copula.

    Friend Overloads Shared Sub UserCommand_DefineCopula()
        ' Opens the copula dialog for the current selection. It edits an intersecting copula
        ' definition, refuses matrix definitions, and otherwise proposes a new copula attached to
        ' the selection.
        Dim TargetRange As MO.Range
        Dim Attachments As List(Of CorrelationAttachmentInput)
        Dim CorrDefinition As CorrelationDefinition
        Dim CorrScan As CorrelationScan
        Dim Window As DefineCopulaWindow

        ' Get parameters (selection range, initial attachments) that
        ' determine initialization of the window.

        TargetRange = ExcelUtil.ApplicationSelectionRange(Root.ExcelApplication)
        ' With no range selected, no dialog is shown.
        If TargetRange Is Nothing Then Return
        CorrScan = New CorrelationScan(Root.ExcelApplication, True)

        ' If the selected range intersects an existing definition 
        ' then initialize the dialog with the definition.
        CorrDefinition = CorrScan.DefinitionIntersectingRange(TargetRange)

        ' Matrix definitions are edited through a different command, so a message is shown and
        ' nothing is opened.
        If CorrDefinition IsNot Nothing AndAlso _
                    CorrDefinition.CorrelationMethod = CorrelationMethod.Matrix Then
            General.DisplayProgramMessage(GetResourceString("CopulaDefinition_MessageText_UseDefineCorrelationMatrixCommandToEditMatrix"))
            Return
        End If

        ' If the selected range does not intersect an existing definition then
        ' set up initial attachments.
        If CorrDefinition Is Nothing Then
            ' CorrDefinition is passed in and may come back set when the new attachments touch an
            ' existing definition.
            Attachments = CorrScan.ConstructNewAttachments( _
                    TargetRange, 1, 1000, False, CorrDefinition)
            ' A matrix definition found through the attachments can only be replaced by a copula
            ' if the user agrees; answering No ends the command.
            If CorrDefinition IsNot Nothing AndAlso _
                        CorrDefinition.CorrelationMethod = CorrelationMethod.Matrix Then

                If Not General.DisplayProgramYesNoQuery( _
                        GetResourceString("CopulaDefinition_QueryText_SwitchToUseACopula")) _
                            Then Return

                CorrDefinition = Nothing
            End If

            If CorrDefinition Is Nothing Then
                Dim Attachment As CorrelationAttachmentInstance
                Dim AttachmentList As CorrelationAttachmentInstanceCollection

                ' All the found inputs are grouped into one unnamed attachment instance.
                Attachment = New CorrelationAttachmentInstance("", Attachments)
                AttachmentList = New CorrelationAttachmentInstanceCollection
                AttachmentList.Add(Attachment)

                ' The default is a Frank copula with parameter 2.0 and at least 2 dimensions; for
                ' example, 1 input gives 2 dimensions and 5 inputs give 5. No range is supplied
                ' here.
                CorrDefinition = CreateNewArchimedeanCopula( _
                                    CorrelationScan.UnusedDefaultName( _
                                            CorrelationMethod.Copula, _
                                            Root.ExcelApplication.ActiveWorkbook), _
                                    Nothing, _
                                    CopulaType.Frank, _
                                    Math.Max(Attachments.Count, 2), _
                                    2.0, _
                                    AttachmentList)
            End If
        End If

        ' The scan is passed along with the definition, whether it was found or newly built.
        Window = New DefineCopulaWindow
        Window.ShowWindow(CorrScan, CorrDefinition)
    End Sub

End Class
