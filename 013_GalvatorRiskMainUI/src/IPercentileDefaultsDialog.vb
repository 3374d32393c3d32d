Option Explicit On
Option Strict On

Imports Galvator.Risk.Main
Imports System.Collections.Generic
Imports Galvator.DT.XLUtil

''' <summary>
''' Public interface to the Percentile Data Tips Defaults dialog
''' </summary>
Public Interface IPercentileDefaultsDialog

#Region "Properties"

    ''' <summary>
    ''' This is read-only. The configuration object comes from the dialog and cannot be swapped
    ''' from outside.
    ''' </summary>
    ReadOnly Property DialogConfiguration() As PercentileDefaultsDialogConfiguration

#End Region

#Region "Events"

    ''' <summary>
    ''' Percentiles enter as an IEnumerable(Of Double) and return ByRef, so GetDialogState
    ''' replaces the caller's variable instead of changing the sequence it held.
    ''' </summary>
    Event DisplayExcelRangeSelector(ByVal p_Args As ExcelRangeSelectorEventArgs)

#End Region

#Region "Methods"

    ''' <summary>
    ''' Populates the dialog from the supplied percentiles value.
    ''' </summary>
    Sub SetDialogState(ByVal p_Percentiles As IEnumerable(Of Double))

    ''' <summary>
    ''' Retrive the dialog's current state in value form.
    ''' </summary>
    ''' <param name="p_Percentiles">The (calculated) percentiles value.</param>
    Sub GetDialogState(ByRef p_Percentiles As IEnumerable(Of Double))

#End Region

End Interface
