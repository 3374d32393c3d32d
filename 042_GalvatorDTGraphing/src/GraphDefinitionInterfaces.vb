''' <summary>
''' A type of the graph definition (GrDef) model that can be told apart from others of its kind by
''' name, so that a definition can carry values for types it does not know.
''' </summary>
Public Interface IXtendableType
End Interface

''' <summary>A definition object that copies itself with everything it holds.</summary>
Public Interface IDeepCloneable(Of T)
    Function DeepClone() As T
End Interface

''' <summary>A definition object that takes over the values set in another of its kind.</summary>
Public Interface IMergeable(Of T)
    Sub Merge(ByVal p_Other As T)
End Interface

''' <summary>A curve of the graph definition model, found in its collection by ID.</summary>
Public Interface ICurve
    ReadOnly Property CurveID() As Guid
End Interface
