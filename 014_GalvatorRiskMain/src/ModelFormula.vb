Imports Galvator.DT.ParseExcelFormula
Imports Galvator.DT.XLUtil
Imports Galvator.DT.Native
Imports Galvator.DT.CoreUI
Imports Galvator.DT.Core
Imports Microsoft.Office.Interop

	
	''' <summary>
	''' This class represents a modeling formula, one of which is present in each modeling cell.
	''' </summary>
Public Class ModelFormula
    'private members
    Private m_Cell As Microsoft.Office.Interop.Excel.Range
    Private m_CellIsArray As Boolean 'does this formula live in a data array?
    Private m_LocalFormula As String
    Private m_IsTimeSeriesFormula As Boolean
    Private m_Outputs As List(Of ModelOutput)
    Private m_Inputs As List(Of ModelInput)
    Private m_StatFunctions As List(Of ModelStatFunction)
    Private m_IsMakeInputFormula As Boolean

    Public Sub New(ByVal p_Context As RiskContext, ByVal p_Cell As Microsoft.Office.Interop.Excel.Range)
        SharedConstructor(p_Context, p_Cell, XLRange.GetFormulaXLocal(p_Context, p_Cell, False))
    End Sub

    ''' <summary>
    ''' Parses the given text instead of the cell's formula, while cell references still resolve
    ''' against p_Cell.
    ''' </summary>
    Public Sub New(ByVal p_Context As RiskContext, ByVal p_Cell As Microsoft.Office.Interop.Excel.Range, ByVal p_AlternateLocalFormula As String)
        SharedConstructor(p_Context, p_Cell, p_AlternateLocalFormula)
    End Sub

    Private Sub SharedConstructor(ByVal p_Context As RiskContext, ByVal p_Cell As Microsoft.Office.Interop.Excel.Range, ByVal p_LocalFormula As String)

        m_Cell = p_Cell
		m_CellIsArray = CBool(p_Cell.HasArray)
        m_LocalFormula = p_LocalFormula

        'if we have no formula, start with empty lists
        If String.IsNullOrEmpty(m_LocalFormula) Then
            m_Inputs = New List(Of ModelInput)
            m_Outputs = New List(Of ModelOutput)
            m_StatFunctions = New List(Of ModelStatFunction)
            m_IsTimeSeriesFormula = False
        End If

        'This extracts the formulas to filtered tokens 
        Using parsedFormula As New ParsedExcelFormula(p_Context.NativeContext, True, m_LocalFormula)

            'find all of the model inputs and save in "UnscannedModelInput" objects
            m_IsTimeSeriesFormula = (m_CellIsArray AndAlso parsedFormula.HasTimeSeriesFunction)
            m_IsMakeInputFormula = parsedFormula.HasMakeInputFunction
            m_Inputs = New List(Of ModelInput)
            Dim inputIndex As Integer = 0
            ' Time-series formulas collect only SimpleInput tokens, while other formulas take
            ' every cell or range reference as an input.
            For Each tok In parsedFormula.FilterTokens(If(m_IsTimeSeriesFormula, ParsedExcelFormula.Token.TokenTypes.Reference, ParsedExcelFormula.Token.TokenTypes.Reference))
                'transform to text segment

                Dim ts As New TextSegment(tok.Position.Start, tok.Position.Length)
                ' Token positions index into m_LocalFormula, the same string that was parsed, so
                ' with an alternate formula the slices come from that text rather than the cell's
                ' own formula. For example, Start 1 and Length 2 in "=A1+B2" give "A1".
                Dim cellText As String = ts.TextSubstring(m_LocalFormula)
                Dim mi As New UnscannedModelInput(p_Context, m_Cell, ts, cellText, inputIndex, m_IsTimeSeriesFormula)
                m_Inputs.Add(mi)
                ' The index counts collected inputs in token order from 0, so the second input
                ' found in the formula gets 1.
                inputIndex += 1
            Next

            'find all of the model outputs and save in "UnscannedModelOutput" objects
            'note that we do not support "live", time-varying outputs linked to time series formulas; for example,
            '"PsiMakeOutput(INDEX(input1, RiskCurrentSimeNum, 1),"Outvar")" is NOT supported
            m_Outputs = New List(Of ModelOutput)
            ' Outputs are gathered only when the formula is not a time-series formula, so
            ' time-series cells always have an empty Outputs list.
            If m_IsTimeSeriesFormula = False Then

                For Each tok In parsedFormula.FilterTokens(ParsedExcelFormula.Token.TokenTypes.RiskOutputFunction)
                    'transform to text segment
                    Dim ts As New TextSegment(tok.Position.Start, tok.Position.Length)
                    Dim cellText As String = ts.TextSubstring(m_LocalFormula)
                    Dim mi As New UnscannedModelOutput(p_Context, m_Cell, ts, cellText)
                    m_Outputs.Add(mi)
                Next
            End If

            'find all of the stat functions and save in "UnscannedModelStatFunction" objects
            m_StatFunctions = New List(Of ModelStatFunction)

            'stat functions don't work with time series so don't look for them
            If m_IsTimeSeriesFormula = False Then
                ' This list order fixes the order of m_StatFunctions: all theoretical functions
                ' first, then sim-result functions, then six sigma ones.
                Dim kvp As New List(Of KeyValuePair(Of ParsedExcelFormula.Token.TokenTypes, StatFunctionCategory)) 'order is theoretical, then sim results, then six sigma
                kvp.Add(New KeyValuePair(Of ParsedExcelFormula.Token.TokenTypes, StatFunctionCategory)(ParsedExcelFormula.Token.TokenTypes.RiskTheoStatisticFunction, StatFunctionCategory.Theoretical))
                kvp.Add(New KeyValuePair(Of ParsedExcelFormula.Token.TokenTypes, StatFunctionCategory)(ParsedExcelFormula.Token.TokenTypes.RiskStatisticFunction, StatFunctionCategory.SimResult))
                kvp.Add(New KeyValuePair(Of ParsedExcelFormula.Token.TokenTypes, StatFunctionCategory)(ParsedExcelFormula.Token.TokenTypes.RiskSixSigmaFunction, StatFunctionCategory.SixSigma))

                For Each un As KeyValuePair(Of ParsedExcelFormula.Token.TokenTypes, StatFunctionCategory) In kvp
                    For Each tok In parsedFormula.FilterTokens(un.Key)
                        'transform to text segment
                        Dim ts As New TextSegment(tok.Position.Start, tok.Position.Length)
                        Dim cellText As String = ts.TextSubstring(m_LocalFormula)

                        ' The category comes from the token type that matched, which keeps each
                        ' result's category in line with its function kind.
                        Dim mi As New UnscannedModelStatFunction(p_Context, un.Value, m_Cell, ts, cellText)
                        m_StatFunctions.Add(mi)
                    Next
                Next
            End If
        End Using
    End Sub

    ''' <summary>
    ''' Get the underlying cell
    ''' </summary>
    Public ReadOnly Property Cell() As Microsoft.Office.Interop.Excel.Range
        Get
            Return m_Cell
        End Get
    End Property

    ''' <summary>
    ''' Get the local formula
    ''' </summary>
    Public ReadOnly Property LocalFormula() As String
        Get
            Return m_LocalFormula
        End Get
    End Property
	
    ''' <summary>
    ''' True only when the cell lies in an array and the formula has a time-series function.
    ''' </summary>
    Public ReadOnly Property IsTimeSeries() As Boolean
        Get
            Return m_IsTimeSeriesFormula
        End Get
    End Property
	
    Public ReadOnly Property IsRiskMakeInput As Boolean
        Get
            Return m_IsMakeInputFormula
        End Get
    End Property

    ''' <summary>
    ''' Get the set of model outputs
    ''' </summary>
    Public ReadOnly Property Outputs() As IEnumerable(Of ModelOutput)
        Get
            ' Returns the internal list itself, and after construction it is never Nothing.
            Return m_Outputs
        End Get
    End Property

    ''' <summary>
    ''' Get the set of model inputs
    ''' </summary>
    Public ReadOnly Property Inputs() As IEnumerable(Of ModelInput)
        Get
            Return m_Inputs
        End Get
    End Property

    ''' <summary>
    ''' Get the set of statistical functions found within the formula.
    ''' </summary>
    Public ReadOnly Property StatFunctions() As IEnumerable(Of ModelStatFunction)
        Get
            Return m_StatFunctions
        End Get
    End Property
End Class
