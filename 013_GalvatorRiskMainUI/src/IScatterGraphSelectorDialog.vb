Option Explicit On
Option Strict On

Imports Galvator.Risk.Main
Imports Microsoft.Office.Interop

''' <summary>
'''Defines required interface to the scatter graph selector dialog
''' </summary>
Public Interface IScatterGraphSelectorDialog

#Region "Events"


    ''' <summary>
    ''' p_Range and p_References are both ByRef, so the handler fills them and the dialog reads
    ''' them after raising. p_IsYAxis tells the handler which axis is asking.
    ''' </summary>
    Event QueryModelReferences(ByVal p_IsYAxis As Boolean, ByRef p_Range As Excel.Range, ByRef p_References As IEnumerable(Of SimulatedResultReference))

#End Region

#Region "Methods"

    Sub GetDialogState(ByRef p_References As IEnumerable(Of SimulatedResultReference))

#End Region

End Interface
