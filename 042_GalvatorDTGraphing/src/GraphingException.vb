' Defines the graphing layer's exceptions: a base type derived from PalDisplayableException and
' several specific types. Each specific type's public constructor takes a Graph and passes the
' base a localized message, looked up with Graph.GetString under a fixed resource key. Each
' specific type also has a private constructor taking SerializationInfo and StreamingContext,
' which chains to the base's protected one, so the serialization runtime can rebuild the
' exception. TooManyCurvesException also passes the allowed maximum to the lookup, and it can be
' built from a plain message without a Graph.
Option Explicit On
Option Strict On

#Region " Imports "

Imports System

Imports System.Runtime.Serialization

Imports Galvator.DT.Core

#End Region

''' <summary>
''' Base for all graphing exceptions. It adds no state, so each constructor only forwards its
''' arguments to PalDisplayableException.
''' </summary>
Public Class GraphingException
    Inherits PalDisplayableException

#Region " Construction "

    ''' -------------------------------------------------------------------------
    ''' <summary>
    ''' Constructor.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(Message As String)
        MyBase.New(Message)
    End Sub

    Public Sub New(Message As String, inner As Exception)
        MyBase.New(Message, inner)
    End Sub

    ''' <summary>
    ''' Deserialization constructor. It is protected so each derived type's private serialization
    ''' constructor can chain to it.
    ''' </summary>
    Protected Sub New(info As SerializationInfo, context As StreamingContext)
        MyBase.New(info, context)
    End Sub

#End Region

#Region " Public Interface "

    ''' <summary>
    ''' No fields are added here, so serialization writes only what the base class records.
    ''' </summary>
    Overrides Sub GetObjectData(info As SerializationInfo, context As StreamingContext)
        MyBase.GetObjectData(info, context)
    End Sub

#End Region

End Class

''' -----------------------------------------------------------------------------
''' <summary>
''' Instances of this exception are thrown when a request is made to display
''' a <see cref="Axis"/> (for example, a logarithmic <see cref="LinearScaleAxis"/> 
''' axis) cannot support.
''' </summary>
<Serializable> _
Public Class AxisDoesNotSupportScaleFactorException
    Inherits GraphingException

    ''' <summary>
    ''' The message is looked up at construction, so p_Graph must not be Nothing; otherwise the
    ''' GetString call throws NullReferenceException before any exception object is formed.
    ''' </summary>
    Public Sub New(p_Graph As Graph)
        MyBase.New(p_Graph.GetString("ExceptionMessage_AxisDoesNotSupportScaleFactor"))
    End Sub

#Region " Serialization "

    Private Sub New(info As SerializationInfo, context As StreamingContext)
        MyBase.New(info, context)
    End Sub

#End Region

End Class


<Serializable> _
Public Class ManualAxisScalingNotAllowedException
    Inherits GraphingException

    Public Sub New(p_Graph As Graph)
        MyBase.New(p_Graph.GetString("ExceptionMessage_ManualAxisScalingNotAllowed"))
    End Sub

#Region " Serialization "

    Private Sub New(info As SerializationInfo, context As StreamingContext)
        MyBase.New(info, context)
    End Sub

#End Region

End Class

<Serializable> _
Public Class TooManyCurvesException
    Inherits GraphingException

    Public Sub New(p_Graph As Graph, maximumNumberOfAllowedCurves As Integer)
        ' The maximum number of curves is handed to GetString along with the resource key.
        MyBase.New(p_Graph.GetString("ExceptionMessage_TooManyCurves", maximumNumberOfAllowedCurves))
    End Sub

    ''' <summary>
    ''' These plain message constructors let callers raise the exception without a Graph at hand.
    ''' </summary>
    Public Sub New(Message As String)
        MyBase.New(Message)
    End Sub

    Public Sub New(Message As String, inner As Exception)
        MyBase.New(Message, inner)
    End Sub

#Region " Serialization "

    Private Sub New(info As SerializationInfo, context As StreamingContext)
        MyBase.New(info, context)
    End Sub

#End Region

End Class

<Serializable> _
Public Class UnsupportedDistributionDisplayFormatException
    Inherits GraphingException

    Public Sub New(p_Graph As Graph)
        MyBase.New(p_Graph.GetString("ExceptionMessage_UnsupportedDistributionDisplayFormat"))
    End Sub

#Region " Serialization "

    Private Sub New(info As SerializationInfo, context As StreamingContext)
        MyBase.New(info, context)
    End Sub

#End Region

End Class


<Serializable> _
Public Class RequiresHostingControlException
    Inherits GraphingException

#Region " Construction "

    Public Sub New(p_Graph As Graph)
        MyBase.New(p_Graph.GetString("ExceptionMessage_RequiresHostingControlException"))
    End Sub

#End Region

#Region " Serialization "

    Private Sub New(info As SerializationInfo, context As StreamingContext)
        MyBase.New(info, context)
    End Sub

#End Region

End Class
