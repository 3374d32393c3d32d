' Defines GraphingException as the common base and five specific subclasses. Four of them take a
' Graph and build their message by looking up a resource key through Graph.GetString. Each
' subclass is marked Serializable and has a private serialization constructor that forwards to the
' base. Catching GraphingException therefore catches all of them.
Imports System
Imports System.Runtime.Serialization

Public Class GraphingException
    Inherits Exception
    ''' <summary>
    ''' Leaves the message at the default Exception text.
    ''' </summary>
    Public Sub New()
        ' Nothing needed.
    End Sub

    Public Sub New(message As String)
        MyBase.New(message)
    End Sub

    Public Sub New(message As String, inner As Exception)
        MyBase.New(message, inner)
    End Sub

    '''<summary>
    '''  Maintains support for serialization.
    '''</summary>
    Protected Sub New(info As SerializationInfo, context As StreamingContext)
        MyBase.New(info, context)
    End Sub

    ''' <summary>
    ''' Only forwards to the base; none of these classes add fields that would need saving.
    ''' </summary>
    Public Overrides Sub GetObjectData(info As SerializationInfo, context As StreamingContext)
        MyBase.GetObjectData(info, context)
    End Sub

End Class

<Serializable()> _
Public Class AxisDoesNotSupportScaleFactorException
    Inherits GraphingException

    ''' <summary>
    ''' The message comes from GetString for this key, so p_Graph must not be Nothing or the call
    ''' fails before the base constructor runs.
    ''' </summary>
    Public Sub New(ByVal p_Graph As Graph)

        MyBase.New(p_Graph.GetString("ExceptionMessage_AxisDoesNotSupportScaleFactor"))

    End Sub

    '''<summary>
    '''  Maintains support for serialization.
    '''</summary>
    Private Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        ' The serializer finds this constructor by reflection, so it can stay private.
        MyBase.New(info, context)
    End Sub
End Class

<Serializable()> _
Public Class ManualAxisScalingNotAllowedException
    Inherits GraphingException

    Public Sub New(ByVal p_Graph As Graph)

        MyBase.New(p_Graph.GetString("ExceptionMessage_ManualAxisScalingNotAllowed"))

    End Sub

    '''<summary>
    '''  Maintains support for serialization.
    '''</summary>
    Private Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        MyBase.New(info, context)
    End Sub
End Class

<Serializable()> _
Public Class TooManyCurvesException
    Inherits GraphingException

    Public Sub New(ByVal p_Graph As Graph, ByVal maximumNumberOfAllowedCurves As Integer)

        ' Passes the allowed maximum to GetString along with the key.
        MyBase.New(p_Graph.GetString("ExceptionMessage_TooManyCurves", maximumNumberOfAllowedCurves))

    End Sub

    ''' <summary>
    ''' These overloads take a ready-made message and skip the key lookup.
    ''' </summary>
    Public Sub New(message As String)
        MyBase.New(message)
    End Sub

    Public Sub New(message As String, inner As Exception)
        MyBase.New(message, inner)
    End Sub

    '''<summary>
    '''  Maintains support for serialization.
    '''</summary>
    Private Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        MyBase.New(info, context)
    End Sub

End Class

<Serializable()> _
Public Class UnsupportedDistributionDisplayFormatException
    Inherits GraphingException

    Public Sub New(ByVal p_Graph As Graph)

        MyBase.New(p_Graph.GetString("ExceptionMessage_UnsupportedDistributionDisplayFormat"))

    End Sub

    '''<summary>
    '''  Maintains support for serialization.
    '''</summary>
    Private Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        MyBase.New(info, context)
    End Sub
End Class

<Serializable()> _
Public Class RequiresHostingControlException
    Inherits GraphingException

    Public Sub New(ByVal p_Graph As Graph)

        MyBase.New(p_Graph.GetString("ExceptionMessage_RequiresHostingControlException"))

    End Sub

    '''<summary>
    '''  Maintains support for serialization.
    '''</summary>
    Private Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        MyBase.New(info, context)
    End Sub
End Class
