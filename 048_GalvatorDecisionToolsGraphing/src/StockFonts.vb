''' <summary>
''' Provides functionality to help scale fonts based on the size of a graph.
''' </summary>
''' <remarks></remarks>
Friend Module StockFonts
	''' <summary>
	''' Filled once, then handed out directly by GetStockFont, so every caller that asks for the
	''' same size gets the same Font instance.
	''' </summary>
	Private m_StockFonts() As Font

	''' <summary>
	''' The module's shared constructor fills the table before any member is first used, so
	''' GetStockFont never sees an empty array.
	''' </summary>
	Sub New()
		InitializeFonts()
	End Sub

	Private Sub InitializeFonts()
		' Bound 19 gives twenty slots, 0 to 19, which matches the highest index GetStockFont can
		' choose.
		ReDim m_StockFonts(19)
		' All fonts are regular Tahoma measured in points. Sizes rise in half-point steps up to 6,
		' in three-quarter steps up to 9, by one point up to 14, then by two points up to 22.
		m_StockFonts(0) = New Font("Tahoma", 3, FontStyle.Regular, GraphicsUnit.Point, 0)
		'   20% reduction
		m_StockFonts(1) = New Font("Tahoma", 3.5, FontStyle.Regular, GraphicsUnit.Point, 0)
		'   20% reduction
		m_StockFonts(2) = New Font("Tahoma", 4, FontStyle.Regular, GraphicsUnit.Point, 0)
		'   20% reduction, from 4.25
		m_StockFonts(3) = New Font("Tahoma", 4.5, FontStyle.Regular, GraphicsUnit.Point, 0)
		'   20% reduction, from 4.75
		m_StockFonts(4) = New Font("Tahoma", 5, FontStyle.Regular, GraphicsUnit.Point, 0)
		m_StockFonts(5) = New Font("Tahoma", 5.5, FontStyle.Regular, GraphicsUnit.Point, 0)
		m_StockFonts(6) = New Font("Tahoma", 6, FontStyle.Regular, GraphicsUnit.Point, 0)
		m_StockFonts(7) = New Font("Tahoma", 6.75, FontStyle.Regular, GraphicsUnit.Point, 0)
		m_StockFonts(8) = New Font("Tahoma", 7.5, FontStyle.Regular, GraphicsUnit.Point, 0)
		m_StockFonts(9) = New Font("Tahoma", 8.25, FontStyle.Regular, GraphicsUnit.Point, 0)
		m_StockFonts(10) = New Font("Tahoma", 9, FontStyle.Regular, GraphicsUnit.Point, 0)
		m_StockFonts(11) = New Font("Tahoma", 10, FontStyle.Regular, GraphicsUnit.Point, 0)
		m_StockFonts(12) = New Font("Tahoma", 11, FontStyle.Regular, GraphicsUnit.Point, 0)
		m_StockFonts(13) = New Font("Tahoma", 12, FontStyle.Regular, GraphicsUnit.Point, 0)
		m_StockFonts(14) = New Font("Tahoma", 13, FontStyle.Regular, GraphicsUnit.Point, 0)
		m_StockFonts(15) = New Font("Tahoma", 14, FontStyle.Regular, GraphicsUnit.Point, 0)
		m_StockFonts(16) = New Font("Tahoma", 16, FontStyle.Regular, GraphicsUnit.Point, 0)
		m_StockFonts(17) = New Font("Tahoma", 18, FontStyle.Regular, GraphicsUnit.Point, 0)
		m_StockFonts(18) = New Font("Tahoma", 20, FontStyle.Regular, GraphicsUnit.Point, 0)
		m_StockFonts(19) = New Font("Tahoma", 22, FontStyle.Regular, GraphicsUnit.Point, 0)
	End Sub

    ''' <summary>
    ''' Selects the best stock font based on the base font size and scaling factor.
    ''' </summary>
    ''' <param name="p_FontSize">Font size.</param>
    ''' <returns>Font.</returns>
    ''' <remarks></remarks>
    Public Function GetStockFont(ByVal p_FontSize As Double) As Font
		Dim idx As Integer

		' Each threshold is the midpoint between two neighbouring stock sizes, so the nearest size
		' wins and an exact midpoint rounds up. For example, a base of 8.25 scaled by 1.2 gives
		' 9.9, which is at least 9.5 but below 10.5, so index 11, the 10-point font. Any size
		' below 3.25, including zero and negative values, gets index 0.
		If p_FontSize < 3.25 Then
			idx = 0
		ElseIf p_FontSize < 3.75 Then
			idx = 1
		ElseIf p_FontSize < 4.25 Then
			idx = 2
		ElseIf p_FontSize < 4.75 Then
			idx = 3
		ElseIf p_FontSize < 5.25 Then
			idx = 4
		ElseIf p_FontSize < 5.75 Then
			idx = 5
		ElseIf p_FontSize < 6.375 Then
			idx = 6
		ElseIf p_FontSize < 7.125 Then
			idx = 7
		ElseIf p_FontSize < 7.875 Then
			idx = 8
		ElseIf p_FontSize < 8.625 Then
			idx = 9
		ElseIf p_FontSize < 9.5 Then
			idx = 10
		ElseIf p_FontSize < 10.5 Then
			idx = 11
		ElseIf p_FontSize < 11.5 Then
			idx = 12
		ElseIf p_FontSize < 12.5 Then
			idx = 13
		ElseIf p_FontSize < 13.5 Then
			idx = 14
		ElseIf p_FontSize < 15 Then
			idx = 15
		ElseIf p_FontSize < 17 Then
			idx = 16
		ElseIf p_FontSize < 19 Then
			idx = 17
		ElseIf p_FontSize < 21 Then
			idx = 18
		Else
			' Sizes of 21 and above, positive infinity and NaN all land here, because every
			' comparison with NaN is false, so they get the 22-point font.
			idx = 19
		End If

		'   Return the stock font
		Return m_StockFonts(idx)
	End Function

End Module
