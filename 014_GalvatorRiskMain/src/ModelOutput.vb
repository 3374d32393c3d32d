' Abstract base for a model output bound to a worksheet cell. Subclasses supply the cell, its
' local function text, naming, address display and formatting flags. The base class combines these
' into a risk output definition, which it builds on first request and caches, and into a display
' string.
Option Strict On
Option Explicit On
Option Infer Off

Imports Galvator.DT.Core
Imports PXLU = Galvator.DT.XLUtil
Imports XL2K = Microsoft.Office.Interop.Excel

Public MustInherit Class ModelOutput

    ''' <summary>
    ''' Per-instance cache keyed by member name; Definition stores its result under its own getter's
    ''' name.
    ''' </summary>
    Protected m_CachedData As New Dictionary(Of String, Object)
    Protected m_StringServer As StringServer

    Public Sub New(p_Context As RiskContext)
        _Context = p_Context
        ' The context must be assigned first, because the string server is created from it.
        m_StringServer = p_Context.CreateStringServer(LocalizedStringCategory.Components, "ModelOutput")
    End Sub

    Public ReadOnly Property Context() As RiskContext
        Get
            Return _Context
        End Get
    End Property

    Public ReadOnly Property Definition() As RiskOutputDefinition
        Get
            ' Built once on first read, so later reads return the same instance even if Cell or
            ' LocalFunction change. Any exception, including one from a subclass's Cell, makes the
            ' property return Nothing, so callers must handle Nothing.
            Try
                Dim results As RiskOutputDefinition = Nothing
                Dim currentMethodName As String = Reflection.MethodInfo.GetCurrentMethod.Name
                If m_CachedData.ContainsKey(currentMethodName) Then
                    results = CType(m_CachedData(currentMethodName), RiskOutputDefinition)
                Else
                    results = New RiskOutputDefinition(Context, Cell, LocalFunction, True)
                    m_CachedData.Add(currentMethodName, results)
                End If
                Return results
            Catch ex As Exception
                Return Nothing
            End Try
        End Get
    End Property

    Public Overrides Function ToString() As String
        ' Text is the workbook-qualified cell address, then ": ", then the local function.
        Return ExcelCellAddressDisplayText(PXLU.ExcelCellAddressQualification.AutoWorkbook) & ": " & LocalFunction
    End Function

    ''' <summary>
    ''' Unlike Definition, this builds a new, uncached definition from the current Cell and
    ''' LocalFunction on every call.
    ''' </summary>
    Public Function ConstructDefinition() As RiskOutputDefinition
        Return New RiskOutputDefinition(Context, Cell, LocalFunction, True)
    End Function

    Public MustOverride ReadOnly Property FormulaSegment As PXLU.TextSegment

    Public MustOverride ReadOnly Property Name(Optional p_ReplaceBlankNamesWithCellAddress As Boolean = True) As String

    Public MustOverride ReadOnly Property LocalFunction() As String

    Public MustOverride ReadOnly Property Cell() As XL2K.Range

    Public MustOverride ReadOnly Property ExcelCellAddressDisplayText(p_Qualification As PXLU.ExcelCellAddressQualification) As String
    Public MustOverride ReadOnly Property RangeName(p_HeadingType As HeadingType) As String
    Public MustOverride ReadOnly Property RangeIndex() As Integer

    Public MustOverride ReadOnly Property Units() As String
    Public MustOverride ReadOnly Property UseDateFormatting() As Boolean

    Public MustOverride ReadOnly Property DefaultNameInUse() As Boolean

    Private _Context As RiskContext

End Class
