' Declares the copula definition dialog's contract. Its events ask a listener to check an Excel
' range against existing correlation or copula tables and to show the repeated-correlation and
' copula options dialogs. The matching ...Closed methods hand those sub-dialogs' choices back in.
' SetUpDialogBeforeDisplaying loads a CorrelationDefinition before the dialog is shown, and
' WriteNewCorrelationDefinitionToModel passes one through a ByRef argument.
Option Strict On
Option Explicit On

Imports Galvator.Risk.Main

Imports MSExcel = Microsoft.Office.Interop.Excel

Public Interface IDefineCopulaDialog

#Region "Events"

    ''' <summary>
    ''' p_OverlappingDefinition is ByRef, so a handler answers by assigning it, and the raiser reads
    ''' it back after RaiseEvent. If no handler is attached, the variable keeps whatever the raiser
    ''' put in it.
    ''' </summary>
    Event TestIfRangeOverlapsCopulaOrCorrelationTable(ByVal p_Range As MSExcel.Range,
                                                      ByRef p_OverlappingDefinition As Main.CorrelationDefinition)
    Event DisplayRepeatedCorrelationOptionsDialog(ByVal p_MaxInputsPerInstance As Integer,
                                                  ByVal p_DialogCorrelationMethod As CorrelationMethod,
                                                  ByVal p_InstanceNamesInUse As Collections.Generic.List(Of String))
    Event DisplayCopulaOptionsDialog(ByVal p_InputsAlreadyInDialog As CorrelationAttachmentInstanceCollection,
                                     ByVal p_MaxAttachmentCount As Integer)

#End Region

#Region "Public Methods"
    ''' <summary>
    ''' A caller that omits p_DisplayInstanceIndex passes 0.
    ''' </summary>
    Sub SetUpDialogBeforeDisplaying(ByVal p_SourceDefinition As CorrelationDefinition, Optional ByVal p_DisplayInstanceIndex As Integer = 0)
    ''' <summary>
    ''' A caller that omits p_NewSize passes -1, which is below any valid size and so can be told
    ''' apart from a real one.
    ''' </summary>
    Sub UpdateAfterDisplayingAttachMoreInputsDialog(Optional ByVal p_NewSize As Integer = -1)
    ''' <summary>
    ''' Because the parameter is ByRef, the implementation may assign a new object, and the caller's
    ''' variable then refers to that object.
    ''' </summary>
    Sub WriteNewCorrelationDefinitionToModel(ByRef p_NewDefinition As CorrelationDefinition)

    ''' <summary>
    ''' The new attachments arrive as a list of attachment lists, together with the layout and
    ''' instance-naming choices made in the repeated-correlation dialog.
    ''' </summary>
    Sub RepeatedCorrelationOptionsDialogClosed(
            ByVal p_NewAttachementLists As List(Of List(Of Main.CorrelationAttachmentInput)),
            ByVal p_InRowsOrColumns As RepeatedCorrelationLayout,
            ByVal p_InstanceNameOption As RepeatedCorrelationInstanceNames,
            ByVal p_InstanceNames As List(Of String))

    Sub CopulaOptionsDialogClosed(ByVal p_DialogResult As CopulaOptionsDialogResult, ByVal p_NewAttachmentLists As List(Of Main.CorrelationAttachmentInput))

#End Region

End Interface
