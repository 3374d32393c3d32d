Partial Friend Class License
    ''' <summary>
    ''' Callers write a licence in text as License(True): its full description.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal p_FullDescription As Boolean) As String
        Get
            Return LicenseDescription(p_FullDescription)
        End Get
    End Property
End Class
