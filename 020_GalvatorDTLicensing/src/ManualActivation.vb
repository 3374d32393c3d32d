' Holds manual-activation data for JavaScriptSerializer, which skips actionOperation and emits its
' ToString text through the read-only operation property.
Imports System.Web.Script.Serialization

Friend Class ManualActivation

    <ScriptIgnore()>
    Public Property actionOperation As Operation

    Public ReadOnly Property operation As String
        Get
            Return Me.actionOperation.ToString
        End Get
    End Property

    Public Property request As String
    Public Property productId As String
    Public Property licenseKey As String

End Class
