''' <summary>
''' Deflates a rectangle - "deflating" a rectangle creates a smaller rectangle with the same center.
''' </summary>
''' <remarks></remarks>

Public Class RectangleDeflater
  ' === Attributes

  ''' <summary>
  ''' Deflate left by this amount.
  ''' </summary>

  Public Left As Double = 0.0

  ''' <summary>
  ''' Deflate top by this amount.
  ''' </summary>

  Public Top As Double = 0.0

  ''' <summary>
  ''' Deflate right by this amount.
  ''' </summary>

  Public Right As Double = 0.0

  ''' <summary>
  ''' Deflate bottom by this amount.
  ''' </summary>

  Public Bottom As Double = 0.0

End Class
