Imports System.Runtime.InteropServices

''' <summary>
''' Exposes interior graph drawing data to the COM interface for export to file.
''' </summary>
<ClassInterface(ClassInterfaceType.AutoDual)>
Public Class DrawingInfo

    ''' <summary>
    ''' All four fields are captured once in the constructor. Later changes to the drawing are
    ''' not reflected.
    ''' </summary>
    Private m_DrawingType As DrawingType
    Private m_DrawingStyle As DrawingStyle
    Private m_Data(,) As Double
    Private m_Labels(,) As String

    ''' <summary>
    ''' Empty placeholder method to offset the inheritance of System.Object.  This hides
    ''' non-visible methods from the exposed COM interface.  Must stay empty as changes to
    ''' the interface signatures of public methods will break automated export modules.
    ''' </summary>
    Public Sub Reserved()
    End Sub

    ''' <summary>
    ''' The standard constructor for Drawing Info that extracts information from the passed
    ''' graph drawing.
    ''' </summary>
    ''' <param name="p_SourceDrawing">The drawing from which data will be extracted.</param>
    Friend Sub New(ByVal p_SourceDrawing As GraphDrawing)

        ' Validate arguments
        If p_SourceDrawing Is Nothing Then
            ' Construction requires a drawing. Nothing fails here rather than while reading
            ' its data.
            Throw New ArgumentNullException("SourceDrawing")
        End If

        Me.m_DrawingType = p_SourceDrawing.DrawingType
        Me.m_DrawingStyle = p_SourceDrawing.DrawingStyle

        ' Data and labels are fetched once, at construction time.
        Me.m_Data = p_SourceDrawing.GetExportableData
        Me.m_Labels = p_SourceDrawing.GetExportableDataLables
    End Sub

    ''' <summary>
    ''' Read only property indicating the type of this drawing.
    ''' </summary>
    Public ReadOnly Property DrawingType() As DrawingType
        Get
            Return Me.m_DrawingType
        End Get
    End Property

    ''' <summary>
    ''' Read only property indicating the style of this drawing.
    ''' </summary>
    Public ReadOnly Property DrawingStyle() As DrawingStyle
        Get
            Return Me.m_DrawingStyle
        End Get
    End Property

    ''' <summary>
    ''' The numeric value data from the drawing.
    ''' </summary>
    Public ReadOnly Property Data() As Double(,)
        Get
            ' Returns the stored array itself, so writes to its elements by a caller are seen
            ' by every later reader.
            Return Me.m_Data
        End Get
    End Property

    ''' <summary>
    ''' The string label information from the drawing.
    ''' </summary>
    Public ReadOnly Property DataLabels() As String(,)
        Get
            ' Returns the stored array itself, as Data does.
            Return Me.m_Labels
        End Get
    End Property
End Class

''' <summary>
''' A namespace level object for accessing a maximum of 32 pre-built and consistently styled fonts
''' at different sizes.
''' </summary>
Friend Module StockFonts

    ''' <summary>
    ''' When the cache is full, every cached font is disposed and the cache restarts empty;
    ''' there is no per-entry eviction.
    ''' </summary>
    Private Const MAX_CACHE_SIZE As Integer = 32
    ''' <summary>
    ''' Keyed by pixel size, and shared by every caller in the process.
    ''' </summary>
    Private s_CachedFonts As New Dictionary(Of Integer, Font)

    ''' <summary>
    ''' Returns a Font instance with size and style named by the passed paramters.
    ''' </summary>
    ''' <param name="p_FontSizeInPoints100DPI">The font size, in points, at 100 dpi resolution.</param>
    Public Function GetStockFont(ByVal p_FontSizeInPoints100DPI As Double) As Font

        ' Express a font size in pixels to take into account the sceen DPI (assuming 100 DPI for now).
        Dim lSize As Integer = CInt(p_FontSizeInPoints100DPI * (4.0R / 3.0R))
        ' Points are converted to pixels at 4/3. For example, 9 pt gives 12 px and 7.5 pt
        ' gives 10 px. Anything under 3 pt is raised to the 4 px minimum.
        If (lSize < 4) Then
            lSize = 4
        End If

        ' Check the cache
        Dim l_Font As Font = Nothing
        ' On a miss the font stays Nothing, which triggers creation below.
        s_CachedFonts.TryGetValue(lSize, l_Font)

        If (l_Font Is Nothing) Then

            ' Create the font
            l_Font = New Font("Tahoma", lSize, FontStyle.Regular, GraphicsUnit.Pixel, 0)

            ' The flush happens before the new font is added, so the new font survives it. Any
            ' stock font a caller still holds is disposed here, so callers must not keep stock
            ' fonts across later GetStockFont calls.
            If (s_CachedFonts.Count >= MAX_CACHE_SIZE) Then
                For Each lKey As KeyValuePair(Of Integer, Drawing.Font) In s_CachedFonts
                    Dim lValue As Drawing.Font = lKey.Value
                    If (Not lValue Is Nothing) Then
                        lValue.Dispose()
                    End If
                Next

                ' Clear all the fonts from the cache
                s_CachedFonts.Clear()
            End If

            ' Add the font to the cache
            s_CachedFonts.Add(lSize, l_Font)
        End If

        ' The instance is shared with other callers and owned by the cache. Callers must not
        ' dispose it.
        Return l_Font

    End Function

End Module

