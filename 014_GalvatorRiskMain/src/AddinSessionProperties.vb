''' <summary>
''' Properties of the current add-in session. The schedule risk analysis controllers (Galvator.Risk,
''' alias ASP) name this type; none of them reads a member of it yet, so it declares none.
''' </summary>
Public NotInheritable Class AddinSessionProperties

    Private Sub New()
    End Sub

End Class
