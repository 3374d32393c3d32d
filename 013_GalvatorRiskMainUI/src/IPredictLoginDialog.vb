Option Explicit On
Option Strict On

Imports Galvator.Risk.Main

Public Interface IPredictLoginDialog

    Sub SetDialogState(p_LoginData As PredictLoginData)

    ''' <summary>
    ''' ByRef lets the dialog return a different PredictLoginData object from the one passed in.
    ''' </summary>
    Sub GetDialogState(ByRef p_LoginData As PredictLoginData)

    ''' <summary>
    ''' True when the login data entered can be accepted.
    ''' </summary>
    Function ValidateDialog() As Boolean

End Interface
