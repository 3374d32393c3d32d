Imports System.Linq
Imports Microsoft.Office.Interop
Imports Galvator.DT.Core
Imports Galvator.DT.CoreUI
Imports Galvator.DT.Reporting
Imports Galvator.DT.XLUtil

''' <summary>
''' Loads the advanced tools COM root object on first use. It keeps Excel's calculation mode from
''' before each analysis so it can be restored afterwards.
''' </summary>
Public Class RiskAdvTools

    Private m_FeatureAvailable As Boolean
    Private m_RootCOMObject As Object
    Private m_RememberedExcelCalculation As Excel.XlCalculation
    Private m_CalculationCaptured As Boolean

    Friend Sub New()
        UpdateStatus()
    End Sub

    Private Sub LoadAdvTools()
        ' if already loaded, this returns immediately
        If m_RootCOMObject Is Nothing Then
            ' Throws if the module cannot be obtained, so callers of LoadAdvTools can rely on
            ' m_RootCOMObject being set.
            m_RootCOMObject = g_RiskOL.GetAdvToolsRootCOMObject(g_Context.HVars)
            If m_RootCOMObject Is Nothing Then
                Throw New InvalidOperationException("Unable to load the @RISK Advanced Tools module.")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Errors are ignored. The reference is cleared only if ShutdownLibrary returns without error.
    ''' </summary>
    Friend Sub Shutdown()
        Try
            If m_RootCOMObject IsNot Nothing Then
                m_RootCOMObject.ShutdownLibrary()
                m_RootCOMObject = Nothing
            End If
        Catch ex As Exception
            ' just eat it
        End Try
    End Sub

    Friend Sub UpdateStatus()
        ' Available for Professional or ProfessionalPlus. Losing both bits shuts down a module
        ' that is already loaded.
        m_FeatureAvailable = (g_Context.License.Edition And (ProductEdition.Professional Or ProductEdition.ProfessionalPlus)) > 0
        If Not m_FeatureAvailable AndAlso m_RootCOMObject IsNot Nothing Then
            Shutdown()
        End If
    End Sub

    Public Sub CheckAdvancedAnalysesAuthorization()
        ' Blocks only when Edition is exactly None, a looser test than FeatureAvailable.
        If g_Context.License.Edition = ProductEdition.None Then
            Throw New InvalidOperationException("Advanced analyses are not allowed for the standard edition.")
        End If
    End Sub

    Public ReadOnly Property FeatureAvailable() As Boolean
        Get
            Return m_FeatureAvailable
        End Get
    End Property

    Public ReadOnly Property XDKController() As Object
        Get
            LoadAdvTools()
            Return m_RootCOMObject
        End Get
    End Property

    ''' <summary>
    ''' Runs a goal seek analysis.  If an XDK object is passed, that object is used as the
    ''' source for the goal seek settings.  This is a light-weight object created by a client.
    ''' </summary>
    ''' <param name="p_XDKSourceObject">Optional: If specified, the XDK object that will be
    ''' used as the source data for creating the goal seek settings.  If no XDK object is 
    ''' specified, then the data from the Excel Tool Pane will be used.</param>
    Public Function RunGoalSeekAnalysis(Optional ByVal p_XDKSourceObject As Object = Nothing) As Boolean
        ' The Finally block restores calculation mode and sheet protection even when the analysis
        ' or the authorization check throws.
        Try
            PrepareForAdvToolsAnalysis()
            If p_XDKSourceObject Is Nothing Then
                m_RootCOMObject.GoalSeek()
                Return True
            Else
                Return g_Application.AdvTools.XDKController.GoalSeekXDK_RunAnalysis(p_XDKSourceObject)
            End If
        Finally
            g_ExcelInterface.Update(False, True, True)
            AdvToolsAnalysisComplete()
        End Try
    End Function

    ''' <summary>
    ''' Runs a stress analysis.  If an XDK object is passed, that object is used as the
    ''' source for the stress settings.  This is a light-weight object created by a client.
    ''' </summary>
    ''' <param name="p_XDKSourceObject">Optional: If specified, the XDK object that will be
    ''' used as the source data for creating the stress settings.  If no XDK object is 
    ''' specified, then the data from the Excel Tool Pane will be used.</param>
    Public Sub RunStressAnalysis(Optional ByVal p_XDKSourceObject As Object = Nothing)
        Try
            PrepareForAdvToolsAnalysis()
            If p_XDKSourceObject Is Nothing Then
                m_RootCOMObject.StressAnalysis()
            Else
                g_Application.AdvTools.XDKController.StressXDK_RunAnalysis(p_XDKSourceObject)
            End If
        Finally
            g_ExcelInterface.Update(False, True, True)
            AdvToolsAnalysisComplete()
        End Try
    End Sub

    ''' <summary>
    ''' Runs an advanced sensitivity analysis.  If an XDK object is passed, that object is used as the
    ''' source for the sensitivity settings.  This is a light-weight object created by a client.
    ''' </summary>
    ''' <param name="p_XDKSourceObject">Optional: If specified, the XDK object that will be
    ''' used as the source data for creating the sensitivity settings.  If no XDK object is 
    ''' specified, then the data from the Excel Tool Pane will be used.</param>
    Public Sub RunAdvancedSensitivityAnalysis(Optional ByVal p_XDKSourceObject As Object = Nothing)
        Try
            PrepareForAdvToolsAnalysis()
            If p_XDKSourceObject Is Nothing Then
                m_RootCOMObject.SensitivityAnalysis()
            Else
                m_RootCOMObject.AdvSensitivityXDK_RunAnalysis(p_XDKSourceObject)
            End If
        Finally
            g_ExcelInterface.Update(False, True, True)
            AdvToolsAnalysisComplete()
        End Try
    End Sub

    ''' <summary>
    ''' Errors from the authorization check, from stopping result browsing and from loading the module
    ''' are passed to the caller.
    ''' The calculation mode is captured after loading, just before the analysis may change it.
    ''' </summary>
    Public Sub PrepareForAdvToolsAnalysis()
        m_CalculationCaptured = False
        CheckAdvancedAnalysesAuthorization()
        Try
            g_ExcelInterface.StopBrowsingResults(False)
            LoadAdvTools()
            m_RememberedExcelCalculation = g_ExcelApplication.Calculation
            m_CalculationCaptured = True
        Catch ex As Exception
            Throw
        End Try
    End Sub

    Public Sub AdvToolsAnalysisComplete()
        Try
            ' Writes the calculation mode back only when it differs from the one captured before
            ' the analysis.
            If m_CalculationCaptured AndAlso g_ExcelApplication.Calculation <> m_RememberedExcelCalculation Then
                g_ExcelApplication.Calculation = m_RememberedExcelCalculation
            End If
            ' Runs after every analysis, including failed ones, because the caller's Finally block
            ' calls this method.
            g_Context.ProtectedSheetManager.RestoreSheetProtection()
        Catch ex As Exception
            ' not much we can do about this...
        End Try
    End Sub

    Public Sub ClearWorkbookInformation(ByVal p_Workbook As Excel.Workbook)
        LoadAdvTools()
        m_RootCOMObject.ClearWorkbookData(p_Workbook)
    End Sub

    ''' <summary>
    ''' Errors are ignored, including the one raised when the module was never loaded.
    ''' </summary>
    Friend Sub BetweenSimulationsCallback()
        Try
            m_RootCOMObject.AdvToolsBetweenSimulations()
        Catch ex As Exception
            ' just eat it
        End Try
    End Sub

End Class
