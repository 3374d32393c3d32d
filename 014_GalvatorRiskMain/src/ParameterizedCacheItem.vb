''' <summary>
''' Pairs a stored object with the parameter text it is associated with; both properties can be read
''' and replaced freely after the constructor sets them from its two arguments, and neither value is
''' checked.
''' </summary>
Friend Class ParameterizedCacheItem

    Private _StoredObject As Object = Nothing
    Public Property StoredObject() As Object
        Get
            Return _StoredObject
        End Get
        Set(ByVal value As Object)
            _StoredObject = value
        End Set
    End Property

    Private _ParameterText As String
    Public Property ParameterText() As String
        Get
            Return _ParameterText
        End Get
        Set(ByVal value As String)
            _ParameterText = value
        End Set
    End Property

    Public Sub New(ByVal p_StoredObject As Object, ByVal p_ParameterText As String)
        StoredObject = p_StoredObject
        ParameterText = p_ParameterText
    End Sub

End Class
