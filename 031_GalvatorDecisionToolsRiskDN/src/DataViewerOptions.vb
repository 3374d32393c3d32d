Imports Galvator.DecisionTools.Core
Imports Excel = Microsoft.Office.Interop.Excel

Friend Class DataViewerOptions
        Implements IDisposable

        Public ExcelRange As Excel.Range
        Public VariableLayout As Core.ExcelVariableLayout
        Public NamesInFirstCells As Boolean
        Public DataExclusionMode As Core.DataExclusionMode
        Public CorrelationCalculationMethod As Core.CorrelationCalculationMethod
        Private m_CumulativeDescendingPercentiles As Boolean
        Private disposedValue As Boolean    'To detect redundant calls - see Dispose()

        Public Sub New()
            'initialize options based on current Excel selection (ugly)
            ExcelRange = ExcelUtil.ApplicationModifiedSelection(Root.ExcelApplication, False, True, True, True)
            ' Defaults are variables in columns, blanks-only exclusion and Spearman correlation.
            VariableLayout = Core.ExcelVariableLayout.Columns
            ' Cells(1) is the top-left cell. A blank cell reads as Nothing, which is not a String,
            ' so names are assumed only when that cell holds text.
            NamesInFirstCells = TypeOf ExcelRange.Cells(1).Value Is String
            DataExclusionMode = Core.DataExclusionMode.UseBlanksOnly
            CorrelationCalculationMethod = Core.CorrelationCalculationMethod.Spearman
        End Sub

        'once we get here we're relatively home free -- this creates the options
        '  when we're being specified
        Public Sub New(ByVal p_ExcelRange As Excel.Range _
         , ByVal p_VariableLayout As Core.ExcelVariableLayout _
         , ByVal p_NamesInFirstCells As Boolean _
         , ByVal p_DataExclusionMode As Core.DataExclusionMode _
         , ByVal p_CorrelationCalculationMethod As Core.CorrelationCalculationMethod _
         , ByVal p_ApplicationSettings As Object _
            )
            ExcelRange = p_ExcelRange
            VariableLayout = p_VariableLayout
            NamesInFirstCells = p_NamesInFirstCells
            DataExclusionMode = p_DataExclusionMode
            CorrelationCalculationMethod = p_CorrelationCalculationMethod
        End Sub

        'This method is unfortunately excised from the rest of the code here.  Ideally, 
        'the present function object (command class obj) should relay a request up to the DataViewer 
        'which does the dialogue thing.  Later.
        Public Function ShowDialog() As Boolean
            Dim dvod As New DataViewerOptionsDialog
            ' Passes this object itself to the dialog and returns the dialog's Boolean result.
            ShowDialog = dvod.ShowWindow(Me)
        End Function

        'Construct a data set based on the currently set "options."  Q: Should the options have
        'to know about the unified data set in order for this to work?  Maybe not...
        Public Function MakeDataSet() As ExcelDataSet
            ' Reads the fields as they stand now, so any edits made through the dialog are
            ' included.
            MakeDataSet = New ExcelDataSet(Me.ExcelRange, Me.VariableLayout, Me.NamesInFirstCells, _
            Me.DataExclusionMode, Me.CorrelationCalculationMethod, 25, True) ' Max number of correlations
        End Function


#Region " IDisposable Support "

        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            If Not Me.disposedValue Then
                ' Only drops this object's reference to the range, whatever the disposing flag is.
                ' Later calls skip it because disposedValue stays True.
                ExcelRange = Nothing
            End If
            disposedValue = True
        End Sub

        ' This code added by Visual Basic to correctly implement the disposable pattern.
        Public Sub Dispose() Implements IDisposable.Dispose
            ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

#End Region
    End Class
