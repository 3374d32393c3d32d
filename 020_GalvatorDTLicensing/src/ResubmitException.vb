Imports System

''' <summary>
''' Has no message or data, so it can only be told apart by its type.
''' </summary>
Friend Class ResubmitException
    Inherits Exception
    'This is used purely as a flag exception to catch a resubmission 
    'so that the structure can be destroyed and rehashed - I don't think
    'anyone would guess a resubmission is from a corrupt structure.

    'default constructor
    Public Sub New()

    End Sub
End Class
