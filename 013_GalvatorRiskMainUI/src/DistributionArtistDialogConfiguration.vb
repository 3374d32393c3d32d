' Holds a curve's name, date mode, format, range and point count, and can copy itself with a
' shallow memberwise clone.
Imports Galvator.Risk.Main

Partial Public Class DistributionArtistDialogConfiguration
  Implements ICloneable

#Region "Enums"

  Public Enum SelectionMode
    None
    BoundaryLine
    BoundaryPoint
    HistogramBar
    DiscreteBarPoint
    CurvePoint
    DiscreteBar
  End Enum

  Public Enum InteractionState
    DrawingInProgress
    CompletedDrawing
    DragInProgress
    BlankDrawing
  End Enum

#End Region

#Region "Public Properties"

  Public Property DistributionName As String
  Public Property DateMode As Boolean
  Public Property DistributionFormat As ArtistCurveFormat
  Public Property Minimum As Double
  Public Property Maximum As Double
  Public Property NumberOfPoints As Integer

#End Region

#Region "Methods"

  ''' <summary>
  ''' MemberwiseClone copies field values only, so if ArtistCurveFormat is a class, the original and
  ''' the copy share one DistributionFormat object.
  ''' </summary>
  Private Function IClonable_Clone() As Object Implements ICloneable.Clone
    Return Me.MemberwiseClone()
  End Function

  ''' <summary>
  ''' Typed wrapper so callers need no cast; the DirectCast holds because MemberwiseClone returns an
  ''' object of Me's runtime type.
  ''' </summary>
  Public Function Clone() As DistributionArtistDialogConfiguration
    Return DirectCast(Me.IClonable_Clone(), DistributionArtistDialogConfiguration)
  End Function

#End Region

End Class
