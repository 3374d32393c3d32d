' Takes an Excel range and a layout, and returns the layout, the naming option and any custom
' names through ByRef parameters. NewAttachmentLists exposes a list of attachment-input lists.
Option Explicit On
Option Strict On

Imports Galvator.Risk.Main
Imports System.Runtime.CompilerServices

Public Interface IRepeatedCorrelationOptionsDialog

    Sub SetDialogState(ByVal p_Range As Microsoft.Office.Interop.Excel.Range, ByVal p_InRowsOrColumns As RepeatedCorrelationLayout)

    Sub GetDialogState(ByRef p_InRowsOrColumns As RepeatedCorrelationLayout, ByRef p_InstanceNameOption As RepeatedCorrelationInstanceNames, ByRef p_CustomInstanceNames As List(Of String))

    ReadOnly Property NewAttachmentLists() As Generic.List(Of List(Of CorrelationAttachmentInput))

End Interface
