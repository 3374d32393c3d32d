' Presents an Excel range as a DataSet whose samples, statistics and correlations come from a
' native data proxy. The range constructor validates the range, strips a header row or column of
' names when asked, and creates the proxy from the remaining data cells. It then adds one
' DataVariable per column, row or vector. Every override reads through m_DtoolsHandle, which only
' the range constructor assigns, so the handle must be set before any override is called.
Imports System.Reflection
Imports Microsoft.Office.Interop.Excel
Imports Galvator.DT.Native
Imports Galvator.DT.XLUtil
Imports Galvator.DT.Core

Public Class ExcelDataSet
    Inherits Dataset
    ''' <summary>
    ''' Native proxy handle returned by Dtools.MakeDataProxy; the snapshot, suppression and
    ''' correlation overrides all pass it back to Dtools.
    ''' </summary>
    Protected m_DtoolsHandle As IntPtr
    Protected m_DisplayName As String = Nothing

    '' <summary>
    '' Constructs an Excel DataSet entirely from scratch, but without any information as to the variables or
    '' their names. All relevant info can be added later.
    '' </summary>
    '' <param name="p_CorrelationCalculationMethod">Defines how nulls (or NAs) are handled (ignored, or effectively interpreted as zeroes?).</param>
    '' <remarks>This should only be used if the data is being sourced programatically using additional,
    '' hitherto undocumented, techniques.</remarks>
    Public Sub New(ByVal p_ExclusionMode As DataExclusionMode, ByVal p_CorrelationCalculationMethod As XLUtil.CorrelationCalculationMethod, ByVal p_VariablesCanBePaired As Boolean, Optional ByVal p_MaximumCacheSize As Integer = 25)
        MyBase.New(p_ExclusionMode, p_CorrelationCalculationMethod, p_VariablesCanBePaired, p_MaximumCacheSize)
    End Sub

    Public Sub New(ByVal p_ExcelRange As Microsoft.Office.Interop.Excel.Range, ByVal p_VariableLayout As XLUtil.ExcelVariableLayout, ByVal p_NamesInFirstCells As Boolean, ByVal p_ExclusionMode As DataExclusionMode, ByVal p_CorrelationCalculationMethod As XLUtil.CorrelationCalculationMethod, Optional ByVal p_MaximumCacheSize As Integer = 25, Optional ByVal p_OKToAddRangeNamesToVariablesThatDontHaveThem As Boolean = True)
        MyBase.New(p_ExclusionMode, p_CorrelationCalculationMethod, True, p_MaximumCacheSize)

        'Sanitizing input
        If p_ExcelRange Is Nothing Then Throw New ArgumentNullException("ExcelRange")
        If XLRange.IsLarge(p_ExcelRange) Then Throw New ArgumentException("ExcelRange is too large.")
        If p_ExcelRange.Areas.Count > 1 Then Throw New NotImplementedException("Disjoint ranges are currently not implemented in the Data Viewer.")

        ' The display name is the absolute A1 address with its external reference, so ranges on
        ' different sheets get distinct names.
        m_DisplayName = p_ExcelRange.AddressLocal(True, True, XlReferenceStyle.xlA1, True, Missing.Value)

        Dim namesRow As Range = Nothing
        Dim numVars As Integer
        Dim numSamples As Integer

        ' Example: Columns layout over A1:C11 with names gives numVars 3 and numSamples 10.
        ' namesRow is row 1, and Resize(10, Missing).Offset(1, 0) turns the range into A2:C11.
        Select Case p_VariableLayout
            Case ExcelVariableLayout.Columns
                numVars = p_ExcelRange.Columns.Count
                numSamples = p_ExcelRange.Rows.Count
                If p_NamesInFirstCells Then
                    numSamples -= 1
                    namesRow = DirectCast(p_ExcelRange.Rows.Item(1), Range)
                    p_ExcelRange = p_ExcelRange.Resize(numSamples, Missing.Value).Offset(1, 0)
                End If
            ' Rows layout swaps the roles: names come from the first column, and the range loses
            ' one column and shifts right.
            Case Galvator.DT.XLUtil.ExcelVariableLayout.Rows
                numVars = p_ExcelRange.Rows.Count
                numSamples = p_ExcelRange.Columns.Count
                If p_NamesInFirstCells Then
                    numSamples -= 1
                    namesRow = DirectCast(p_ExcelRange.Columns.Item(1), Range)
                    p_ExcelRange = p_ExcelRange.Resize(Missing.Value, numSamples).Offset(0, 1)
                End If
            ' Vector treats the whole range as one variable; namesRow stays Nothing, so names in
            ' first cells are not read.
            Case Galvator.DT.XLUtil.ExcelVariableLayout.Vector
                numVars = 1
                numSamples = p_ExcelRange.Cells.Count
            Case Else
        End Select

        ' The proxy receives the trimmed range, so header cells never count as samples.
        m_DtoolsHandle = Dtools.MakeDataProxy(p_ExcelRange, p_VariableLayout, p_ExclusionMode, p_CorrelationCalculationMethod)
        If m_DtoolsHandle = Nothing Then Throw New NullReferenceException("DataProxy")

        For aVariable As Integer = 1 To numVars
            Dim VariableRange As Range
            Dim VariableName As String
            Dim VariableRangeName As String
            Dim VariableNumberFormat As String

            Select Case p_VariableLayout
                ' Excel's Columns/Rows.Item is 1-based, while the DataVariable gets aVariable - 1
                ' to match the zero-based indexes sent to the proxy.
                Case ExcelVariableLayout.Columns : VariableRange = DirectCast(p_ExcelRange.Columns.Item(aVariable), Range)
                Case ExcelVariableLayout.Rows : VariableRange = DirectCast(p_ExcelRange.Rows.Item(aVariable), Range)
                Case ExcelVariableLayout.Vector : VariableRange = p_ExcelRange
                Case Else : Throw New ArgumentOutOfRangeException("VariableLayout")
            End Select

            VariableName = ""
            ' An empty or absent name cell falls back to the variable's relative address, e.g.
            ' B2:B11.
            If p_NamesInFirstCells AndAlso namesRow IsNot Nothing Then
                VariableName = DirectCast(namesRow.Cells.Item(aVariable), Range).Value
            End If
            If VariableName = "" Then VariableName = VariableRange.Address(False, False, XlReferenceStyle.xlA1)
            VariableRangeName = ""
            ' Reading Name throws when the range has no defined name. If allowed, a random
            ' "_PalDV_" name is created; otherwise the empty name makes DataVariable generate its
            ' own ID.
            Try
                VariableRangeName = CType(VariableRange.Name, Name).Name
            Catch ex As Exception
                If p_OKToAddRangeNamesToVariablesThatDontHaveThem Then
                    VariableRangeName = "_PalDV_" & MathUtil.RandomInteger(0, 2000000000)
                    XLRange.CreateDefinedName(VariableRange, VariableRangeName, False, False)
                End If
            End Try
            ' Only the first cell's number format is used for the whole variable.
            VariableNumberFormat = DirectCast(VariableRange.Cells.Item(1), Range).NumberFormat

            Me.InnerList.Add(New DataVariable(Me, aVariable - 1, VariableName, VariableNumberFormat, VariableRangeName))
        Next 'Variable
    End Sub

    Protected Overrides Function MakeDataSnapshot(ByVal p_VariableIndex As Integer) As DataSnapshot
        ' Builds a new snapshot on each call; the base GetDataSnapshot does the caching. A zero
        ' handle from the proxy raises an exception.
        Dim DssHandle As Long = Dtools.GetDataProxySnapshot(m_DtoolsHandle, p_VariableIndex)
        If DssHandle = Nothing Then Throw New NullReferenceException("dssHandle")
        Return New DataSnapshot(DssHandle)
    End Function

    ''' <summary>
    ''' Asks the proxy directly, instead of building a full snapshot as the base version does.
    ''' </summary>
    Protected Friend Overrides Function VariableShouldBeSuppressed(ByVal p_VariableIndex As Integer) As Boolean
        Return Not Dtools.GetDataProxyVariableHasData(m_DtoolsHandle, p_VariableIndex)
    End Function

    ''' <summary>
    ''' Exclusion and correlation method were fixed when the proxy was made, so both apply here.
    ''' </summary>
    Public Overrides Function GetCorrelationCoefficient(ByVal p_VariableIndex1 As Integer, ByVal p_VariableIndex2 As Integer) As Double
        Return Dtools.GetDataProxyCorrelationCoefficient(m_DtoolsHandle, p_VariableIndex1, p_VariableIndex2)
    End Function

    Public Overrides ReadOnly Property DisplayName() As String
        Get
            Return m_DisplayName
        End Get
    End Property

End Class
