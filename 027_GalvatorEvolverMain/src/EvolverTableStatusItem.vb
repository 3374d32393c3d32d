' Describes one status marker shown in a table status cell, carrying its kind, its position (left,
' center or right), its tooltip text and its SVG image. All four values are fixed at construction.
' One constructor takes explicit values and always marks the item as Default. The other derives
' location, image and, if none is supplied, the tooltip from an Error, Warning or Lock type.
Option Strict On
Option Explicit On
Imports Galvator.DT.Core
Imports Galvator.DT.CoreUI

Public Class EvolverTableStatusItem

    Public ReadOnly Property Type() As EvolverTableStatusItemType
        Get
            Return Me._Type
        End Get
    End Property
    Private _Type As EvolverTableStatusItemType

    Public ReadOnly Property Location() As EvolverTableStatusLocation
        Get
            Return Me._Location
        End Get
    End Property
    Private _Location As EvolverTableStatusLocation

    Public ReadOnly Property ToolTip() As String
        Get
            Return Me._ToolTip
        End Get
    End Property
    Private _ToolTip As String

    Public ReadOnly Property Image() As SVGButtonImage
        Get
            Return Me._Image
        End Get
    End Property
    Private _Image As SVGButtonImage

    ''' <summary>
    ''' Rejects both a null and an empty tooltip, and an image of None. Items built this way are
    ''' always of type Default, whatever location they use.
    ''' </summary>
    Public Sub New(ByVal p_Location As EvolverTableStatusLocation, ByVal p_ToolTip As String, ByVal p_Image As SVGButtonImage)
        If String.IsNullOrEmpty(p_ToolTip) Then Throw New ArgumentNullException("p_ToolTip")
        If p_Image = SVGButtonImage.None Then Throw New ArgumentOutOfRangeException("p_Image")
        Me._Type = EvolverTableStatusItemType.[Default]
        Me._Location = p_Location
        Me._ToolTip = p_ToolTip
        Me._Image = p_Image
    End Sub


    ''' <summary>
    ''' Each type maps to one fixed location and image: Error goes left, Warning goes center and
    ''' Lock goes right. The context is used only when no tooltip is passed. A caller's tooltip
    ''' replaces the localized one, and because If(a, b) falls back only on Nothing, an empty string
    ''' is kept here, whereas the other constructor would reject it.
    ''' </summary>
    Public Sub New(ByVal p_Context As EvolverContext, ByVal p_Type As EvolverTableStatusItemType, Optional ByVal p_ToolTip As String = Nothing)
        '  stipulate generic parameters for certain statusItemTypes
        Me._Type = p_Type
        Select Case p_Type
            Case EvolverTableStatusItemType.[Error]
                Me._Location = EvolverTableStatusLocation.Left
                Me._ToolTip = If(p_ToolTip, EvolverTable.StatusToolTip(p_Context, EvolverTableStatusItemType.[Error]))
                Me._Image = SVGButtonImage.FailingDialogIcon
            Case EvolverTableStatusItemType.Warning
                Me._Location = EvolverTableStatusLocation.Center
                Me._ToolTip = If(p_ToolTip, EvolverTable.StatusToolTip(p_Context, EvolverTableStatusItemType.Warning))
                Me._Image = SVGButtonImage.SolverWarningsIcon
            Case EvolverTableStatusItemType.Lock
                Me._Location = EvolverTableStatusLocation.Right
                Me._ToolTip = If(p_ToolTip, EvolverTable.StatusToolTip(p_Context, EvolverTableStatusItemType.Lock))
                Me._Image = SVGButtonImage.ProModelLockedIcon
            ' Default has no preset here, so Default items can only come from the explicit
            ' constructor.
            Case Else
                Throw New ArgumentOutOfRangeException("p_Type")
        End Select
    End Sub

End Class
