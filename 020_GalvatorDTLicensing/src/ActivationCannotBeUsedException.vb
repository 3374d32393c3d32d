Imports Galvator.DT.Core

''' <summary>
''' Displayable exception that only carries a message and adds no state.
''' </summary>
Friend Class ActivationCannotBeUsedException
    Inherits PalDisplayableException
    'this may be useful - for the moment it is not use so just has the constructor

    'constructor
    Public Sub New(p_Message As String)
        MyBase.New(p_Message)
    End Sub
End Class
