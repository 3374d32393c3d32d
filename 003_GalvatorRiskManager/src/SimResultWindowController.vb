' Abstract base for result windows that passes the form to WindowController and makes subclasses
' handle simulation state changes.
Imports Galvator.DT.CoreUI
Imports Galvator.Risk.Main

Friend MustInherit Class SimResultWindowController
    Inherits WindowController
    Protected Sub New(p_Form As GalvatorForm, p_UsePositionMemory As Boolean)
        MyBase.New(p_Form, p_UsePositionMemory, True)
    End Sub

    Public MustOverride Function SimulationUpdate(p_State As SimulationStateChange) As Boolean
End Class
