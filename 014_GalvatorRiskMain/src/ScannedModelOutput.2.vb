Imports System.Reflection
Imports Galvator.Risk.Main.FunctionUtilities
Imports Galvator.DT.Core
Imports Galvator.DT.XLUtil
Imports Galvator.DT.Reporting
Imports Galvator.DT.Simulation.Excel

''' <summary>
''' Wraps an output found by the native model scan. Only Cell is cached; the other properties
''' read through to the native output on every call.
''' </summary>
Public Class ScannedModelOutput
    Inherits ModelOutput

    Public Sub New(ByVal p_Context As RiskContext, ByVal p_NativeOutput As Output)
        MyBase.New(p_Context)
        m_NativeOutput = p_NativeOutput
    End Sub

#Region " Modeloutput Implementation "

    Public ReadOnly Property NativeOutput As Output
        Get
            Return m_NativeOutput
        End Get
    End Property

    Public Overrides ReadOnly Property Name(Optional ByVal p_ReplaceBlankNamesWithCellAddress As Boolean = True) As String
        Get

            Dim out_name As String = m_NativeOutput.Name

            If (p_ReplaceBlankNamesWithCellAddress AndAlso String.IsNullOrWhiteSpace(out_name)) Then
                ' A blank or whitespace name is replaced with formatted text from the cell
                ' address, but only on request.
                out_name = m_StringServer.ResourceString("BlankNameFormat", Me.ExcelCellAddressDisplayText(ExcelCellAddressQualification.Cell), Nothing, Nothing)
            End If

            Return out_name

        End Get
    End Property

    Public Overrides ReadOnly Property LocalFunction As String
        Get
            Return m_NativeOutput.FormulaLocal
        End Get
    End Property

    Public Overrides ReadOnly Property FormulaSegment As TextSegment
        Get
            Return New DT.XLUtil.TextSegment(m_NativeOutput.LocationInFormula.Start, m_NativeOutput.LocationInFormula.Length)
        End Get
    End Property

    Public Overrides ReadOnly Property Cell As Microsoft.Office.Interop.Excel.Range
        Get

            ' The key is the getter's name, get_Cell, which keeps this entry apart from other
            ' cached properties.
            Dim cache_key As String = MethodInfo.GetCurrentMethod().Name
            If (m_CachedData.ContainsKey(cache_key)) Then
                Return DirectCast(m_CachedData(cache_key), Microsoft.Office.Interop.Excel.Range)
            End If

            ' Built once per instance from the fully qualified address and reused afterwards.
            Dim out_cell As Microsoft.Office.Interop.Excel.Range = XLRange.FromFullyQualifiedString(m_NativeOutput.Cell.FullyQualifiedAddress, Me.Context.ExcelApplication)
            m_CachedData.Add(cache_key, out_cell)
            Return out_cell

        End Get
    End Property

    Public Overrides ReadOnly Property RangeName As String
        Get
            Return m_NativeOutput.RangeName
        End Get
    End Property

    Public Overrides ReadOnly Property RangeIndex As Integer
        Get
            Return m_NativeOutput.IndexInRange
        End Get
    End Property

    Public Overrides ReadOnly Property ExcelCellAddressDisplayText(ByVal p_Qualification As ExcelCellAddressQualification) As String
        Get
            Return Me.Context.ModelScan.NativeCellAddressDisplayText(m_NativeOutput.Cell, p_Qualification)
        End Get
    End Property

    Public Overrides ReadOnly Property Units As String
        Get
            Return m_NativeOutput.Units
        End Get
    End Property

    Public Overrides ReadOnly Property UseDateFormatting As Boolean
        Get
            ' DateFlag is tri-state, and only an explicit true enables date formatting.
            Return (m_NativeOutput.DateFlag = TriBool.tbTrue)
        End Get
    End Property

#End Region

#Region " Private Member Variables "

    Private m_NativeOutput As Output

#End Region

End Class
