Imports DevExpress.XtraEditors.Repository
Imports Galvator.DT.CoreUI
Imports Galvator.DT.Core
Imports Galvator.DT.Graphing
Imports Galvator.DT.Reporting
Imports Galvator.DT.TimeSeries
Imports Galvator.DT.XLUtil
Imports Galvator.DT.TimeSeries.TimeSeriesHelper

''' <summary>
''' Time Series Fitting Setup Dialog Box
''' </summary>
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class TSFittingSetupDialog
    Inherits GalvatorDialog
    Implements MainUI.ITSFittingSetupDialog

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Dispose(False) comes from the finalizer, and managed objects must not be touched then.
        ' components stays Nothing unless the designer created a container, so it is checked
        ' before use.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        ' The base dispose call runs whether or not components exists, so the form and its window
        ' handle are always released.
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents DXDropDownButtonSettings As DevExpress.XtraEditors.DropDownButton
    Friend WithEvents DXTextStartIndex As DevExpress.XtraEditors.TextEdit
    Friend WithEvents PalTLPLabelStartIndex As DT.CoreUI.PalTLPLabel

#Region " Private Variables "
    ''' <summary>
    ''' These are Public Const values, so other assemblies that use them store their own copy when
    ''' they are built. After changing a value here, rebuild those assemblies as well, or they keep
    ''' using the old default.
    ''' </summary>
    Public Const DEFAULT_SHIFT As Double = 0
    Public Const DEFAULT_PERIOD As Integer = 2
    Public Const DEFAULT_FORECAST_LENGTH As Integer = 24
    Public Const DEFAULT_FORECAST_START_INDEX As Integer = 0
    Private Const MAXIMUM_NUMBER_OF_AUTOCORRELATIONS As Integer = 50
    ''' <summary>
    ''' Fitting and auto-detect have separate thresholds, so each warning can be tuned without
    ''' changing the other, even though the values are currently equal.
    ''' </summary>
    Private Const WARNING_DATA_THRESHOLD_FITTING As Integer = 100000
    Private Const WARNING_DATA_THRESHOLD_AUTODETECT As Integer = 100000

    ''' <summary>
    ''' This is False by default, so events are handled normally until code sets this flag.
    ''' </summary>
    Private m_PreventEvents As Boolean

    Private m_AutodetectWithNoSuggestions As Boolean

    Private m_TextManagerShift As DisplayTextManager
    Private m_TextManagerPeriod As DisplayTextManager
    Private m_TextManagerForecastLength As DisplayTextManager
    Private m_TextManagerForecastStartIndex As DisplayTextManager

    ''' <summary>
    ''' These three fields describe one error together. Set or clear them as a group so the message
    ''' and control match the flag.
    ''' </summary>
    Private m_Error As Boolean
    Private m_ErrorMessage As String
    Private m_ErrorControl As Control

    'Authoritative caches for Input fields (and associated parse values)
    Private m_CacheInputDataRangeText As String
    ''' <summary>
    ''' This holds an Excel COM Range. It stays usable only while the workbook and sheet it refers
    ''' to remain open, so keep it paired with the text it was parsed from.
    ''' </summary>
    Private m_CacheInputDataRange As Microsoft.Office.Interop.Excel.Range

    ''' <summary>
    ''' Each ...Text field pairs with the parsed value next to it. The parsed value is only
    ''' meaningful for that exact text, so update both together.
    ''' </summary>
    Private m_CacheShiftText As String
    Private m_CacheShift As Double

    Private m_CachePeriodText As String
    ''' <summary>
    ''' The period is stored as an Integer, so the default of 2 is a whole count and never a
    ''' fraction.
    ''' </summary>
    Private m_CachePeriod As Integer

    Private m_CacheForecastLengthText As String
    Private m_CacheForecastLength As Integer

    Private m_CacheForecastStartIndexText As String
    Private m_CacheForecastStartIndex As Integer

    ''' <summary>
    ''' Arrays are Nothing until they are first assigned. Code that reads them before data has been
    ''' loaded must handle Nothing as well as an empty array.
    ''' </summary>
    Private m_OriginalData() As Double
    Private m_Transformation As Transformation
    Private m_TransformedData() As Double
    Private m_TransformedDataValid As Boolean
    Private m_Autocorrelations() As Double

    Private m_PartialAutocorrelations() As Double

    Private m_ProgressWindow As ISimpleProgressWindow

#End Region

#Region " Events "

    ''' <summary>
    ''' Event fired by Set As Defaults button.  Dialog should save defaults when event is received.
    ''' </summary>
    Public Event SetAsDefaults As MainUI.ITSFittingSetupDialog.SetAsDefaultsEventHandler Implements MainUI.ITSFittingSetupDialog.SetAsDefaults
    ''' <summary>
    ''' Event fired by Reset Defaults button.  Dialog should reset any defaults that it has saved before.
    ''' </summary>
    Public Event ResetToDefaults As MainUI.ITSFittingSetupDialog.ResetToDefaultsEventHandler Implements MainUI.ITSFittingSetupDialog.ResetToDefaults
    ''' <summary>
    ''' Event fired to request that the Input Range Selector be displayed.
    ''' </summary>
    Public Event DisplayExcelRangeSelector As MainUI.ITSFittingSetupDialog.DisplayExcelRangeSelectorEventHandler Implements MainUI.ITSFittingSetupDialog.DisplayExcelRangeSelector
#End Region

End Class
