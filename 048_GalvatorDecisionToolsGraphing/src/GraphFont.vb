''' <summary>
''' Represents a font that is scalable.
''' </summary>
''' <remarks></remarks>
Public Class GraphFont
	Implements IDisposable
	Private m_Disposed As Boolean
    ''' <summary>
    ''' Always a private clone owned by this object. It is disposed when replaced and on Dispose.
    ''' </summary>
    Private m_CustomFont As System.Drawing.Font = Nothing
	Private m_BaseAutomaticSize As Double

    ''' <summary>
    ''' Initializes a new <see cref="GraphFont" /> with the specified base font size.
    ''' </summary>
    ''' <param name="p_BaseAutomaticSize">Size of the automatic font.</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal p_BaseAutomaticSize As Double)
		MyBase.New()
		m_BaseAutomaticSize = p_BaseAutomaticSize
	End Sub

    ''' <summary>
    ''' Disposes of the font.
    ''' </summary>
    ''' <remarks></remarks>
    Friend Overloads Sub Dispose()
        ' Repeat calls do nothing.
        If m_Disposed Then Return
		DisposeManagedResources()
		DisposeUnmanagedResources()
		m_Disposed = True
		System.GC.SuppressFinalize(Me)
	End Sub

	Private Sub IDisposable_Dispose() Implements IDisposable.Dispose
		Me.Dispose()
	End Sub

	Friend Sub CheckDisposed()
		If m_Disposed Then
			Throw New ObjectDisposedException([GetType]().Name)
		End If
	End Sub

	Private Sub DisposeManagedResources()
	End Sub

	Private Sub DisposeUnmanagedResources()
		' Errors while disposing the custom font are ignored, so Dispose still marks the object
		' disposed.
		On Error Resume Next
		If m_CustomFont IsNot Nothing Then
			m_CustomFont.Dispose()
			m_CustomFont = Nothing
		End If
		On Error GoTo 0
	End Sub

    ''' <summary>
    ''' Gets or sets the custom font.
    ''' </summary>
    ''' <value>Font</value>
    ''' <remarks></remarks>
    Public Property CustomFont() As Font
        Get
            Return m_CustomFont
        End Get
		Set(ByVal value As Font)
			' The previous clone is disposed before the new one is taken, so a font returned
			' earlier by this property or by EffectiveFont is no longer valid after a set. Setting
			' Nothing just clears it.
			If value Is m_CustomFont Then Return
			If m_CustomFont IsNot Nothing Then
				m_CustomFont.Dispose()
				m_CustomFont = Nothing
			End If
			If value IsNot Nothing Then
				' Cloned so the caller keeps ownership of the font it passed in.
				m_CustomFont = DirectCast(value.Clone(), Font)
			End If
		End Set
	End Property

    ''' <summary>
    ''' Gets or sets the base automatic size.
    ''' </summary>
    ''' <value>Base size (Double)</value>
    ''' <remarks>Default = 8.25</remarks>
    Public Property BaseAutomaticSize() As Double
        Get
            Return m_BaseAutomaticSize
        End Get
		Set(ByVal value As Double)
			m_BaseAutomaticSize = value
		End Set
	End Property

    ''' <summary>
    ''' Returns a <see cref="System.Drawing.Font" /> based on the current <see cref="GraphFont" /> state.
    ''' </summary>
    ''' <param name="p_Graph">Graph</param>
    ''' <param name="p_MaximumFontScalingFactor">Maximum font scaling factor</param>
    ''' <returns>If a custom font is specifed, it will always be returned.  Otherwise, the font will be scaled with the graph 
    ''' given the current automatic base size.  P_MaximumFontScalingFactor can be used to control at what point the font will 
    ''' stop scaling.  For example, if calculated to be at 1.5, yet the maximum is 1.25, the returned font will not be larger 
    ''' than if the scaling was at a factor of 1.25.
    ''' </returns>
    ''' <remarks></remarks>
    Default Public ReadOnly Property EffectiveFont(ByVal p_Graph As Graph, Optional ByVal p_MaximumFontScalingFactor As Double = Double.PositiveInfinity) As Font
        Get
            ' A custom font wins over any scaling. The returned font is either owned by this
            ' object or shared from StockFonts, so callers must not dispose it.
            If m_CustomFont IsNot Nothing Then
                Return m_CustomFont
            End If

            'define the scaling factor of this base automatic font using the graph's
            'current font scaling factor.  Optionally, a maximum value of the factor can be 
            'used to set a maximum affect that the graph can have on this particular font.
            Dim scaleFactor As Double = p_Graph.FontScaling
            ' This caps the factor only from above; there is no lower limit. Worked: base 8.25,
            ' graph factor 1.5 and maximum 1.25 give 10.3125, which maps to the 10 pt stock font.
            ' The default of positive infinity means no cap.
            If scaleFactor > p_MaximumFontScalingFactor Then
                scaleFactor = p_MaximumFontScalingFactor
            End If

            'return a font that approximates the product of the base automatic size and 
            'the scaling factor.
            Return StockFonts.GetStockFont(m_BaseAutomaticSize * scaleFactor)
        End Get
    End Property


End Class
