' Holds the settings for one delimiter on a scatter graph: its font, color and visibility, its X
' and Y position with display strings, the axis bounds, and a list of percentages for each of four
' quadrants. Each AddPValue call appends a value to its quadrant's array, extends a line-feed
' separated label string, and records where that value's text starts and how long it is, so a
' caller can style each line of the label on its own. Per-curve colors are kept in a separate
' integer array sized by NumDelimitedCurves. The constructor must seed every quadrant array with a
' negative-infinity sentinel before any Add call, because each Add reads index 1 directly.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports DevExpress.XtraEditors

Friend Class PXGScatterDelimiter
	
	Private m_Font As PXGFont
	Private m_Color As System.Drawing.Color
	
	Private m_Visible As Boolean
	Private m_XValue As Double
	Private m_YValue As Double
	
	Private m_XValueString As String
	Private m_YValueString As String
	
	''' <summary>
	''' Each quadrant array counts from index 1 and leaves index 0 unused; a NegativeInfinity at
	''' index 1 marks the quadrant as having no values yet.
	''' </summary>
	Private m_PValueTopRightArray() As Double
	Private m_PValueTopLeftArray() As Double
	Private m_PValueBottomLeftArray() As Double
	Private m_PValueBottomRightArray() As Double
	
	''' <summary>
	''' Line-feed separated text of the quadrant's values, each formatted with "0.0%" (so 0.125
	''' becomes 12.5%); Nothing until the first value is added.
	''' </summary>
	Private m_PValueTopRightString As String
	Private m_PValueTopLeftString As String
	Private m_PValueBottomLeftString As String
	Private m_PValueBottomRightString As String
	
	''' <summary>
	''' Parallel to the value arrays: entry i holds the 1-based character position in the quadrant
	''' string where value i's text begins. These arrays stay Nothing until the first Add for that
	''' quadrant.
	''' </summary>
	Private m_PValueTopRightStart() As Integer
	Private m_PValueTopLeftStart() As Integer
	Private m_PValueBottomLeftStart() As Integer
	Private m_PValueBottomRightStart() As Integer
	
	''' <summary>
	''' Entry i holds the character count of value i's formatted text, so a start and a length
	''' together select exactly one line of the label.
	''' </summary>
	Private m_PValueTopRightLength() As Integer
	Private m_PValueTopLeftLength() As Integer
	Private m_PValueBottomLeftLength() As Integer
	Private m_PValueBottomRightLength() As Integer
	
	Private m_LabelWidth As Double
	Private m_LabelHeight As Double
	
	Private m_NumDelimitedCurves As Integer
	''' <summary>
	''' Per-curve colors as integers; this stays Nothing until NumDelimitedCurves is set, so before
	''' then the getter falls back to black and the setter does nothing.
	''' </summary>
	Private m_ColorOfDisplayedPerc() As Integer
	
	Private m_XMin As Double
	Private m_XMax As Double
	Private m_YMin As Double
	Private m_YMax As Double
	
	
	Public Property Font() As PXGFont
		Get
			Font = m_Font
		End Get
		Set(ByVal value As PXGFont)
			m_Font = value
		End Set
	End Property
	
	Public Property Color() As System.Drawing.Color
		Get
			Color = m_Color
		End Get
		Set(ByVal value As System.Drawing.Color)
			m_Color = value
		End Set
	End Property
	
	Public Property Visible() As Boolean
		Get
			Visible = m_Visible
		End Get
		Set(ByVal value As Boolean)
			m_Visible = value
		End Set
	End Property
	
	Public Property XValue() As Double
		Get
			XValue = m_XValue
		End Get
		Set(ByVal value As Double)
			m_XValue = value
		End Set
	End Property
	
	Public Property XValueString() As String
		Get
			XValueString = m_XValueString
		End Get
		Set(ByVal value As String)
			m_XValueString = value
		End Set
	End Property
	
	Public Property XMin() As Double
		Get
			XMin = m_XMin
		End Get
		Set(ByVal value As Double)
			m_XMin = value
		End Set
	End Property
	
	Public Property XMax() As Double
		Get
			XMax = m_XMax
		End Get
		Set(ByVal value As Double)
			m_XMax = value
		End Set
	End Property
	
	Public Property YValue() As Double
		Get
			YValue = m_YValue
		End Get
		Set(ByVal value As Double)
			m_YValue = value
		End Set
	End Property
	
	Public Property YValueString() As String
		Get
			YValueString = m_YValueString
		End Get
		Set(ByVal value As String)
			m_YValueString = value
		End Set
	End Property
	
	Public Property YMin() As Double
		Get
			YMin = m_YMin
		End Get
		Set(ByVal value As Double)
			m_YMin = value
		End Set
	End Property
	
	Public Property YMax() As Double
		Get
			YMax = m_YMax
		End Get
		Set(ByVal value As Double)
			m_YMax = value
		End Set
	End Property
	
	Public Property NumDelimitedCurves() As Integer
		Get
			NumDelimitedCurves = m_NumDelimitedCurves
		End Get
		Set(ByVal value As Integer)
			m_NumDelimitedCurves = value
			' ReDim without Preserve wipes any colors set earlier, so set the count before
			' assigning colors. A count of 3 gives indices 0 to 3; zero or a negative count still
			' leaves a single slot.
			If value > 0 Then
				ReDim m_ColorOfDisplayedPerc(value)
			Else
				ReDim m_ColorOfDisplayedPerc(0)
			End If
			
		End Set
	End Property
	
	' Array of P-values
	Public Sub AddPValueTopRight(newValue As Double)
		Dim curIndex As Integer
		Dim curStart As Integer, curLength As Integer
		
		' The sentinel at index 1 means nothing has been stored yet, so the first value replaces
		' it and the string and position arrays are rebuilt from scratch instead of extended.
		' Adding NegativeInfinity itself leaves the quadrant looking empty, so the next call
		' overwrites it.
		If Double.IsNegativeInfinity(m_PValueTopRightArray(1)) Then
			m_PValueTopRightArray(1) = newValue
			m_PValueTopRightString = String.Format("{0}{1}", String.Empty, Format(m_PValueTopRightArray(1), "0.0%"))
			
			curStart = 1
			curLength = Len(Format(m_PValueTopRightArray(1), "0.0%"))
			ReDim m_PValueTopRightStart(1)
			ReDim m_PValueTopRightLength(1)
			m_PValueTopRightStart(1) = curStart
			m_PValueTopRightLength(1) = curLength
		Else
			' curIndex is the current upper bound, and the new value goes one past it. The stored
			' start is the old string length, plus one for the line feed, plus one for 1-based
			' counting: after "12.5%" (length 5), adding 0.5 gives start 7 in "12.5%" & Lf &
			' "50.0%", with length 5.
			curIndex = m_PValueTopRightArray.Length - 1
			ReDim Preserve m_PValueTopRightArray(curIndex + 1)
			m_PValueTopRightArray(curIndex + 1) = newValue
			
			curStart = Len(m_PValueTopRightString) + 1
			curLength = Len(Format(m_PValueTopRightArray(curIndex + 1), "0.0%"))
			ReDim Preserve m_PValueTopRightStart(curIndex + 1)
			ReDim Preserve m_PValueTopRightLength(curIndex + 1)
			m_PValueTopRightStart(curIndex + 1) = curStart + 1
			m_PValueTopRightLength(curIndex + 1) = curLength
			m_PValueTopRightString = String.Format("{0}{1}{2}", m_PValueTopRightString, ControlChars.Lf, Format(m_PValueTopRightArray(curIndex + 1), "0.0%"))
		End If
	End Sub
	
	''' <summary>
	''' Same append steps as AddPValueTopRight, applied to the top-left value, string, start and
	''' length arrays.
	''' </summary>
	Public Sub AddPValueTopLeft(newValue As Double)
		Dim curIndex As Integer
		Dim curStart As Integer, curLength As Integer
		
		If Double.IsNegativeInfinity(m_PValueTopLeftArray(1)) Then
			m_PValueTopLeftArray(1) = newValue
			m_PValueTopLeftString = String.Format("{0}", Format(m_PValueTopLeftArray(1), "0.0%"))
			
			curStart = 1
			curLength = Len(Format(m_PValueTopLeftArray(1), "0.0%"))
			ReDim m_PValueTopLeftStart(1)
			ReDim m_PValueTopLeftLength(1)
			m_PValueTopLeftStart(1) = curStart
			m_PValueTopLeftLength(1) = curLength
		Else
			curIndex = m_PValueTopLeftArray.Length - 1
			ReDim Preserve m_PValueTopLeftArray(curIndex + 1)
			m_PValueTopLeftArray(curIndex + 1) = newValue
			
			curStart = Len(m_PValueTopLeftString) + 1
			curLength = Len(Format(m_PValueTopLeftArray(curIndex + 1), "0.0%"))
			ReDim Preserve m_PValueTopLeftStart(curIndex + 1)
			ReDim Preserve m_PValueTopLeftLength(curIndex + 1)
			m_PValueTopLeftStart(curIndex + 1) = curStart + 1
			m_PValueTopLeftLength(curIndex + 1) = curLength
			m_PValueTopLeftString = String.Format("{0}{1}{2}", m_PValueTopLeftString, ControlChars.Lf, Format(m_PValueTopLeftArray(curIndex + 1), "0.0%"))
		End If
	End Sub
	
	''' <summary>
	''' Same append steps as AddPValueTopRight, applied to the bottom-left quadrant's arrays and
	''' string.
	''' </summary>
	Public Sub AddPValueBottomLeft(newValue As Double)
		Dim curIndex As Integer
		Dim curStart As Integer, curLength As Integer
		
		If Double.IsNegativeInfinity(m_PValueBottomLeftArray(1)) Then
			m_PValueBottomLeftArray(1) = newValue
			m_PValueBottomLeftString = String.Format("{0}", Format(m_PValueBottomLeftArray(1), "0.0%"))
			
			curStart = 1
			curLength = Len(Format(m_PValueBottomLeftArray(1), "0.0%"))
			ReDim m_PValueBottomLeftStart(1)
			ReDim m_PValueBottomLeftLength(1)
			m_PValueBottomLeftStart(1) = curStart
			m_PValueBottomLeftLength(1) = curLength
		Else
			curIndex = m_PValueBottomLeftArray.Length - 1
			ReDim Preserve m_PValueBottomLeftArray(curIndex + 1)
			m_PValueBottomLeftArray(curIndex + 1) = newValue
			
			curStart = Len(m_PValueBottomLeftString) + 1
			curLength = Len(Format(m_PValueBottomLeftArray(curIndex + 1), "0.0%"))
			ReDim Preserve m_PValueBottomLeftStart(curIndex + 1)
			ReDim Preserve m_PValueBottomLeftLength(curIndex + 1)
			m_PValueBottomLeftStart(curIndex + 1) = curStart + 1
			m_PValueBottomLeftLength(curIndex + 1) = curLength
			m_PValueBottomLeftString = String.Format("{0}{1}{2}", m_PValueBottomLeftString, ControlChars.Lf, Format(m_PValueBottomLeftArray(curIndex + 1), "0.0%"))
		End If
	End Sub
	
	''' <summary>
	''' Same append steps as AddPValueTopRight, applied to the bottom-right quadrant's arrays and
	''' string.
	''' </summary>
	Public Sub AddPValueBottomRight(newValue As Double)
		Dim curIndex As Integer
		Dim curStart As Integer, curLength As Integer
		
		If Double.IsNegativeInfinity(m_PValueBottomRightArray(1)) Then
			m_PValueBottomRightArray(1) = newValue
			m_PValueBottomRightString = String.Format("{0}", Format(m_PValueBottomRightArray(1), "0.0%"))
			
			curStart = 1
			curLength = Len(Format(m_PValueBottomRightArray(1), "0.0%"))
			ReDim m_PValueBottomRightStart(1)
			ReDim m_PValueBottomRightLength(1)
			m_PValueBottomRightStart(1) = curStart
			m_PValueBottomRightLength(1) = curLength
		Else
			curIndex = m_PValueBottomRightArray.Length - 1
			ReDim Preserve m_PValueBottomRightArray(curIndex + 1)
			m_PValueBottomRightArray(curIndex + 1) = newValue
			
			curStart = Len(m_PValueBottomRightString) + 1
			curLength = Len(Format(m_PValueBottomRightArray(curIndex + 1), "0.0%"))
			ReDim Preserve m_PValueBottomRightStart(curIndex + 1)
			ReDim Preserve m_PValueBottomRightLength(curIndex + 1)
			m_PValueBottomRightStart(curIndex + 1) = curStart + 1
			m_PValueBottomRightLength(curIndex + 1) = curLength
			m_PValueBottomRightString = String.Format("{0}{1}{2}", m_PValueBottomRightString, ControlChars.Lf, Format(m_PValueBottomRightArray(curIndex + 1), "0.0%"))
		End If
	End Sub
	
	''' <summary>
	''' Returns Nothing for a quadrant that has had no values added.
	''' </summary>
	Public ReadOnly Property PValueTopRightString() As String
		Get
			On Error Resume Next
			PValueTopRightString = m_PValueTopRightString
		End Get
	End Property
	Public ReadOnly Property PValueTopLeftString() As String
		Get
			On Error Resume Next
			PValueTopLeftString = m_PValueTopLeftString
		End Get
	End Property
	Public ReadOnly Property PValueBottomLeftString() As String
		Get
			On Error Resume Next
			PValueBottomLeftString = m_PValueBottomLeftString
		End Get
	End Property
	Public ReadOnly Property PValueBottomRightString() As String
		Get
			On Error Resume Next
			PValueBottomRightString = m_PValueBottomRightString
		End Get
	End Property
	
	''' <summary>
	''' Marked Default, so indexing the object directly, as obj(i), returns the top-right start. An
	''' index with no stored entry, or a call before the first top-right Add, raises an error that
	''' On Error Resume Next skips, so the preset 1 is returned.
	''' </summary>
	Default Public ReadOnly Property PValueTopRightStart(newValue As Integer) As Integer
		Get
			Dim curReturn As Integer
			
			curReturn = 1
			On Error Resume Next
			curReturn = m_PValueTopRightStart(newValue)
			
			PValueTopRightStart = curReturn
		End Get
	End Property
	
	Public ReadOnly Property PValueTopLeftStart(newValue As Integer) As Integer
		Get
			Dim curReturn As Integer
			
			curReturn = 1
			On Error Resume Next
			curReturn = m_PValueTopLeftStart(newValue)
			
			PValueTopLeftStart = curReturn
		End Get
	End Property
	
	Public ReadOnly Property PValueBottomLeftStart(newValue As Integer) As Integer
		Get
			Dim curReturn As Integer
			
			curReturn = 1
			On Error Resume Next
			curReturn = m_PValueBottomLeftStart(newValue)
			
			PValueBottomLeftStart = curReturn
		End Get
	End Property
	
	Public ReadOnly Property PValueBottomRightStart(newValue As Integer) As Integer
		Get
			Dim curReturn As Integer
			
			curReturn = 1
			On Error Resume Next
			curReturn = m_PValueBottomRightStart(newValue)
			
			PValueBottomRightStart = curReturn
		End Get
	End Property
	
	''' <summary>
	''' As with the start getters, a missing entry yields 1 instead of an error, so a line that was
	''' never added reads as a one-character span at position 1.
	''' </summary>
	Public ReadOnly Property PValueTopRightLength(newValue As Integer) As Integer
		Get
			Dim curReturn As Integer
			
			curReturn = 1
			On Error Resume Next
			curReturn = m_PValueTopRightLength(newValue)
			
			PValueTopRightLength = curReturn
		End Get
	End Property
	
	Public ReadOnly Property PValueTopLeftLength(newValue As Integer) As Integer
		Get
			Dim curReturn As Integer
			
			curReturn = 1
			On Error Resume Next
			curReturn = m_PValueTopLeftLength(newValue)
			
			PValueTopLeftLength = curReturn
		End Get
	End Property
	
	Public ReadOnly Property PValueBottomLeftLength(newValue As Integer) As Integer
		Get
			Dim curReturn As Integer
			
			curReturn = 1
			On Error Resume Next
			curReturn = m_PValueBottomLeftLength(newValue)
			
			PValueBottomLeftLength = curReturn
		End Get
	End Property
	
	Public ReadOnly Property PValueBottomRightLength(newValue As Integer) As Integer
		Get
			Dim curReturn As Integer
			
			curReturn = 1
			On Error Resume Next
			curReturn = m_PValueBottomRightLength(newValue)
			
			PValueBottomRightLength = curReturn
		End Get
	End Property
	
	''' <summary>
	''' Defaults to black in COM RGB form, which is returned for any index outside 0 to
	''' NumDelimitedCurves or before that count has been set.
	''' </summary>
	Public ReadOnly Property ColorOfDisplayedPerc(newValue As Integer) As Integer
		Get
			Dim curReturn As Integer
			
			curReturn = Galvator.DT.Core.ColorUtil.ColorToCOMRGBInteger(System.Drawing.Color.Black, False)
			On Error Resume Next
			curReturn = m_ColorOfDisplayedPerc(newValue)
			
			ColorOfDisplayedPerc = curReturn
		End Get
	End Property
	
	''' <summary>
	''' An index out of range, or no array yet, is silently ignored.
	''' </summary>
	Public Sub SetColorOfDisplayedPerc(newValue As Integer, newColor As Integer)
		On Error Resume Next
		m_ColorOfDisplayedPerc(newValue) = newColor
	End Sub
	
	Public ReadOnly Property LabelWidth() As Double
		Get
			LabelWidth = m_LabelWidth
		End Get
	End Property
	''' <summary>
	''' Width grows linearly with point size from 25 at 8 points: 10 points gives 25 + 2 * 3.5 = 32.
	''' Sizes under 8 shrink it, and small enough sizes make it negative.
	''' </summary>
	Public Sub SetLabelWidth(p_Points As Double)
		m_LabelWidth = 25 + ((p_Points - 8) * 3.5)
	End Sub
	
	Public ReadOnly Property LabelHeight() As Double
		Get
			LabelHeight = m_LabelHeight
		End Get
	End Property
	
	''' <summary>
	''' Each delimiter line takes 10 at 8 points plus 1.5 per extra point, multiplied by the number
	''' of lines: 10 points with 3 delimiters gives (10 + 3) * 3 = 39.
	''' </summary>
	Public Sub SetLabelHeight(p_Points As Double, p_Delimiters As Integer)
		m_LabelHeight = (10 + ((p_Points - 8) * 1.5)) * p_Delimiters
	End Sub
	
	''' <summary>
	''' Sizes each quadrant array to indices 0 and 1 and puts the empty sentinel at 1; the start and
	''' length arrays are not created here but on the first Add.
	''' </summary>
	Private Sub Class_Initialize_VB6()
		ReDim m_PValueTopRightArray(1)
		m_PValueTopRightArray(1) = Double.NegativeInfinity
		ReDim m_PValueTopLeftArray(1)
		m_PValueTopLeftArray(1) = Double.NegativeInfinity
		ReDim m_PValueBottomLeftArray(1)
		m_PValueBottomLeftArray(1) = Double.NegativeInfinity
		ReDim m_PValueBottomRightArray(1)
		m_PValueBottomRightArray(1) = Double.NegativeInfinity
		
	End Sub
	
	Public Sub New()
		MyBase.New()
		
		m_Font = New PXGFont
		
		' This must run before any AddPValue call, since those read index 1 of each quadrant array
		' without a bounds check.
		Class_Initialize_VB6()
	End Sub
End Class
