Option Strict On
Option Explicit On

Namespace My.Resources

    ''' <summary>Typed access to Resources.resx.</summary>
    <Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute()>
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then
                    resourceMan = New Global.System.Resources.ResourceManager("Galvator.DT.Core.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        ''' <summary>The XML schema of the examples catalogue (Resources/example_collection_schema.xsd).</summary>
        Friend ReadOnly Property example_collection_schema() As String
            Get
                Return ResourceManager.GetString("example_collection_schema", Global.System.Globalization.CultureInfo.InvariantCulture)
            End Get
        End Property
    End Module
End Namespace
