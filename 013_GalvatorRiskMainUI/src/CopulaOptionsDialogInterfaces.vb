#Region "Imports"

Imports Microsoft.Office.Interop.Excel
Imports Galvator.Risk.Main

#End Region

''' <summary>
''' Contract for the Copula Options dialog. Omitting p_InputsAlreadyInDialog passes Nothing,
''' meaning no saved inputs. Both GetDialogOutput arguments are ByRef, so the dialog can hand
''' back new list and definition instances through the caller's variables.
''' </summary>
Public Interface ICopulaOptionsDialog

    ''' <summary>
    ''' Initializes the Copula Options dialog based on saved Inputs availability
    ''' </summary>
    ''' <param name="p_InputsAlreadyInDialog"></param>
    Sub SetDialogState(p_Range As Range, Optional p_InputsAlreadyInDialog As CorrelationAttachmentInstanceCollection = Nothing)

    ''' <summary>
    ''' Returns the state of the Copula Options dialog when it is closed
    ''' </summary>
    ''' <returns>Returns the type of action taken by the user</returns>
    Function GetDialogOutput(ByRef p_NewAttachmentList As List(Of CorrelationAttachmentInput),
                   ByRef p_ExistingCorrelationDefinition As CorrelationDefinition) As CopulaOptionsDialogResult

End Interface

''' <summary>
''' NewCopula is pinned to 0, so it is also the value an unset variable of this type holds.
''' </summary>
Public Enum CopulaOptionsDialogMode As Integer
    ''' <summary>
    ''' The dialog is in New Copula mode
    ''' </summary>
    NewCopula = 0

    ''' <summary>
    ''' The dialog is in New Instance mode
    ''' </summary>
    NewInstance
End Enum

''' <summary>
''' Represents the user's action for a particular invocation of the Copula Options dialog
''' </summary>
Public Enum CopulaOptionsDialogResult As Integer
    ''' <summary>
    ''' The user cancelled out of the dialog
    ''' </summary>
    ''' <remarks></remarks>
    Cancelled = 0

    ''' <summary>
    ''' The dialog already contains at least one input specification, and the user is requesting a reference to a new input specification
    ''' </summary>
    ''' <remarks></remarks>
    NewInputsSelected

    ''' <summary>
    ''' The user chose a configuration that does not require the definition of new inputs
    ''' </summary>
    ''' <remarks>
    ''' E.g. the user chose to correlate variables in a previously defined copula
    ''' </remarks>
    CorrelationDefinitionChosen

    ''' <summary>
    ''' Originally, the dialog did not contain any input definitions; however, the dialog is now
    ''' returning a request for a new definition without inputs
    ''' </summary>
    ''' <remarks></remarks>
    NewDefitionWithoutInputsRequested
End Enum