''' <summary>
''' Enables control over a font when drawing a graph.
''' </summary>
Public Class GraphFont
    Implements IDisposable

    ''' <summary>
    ''' Set by Dispose. Checked by CheckDisposed.
    ''' </summary>
    Private m_Disposed As Boolean

    Private m_CustomFont As Font = Nothing
    Private m_BaseAutomaticSize As Double

    ''' <summary>
    ''' Holds on to "old" fonts to prevent circular reference overflow when disposing.
    ''' </summary>
    Private m_OldFonts As List(Of Font)

    ''' <summary>
    ''' Provides access to the specified stock font.
    ''' </summary>
    ''' <param name="p_BaseAutomaticSize">The font size, in points, of the stock font when no font
    ''' scaling factor is in effect.</param>
    Public Sub New(ByVal p_BaseAutomaticSize As Double)
        Me.m_BaseAutomaticSize = p_BaseAutomaticSize
    End Sub

#Region " IDisposable Support "
    ''' <summary>
    ''' Disposes of the resources (other than memory) used by the GraphFont.
    ''' </summary>
    Friend Overloads Sub Dispose() Implements IDisposable.Dispose
        ' Safe to call repeatedly; only the first call releases fonts.
        If Not Me.m_Disposed Then
            DisposeManagedResources()

            DisposeUnmanagedResources()
            Me.m_Disposed = True
            ' Take this object off the finalization queue and prevent finalization code for this object from executing a second time
            GC.SuppressFinalize(Me)
        End If
    End Sub

    ''' <summary>
    ''' Checks to see if the GraphFont has been disposed.  If it has, throws an exception.
    ''' </summary>
    ''' <remarks>Used to validate that this object is not used after it's been disposed.</remarks>
    Friend Sub CheckDisposed()
        If Me.m_Disposed Then
            Throw New ObjectDisposedException(Me.GetType.Name)
        End If
    End Sub

    ''' <summary>
    ''' Disposes of the managed resources in use by this GraphFont object.
    ''' </summary>
    Private Sub DisposeManagedResources()
    End Sub

    ''' <summary>
    ''' Disposes of the unmanaged resources in use by this GraphFont object.
    ''' </summary>
    Private Sub DisposeUnmanagedResources()
        ' A failure while disposing one font does not stop the remaining fonts from being
        ' disposed.
        On Error Resume Next

        If Not Me.m_CustomFont Is Nothing Then
            Me.m_CustomFont.Dispose()
            Me.m_CustomFont = Nothing
        End If

        If Not Me.m_OldFonts Is Nothing Then
            For Each l_Font As Font In Me.m_OldFonts
                l_Font.Dispose()
                l_Font = Nothing
            Next
        End If

        On Error GoTo 0
    End Sub
#End Region

    ''' <summary>
    ''' Gets or sets the custom font to be used.
    ''' </summary>
    Public Property CustomFont() As Font
        Get
            Return Me.m_CustomFont
        End Get
        Set(ByVal Value As Font)
            ' The previous custom font is not disposed here. It is kept in m_OldFonts until
            ' this object is disposed, so that list only grows while the object lives.
            If (Not Me.m_CustomFont Is Nothing) Then
                ' Hold on to the old font to prevent circular reference overflow when disposing.
                If (Me.m_OldFonts Is Nothing) Then
                    Me.m_OldFonts = New List(Of Font)
                End If
                Me.m_OldFonts.Add(Me.m_CustomFont)
            End If
            If (Not Value Is Nothing) Then
                ' A clone is stored, so the caller keeps ownership of Value and this object
                ' owns and disposes the copy.
                Me.m_CustomFont = CType(Value.Clone(), Font)
            Else
                Me.m_CustomFont = Nothing
            End If
        End Set
    End Property

    ''' <summary>
    ''' The size, in points, of the automatic font.
    ''' </summary>
    Public Property BaseAutomaticSize() As Double
        Get
            Return Me.m_BaseAutomaticSize
        End Get
        Set(ByVal Value As Double)
            Me.m_BaseAutomaticSize = Value
        End Set
    End Property

    ''' <summary>
    ''' Provides access to the appropriate font, depending on the properties of the specified graph.
    ''' </summary>
    ''' <param name="p_Graph">The graph to which this axis belongs.</param>
    ''' <param name="p_MaximumFontScalingFactor">The factor that will be used to multiply by the size
    ''' of the stock font.  If too large of a font size is request, the caller can specify the maximum
    ''' scaling factor to be used.</param>
    Default Public ReadOnly Property EffectiveFont(ByVal p_Graph As Graph, Optional ByVal p_MaximumFontScalingFactor As Double = System.Double.PositiveInfinity) As Font
        Get
            If Not Me.m_CustomFont Is Nothing Then
                ' A custom font ignores both the graph's scaling and the maximum factor.
                Return Me.m_CustomFont
            End If

            ' We don't have a custom font, so get a stock font with the appropriate size.
            Dim l_FontSizeInPoints As Double = p_Graph.FontScaling
            ' Graph scaling is capped by the caller's factor. For example, base 8, scaling 1.5
            ' and maximum 1.2 give 9.6 pt, which becomes 13 px. Stock fonts are never disposed
            ' by this object.
            If l_FontSizeInPoints > p_MaximumFontScalingFactor Then
                l_FontSizeInPoints = p_MaximumFontScalingFactor
            End If

            ' Fetch the stock font
            Return GetStockFont(Me.m_BaseAutomaticSize * l_FontSizeInPoints)
        End Get
    End Property
End Class
