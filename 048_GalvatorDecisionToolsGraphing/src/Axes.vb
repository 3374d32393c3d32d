Option Strict On

Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Drawing.Printing

Friend Class ProbabilityAxis
    Inherits NumericAxis

    ''' <summary>
    ''' Implements a constructor for ProbabilityAxis
    ''' </summary>
    Sub New(ByVal p_Graph As Graph, ByVal p_AxisType As AxisType, ByVal p_AxisPosition As AxisPosition, ByVal gr As GraphReader)
        MyBase.New(p_Graph, p_AxisType, p_AxisPosition, False, True, gr)
    End Sub

    ''' <summary>
    ''' Overrides how a probability axis handles the minimum value
    ''' </summary>
    Protected Overrides ReadOnly Property DraggableMinimum() As Boolean
        Get
            ' The low end can be dragged only while LogScale is on; on a linear scale the
            ' minimum stays fixed.
            Return LogScale
        End Get
    End Property
End Class

''' <summary>
''' A labelled value range. Its fields are set only in the constructor, so every instance keeps
''' Minimum &lt; Maximum for its whole life.
''' </summary>
Friend Class ZoneLabel

    Private m_Minimum As Double
    Private m_Maximum As Double
    Private m_FullLabel As String
    Private m_SmallLabel As String

    '''<summary>
    '''Create a ZoneLabel instance
    '''</summary>
    '''<param name="p_Minimum">The start point of the range associated with this zone label</param>
    '''<param name="p_Maximum">The end point of the range associated with this zone label</param>
    '''<param name="p_FullLabel">The full name of the zone</param>
    '''<param name="p_SmallLabel">An abreviated name of the zone</param>
    Public Sub New(ByVal p_Minimum As Double, ByVal p_Maximum As Double, ByVal p_FullLabel As String, ByVal p_SmallLabel As String)

        ' Equal bounds are rejected too, so every zone has a nonzero width: (0.5, 0.5) throws,
        ' while (0.5, 0.6) is accepted.
        If (p_Minimum >= p_Maximum) Then
            Throw New ArgumentException("Minimum/Maximum")
        Else
            m_Minimum = p_Minimum
            m_Maximum = p_Maximum

            ' The labels are not checked, so Nothing or empty strings are stored as given.
            m_FullLabel = p_FullLabel
            m_SmallLabel = p_SmallLabel
        End If
    End Sub

    '''<summary>
    '''String representation of this instance
    '''</summary>
    '''<returns>String representation of this instance</returns>
    Public Overrides Function ToString() As String
        ' Minimum 0, Maximum 0.25, FullLabel "Low" and SmallLabel "L" give "(0,0.25) --> Low
        ' (L)".
        Return "(" & m_Minimum & "," & m_Maximum & ") --> " & m_FullLabel & " (" & m_SmallLabel & ")"
    End Function

    '''<summary>
    '''Read-only. The start of the range for this zone label
    '''</summary>
    Public ReadOnly Property Minimum() As Double
        Get
            Return m_Minimum
        End Get
    End Property

    '''<summary>
    '''Read-only. The end of the range for this zone label
    '''</summary>
    Public ReadOnly Property Maximum() As Double
        Get
            Return m_Maximum
        End Get
    End Property

    '''<summary>
    '''Read-only. The full name of this zone label
    '''</summary>
    Public ReadOnly Property FullLabel() As String
        Get
            Return m_FullLabel
        End Get
    End Property

    '''<summary>
    '''Read-only. A short name of this zone label
    '''</summary>
    Public ReadOnly Property SmallLabel() As String
        Get
            Return m_SmallLabel
        End Get
    End Property

End Class
