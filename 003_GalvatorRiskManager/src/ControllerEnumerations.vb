'//////////////////////////////////////////////////////////////////////////////////////
'// 
'// Local Enumerations
'// These are not exported or used outside this project
'//
#Region "Enumerations"

''' <summary>
''' Implicit values: Ribbon = 0, ContextMenu = 1, Other = 2.
''' </summary>
Friend Enum CommandSource      'RISKManager
    ' This enumeration distinguishes where a command is coming from
    Ribbon
    ContextMenu
    Other
End Enum

''' <summary>
''' Values run 0 to 3 in listed order.
''' </summary>
Friend Enum SimulationStateChange
    OldResultsDying
    SimulationStarted
    LiveUpdateRequest
    SimulatedCompleted
End Enum

#End Region
