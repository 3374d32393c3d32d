Imports System.Runtime.InteropServices
Imports Galvator.DT.XLUtil
Imports Galvator.Risk.Main
Imports Galvator.Risk.Manager
Imports Excel = Microsoft.Office.Interop.Excel


''' <summary>
''' 
''' Represents an RiskModel object.
'''
''' </summary>
'''
<ComVisible(True)> _
<ClassInterface(ClassInterfaceType.AutoDual)> _
Public Class RiskModel

#Region "Internal state"

    ''' <summary>Cached model definition, if any. Initially, this value is nothing until the definition is retrieved the first time.</summary>
    Private m_RiskModelDefition As RiskModelDefinition

#End Region

#Region "Constructors"
    ''' <summary>
    ''' A new instance of the RiskModel class should only be created internally. 
    ''' </summary>
    ''' <remarks>This constructor is marked as Friend so that it is not exposed to calling processes.</remarks>
    Friend Sub New()
    End Sub
#End Region

#Region "[Properties]"
    ''' <summary>
    ''' Reserved for future use.
    ''' </summary>
    Public Sub Reserved(ByVal param8 As Integer)
        'Reserved.
    End Sub

    ''' <summary>
    ''' Hidden from the AutoDual COM interface. Equality stays Object's reference equality.
    ''' </summary>
    <ComVisible(False)> _
    Public Overrides Function GetHashCode() As Integer
        Return MyBase.GetHashCode()
    End Function

    <ComVisible(False)> _
    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        Return MyBase.Equals(obj)
    End Function
#End Region

#Region "[Methods]"
    ''' <summary>
    ''' Returns a RiskModelDefinition object resolved to the current model.
    ''' </summary>
    ''' <param name="p_RequestModelScan">Specify true to scan the model for its definition, false to reuse any previously cached definition.</param>
    ''' <returns>RiskModelDefinition object that results from scanning the workbooks for @RISK functions.</returns>
    Public Function GetModelDefinition(ByVal p_RequestModelScan As Boolean) As RiskModelDefinition
        ' A missing or disposed definition is always rebuilt, even when p_RequestModelScan is
        ' False. Otherwise the cached one is reused unless a rescan is asked for.
        If (m_RiskModelDefition Is Nothing OrElse m_RiskModelDefition.IsDisposed) Then
            m_RiskModelDefition = New RiskModelDefinition(True)
        ElseIf (p_RequestModelScan) Then
            m_RiskModelDefition.RescanModel()
        End If
        Return m_RiskModelDefition
    End Function

    ''' <summary>
    ''' Swaps non-simulating function for all active @RISK RiskFunctions.
    ''' </summary>    
    Public Sub SwapOutFunctions()
        FunctionSwapCommands.XDKSwapOutFunctions()
    End Sub

    ''' <summary>
    ''' Swaps in all active @RISK RiskFunctions and ensures that simulation can be run using the current results.
    ''' </summary>    
    Public Sub SwapInFunctions()
        FunctionSwapCommands.XDKSwapInFunctions()
    End Sub

    ''' <summary>
    ''' Displays the Distribution Artist window.
    ''' </summary>
    Public Sub DisplayDistributionArtistWindow()
        ModelCommands.DisplayDistributionArtist()
    End Sub

    ''' <summary>
    ''' Displays the Define Distributions dialog.
    ''' </summary>
    Public Sub DisplayDefineDistributionWindow()
        ModelCommands.DisplayDefineDistributionDialog()
    End Sub

    ''' <summary>
    ''' Displays the Insert Function dialog.
    ''' </summary>
    ''' <param name="p_FunctionToAdd">Insert Function dialog for this function to be automatically selected if it is valid.</param>
    Public Sub DisplayInsertFunctionWindow(ByVal p_FunctionToAdd As String)
        InsertFunctionCommands.Insert(p_FunctionToAdd, Nothing)
    End Sub

    ''' <summary>
    ''' Displays the Fit Distribution dialog.
    ''' </summary>
    Public Sub DisplayFitDistributionWindow()
        DistributionFitting.StartNewInteractiveFit(False)
    End Sub

    ''' <summary>
    ''' Displays the Batch Fit dialog.
    ''' </summary>
    Public Sub DisplayBatchFitWindow()
        ' The same entry point opens the batch fit when True and the single interactive fit when
        ' False.
        DistributionFitting.StartNewInteractiveFit(True)
    End Sub

    ''' <summary>
    ''' Displays the Fit Manager window.
    ''' </summary>
    Public Sub DisplayFitManagerWindow()
        DistributionFitting.DisplayFitManager()
    End Sub

    ''' <summary>
    ''' Displays the Define Correlation Matrix dialog.
    ''' </summary>
    ''' <param name="p_TypeOfCorrelatedFunctions">Specify a RiskTypeOfCorrelatedFunctions value.</param>
    Public Sub DisplayCorrelationMatrixDefinitionWindow(Optional ByVal p_TypeOfCorrelatedFunctions As RiskTypeOfCorrelatedFunctions = RiskTypeOfCorrelatedFunctions.RegularDistribution)
        ' CType between the two enums converts by numeric value, so both enums must keep the same
        ' member values.
        CorrelationCommands.DisplayCorrelationEditor(CorrelationMethod.Matrix, CType(p_TypeOfCorrelatedFunctions, Main.TypeOfCorrelatedFunctions))
    End Sub

    ''' <summary>
    ''' Displays the Define Copula dialog.
    ''' </summary>
    Public Sub DisplayCopulaDefinitionWindow()
        CorrelationCommands.DisplayCorrelationEditor(CorrelationMethod.Copula, Main.TypeOfCorrelatedFunctions.BivariateAndMultivariate)
    End Sub

    ''' <summary>
    ''' Displays the Copula Fit dialog.
    ''' </summary>
    Public Sub DisplayFitCopulaWindow()
        CorrelationCommands.DisplayFitCopulaDialog(Nothing)
    End Sub

    ''' <summary>
    ''' Displays the Data Viewer dialog.
    ''' </summary>
    Public Sub DisplayDataViewerWindow()
        UtilityCommands.ShowDataViewer()
    End Sub

    ''' <summary>
    ''' Removes the distributions from all the cells in the specified range.
    ''' </summary>
    ''' <param name="p_DistributionsRange">Range in which you wish to remove RiskDistributions.</param>
    Public Sub RemoveDistributions(ByVal p_DistributionsRange As Excel.Range)
        ' An empty range fails with PalException before any distribution is removed.
        If (XLRange.IsEmpty(p_DistributionsRange)) Then
            Throw New Galvator.DT.Core.PalException("The range to remove distributions cannot be empty.")
        End If
        ModelCommands.RemoveDistributions(p_DistributionsRange, True)
    End Sub

    Public Function GraphDistribution(ByVal p_CurvesToGraph As Object) As RiskGraph
        Dim _sourceDefs = ResolveCurvesToGraphObject(p_CurvesToGraph)
        Dim _rawGraph = Graphs.TheoreticalDistributionGraph(Globals.g_Context, _sourceDefs, Globals.g_ApplyUserPreferencesToXDK)
        Return New RiskGraph(_rawGraph)
    End Function

    Private Function ResolveCurvesToGraphObject(ByVal p_CurvesToGraph As Object) As IEnumerable(Of ModelInput)
        'Create a list of ModelInput objects from collections passed to plotting methods. 
        Dim _sourceDefs = New List(Of ModelInput)
        If p_CurvesToGraph Is Nothing Then
            Throw New ArgumentNullException("CurvesToGraph")
        ElseIf TypeOf p_CurvesToGraph Is Excel.Range Then
            For Each singleCell As Excel.Range In DirectCast(p_CurvesToGraph, Excel.Range).Cells
                _sourceDefs.Add(ResolveSingleCurveToGraphObject(singleCell))
                ' At most 10 curves are graphed, and the rest are ignored without an error. For
                ' A1:A15 only A1 to A10 are resolved.
                If _sourceDefs.Count >= 10 Then Exit For
            Next 'singleCell
        ElseIf TypeOf p_CurvesToGraph Is Object() Then
            For Each singleObject As Object In DirectCast(p_CurvesToGraph, Object())
                Dim cellFromArray As Object = singleObject
                _sourceDefs.Add(ResolveSingleCurveToGraphObject(cellFromArray))
                ' The same 10-curve limit applies to arrays. Elements that are neither String nor
                ' Range throw before the limit is reached.
                If _sourceDefs.Count >= 10 Then Exit For
            Next
        Else
            ' Any other single value counts as one curve. ResolveSingleCurveToGraphObject throws
            ' for types other than String or Range.
            _sourceDefs.Add(ResolveSingleCurveToGraphObject(p_CurvesToGraph))
        End If
        Return _sourceDefs
    End Function

    Private Function ResolveSingleCurveToGraphObject(ByVal p_CurvesToGraph As Object) As ModelInput
        If TypeOf p_CurvesToGraph Is String Then
            'User has supplied a string, try to resolve it as a formula and 
            'use the result to define the new definition.
            Try
                Dim _formulaString = Globals.g_Context.ExcelLocalization.TranslateFormula(CStr(p_CurvesToGraph), TranslateFormulaMode.LocalToUS)
                ' The formula is built against the active cell, and only its first input is
                ' graphed. A formula holding several distributions yields the first.
                Dim _modelFormula = New ModelFormula(Globals.g_Context, Globals.g_Context.ExcelApplication.ActiveCell, _formulaString).Inputs(0)
                If _modelFormula Is Nothing Then Throw New Exception
                Return _modelFormula
            Catch ex As Exception
                Throw New ArgumentException("Unable to determine function to graph.")
            End Try
        ElseIf TypeOf p_CurvesToGraph Is Excel.Range Then
            'Verify that the active cell is a valid source for a distribution definition.
            Try
                ' The result is discarded. The call matters only if it throws, which the Catch
                ' below turns into an ArgumentException.
                XLRange.Cell(DirectCast(p_CurvesToGraph, Excel.Range), 1)
                Dim _modelFormula = New ModelFormula(Globals.g_Context, DirectCast(p_CurvesToGraph, Excel.Range))
                If _modelFormula.Inputs(0) Is Nothing Then Throw New Exception
                Return _modelFormula.Inputs(0)
            Catch ex As Exception
                Throw New ArgumentException("Unable to identify function to graph")
            End Try
        Else
            Throw New ArgumentException("Invalid CurveToGraph type.")
        End If
    End Function

#End Region

End Class
