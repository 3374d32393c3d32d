Option Explicit On
Option Strict On

Imports System.Runtime.InteropServices
Imports Galvator.DT.Core
Imports Galvator.DT.DataViewer
Imports Galvator.DT.Graphing
Imports Galvator.DT.XLUtil
Imports CUI = Galvator.DT.CoreUI
Imports Excel = Microsoft.Office.Interop.Excel

Friend Module Globals
    ''' <summary>The add-in's context, made by Library.Initialize and released by Library.Free.</summary>
    Public g_Context As NeuralToolsContext
End Module

''' <summary>
''' The class the NeuralTools add-in workbook creates and calls. Initialize runs first; Free shuts the libraries down
''' in reverse order.
''' </summary>
<ComVisible(True), ClassInterface(ClassInterfaceType.AutoDual)>
Public Class Library

    Public Sub Initialize(ByVal p_AddinWorkbook As Excel.Workbook, ByVal p_AddinCallbacks As Object, ByVal p_DebugLogFilePath As String, ByVal p_DebugLogFileEnabled As Boolean,
                          ByVal p_VersionMajor As Integer, ByVal p_VersionMinor As Integer, ByVal p_VersionRevision As Integer, ByVal p_RegistryPersistencePath As String)
        Galvator.DT.Native.Library.Initialize()
        CUI.Library.Initialize()
        GraphLibrary.InitializeLibrary()
        Dim l_DebugLog As New DebugLog(p_DebugLogFilePath, If(p_DebugLogFileEnabled, LogEnabledState.Enabled, LogEnabledState.Disabled))
        ' The build number is kept in the registry key of this major version.
        Dim l_Build As Integer = RegistryUtil.ReadValue(ProductInfo.RootRegistryKey(Product.NeuralTools, p_VersionMajor, RegistryBranch.LocalMachine), "Product Build", 0)
        g_Context = New NeuralToolsContext(p_AddinWorkbook, p_AddinCallbacks, l_DebugLog, New ProductVersion(p_VersionMajor, p_VersionMinor, p_VersionRevision, l_Build), p_RegistryPersistencePath)
    End Sub

#Region " License Wrapper "
    Public Sub CheckOutLicense()
        g_Context.CheckOutLicense()
    End Sub

    Public ReadOnly Property License As AddinLicense
        Get
            Return g_Context.License
        End Get
    End Property

    Public Function DisplayLicenseManager() As LicenseDialogReturnStatus
        Return g_Context.DisplayLicenseManager()
    End Function
#End Region

    ''' <summary>
    ''' Opens the data viewer's summary window on a range holding one variable a column, with the names in its first row.
    ''' </summary>
    Public Sub ShowDataViewer(ByVal p_DataRange As Excel.Range, ByVal p_ListwiseExclusion As Boolean, ByVal p_SpearmanCorrelationCalculationMethod As Boolean)
        Dim l_DataSet As New ExcelDataSet(p_DataRange, ExcelVariableLayout.Columns, True,
                                          If(p_ListwiseExclusion, DataExclusionMode.ListwiseExclusion, DataExclusionMode.SimpleExclusion),
                                          If(p_SpearmanCorrelationCalculationMethod, CorrelationCalculationMethod.SpearmanRankOrder, CorrelationCalculationMethod.Pearson))
        Dim l_Settings As New Settings(g_Context, l_DataSet, CType(p_DataRange.Cells(1, 1), Excel.Range), "X", DataViewerSummaryWindowController.DefaultSettingsBlob)
        Dim l_Controller As New DataViewerSummaryWindowController(l_Settings)
        l_Controller.Display(Nothing)
    End Sub

    Public Sub Free()
        g_Context.Dispose()
        g_Context = Nothing
        GraphLibrary.FreeLibrary()
        CUI.Library.Free()
        Galvator.DT.Native.Library.Free()
    End Sub

End Class
