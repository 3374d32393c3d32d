Imports System.Drawing

Namespace Layout

    ''' <summary>
    ''' Rectangle arithmetic for the layout code: cutting strips off a rectangle's sides and
    ''' centring one rectangle in another.
    ''' </summary>
    Friend Module RectangleSupport

        ''' <summary>A side of a rectangle.</summary>
        Friend Enum RectangleSide
            Top
            Bottom
            Left
            Right
        End Enum

        ''' <summary>
        ''' Cuts a strip of the given thickness off one side of p_Source into p_Result, and shrinks
        ''' p_Source by it. A negative thickness, or one larger than the source, changes nothing and
        ''' returns False.
        ''' </summary>
        Friend Function PullOffRectangle(ByRef p_Source As Rectangle, ByVal p_Side As RectangleSide, ByVal p_Thickness As Integer, ByRef p_Result As Rectangle) As Boolean
            Dim available As Integer = If(p_Side = RectangleSide.Top OrElse p_Side = RectangleSide.Bottom, p_Source.Height, p_Source.Width)
            If p_Thickness < 0 OrElse p_Thickness > available Then Return False

            Select Case p_Side
                Case RectangleSide.Top
                    p_Result = New Rectangle(p_Source.Left, p_Source.Top, p_Source.Width, p_Thickness)
                    p_Source = New Rectangle(p_Source.Left, p_Source.Top + p_Thickness, p_Source.Width, p_Source.Height - p_Thickness)
                Case RectangleSide.Bottom
                    p_Result = New Rectangle(p_Source.Left, p_Source.Bottom - p_Thickness, p_Source.Width, p_Thickness)
                    p_Source = New Rectangle(p_Source.Left, p_Source.Top, p_Source.Width, p_Source.Height - p_Thickness)
                Case RectangleSide.Left
                    p_Result = New Rectangle(p_Source.Left, p_Source.Top, p_Thickness, p_Source.Height)
                    p_Source = New Rectangle(p_Source.Left + p_Thickness, p_Source.Top, p_Source.Width - p_Thickness, p_Source.Height)
                Case RectangleSide.Right
                    p_Result = New Rectangle(p_Source.Right - p_Thickness, p_Source.Top, p_Thickness, p_Source.Height)
                    p_Source = New Rectangle(p_Source.Left, p_Source.Top, p_Source.Width - p_Thickness, p_Source.Height)
                Case Else
                    Throw New ArgumentOutOfRangeException("p_Side")
            End Select
            Return True
        End Function

        ''' <summary>The centre point of a rectangle.</summary>
        Friend Function RectCenter(ByVal p_Rect As Rectangle) As Point
            Return New Point(p_Rect.Left + p_Rect.Width \ 2, p_Rect.Top + p_Rect.Height \ 2)
        End Function

        ''' <summary>A rectangle of the given size with the same centre as p_Outer.</summary>
        Friend Function CocentricRect(ByVal p_Outer As Rectangle, ByVal p_Size As Size) As Rectangle
            Dim center As Point = RectCenter(p_Outer)
            Return New Rectangle(center.X - p_Size.Width \ 2, center.Y - p_Size.Height \ 2, p_Size.Width, p_Size.Height)
        End Function

        ''' <summary>The rectangle spanned by two corners given in any order.</summary>
        Friend Function RectFromLTRB(ByVal p_X1 As Integer, ByVal p_Y1 As Integer, ByVal p_X2 As Integer, ByVal p_Y2 As Integer) As Rectangle
            Return Rectangle.FromLTRB(Math.Min(p_X1, p_X2), Math.Min(p_Y1, p_Y2), Math.Max(p_X1, p_X2), Math.Max(p_Y1, p_Y2))
        End Function

    End Module

End Namespace
