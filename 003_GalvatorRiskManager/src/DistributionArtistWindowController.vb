' Drives an interactive editor in which a user sketches a probability distribution on a graph and
' writes it to an Excel cell as a distribution function. The constructor reads the selected cell's
' formula to seed the points, bounds and format. After that, mouse events from the view run one of
' two gestures: a freehand stroke that is sampled into points on release, or a drag of a single
' point, bar or bound. Every change repaints by rebuilding the axis bitmap and then drawing the
' curve over it in pixel space. Format switches always convert from a cached copy of the curve
' taken before the first switch, and edits clear both that cache and the drag undo snapshot.
Imports Galvator.Risk.MainUI
Imports Galvator.Risk.Main
Imports Galvator.Risk.ModelUI
Imports Galvator.DT.CoreUI
Imports Galvator.DT.Core
Imports Galvator.DT.XLUtil
Imports Galvator.DT.Graphing
Imports Microsoft.Office.Interop.Excel
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports Galvator.DT.Core.FitLib

''' <summary>
''' Controller for the distribution artist window. Points are kept in data units in m_DataValues and
''' converted to and from plot-area pixels on demand. The view's InteractionState moves from
''' BlankDrawing to DrawingInProgress and on release to CompletedDrawing; while waiting, a hit
''' starts DragInProgress, which returns to CompletedDrawing on release.
''' </summary>
Friend Class DistributionArtistWindowController
    Inherits WindowController

    ''' <summary>
    ''' Upper limit on points or bars. Adding points, inserting bars and the add items in the
    ''' right-click menu all stop at this count. A histogram with more bars than this is not loaded
    ''' from the cell. The histogram Y axis also runs from 0 to this value, so bar heights stored as
    ''' 0..1 read as percentages on the axis.
    ''' </summary>
    Private Const MAX_NUM_ARTIST_POINTS As Integer = 100
    ''' <remarks>
    ''' 10 million.
    ''' </remarks>
    Private Const MAX_NUM_CURVE_POINTS As Integer = 10000000

    ''' <summary>
    ''' Sentinel for "no value". Positive infinity compares equal to itself, so the = tests against
    ''' it work, and it never equals a real pixel or data value. The Y and X conversion helpers pass
    ''' it through unchanged, and the freehand buffer uses it to mark columns that have not been
    ''' drawn.
    ''' </summary>
    Private Const DBL_NO_VALUE As Double = Double.PositiveInfinity
    ''' <summary>
    ''' The window whose mouse and command events are handled below through Handles clauses. Its
    ''' DialogConfiguration holds the live format, bounds and point count, and almost every method
    ''' reads those values from there rather than from m_DistributionArtistConfiguration.
    ''' </summary>
    Private WithEvents m_View As IDistributionArtistWindow
    ''' <summary>
    ''' Configuration built from the selected cell by GetInitialArtistCurve and copied into the
    ''' view. After the options dialog is accepted, it is replaced by a clone of the view's
    ''' configuration.
    ''' </summary>
    Private m_DistributionArtistConfiguration As DistributionArtistDialogConfiguration
    ''' <summary>
    ''' Top left cell of the selected Excel range
    ''' </summary>
    Private m_Cell As Range
    ''' <summary>
    ''' 2 dimensional array containing the data.  The first subscript is 0 for X and 1 for Y
    ''' (histograms only hold the bar heights at 0).  The second subscript is the point index.
    ''' </summary>
    Private m_DataValues(,) As Double
    ''' <summary>
    ''' Name taken from the cell's label or headers by GetAutomaticName. It is the initial
    ''' distribution name unless the cell's distribution defines its own name.
    ''' </summary>
    Private m_AutomaticName As String
    ''' <summary>
    ''' Tick count chosen by GraphAxis.NiceTickSpacing in GetBackgroundImage; it is kept between
    ''' paints so a drag can reuse the axis.
    ''' </summary>
    Private m_GraphNumTicks As Integer
    ''' <summary>
    ''' Spacing between X ticks, equal to the axis span divided by one less than the tick count.
    ''' Drag thresholds and the default rounding scale (a fiftieth of this value) depend on it.
    ''' </summary>
    Private m_GraphTickInterval As Double
    ''' <summary>
    ''' X range of the drawn axis. It is wider than or equal to the distribution bounds, and every
    ''' pixel-to-data conversion in X maps against it rather than against the bounds.
    ''' </summary>
    Private m_GraphMinimumX, m_GraphMaximumX As Double
    ''' <summary>
    ''' Pixel rectangle of the plot area in the last background bitmap. The conversions map data Y
    ''' from 0 to 1 onto its bottom-to-top extent, and the graph X range onto its left-to-right
    ''' extent.
    ''' </summary>
    Private m_PlotAreaRectangle As Drawing.Rectangle
    ''' <summary>
    ''' Freehand buffer size and contents. There is one Double per plot-area pixel column, plus two.
    ''' Each holds the stroke's pixel Y at that column, or DBL_NO_VALUE where nothing has been drawn
    ''' yet.
    ''' </summary>
    Private m_DrawingArraySize As Integer
    Private m_DrawingData As Array
    ''' <summary>
    ''' Buffer indices of the minimum and maximum boundary lines. A column's index is its pixel X
    ''' minus the plot left, plus one.
    ''' </summary>
    Private m_DrawingMinIndex, m_DrawingMaxIndex As Integer
    ''' <summary>
    ''' Rightmost buffer index filled so far. The stroke only advances rightward from here.
    ''' </summary>
    Private m_CurrentDrawingPosition As Integer
    ''' <summary>
    ''' 1-based index of the selected point or bar, or 1 and 2 for the minimum and maximum bounds; 0
    ''' means nothing is selected.
    ''' </summary>
    Private m_SelectionIndex As Integer
    Private m_SelectionColor As Color = Color.Crimson
    ''' <summary>
    ''' Pixel X where a drag began. It becomes DBL_NO_VALUE once the cursor has moved 15 pixels or
    ''' more away horizontally; see DoDrag.
    ''' </summary>
    Private m_DragStickyX As Double

    ''' <summary>
    ''' Snapshot of the configuration and the points taken when a drag starts, so the context menu
    ''' can undo the drag. Point and bar edits clear it because it then describes a different point
    ''' set.
    ''' </summary>
    Private m_DragUndoAvailable As Boolean
    Private m_DragUndoArtistOptions As DistributionArtistDialogConfiguration
    Private m_DragUndoDataValues(,) As Double

    ''' <summary>
    ''' Data coordinates of the last right-click, kept for the menu handlers that run after the menu
    ''' closes. Either may be DBL_NO_VALUE when the click was outside the plot.
    ''' </summary>
    Private m_ClickDataX, m_ClickDataY As Double
    ''' <summary>
    ''' 1-based index of the point or bar under the hovering cursor. It drives the highlight ring or
    ''' gradient painted while nothing is selected.
    ''' </summary>
    Private m_PotentialSelectionIndex As Integer
    ''' <summary>
    ''' Last hover position in pixels. The discrete and histogram painters use it to decide which
    ''' bar to highlight.
    ''' </summary>
    Private m_CursorY, m_CursorX As Integer
    ''' <summary>
    ''' Marker size in pixels. It sets the dot diameter, the discrete bar width and the base hit
    ''' radius. The constructor resets it to a DPI-scaled 5.
    ''' </summary>
    Private m_MarkerDefaultSize As Integer = 7

    ''' <summary>
    ''' Copy of the curve as it was before the first format change since the last edit. Conversions
    ''' always start from this copy, and choosing its format again restores it exactly. Any edit
    ''' that changes the points clears it.
    ''' </summary>
    Private m_CDFCacheAvailable As Boolean
    Private m_CDFCacheFormat As ArtistCurveFormat
    Private m_CDFCacheNumPoints As Integer
    Private m_CDFCacheData(,) As Double
    Private m_CDFCacheMinimum As Double
    Private m_CDFCacheMaximum As Double

    ''' <summary>
    ''' Text and pixel position of the value label drawn beside the cursor during a drag. They are
    ''' reset when the drag ends.
    ''' </summary>
    Private m_DragTooltipText As String
    Private m_DragTooltipX As Double
    Private m_DragTooltipY As Double

    ''' <summary>
    ''' Axis bitmap for the current pane size. The curve, bound and histogram painters draw onto it
    ''' after it is rebuilt.
    ''' </summary>
    Private m_BackgroundImage As Bitmap

    ''' <summary>
    ''' Selection found under the right-click. It is held for the menu handlers because hovering
    ''' after the menu opens can change the live selection.
    ''' </summary>
    Private m_ClickSelectionMode As DistributionArtistDialogConfiguration.SelectionMode
    Private m_ClickSelectedPoint As Integer

    ''' <summary>
    ''' GetInitialArtistCurve can exit early for unsupported or non-distribution cells before it
    ''' copies anything to the view, so the configuration is copied into the view again here to
    ''' cover those paths. Exceptions it raises for invalid or empty tables leave the constructor.
    ''' </summary>
    Public Sub New(p_Form As DistributionArtistWindow, p_Cell As Range)
        MyBase.New(p_Form, False, False)

        m_View = p_Form
        m_DistributionArtistConfiguration = New DistributionArtistDialogConfiguration
        m_Cell = p_Cell
        Me.GetInitialArtistCurve(m_Cell)

        'Copy the initial configuration into the window.
        With m_View.DialogConfiguration
            .DistributionName = m_DistributionArtistConfiguration.DistributionName
            .DistributionFormat = m_DistributionArtistConfiguration.DistributionFormat
            .DateMode = m_DistributionArtistConfiguration.DateMode
            .Minimum = m_DistributionArtistConfiguration.Minimum
            .Maximum = m_DistributionArtistConfiguration.Maximum
            .NumberOfPoints = m_DistributionArtistConfiguration.NumberOfPoints
        End With

        ' The marker starts at 5 pixels and is scaled by the form's DPI factor. At a factor of 1.5
        ' the product is 7.5, which CInt rounds to the even value 8.
        m_MarkerDefaultSize = 5
        m_MarkerDefaultSize = CInt(m_MarkerDefaultSize * WinFormUtil.DPIScaleFactor(CType(m_View, System.Windows.Forms.Form), False))
        Me.UpdateWindow()
    End Sub

    ''' <summary>
    ''' Called through UpdateWindow after every change. It repaints the pane and then asks the view
    ''' to refresh its controls.
    ''' </summary>
    Private Sub UpdateInternalWindow()
        Me.DataPoints_DataIsDegenerate()

        With m_View
            ' A completed discrete curve takes its bounds from its first and last X values. This
            ' relies on the points being sorted by X, which DragOperation_End restores after every
            ' discrete drag.
            If m_View.DialogConfiguration.DistributionFormat = ArtistCurveFormat.Discrete And m_View.InteractionState = DistributionArtistDialogConfiguration.InteractionState.CompletedDrawing Then
                With .DialogConfiguration
                    .Minimum = m_DataValues(0, 0)
                    .Maximum = m_DataValues(0, .NumberOfPoints - 1)
                End With
            End If
            Me.DrawingPane_Paint()
            .UpdateDialogState()
        End With
    End Sub

    ''' <summary>
    ''' Determine what the function is for the given range and get the information 
    ''' about it that will be useful for the Distribution Artist.
    ''' </summary>
    Private Sub GetInitialArtistCurve(p_Cell As Range)
        Dim l_AutomaticName As String = Nothing
        Dim l_RowHeaderCell As Range = Nothing
        Dim l_ColHeaderCell As Range = Nothing
        Dim l_FunctionName As String = String.Empty
        Dim l_TableX() As Double = Nothing
        Dim l_TableP() As Double = Nothing

        'Initialize the artist configuration with default options.
        With m_DistributionArtistConfiguration
            ' These defaults stand when the cell holds no usable distribution: a General curve
            ' over 0..1 with 10 points.
            .DistributionName = String.Empty
            .DateMode = False
            .DistributionFormat = ArtistCurveFormat.General
            .Minimum = 0.0
            .Maximum = 1.0
            .NumberOfPoints = 10
        End With

        ' The automatic name is the fallback. A name defined in the cell's distribution replaces
        ' it below.
        m_AutomaticName = GetAutomaticName(p_Cell, l_AutomaticName, l_RowHeaderCell, l_ColHeaderCell)
        m_DistributionArtistConfiguration.DistributionName = m_AutomaticName

        Dim pdfMin As Double
        Dim pdfMax As Double

        Dim l_Definition As RiskDistributionDefinition = Nothing

        ' Any failure while reading, resolving or parsing the formula is treated as "no
        ' distribution", which falls through to the date or plain-cell branches. Only the first
        ' distribution input of a formula is used, and time-series formulas are not loaded.
        Try
            Dim formula = XLRange.GetFormulaXLocal(g_Context, p_Cell, False)

            'This routine can fail with invalid formulas. Force XL resolve.
            Dim resolvedFormula = Dtools.ResolveFormulaNet(p_Cell, formula, True, True, False, False, True)
            Dim fo As ModelFormula = New ModelFormula(g_Context, p_Cell, resolvedFormula)
            If fo.Inputs.Count > 0 Then
                If Not fo.IsTimeSeries Then
                    l_Definition = fo.Inputs(0).Definition
                End If
            End If
        Catch ex As Exception
            l_Definition = Nothing
        End Try

        If l_Definition IsNot Nothing Then
            If l_Definition.Name IsNot Nothing Then
                m_DistributionArtistConfiguration.DistributionName = l_Definition.Name.ValueAsText
            End If

            m_DistributionArtistConfiguration.DateMode = l_Definition.Parameterization.DateMode
            ' Poisson and Bernoulli exit after taking only the name and date mode. They leave the
            ' default points and InteractionState untouched, and the constructor still copies the
            ' configuration to the view.
            If l_Definition.Parameterization.DistributionType = DistributionType.Poisson Or l_Definition.Parameterization.DistributionType = DistributionType.Bernoulli Then
                Exit Sub
            End If

            ' Get the Pdf min and max
            '-----------------------------------------
            pdfMin = l_Definition.PDF.AsymptoticMin
            ' The PDF's asymptotic limits become the bounds and sampling range for the types that
            ' are not rebuilt from their own tables.
            pdfMax = l_Definition.PDF.AsymptoticMax

            ' Get Tables if they are used by this distribution type
            '-----------------------------------------------------
            Dim l_UsesXTable As Boolean = PDFUsesTable(l_Definition.Parameterization.DistributionType, TableParameterType.XTable)
            ' Tables are read only when this distribution type uses them. An X or P table
            ' parameter that is missing or not an array raises a displayable exception that leaves
            ' the constructor. A table the type does not use stays Nothing.
            Dim l_UsesPTable As Boolean = PDFUsesTable(l_Definition.Parameterization.DistributionType, TableParameterType.PTable)
            For Each parm As RiskDistributionParameter In l_Definition.Parameters
                Dim ptd As RiskDistributionTableParameterDefinition = TryCast(parm.ParameterDefinition, RiskDistributionTableParameterDefinition)
                If ptd IsNot Nothing Then

                    If ptd.TableType = TableParameterType.XTable And l_UsesXTable Then
                        Dim fv As FlexibleValue = parm.Value
                        If fv Is Nothing Then
                            Throw New PalDisplayableException("Invalid X-Table")
                        End If
                        If fv.Type <> BasicValueType.Array Then
                            Throw New PalDisplayableException("Invalid X-Table")
                        End If
                        l_TableX = fv.ValueAsArray
                    End If
                    If ptd.TableType = TableParameterType.PTable And l_UsesPTable Then
                        Dim fv As FlexibleValue = parm.Value
                        If fv Is Nothing Then
                            Throw New PalDisplayableException("Invalid P-Table")
                        End If
                        If fv.Type <> BasicValueType.Array Then
                            Throw New PalDisplayableException("Invalid P-Table")
                        End If
                        l_TableP = fv.ValueAsArray
                    End If
                End If
            Next

            ' Date serials are round-tripped through Date only when they are valid, since
            ' Date.FromOADate throws outside its range.
            If m_DistributionArtistConfiguration.DateMode Then
                If DateUtil.IsValidDateSerial(pdfMin) Then pdfMin = Date.FromOADate(pdfMin).ToOADate
                If DateUtil.IsValidDateSerial(pdfMax) Then pdfMax = Date.FromOADate(pdfMax).ToOADate
            End If

            ' Store Points
            '----------------------------------------------------
            Select Case l_Definition.Parameterization.DistributionType

                ' No handling of these distributions.
                Case DistributionType.Poisson
                    Exit Sub
                Case DistributionType.RiskImproper
                    Exit Sub

                    ' General, Cumul, Discrete and AntiCumul
                Case DistributionType.Cumul, DistributionType.Discrete, DistributionType.General,
                        DistributionType.CumulD

                    ' Table-based types keep their own tables as the points and take their bounds
                    ' from the definition's first two arguments. The P values are scaled later by
                    ' FunctionPoints_Normalize, which skips the cumulative formats, so CDF tables
                    ' keep their probabilities.
                    Select Case l_Definition.Parameterization.DistributionType
                        Case DistributionType.General : m_DistributionArtistConfiguration.DistributionFormat = ArtistCurveFormat.General
                        Case DistributionType.Cumul : m_DistributionArtistConfiguration.DistributionFormat = ArtistCurveFormat.Cumul
                        Case DistributionType.CumulD : m_DistributionArtistConfiguration.DistributionFormat = ArtistCurveFormat.CumulD
                        Case DistributionType.Discrete : m_DistributionArtistConfiguration.DistributionFormat = ArtistCurveFormat.Discrete
                    End Select

                    m_DistributionArtistConfiguration.Minimum = DistGetArg(l_Definition.PDF.Handle, 0)
                    m_DistributionArtistConfiguration.Maximum = DistGetArg(l_Definition.PDF.Handle, 1)

                    If l_TableX.Length <= 0 Then
                        Throw New PalDisplayableException("Empty X-Table")
                    End If
                    If l_TableP.Length <= 0 Then
                        Throw New PalDisplayableException("Empty P-Table")
                    End If
                    m_DistributionArtistConfiguration.NumberOfPoints = l_TableX.Length
                    ReDim m_DataValues(1, l_TableX.Length - 1)
                    For index As Integer = 0 To l_TableX.Length - 1
                        m_DataValues(0, index) = l_TableX(index)
                        m_DataValues(1, index) = l_TableP(index)
                    Next

                    ' Discrete uniform
                Case DistributionType.DUniform

                    ' A discrete uniform becomes a Discrete curve with equal weights: four table
                    ' values each get 0.25, which normalisation later raises to 1.
                    If l_TableX.Length <= 0 Then
                        Throw New PalDisplayableException("Empty X-Table")
                    End If

                    m_DistributionArtistConfiguration.DistributionFormat = ArtistCurveFormat.Discrete
                    m_DistributionArtistConfiguration.Minimum = DistGetArg(l_Definition.PDF.Handle, 0)
                    m_DistributionArtistConfiguration.Maximum = DistGetArg(l_Definition.PDF.Handle, 1)

                    m_DistributionArtistConfiguration.NumberOfPoints = l_TableX.Length
                    ReDim m_DataValues(1, l_TableX.Length - 1)
                    For index As Integer = 0 To l_TableX.Length - 1
                        m_DataValues(0, index) = l_TableX(index)
                        m_DataValues(1, index) = 1.0 / l_TableX.Length
                    Next

                ' Histogram
                Case DistributionType.Histogram

                    ' Histograms store only the bar heights, in row 0. A histogram with more than
                    ' MAX_NUM_ARTIST_POINTS bars exits and keeps the defaults.
                    If l_TableP.Length <= 0 Then
                        Throw New PalDisplayableException("Empty P-Table")
                    End If
                    If l_TableP.Length > MAX_NUM_ARTIST_POINTS Then
                        Exit Sub
                    End If

                    m_DistributionArtistConfiguration.DistributionFormat = ArtistCurveFormat.Histogram
                    m_DistributionArtistConfiguration.Minimum = DistGetArg(l_Definition.PDF.Handle, 0)
                    m_DistributionArtistConfiguration.Maximum = DistGetArg(l_Definition.PDF.Handle, 1)
                    m_DistributionArtistConfiguration.NumberOfPoints = l_TableP.Length
                    ReDim m_DataValues(0, l_TableP.Length - 1)
                    For index As Integer = 0 To l_TableP.Length - 1
                        m_DataValues(0, index) = l_TableP(index)
                    Next

                ' Handle all other distribution types
                Case Else

                    ' Other discrete distributions are enumerated at each integer from the lower
                    ' limit to the upper limit. For example, limits 0 and 5 give 6 points at 0
                    ' through 5, with each probability taken from FitLib.DistXToY. Ranges of more
                    ' than ten million values exit and keep the defaults.
                    If FitLib.DistIsDiscrete(l_Definition.PDF.Handle) Then
                        ' Discrete
                        '--------------------------------
                        If pdfMax - pdfMin + 1 > 10000000 Then
                            Exit Sub
                        End If
                        m_DistributionArtistConfiguration.DistributionFormat = ArtistCurveFormat.Discrete

                        m_DistributionArtistConfiguration.Minimum = pdfMin
                        m_DistributionArtistConfiguration.Maximum = pdfMax
                        m_DistributionArtistConfiguration.NumberOfPoints = CInt(pdfMax - pdfMin + 1)

                        ReDim m_DataValues(1, m_DistributionArtistConfiguration.NumberOfPoints - 1)

                        For index As Integer = 0 To m_DistributionArtistConfiguration.NumberOfPoints - 1
                            Dim l_BarValue As Double = pdfMin + index
                            m_DataValues(0, index) = l_BarValue
                            m_DataValues(1, index) = FitLib.DistXToY(l_Definition.PDF.Handle, l_BarValue, True)
                        Next

                    Else
                        ' Continuous
                        '---------------------------------------
                        ' Linearly spaced independent variable used to define dependent variable 
                        ' values using y = f(x) for any continuous distribution.

                        Dim magYRange As Double = 10 ^ DoubleUtil.OrderOfMagnitude((pdfMax - pdfMin) / 1000)

                        ' Continuous distributions are sampled at 25 evenly spaced X values. For
                        ' example, limits 0 and 48 give a step of 2 and X values of 0, 2, up to
                        ' 48. Outside date mode the bounds are rounded to a power-of-ten scale
                        ' derived from a thousandth of the span. The sampled X values are always
                        ' rounded and clamped into the bounds, while the density is evaluated at
                        ' the unrounded X.
                        m_DistributionArtistConfiguration.DistributionFormat = ArtistCurveFormat.General

                        If m_DistributionArtistConfiguration.DateMode Then
                            m_DistributionArtistConfiguration.Minimum = pdfMin
                            m_DistributionArtistConfiguration.Maximum = pdfMax
                        Else
                            m_DistributionArtistConfiguration.Minimum = RoundValueToScaler(pdfMin, magYRange)
                            m_DistributionArtistConfiguration.Maximum = RoundValueToScaler(pdfMax, magYRange)
                        End If
                        m_DistributionArtistConfiguration.NumberOfPoints = 25

                        ReDim m_DataValues(1, m_DistributionArtistConfiguration.NumberOfPoints - 1)

                        Dim dblBarValue As Double
                        Dim stepSize = (pdfMax - pdfMin) / (m_DistributionArtistConfiguration.NumberOfPoints - 1)
                        For index As Integer = 0 To m_DistributionArtistConfiguration.NumberOfPoints - 1
                            If index = m_DistributionArtistConfiguration.NumberOfPoints Then
                                dblBarValue = pdfMax
                            Else
                                dblBarValue = pdfMin + index * stepSize
                            End If
                            m_DataValues(0, index) = RoundValueToScaler((dblBarValue), magYRange)

                            If m_DataValues(0, index) < m_DistributionArtistConfiguration.Minimum Then _
                                m_DataValues(0, index) = m_DistributionArtistConfiguration.Minimum
                            If m_DataValues(0, index) > m_DistributionArtistConfiguration.Maximum Then _
                                m_DataValues(0, index) = m_DistributionArtistConfiguration.Maximum
                            m_DataValues(1, index) = FitLib.DistXToY(l_Definition.PDF.Handle, dblBarValue, True)
                            ' If the density is unbounded here, take it from a point slightly further along.
                            If m_DataValues(1, index) = Double.MaxValue Then
                                ' (index + 1 - 0.95) equals index + 0.05, so the retry moves a
                                ' twentieth of a step to the right. At index 0 with a step of 2,
                                ' the density is taken at pdfMin + 0.1, and the stored X is moved
                                ' there too.
                                dblBarValue = pdfMin + (index + 1 - 0.95) * stepSize
                                m_DataValues(0, index) = RoundValueToScaler((dblBarValue), magYRange)
                                m_DataValues(1, index) = FitLib.DistXToY(l_Definition.PDF.Handle, dblBarValue, True)
                            End If
                        Next
                    End If 'DistIsDiscrete
            End Select

            l_FunctionName = l_Definition.DisplayFunction
        ElseIf p_Cell.Value2 IsNot Nothing AndAlso DateUtil.IsNonNumericDate(p_Cell.Text) Then
            ' A plain cell holding a valid date starts date mode with bounds five days either side
            ' of it and ten points. It exits without points, leaving InteractionState untouched.
            Dim dblDate As Double = CType(p_Cell.Value2, Double)
            If DateUtil.IsValidDateSerial(dblDate) Then

                With m_DistributionArtistConfiguration
                    .DateMode = True
                    .Minimum = dblDate - 5.0
                    .Maximum = .Minimum + 10.0
                    .NumberOfPoints = 10
                End With

            End If
            Exit Sub
        Else
            ' A cell with neither a distribution nor a date keeps all the defaults.
            Exit Sub
        End If

        ' OK, so they're allowed to edit it.
        '-----------------------------------
        m_View.InteractionState = DistributionArtistDialogConfiguration.InteractionState.CompletedDrawing

        ' Copy the configuration into the window
        '--------------------------------------------------------
        With m_View.DialogConfiguration
            ' Only a loaded curve reaches here. The copy must come before FunctionPoints_Normalize
            ' because that method reads the format and point count from the view, not from
            ' m_DistributionArtistConfiguration.
            .DateMode = m_DistributionArtistConfiguration.DateMode
            .DistributionName = m_DistributionArtistConfiguration.DistributionName
            .DistributionFormat = m_DistributionArtistConfiguration.DistributionFormat
            .Minimum = m_DistributionArtistConfiguration.Minimum
            .Maximum = m_DistributionArtistConfiguration.Maximum
            .NumberOfPoints = m_DistributionArtistConfiguration.NumberOfPoints
        End With

        ' Scale the point values so that the largest is 1.0.
        '----------------------------------
        FunctionPoints_Normalize()

        ' The description is set only for a loaded distribution. GetBackgroundImage shows it once
        ' the drawing is completed.
        If String.IsNullOrEmpty(l_FunctionName) = False Then
            m_View.GraphDescriptionText = Localizer.MiscText("GraphDescription", l_FunctionName, Nothing, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Runs the base update first, then the curve refresh. Edits and event handlers call this after
    ''' changing points or bounds.
    ''' </summary>
    Public Overrides Sub UpdateWindow()
        MyBase.UpdateWindow()
        Me.UpdateInternalWindow()
    End Sub

    ''' <summary>
    ''' Returns whether Excel has an active workbook. If the query itself throws, it returns True.
    ''' </summary>
    Public Overrides Function SurvivalCheck() As Boolean
        Try
            Return XLApplication.HasActiveWorkbook(g_ExcelApplication)
        Catch ex As Exception
            Return True
        End Try
    End Function

    ''' <summary>
    ''' Runs the options dialog on the view's configuration. When the dialog is accepted, the
    ''' points, selection and description are discarded and the view returns to a blank drawing, so
    ''' the next left press starts a freehand stroke with the new bounds, format and point count.
    ''' </summary>
    Private Sub ShowArtistOptionsDialog(ByRef setting As DistributionArtistDialogConfiguration) _
        Handles m_View.DisplayArtistOptionsDialog

        If DistributionArtistOptionsDialogController.Display(setting, Me.Form) Then
            m_View.SelectionMode = DistributionArtistDialogConfiguration.SelectionMode.None
            m_View.SelectionIndex = 0
            m_View.InteractionState = DistributionArtistDialogConfiguration.InteractionState.BlankDrawing
            m_DataValues = Nothing
            m_View.GraphDescriptionText = Nothing
            m_DistributionArtistConfiguration = m_View.DialogConfiguration.Clone
            Me.UpdateWindow()
        End If
    End Sub

#Region "PaneEventHandlers"

    ''' <summary>
    ''' Manage the cursor behavior when the cursor is over the distribution artist graph.
    ''' </summary>
    Private Sub DrawPane_MouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles m_View.DrawPane_MouseMove
        ' On Error Resume Next makes any failing statement in this handler be skipped rather than
        ' raised from the mouse event.
        On Error Resume Next
        Select Case m_View.InteractionState
            Case DistributionArtistDialogConfiguration.InteractionState.DrawingInProgress
                If e.Button = System.Windows.Forms.MouseButtons.Left Then
                    DrawingOperation_Move(e.X, e.Y)
                End If
            Case DistributionArtistDialogConfiguration.InteractionState.CompletedDrawing
                ' Only a hover with no button pressed updates the cursor shape and the hover
                ' highlight. The query uses drag semantics, so the cursor shows what a press would
                ' grab, and the hover index it returns feeds the painters.
                If CInt(e.Button) = 0 Then
                    Dim l_SMode As DistributionArtistDialogConfiguration.SelectionMode
                    Dim l_SIndex As Integer
                    Selection_Query(CSng(e.X), CSng(e.Y), False, l_SMode, l_SIndex, m_PotentialSelectionIndex)
                    Select Case l_SMode
                        Case DistributionArtistDialogConfiguration.SelectionMode.CurvePoint
                            m_View.GraphBox_Cursor = System.Windows.Forms.Cursors.SizeAll
                        Case DistributionArtistDialogConfiguration.SelectionMode.BoundaryLine
                            m_View.GraphBox_Cursor = System.Windows.Forms.Cursors.SizeWE
                        Case DistributionArtistDialogConfiguration.SelectionMode.DiscreteBarPoint
                            m_View.GraphBox_Cursor = System.Windows.Forms.Cursors.SizeAll
                        Case DistributionArtistDialogConfiguration.SelectionMode.HistogramBar
                            m_View.GraphBox_Cursor = System.Windows.Forms.Cursors.SizeNS
                        Case Else
                            m_View.GraphBox_Cursor = System.Windows.Forms.Cursors.Default
                    End Select
                    m_CursorY = e.Y
                    m_CursorX = e.X
                    Me.DrawingPane_Paint()
                End If
            Case DistributionArtistDialogConfiguration.InteractionState.DragInProgress
                If e.Button = System.Windows.Forms.MouseButtons.Left Then
                    DragOperation_Move(e.X, e.Y)
                End If
            Case DistributionArtistDialogConfiguration.InteractionState.BlankDrawing
                ' Nothing to do.
            Case Else
                Throw New PalException("Distribution Artist unexpected InteractionState Enum at DrawPane_MouseMove")
        End Select
    End Sub

    ''' <summary>
    ''' A left press starts a freehand stroke on a blank drawing, or tries to grab an element on a
    ''' completed one. Presses during a stroke or drag are ignored.
    ''' </summary>
    Private Sub DrawPane_MouseDown(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles m_View.DrawPane_MouseDown
        If e.Button = System.Windows.Forms.MouseButtons.Left Then
            Select Case m_View.InteractionState
                Case DistributionArtistDialogConfiguration.InteractionState.DrawingInProgress ' Nothing to do.
                Case DistributionArtistDialogConfiguration.InteractionState.DragInProgress ' Nothing to do.
                Case DistributionArtistDialogConfiguration.InteractionState.BlankDrawing
                    DrawingOperation_Start(e.X, e.Y)
                Case DistributionArtistDialogConfiguration.InteractionState.CompletedDrawing
                    DragOperation_Start(e.X, e.Y)
                Case Else
                    Throw New PalException("Distribution Artist unexpected InteractionState Enum at DrawPane_MouseDown")
            End Select
        End If
    End Sub

    Private Sub DrawPane_MouseUp(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles m_View.DrawPane_MouseUp

        ' A left release finishes the active gesture. A right release opens the context menu,
        ' except while the drawing is blank or a stroke is being drawn.
        If e.Button = System.Windows.Forms.MouseButtons.Left Then
            Select Case m_View.InteractionState
                Case DistributionArtistDialogConfiguration.InteractionState.CompletedDrawing ' Nothing to do
                Case DistributionArtistDialogConfiguration.InteractionState.BlankDrawing ' Nothing to do
                Case DistributionArtistDialogConfiguration.InteractionState.DrawingInProgress
                    DrawingOperation_End(e.X, e.Y)
                Case DistributionArtistDialogConfiguration.InteractionState.DragInProgress
                    DragOperation_End(e.X, e.Y)
                Case Else
                    Throw New PalException("Distribution Artist unexpected InteractionState Enum at DrawPane_MouseUp")
            End Select
        ElseIf e.Button = System.Windows.Forms.MouseButtons.Right Then
            If m_View.InteractionState = DistributionArtistDialogConfiguration.InteractionState.BlankDrawing Or m_View.InteractionState = DistributionArtistDialogConfiguration.InteractionState.DrawingInProgress Then
                'Nothing to do
            Else ' display pop-up menu
                ContextMenu_ShowDrawingPaneRightClickMenu(e.X, e.Y, sender)
            End If
        End If

    End Sub

#End Region

    Public Sub WindowUpdateRequested() Handles m_View.UpdateWindowRequest
        Me.UpdateWindow()
    End Sub

    Private Sub ChangeDistributionFormat(p_NewFormat As ArtistCurveFormat) _
        Handles m_View.ChangeDistributionFormat

        ' Conversions always read from the cache. When no cache exists, the current curve is
        ' cached first, so the source is the current format. When a cache exists, its format is
        ' the source even if the curve has been converted since. For example, General to Cumul to
        ' Histogram converts from General to Histogram, so losses don't compound.
        If p_NewFormat <> m_View.DialogConfiguration.DistributionFormat Then
            ' Choosing the cached format again restores the original points and bounds exactly,
            ' instead of converting back.
            If m_CDFCacheAvailable And p_NewFormat = m_CDFCacheFormat Then
                Me.CDF_CacheRestore()
            Else
                If Not m_CDFCacheAvailable Then Me.CDFCache_CopyFromCurrentCurve()
                m_View.DialogConfiguration.DistributionFormat = p_NewFormat
                Select Case m_CDFCacheFormat
                    Case ArtistCurveFormat.General : Me.ChangeDistributionFormat_GeneralSource(p_NewFormat)
                    Case ArtistCurveFormat.Histogram : Me.ChangeDistributionFormat_HistogramSource(p_NewFormat)
                    Case ArtistCurveFormat.Cumul, ArtistCurveFormat.CumulD : Me.ChangeDistributionFormat_CumulativeSource(p_NewFormat)
                    Case ArtistCurveFormat.Discrete : Me.ChangeDistributionFormat_DiscreteSource(p_NewFormat)
                    Case Else : Throw New ArgumentOutOfRangeException("CDFCacheFormat")
                End Select
                Dim l_Success As Boolean = (Err.Number = 0)
                On Error GoTo 0
                If Not l_Success Then Me.CDF_CacheRestore()
            End If
        End If
        Me.UpdateWindow()
    End Sub

    ''' <summary>
    ''' Handles the write distribution to cell command.
    ''' </summary>
    Private Sub WriteDistributionToCell() Handles m_View.WriteDistributionToCell
        ' The write happens only from a completed drawing with an active worksheet. The function
        ' text is built before the user picks the target.
        Try
            If Not XLApplication.HasActiveWorksheet(g_ExcelApplication) Then Exit Sub
            If m_View.InteractionState <> DistributionArtistDialogConfiguration.InteractionState.CompletedDrawing Then Exit Sub

            Dim l_RiskFunction As String = Me.ConstructRiskFunction()
            g_ExcelInterface.StopBrowsingResults(False)
            Dim defaultAddress = m_Cell.AddressLocal

            ' The user may pick any range, defaulting to the original cell. Only its first cell is
            ' written, and a Nothing result ends the command without writing.
            Dim l_Range = XLRange.QueryUser(g_ExcelApplication, Localizer.Message("WriteToCell", Nothing, Nothing, Nothing), g_Context.ProductName, defaultAddress, True, Nothing)
            If l_Range Is Nothing Then Exit Sub
            l_Range = XLRange.Cell(l_Range, 1)
            XLRange.CheckSingleCellFormulaIsEditable(g_Context, l_Range, True)

            ' Date mode also applies a date number format so the cell shows a date rather than a
            ' serial number.
            If m_View.DialogConfiguration.DateMode Then
                l_Range.NumberFormat = "m/d/yyyy"
            End If

            ' ConstructRiskFunction produces US-style formula text. It is translated to the local
            ' syntax and then combined with the target cell's existing formula by
            ' ReplaceFirstInputOrAppend before being written.
            l_RiskFunction = g_Interop.TranslateFormulaUSToLocal(l_RiskFunction)
            l_RiskFunction = FunctionUtilities.ReplaceFirstInputOrAppend(g_Context, l_Range, l_RiskFunction)
            XLRange.SetFormulaXLocal(g_Context, l_Range, l_RiskFunction)

            ' A date that is too wide for its column displays as # signs, so the column is
            ' auto-fitted.
            If m_View.DialogConfiguration.DateMode Then
                If l_Range.Text.ToString.Contains("#") Then l_Range.EntireColumn.AutoFit()
            End If
            l_Range.Activate()

            ' The telemetry tag is the format name with "Risk" and "Artist" removed and then
            ' upper-cased, so General gives GENERAL.
            g_Context.Telemetry.RecordEvent_DistributionArtist_AddEdit(m_View.DialogConfiguration.DistributionFormat.ToString.Replace("Risk", "").Replace("Artist", "").ToUpperInvariant)

            ' The window closes only after a successful write. Any failure is reported and leaves
            ' the window open with the drawing intact.
            Me.CloseWindow()
        Catch ex As Exception
            DirectCast(g_Context, WinFormsProductContext).DisplayAppException(ex, "Unable to write the Distribution Artist function to Excel.", False)
        End Try
    End Sub

    ''' <summary>
    ''' Event-handler-shaped wrapper so DrawNewCurve can be used as a menu callback.
    ''' </summary>
    Private Sub DoDrawNewCurve(sender As Object, e As System.EventArgs)
        Me.DrawNewCurve()
    End Sub

    Private Sub DrawNewCurve() Handles m_View.DrawNewCurve

        ' Ignored during a stroke or drag. Otherwise it opens the options dialog, which resets to
        ' a blank drawing when accepted.
        If Not (m_View.InteractionState = DistributionArtistDialogConfiguration.InteractionState.CompletedDrawing Or m_View.InteractionState = DistributionArtistDialogConfiguration.InteractionState.BlankDrawing) Then Exit Sub

        Me.ShowArtistOptionsDialog(m_View.DialogConfiguration)
    End Sub

    Public Sub HandleFitCurve() Handles m_View.FitCurve
        Me.FitCurve()
    End Sub

    Public Sub HandleCopyData() Handles m_View.CopyData
        Me.CopyData()
    End Sub

    ''' <summary>
    ''' Handler to pass off the required image to the View and where it needs to be displayed.
    ''' </summary>
    ''' <param name="p_Width">Display width which can be sent to the drawing function.</param>
    ''' <param name="p_Height">Display height which can be sent to the drawing function</param>
    Private Sub GetBackgroundImage(p_Width As Integer, p_Height As Integer) Handles m_View.UpdateArtistBackgroundImage
        ' Rebuilds the axis bitmap at the pane size and records the plot rectangle and X range
        ' that every pixel conversion uses. Painting onto the bitmap must therefore follow this
        ' call, as DrawingPane_Paint does.
        With m_View.DialogConfiguration()
            Using l_RiskDistributionGraph As New DistributionGraph(GraphUsage.Normal, String.Empty, g_Context)
                l_RiskDistributionGraph.Title.MainText = .DistributionName
                ' Blank and in-progress drawings show a placeholder description instead of the
                ' loaded function's text.
                If m_View.InteractionState = DistributionArtistDialogConfiguration.InteractionState.BlankDrawing Or m_View.InteractionState = DistributionArtistDialogConfiguration.InteractionState.DrawingInProgress Then
                    l_RiskDistributionGraph.Title.DescriptionText = Localizer.MiscText("EmptyGraphDescription", Nothing, Nothing, Nothing)
                Else
                    l_RiskDistributionGraph.Title.DescriptionText = m_View.GraphDescriptionText
                End If

                ' Should we recalculate the nice spacing of the graph?
                Dim l_DoCalc As Boolean = True
                ' During a drag the axis range stays fixed while both bounds are more than a
                ' fiftieth of a tick inside it, so the axis does not jump under the cursor.
                ' Otherwise nice ticks are recomputed from the bounds.
                If m_View.InteractionState = DistributionArtistDialogConfiguration.InteractionState.DragInProgress Then
                    Dim epsilon As Double = m_GraphTickInterval / 50.0
                    If m_GraphMinimumX < (.Minimum - epsilon) And m_GraphMaximumX > (.Maximum + epsilon) Then
                        l_DoCalc = False
                    End If
                End If
                If l_DoCalc Then
                    GraphAxis.NiceTickSpacing(.Minimum, .Maximum, True, True, m_GraphMinimumX, m_GraphMaximumX, m_GraphNumTicks)
                    ' The tick interval comes from the chosen range; for example, 0..10 with 6
                    ' ticks gives 2. RoundValueToScaler then defaults to a fiftieth of that, 0.04.
                    m_GraphTickInterval = (m_GraphMaximumX - m_GraphMinimumX) / (m_GraphNumTicks - 1)
                End If
                Dim l_ScaleX As ScaleFactor = ScaleFactor.None
                ' Outside date mode, a uniform curve over the bounds is added temporarily so the
                ' graph can compute the X scale factor. It is then removed before the bitmap is
                ' built, leaving only the axes.
                If Not .DateMode Then
                    ' Put in some dummy curves so GetOptimalScale can work.
                    Dim l_ParentCurveShadow As New DistributionDataSource(String.Format("RiskUniform({0}, {1})", .Minimum, .Maximum))
                    l_RiskDistributionGraph.Curves.Add(CurveType.DistributionCurve, l_ParentCurveShadow, "", -1)
                    l_RiskDistributionGraph.CalculateManually()
                    l_ScaleX = l_RiskDistributionGraph.XAxis.ScaleFactor
                    l_RiskDistributionGraph.Curves.RemoveAt(0)
                End If
                l_RiskDistributionGraph.XAxis.DateScaling = .DateMode
                l_RiskDistributionGraph.XAxis.Minimum = m_GraphMinimumX
                l_RiskDistributionGraph.XAxis.Maximum = m_GraphMaximumX
                l_RiskDistributionGraph.XAxis.NumTicks = m_GraphNumTicks
                l_RiskDistributionGraph.XAxis.ScaleFactor = l_ScaleX

                l_RiskDistributionGraph.YAxis.Minimum = 0
                ' Histogram heights are stored as 0..1, but this axis runs to 100, so its ticks
                ' read as percentages. The pixel conversions still map 0..1 onto the plot height.
                l_RiskDistributionGraph.YAxis.Maximum = If(.DistributionFormat = ArtistCurveFormat.Histogram, MAX_NUM_ARTIST_POINTS, 1)
                l_RiskDistributionGraph.YAxis.NumTicks = 5
                l_RiskDistributionGraph.YAxis.ScaleFactor = ScaleFactor.None

                l_RiskDistributionGraph.Delimiters.Visible = False

                l_RiskDistributionGraph.PlotArea.WatermarkText = Nothing

                ' The new bitmap replaces the previous overlays. The field is the target for the
                ' curve painters, and the view receives the bitmap for display.
                Dim l_BackgroundImage As Bitmap = l_RiskDistributionGraph.ConstructBitmap(New Size(p_Width, p_Height), False)
                m_PlotAreaRectangle = l_RiskDistributionGraph.PlotArea.LayoutRectangle
                m_BackgroundImage = l_BackgroundImage
                m_View.BackgroundGraph = l_BackgroundImage
            End Using
        End With
    End Sub

    ''' <summary>
    ''' Bars are numbered from 1 and share the bounds equally. For example, 0..10 with 4 bars gives
    ''' a width of 2.5, so bar 2 spans 2.5..5. Indices outside 1..N throw.
    ''' </summary>
    Private Sub GetHistogramBarBounds(p_BarIndex As Integer, ByRef p_BarMinimum As Double, ByRef p_BarMaximum As Double)
        If p_BarIndex < 1 Or p_BarIndex > m_View.DialogConfiguration.NumberOfPoints Then Throw New PalException("BarIndex", New ArgumentOutOfRangeException)

        Dim l_BarWidth As Double = (CType(m_View.DialogConfiguration.Maximum, Double) - m_View.DialogConfiguration.Minimum) / m_View.DialogConfiguration.NumberOfPoints
        p_BarMinimum = CType(m_View.DialogConfiguration.Minimum, Double) + (p_BarIndex - 1) * l_BarWidth
        p_BarMaximum = CType(m_View.DialogConfiguration.Minimum, Double) + p_BarIndex * l_BarWidth
    End Sub

    ''' <summary>
    ''' Rescale the values of general, discrete and histogram curves so that the largest is 1.0. 
    ''' </summary>
    Private Sub FunctionPoints_Normalize(Optional p_OnlyIfMaxBiggerThanOne As Boolean = False)
        ' Divides every value by the largest one, so 0.2, 0.5 and 0.25 become 0.4, 1 and 0.5. With
        ' p_OnlyIfMaxBiggerThanOne set, only a maximum above 1 is scaled down. A maximum of zero
        ' or less leaves the values alone, which avoids dividing by zero. Cumulative curves keep
        ' their probabilities.
        If m_DataValues Is Nothing Then Exit Sub
        Dim l_SumY As Double
        Dim l_Index As Integer
        Select Case m_View.DialogConfiguration.DistributionFormat
            Case ArtistCurveFormat.Cumul, ArtistCurveFormat.CumulD : Exit Sub
            Case ArtistCurveFormat.General, ArtistCurveFormat.Discrete

                l_SumY = m_DataValues(1, 0)
                For l_Index = 1 To m_View.DialogConfiguration.NumberOfPoints - 1
                    If m_DataValues(1, l_Index) > l_SumY Then l_SumY = m_DataValues(1, l_Index)
                Next
                If l_SumY > 0.0 And (Not p_OnlyIfMaxBiggerThanOne Or l_SumY > 1.0) Then
                    For l_Index = 0 To m_View.DialogConfiguration.NumberOfPoints - 1
                        m_DataValues(1, l_Index) = m_DataValues(1, l_Index) / l_SumY
                    Next
                End If
            Case ArtistCurveFormat.Histogram

                ' Histogram heights live in row 0, so the same scaling runs there.
                l_SumY = m_DataValues(0, 0)
                For l_Index = 1 To m_View.DialogConfiguration.NumberOfPoints - 1
                    If m_DataValues(0, l_Index) > l_SumY Then l_SumY = m_DataValues(0, l_Index)
                Next
                If l_SumY > 0.0 And (Not p_OnlyIfMaxBiggerThanOne Or l_SumY > 1.0) Then
                    For l_Index = 0 To m_View.DialogConfiguration.NumberOfPoints - 1
                        m_DataValues(0, l_Index) = m_DataValues(0, l_Index) / l_SumY
                    Next
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Get the default dialog name from the cell's label or, failing that, from its row or column header.
    ''' </summary>
    Private Function GetAutomaticName(p_Cell As Range, ByRef l_AutomaticName As String, ByRef l_RowHeaderCell As Range, ByRef l_ColHeaderCell As Range) As String
        ' First check to see if there is a defined label
        '------------------------------------------------
        Dtools.RiskFindLabel(p_Cell.Cells(1, 1), l_AutomaticName, l_RowHeaderCell, l_ColHeaderCell)
        ' RiskFindLabel fills the label and both header cells by reference. A row header is used
        ' only when the selection's first area is a single row, and a column header only when it
        ' is a single column; in both cases the header cell must not be empty.
        If l_AutomaticName <> Nothing Then
            Return l_AutomaticName
        ElseIf p_Cell.Areas.Item(1).Rows.Count = 1 AndAlso
                l_RowHeaderCell IsNot Nothing AndAlso Not (XLRange.IsEmpty(l_RowHeaderCell)) Then
            ' There is no real label, so we'll use the headers
            '-------------------------------------------------
            Return l_RowHeaderCell.Value.ToString
        ElseIf p_Cell.Areas.Item(1).Columns.Count = 1 AndAlso
                l_ColHeaderCell IsNot Nothing AndAlso Not (XLRange.IsEmpty(l_ColHeaderCell)) Then
            Return l_ColHeaderCell.Value.ToString
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Hit-tests a pixel position. It reports the mode, the 1-based index, and a looser "close"
    ''' index used for the hover highlight. p_ForRightClick widens histogram bar hits to the whole
    ''' bar body. The return value is whether the resulting mode's numeric value is nonzero, which
    ''' callers read as "something was hit".
    ''' </summary>
    Private Function Selection_Query(X As Single, Y As Single, p_ForRightClick As Boolean, ByRef p_SelectionMode As DistributionArtistDialogConfiguration.SelectionMode, ByRef p_SelectionIndex As Integer, ByRef p_ClosePointSelectionIndex As Integer) As Boolean
        ' Pixel margin for curve boundary lines and for the right-click histogram bar body.
        ' Histogram boundaries and bar tops use 2 pixels instead.
        Dim closestSelectionMargin As Integer = 4

        p_SelectionIndex = 0
        p_SelectionMode = DistributionArtistDialogConfiguration.SelectionMode.None

        Dim dataX As Double = Me.DrawingXtoDataX(X, True)
        Dim dataY As Double = Me.DrawingYToDataY(Y, True)

        ' A position outside the plot area converts to DBL_NO_VALUE and selects nothing.
        If dataX = DBL_NO_VALUE Or dataY = DBL_NO_VALUE Then
            p_SelectionMode = DistributionArtistDialogConfiguration.SelectionMode.None
            Return (CInt(p_SelectionMode) <> 0)
        End If

        Select Case m_View.DialogConfiguration.DistributionFormat
            Case ArtistCurveFormat.Histogram
                ' Both histogram boundary lines use BoundaryLine, with index 1 for the minimum and
                ' 2 for the maximum. The hit margin is 2 px.
                If Math.Abs(X - Me.DataXToDrawingX(m_View.DialogConfiguration.Minimum)) <= 2 Then
                    p_SelectionMode = DistributionArtistDialogConfiguration.SelectionMode.BoundaryLine
                    p_SelectionIndex = 1
                    Return (CInt(p_SelectionMode) <> 0)
                ElseIf Math.Abs(X - Me.DataXToDrawingX(m_View.DialogConfiguration.Maximum)) <= 2 Then
                    p_SelectionMode = DistributionArtistDialogConfiguration.SelectionMode.BoundaryLine
                    p_SelectionIndex = 2
                    Return (CInt(p_SelectionMode) <> 0)
                Else
                    ' Is the cursor over a histogram bar?
                    '------------------------------------
                    p_SelectionIndex = Me.DataXToHistogramBarIndex(dataX)
                    ' The close index is simply the bar whose column contains the cursor; the
                    ' histogram painter adds its own vertical test. A hover or drag grab needs the
                    ' cursor within 2 pixels of the bar's top edge, while a right click accepts
                    ' the whole body, from the top minus the margin down to the baseline plus the
                    ' margin.
                    p_ClosePointSelectionIndex = p_SelectionIndex
                    If p_SelectionIndex <> 0 Then
                        If p_ForRightClick Then
                            If Y > Me.DataYtoDrawingY(m_DataValues(0, p_SelectionIndex - 1)) - closestSelectionMargin And
                                Y < Me.DataYtoDrawingY(0.0) + closestSelectionMargin Then
                                p_SelectionMode = DistributionArtistDialogConfiguration.SelectionMode.HistogramBar
                                Return (CInt(p_SelectionMode) <> 0)
                            End If
                        Else
                            If Math.Abs(Me.DataYtoDrawingY(m_DataValues(0, p_SelectionIndex - 1)) - Y) <= 2 Then
                                p_SelectionMode = DistributionArtistDialogConfiguration.SelectionMode.HistogramBar
                                Return (CInt(p_SelectionMode) <> 0)
                            End If
                        End If
                    End If
                End If

            Case ArtistCurveFormat.General, ArtistCurveFormat.Cumul, ArtistCurveFormat.CumulD

                ' Is the cursor near a data point?
                '---------------------------------
                p_SelectionIndex = GetNerbyItem(X, Y)
                ' The exact hit uses the marker size as its radius, while the close index uses 1.3
                ' times that, so the ring appears slightly before a press would grab the point. A
                ' point hit returns before the boundary tests, so points win over boundary lines.
                p_ClosePointSelectionIndex = GetNerbyItem(X, Y, CInt(m_MarkerDefaultSize * 1.3))
                If p_SelectionIndex <> 0 Then
                    p_SelectionMode = DistributionArtistDialogConfiguration.SelectionMode.CurvePoint
                    Return (CInt(p_SelectionMode) <> 0)
                End If
                ' Is the cursor at the ends of the curve? (boundary line or boundary point)
                '------------------------------------------------------------------------------------
                If Math.Abs(X - Me.DataXToDrawingX(m_View.DialogConfiguration.Minimum)) <= closestSelectionMargin Then
                    ' Near a boundary line: if also near the end dot (Y = 1 for CCDF, 0 otherwise),
                    ' BoundaryPoint, which moves only the bound. Otherwise BoundaryLine, which
                    ' stretches all points with the bound.
                    p_SelectionIndex = 1
                    p_SelectionMode = CInt(IIf(Math.Abs(Y - Me.DataYtoDrawingY(CDbl(IIf(m_View.DialogConfiguration.DistributionFormat = ArtistCurveFormat.CumulD, 1, 0)))) <= closestSelectionMargin,
                                        DistributionArtistDialogConfiguration.SelectionMode.BoundaryPoint, DistributionArtistDialogConfiguration.SelectionMode.BoundaryLine))
                    Return (CInt(p_SelectionMode) <> 0)
                ElseIf Math.Abs(X - Me.DataXToDrawingX(m_View.DialogConfiguration.Maximum)) <= closestSelectionMargin Then
                    ' At the maximum, the end dot sits at Y = 1 for a CDF and at 0 otherwise,
                    ' mirroring the minimum.
                    p_SelectionIndex = 2
                    p_SelectionMode = CInt(IIf(Math.Abs(Y - Me.DataYtoDrawingY(CDbl(IIf(m_View.DialogConfiguration.DistributionFormat = ArtistCurveFormat.Cumul, 1, 0)))) <= closestSelectionMargin,
                                        DistributionArtistDialogConfiguration.SelectionMode.BoundaryPoint, DistributionArtistDialogConfiguration.SelectionMode.BoundaryLine))
                    Return (CInt(p_SelectionMode) <> 0)
                End If

            Case ArtistCurveFormat.Discrete
                ' Is the curve near a data point?
                '--------------------------------
                p_SelectionIndex = GetNerbyItem(X, Y)
                ' A point hit gives DiscreteBarPoint, but a bar-body hit overrides it with
                ' DiscreteBar and that bar's index. When both match, the body takes precedence.
                p_ClosePointSelectionIndex = GetNearbyDiscreteBar(X, Y)
                If p_SelectionIndex <> 0 Then
                    p_SelectionMode = DistributionArtistDialogConfiguration.SelectionMode.DiscreteBarPoint
                End If
                If p_ClosePointSelectionIndex <> 0 Then
                    p_SelectionMode = DistributionArtistDialogConfiguration.SelectionMode.DiscreteBar
                    p_SelectionIndex = p_ClosePointSelectionIndex
                End If
                Return (CInt(p_SelectionMode) <> 0)
        End Select

        Return False
    End Function

    ''' <summary>
    ''' Maps a data X to its 1-based bar, or 0 outside the bounds. For example, 0..10 with 4 bars
    ''' puts X = 6 in bar Int(6 / 2.5) + 1 = 3. X exactly at the maximum is forced to the last bar,
    ''' because the formula would give N + 1.
    ''' </summary>
    Private Function DataXToHistogramBarIndex(dataX As Double) As Integer
        If dataX < m_View.DialogConfiguration.Minimum Or dataX > m_View.DialogConfiguration.Maximum Then
            Return 0
        ElseIf dataX = m_View.DialogConfiguration.Minimum Then
            Return 1
        ElseIf dataX = m_View.DialogConfiguration.Maximum Then
            Return m_View.DialogConfiguration.NumberOfPoints
        End If
        Return CInt(Int((dataX - m_View.DialogConfiguration.Minimum) / ((m_View.DialogConfiguration.Maximum - m_View.DialogConfiguration.Minimum) / m_View.DialogConfiguration.NumberOfPoints))) + 1
    End Function

    ''' <summary>
    ''' Returns the 1-based index of the nearest point strictly within distance pixels of (x, y), or
    ''' 0 if there is none. Ties keep the earlier index. Histograms have no points to hit here.
    ''' </summary>
    Private Function GetNerbyItem(x As Single, y As Single, distance As Single) As Integer

        Dim closestIndex As Integer = 0
        Dim pData(,) As Double = Nothing

        Dim closestDistance As Double = Double.MaxValue
        If m_View.DialogConfiguration.DistributionFormat = ArtistCurveFormat.Histogram Then
            Return 0
        End If

        ' The drawing array excludes the end points, so indices 1..N line up with point numbers.
        For index As Integer = 1 To DrawingPane_GetDrawingPoints(pData, False)
            Dim dist As Double = Math.Pow(pData(0, index) - x, 2) + Math.Pow(pData(1, index) - y, 2)
            If (Math.Sqrt(dist) < distance) AndAlso (Math.Sqrt(dist) < closestDistance) Then
                closestIndex = index
                closestDistance = Math.Sqrt(dist)
            End If
        Next index
        Return closestIndex
    End Function

    Private Function GetNerbyItem(x As Single, y As Single) As Integer
        Return GetNerbyItem(x, y, m_MarkerDefaultSize)
    End Function

    ''' <summary>
    ''' Returns the index of the point nearby the discrete distribution bar with the cursor.
    ''' </summary>
    Private Function GetNearbyDiscreteBar(x As Single, y As Single) As Integer
        ' A bar matches when the cursor is within the marker size either side of the point's pixel
        ' X and at or below the bar's top, since pixel Y grows downward. The first match in index
        ' order wins.
        Dim index As Integer

        Dim closestIndex As Integer = 0
        Dim pData(,) As Double = Nothing

        If m_View.DialogConfiguration.DistributionFormat = ArtistCurveFormat.Histogram Then
            Return 0
        End If

        Dim l_PointCount As Integer = DrawingPane_GetDrawingPoints(pData, False)

        For index = 1 To l_PointCount
            If (x >= pData(0, index) - m_MarkerDefaultSize) And (x <= pData(0, index) + m_MarkerDefaultSize) _
                And (y >= pData(1, index)) Then

                closestIndex = index
                Exit For
            End If
        Next index
        Return closestIndex
    End Function

    ''' <summary>
    ''' Stores the hit-test result as the live selection. The view's SelectionMode property is
    ''' passed ByRef, and Visual Basic handles that by copying the result back into the property
    ''' after the call.
    ''' </summary>
    Private Function Selection_Set(x As Single, y As Single,
                                    p_ForRightClick As Boolean, p_UpdateWindowIfNecessary As Boolean) As Boolean
        Dim l_OldSMode As DistributionArtistDialogConfiguration.SelectionMode = m_View.SelectionMode
        Dim l_OldSIndex As Integer = m_SelectionIndex
        Selection_Query(x, y, p_ForRightClick, m_View.SelectionMode, m_SelectionIndex, m_PotentialSelectionIndex)
        If (m_SelectionIndex <> l_OldSIndex) Or (m_View.SelectionMode <> l_OldSMode) And p_UpdateWindowIfNecessary Then
            Me.UpdateWindow()
        End If
        Return (CInt(m_View.SelectionMode) <> 0)
    End Function

#Region "CDF_Cache"

    ''' <summary>
    ''' Clear the cached CDF data values
    ''' </summary>
    Private Sub CDFCache_Clear()
        ' Marks the cache empty; the next format change caches the current curve again.
        m_CDFCacheAvailable = False
        m_CDFCacheFormat = ArtistCurveFormat.General
        m_CDFCacheNumPoints = 0
        m_CDFCacheData = Nothing
        m_CDFCacheMinimum = 0.0
        m_CDFCacheMaximum = 0.0
    End Sub

#End Region

    ''' <summary>
    ''' Create the string for x value I.e. in Date format
    ''' </summary>
    Private Function XDisplayText(p_XValue As Double) As String
        ' In date mode, X values are date serials and are shown as Date strings in the current
        ' culture.
        Dim l_XValue As String = CStr(p_XValue)
        If m_View.DialogConfiguration.DateMode Then l_XValue = CStr(Date.FromOADate(p_XValue))
        Return l_XValue
    End Function

    ''' <summary>
    ''' Check that the minimum and the minimum plus 1/p_RequiredDivisivility of the range
    ''' still display differently.
    ''' </summary>
    Private Function ValidateMinMaxRange(p_Minimum As Double, p_Maximum As Double, p_RequiredDivisivility As Long) As Boolean
        ' A range is usable only if the minimum is below the maximum and the minimum's string form
        ' differs from that of minimum + span / n. For example, 5 and 6 with n = 1000 give "5" and
        ' "5.001", which differ, so the range is valid. A nonpositive n skips the second test.
        If p_Minimum >= p_Maximum Then
            Return False
        ElseIf p_RequiredDivisivility > 0 Then
            Return (CStr(p_Minimum).CompareTo(CStr(p_Minimum + (p_Maximum - p_Minimum) / p_RequiredDivisivility)) <> 0)
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Enforce vertical monotonicity at specified point. Moving one value 'down' in a curve 
    ''' will effectively move all values past it down as necessary to avoid decreases.
    ''' </summary>
    Private Sub EnforceMonotonicity(p_ReferencePoint As Integer)
        ' The reference index is 1-based. For a CDF, earlier points above the reference drop to it
        ' and later points below it rise to it. For example, with 0.2, 0.5 and 0.6, raising point
        ' 2 to 0.7 lifts point 3 to 0.7. A CCDF applies the mirror rule, and other formats are
        ' unchanged.
        Dim l_Reference As Double = m_DataValues(1, p_ReferencePoint - 1)
        If m_View.DialogConfiguration.DistributionFormat = ArtistCurveFormat.Cumul Then
            For index As Integer = 1 To p_ReferencePoint - 1
                If m_DataValues(1, index - 1) > l_Reference Then m_DataValues(1, index - 1) = l_Reference
            Next index
            For index As Integer = p_ReferencePoint + 1 To m_View.DialogConfiguration.NumberOfPoints
                If m_DataValues(1, index - 1) < l_Reference Then m_DataValues(1, index - 1) = l_Reference
            Next index
        ElseIf m_View.DialogConfiguration.DistributionFormat = ArtistCurveFormat.CumulD Then
            For index As Integer = 1 To p_ReferencePoint - 1
                If m_DataValues(1, index - 1) < l_Reference Then m_DataValues(1, index - 1) = l_Reference
            Next index
            For index As Integer = p_ReferencePoint + 1 To m_View.DialogConfiguration.NumberOfPoints
                If m_DataValues(1, index - 1) > l_Reference Then m_DataValues(1, index - 1) = l_Reference
            Next index
        End If
    End Sub

    Private Sub Selection_Clear(p_UpdateWindowIfNecessary As Boolean)
        ' Clears the selection, and repaints only when something was selected and the caller
        ' allows it.
        Dim l_OldSMode As DistributionArtistDialogConfiguration.SelectionMode = m_View.SelectionMode
        m_View.SelectionMode = DistributionArtistDialogConfiguration.SelectionMode.None
        m_SelectionIndex = 0
        If CInt(l_OldSMode) <> 0 And p_UpdateWindowIfNecessary Then
            Me.UpdateWindow()
        End If
    End Sub

    ''' <summary>
    ''' Insert a new data point of value p_DataX, p_DataY before the first point with a 
    ''' larger X value, or at the end.
    ''' </summary>
    Private Sub AddDataPoint(p_DataX As Double, p_DataY As Double)
        ' Insertion keeps X ascending. Any add discards the drag undo snapshot and the format
        ' cache, since both describe the old point set.
        If m_View.DialogConfiguration.NumberOfPoints >= MAX_NUM_ARTIST_POINTS Then
            Exit Sub ' Not allowed to add point
        End If
        Me.DragOperation_ClearUndo()
        Me.CDFCache_Clear()
        Dim l_ToIndex As Integer
        ' The first point with a larger X marks the slot. If none is found, the loop leaves
        ' l_ToIndex at N + 1 and the point is appended. For example, with X values 1, 3 and 5, a
        ' new 4 lands in slot 3 and 5 shifts to slot 4.
        For l_ToIndex = 1 To m_View.DialogConfiguration.NumberOfPoints
            If m_DataValues(0, l_ToIndex - 1) > p_DataX Then
                Exit For
            End If
        Next
        m_View.DialogConfiguration.NumberOfPoints = m_View.DialogConfiguration.NumberOfPoints + 1
        ' ReDim Preserve may only change the last dimension, which is why points run along the
        ' second subscript.
        ReDim Preserve m_DataValues(UBound(m_DataValues, 1), m_View.DialogConfiguration.NumberOfPoints + 2)
        For FromIndex As Integer = m_View.DialogConfiguration.NumberOfPoints To l_ToIndex + 1 Step -1
            m_DataValues(0, FromIndex - 1) = m_DataValues(0, FromIndex - 2)
            m_DataValues(1, FromIndex - 1) = m_DataValues(1, FromIndex - 2)
        Next
        m_DataValues(0, l_ToIndex - 1) = p_DataX
        m_DataValues(1, l_ToIndex - 1) = p_DataY
        ' The inserted point is treated like a dragged one, so a CDF or CCDF stays monotone around
        ' it.
        Me.EnforceMonotonicity(l_ToIndex)
        Me.UpdateWindow()
    End Sub

    ''' <summary>
    ''' Shift the data values after index PointToRemove down by one, removing that point.
    ''' </summary>
    Private Sub RemoveDataPoint(p_PointToRemove As Integer)
        ' Out-of-range indices are ignored, and the last remaining point is never removed. Removal
        ' also discards the undo snapshot and the format cache.
        If p_PointToRemove < 1 Or p_PointToRemove > m_View.DialogConfiguration.NumberOfPoints Then Exit Sub
        If m_View.DialogConfiguration.NumberOfPoints <= 1 Then Exit Sub
        Me.DragOperation_ClearUndo()
        Me.CDFCache_Clear()
        For index As Integer = p_PointToRemove + 1 To m_View.DialogConfiguration.NumberOfPoints
            m_DataValues(0, index - 2) = m_DataValues(0, index - 1)
            m_DataValues(1, index - 2) = m_DataValues(1, index - 1)
        Next
        m_View.DialogConfiguration.NumberOfPoints = m_View.DialogConfiguration.NumberOfPoints - 1
        ReDim Preserve m_DataValues(UBound(m_DataValues, 1), m_View.DialogConfiguration.NumberOfPoints)
        Me.Selection_Clear(False)
        Me.UpdateWindow()
    End Sub

    ''' <summary>
    ''' Add a bar at p_InsertionPosition
    ''' </summary>
    Private Sub InsertHistogramBar(p_InsertionPosition As Integer)
        ' The new bar duplicates the one at p_InsertionPosition: heights a, b, c with position 2
        ' become a, b, b, c. Because bar width is the span divided by the count, all bars become
        ' narrower.
        If p_InsertionPosition < 1 Or p_InsertionPosition > m_View.DialogConfiguration.NumberOfPoints Then Exit Sub
        If m_View.DialogConfiguration.NumberOfPoints >= MAX_NUM_ARTIST_POINTS Then Exit Sub
        Me.DragOperation_ClearUndo()
        Me.CDFCache_Clear()
        m_View.DialogConfiguration.NumberOfPoints = m_View.DialogConfiguration.NumberOfPoints + 1
        ReDim Preserve m_DataValues(UBound(m_DataValues, 1), m_View.DialogConfiguration.NumberOfPoints)
        For index As Integer = m_View.DialogConfiguration.NumberOfPoints - 1 To p_InsertionPosition Step -1
            m_DataValues(0, index) = m_DataValues(0, index - 1)
        Next
        Me.Selection_Clear(False)
        Me.UpdateWindow()
    End Sub

    ''' <summary>
    ''' Remove Percentage Bar p_BarToRemove
    ''' </summary>
    Private Sub RemoveHistogramBar(p_BarToRemove As Integer)
        ' Removing a bar shifts the later heights down, and the remaining bars widen to cover the
        ' same bounds. The last bar cannot be removed.
        If p_BarToRemove < 1 Or p_BarToRemove > m_View.DialogConfiguration.NumberOfPoints Then Exit Sub
        If m_View.DialogConfiguration.NumberOfPoints <= 1 Then Exit Sub

        Me.DragOperation_ClearUndo()
        Me.CDFCache_Clear()
        For index As Integer = p_BarToRemove + 1 To m_View.DialogConfiguration.NumberOfPoints
            m_DataValues(0, index - 2) = m_DataValues(0, index - 1)
        Next
        m_View.DialogConfiguration.NumberOfPoints = m_View.DialogConfiguration.NumberOfPoints - 1
        ReDim Preserve m_DataValues(UBound(m_DataValues, 1), m_View.DialogConfiguration.NumberOfPoints)
        Me.Selection_Clear(False)
        Me.UpdateWindow()
    End Sub

    ''' <summary>
    ''' Copy data to the clipboard.  Histograms copy the bar bounds and heights, curves copy
    ''' x,p pairs including the end points, discrete distributions copy x,p pairs.
    ''' </summary>
    Private Sub CopyData()
        Dim l_ClipText As String = Nothing
        Dim l_MinX, l_MaxX As Double

        ' The clipboard text is tab-separated rows. Heights and probabilities are rounded to 3
        ' decimals, and X values use their default text. For example, histogram bar 1 over 0..2.5
        ' with height 0.4 gives the row 0, 2.5, 0.4 separated by tabs.
        If m_View.InteractionState = DistributionArtistDialogConfiguration.InteractionState.CompletedDrawing Then
            System.Windows.Forms.Clipboard.Clear()
            Select Case m_View.DialogConfiguration.DistributionFormat
                Case ArtistCurveFormat.Histogram
                    For index As Integer = 1 To m_View.DialogConfiguration.NumberOfPoints
                        Me.GetHistogramBarBounds(index, l_MinX, l_MaxX)
                        If index <> 1 Then l_ClipText += vbNewLine
                        l_ClipText += l_MinX & vbTab & l_MaxX & vbTab & Math.Round(m_DataValues(0, index - 1), 3)
                    Next
                Case ArtistCurveFormat.General, ArtistCurveFormat.Cumul, ArtistCurveFormat.CumulD
                    ' Curves add the bounds as first and last rows with their fixed probabilities:
                    ' the minimum at 1 for a CCDF and 0 otherwise, the maximum at 1 for a CDF and
                    ' 0 otherwise.
                    l_ClipText = m_View.DialogConfiguration.Minimum & vbTab & CStr(IIf(m_View.DialogConfiguration.DistributionFormat = ArtistCurveFormat.CumulD, 1, 0))
                    For index As Integer = 1 To m_View.DialogConfiguration.NumberOfPoints
                        l_ClipText += vbNewLine
                        l_ClipText += m_DataValues(0, index - 1) & vbTab & Math.Round(m_DataValues(1, index - 1), 3)
                    Next
                    l_ClipText += vbNewLine
                    l_ClipText += m_View.DialogConfiguration.Maximum & vbTab & CStr(IIf(m_View.DialogConfiguration.DistributionFormat = ArtistCurveFormat.Cumul, 1, 0))
                Case ArtistCurveFormat.Discrete
                    For index As Integer = 1 To m_View.DialogConfiguration.NumberOfPoints
                        If index <> 1 Then l_ClipText += vbNewLine
                        l_ClipText += m_DataValues(0, index - 1) & vbTab & Math.Round(m_DataValues(1, index - 1), 3)
                    Next
                Case Else
                    Throw New PalException("Distribution Artist unexpected DistributionFormat enum at CopyData")
            End Select
            System.Windows.Forms.Clipboard.SetText(l_ClipText, System.Windows.Forms.TextDataFormat.Text)
        End If
    End Sub

    Private Sub DrawingOperation_Start(vbX As Integer, vbY As Integer)
        ' A stroke can only start inside the plot area.
        If vbX < m_PlotAreaRectangle.Left Or vbX > m_PlotAreaRectangle.Left + m_PlotAreaRectangle.Width Then Exit Sub
        If vbY < m_PlotAreaRectangle.Top Or vbY > m_PlotAreaRectangle.Top + m_PlotAreaRectangle.Height Then Exit Sub

        m_DrawingArraySize = m_PlotAreaRectangle.Width
        ' The buffer holds one slot per pixel column plus two, all starting as DBL_NO_VALUE, so
        ' unfilled columns are skipped when painting.
        m_DrawingData = Array.CreateInstance(GetType(Double), m_DrawingArraySize + 2)
        For index As Integer = m_DrawingData.GetLowerBound(0) To m_DrawingData.GetUpperBound(0)
            m_DrawingData.SetValue(DBL_NO_VALUE, index)
        Next
        ' The boundary columns come from the bound pixels. For example, with the plot left at 50
        ' and the minimum at pixel 70, m_DrawingMinIndex is 21.
        m_DrawingMinIndex = CInt(Me.DataXToDrawingX(m_View.DialogConfiguration.Minimum) - m_PlotAreaRectangle.Left + 1)
        m_DrawingMaxIndex = CInt(Me.DataXToDrawingX(m_View.DialogConfiguration.Maximum) - m_PlotAreaRectangle.Left + 1)
        If m_DrawingMaxIndex = m_DrawingArraySize Then m_DrawingMaxIndex = m_DrawingArraySize

        ' The stroke is anchored at the minimum column, whatever X was clicked.
        m_CurrentDrawingPosition = m_DrawingMinIndex
        m_View.InteractionState = DistributionArtistDialogConfiguration.InteractionState.DrawingInProgress
        Me.CDFCache_Clear()

        ' The anchor is a pixel Y at the minimum column: the bottom (probability 0) for General,
        ' CDF and histogram, the top (probability 1) for a CCDF, and the click height for
        ' Discrete. DoDrawingStep then interpolates from the anchor to the click.
        Select Case m_View.DialogConfiguration.DistributionFormat
            Case ArtistCurveFormat.General : m_DrawingData.SetValue(m_PlotAreaRectangle.Top + m_PlotAreaRectangle.Height, m_CurrentDrawingPosition)
            Case ArtistCurveFormat.Cumul : m_DrawingData.SetValue(m_PlotAreaRectangle.Top + m_PlotAreaRectangle.Height, m_CurrentDrawingPosition)
            Case ArtistCurveFormat.CumulD : m_DrawingData.SetValue(m_PlotAreaRectangle.Top, m_CurrentDrawingPosition)
            Case ArtistCurveFormat.Histogram : m_DrawingData.SetValue(m_PlotAreaRectangle.Top + m_PlotAreaRectangle.Height, m_CurrentDrawingPosition)
            Case ArtistCurveFormat.Discrete : m_DrawingData.SetValue(vbY, m_CurrentDrawingPosition)
        End Select

        Me.DoDrawingStep(vbX, vbY)
    End Sub

    Private Sub DrawingOperation_Move(vbX As Integer, vbY As Integer)
        Me.DoDrawingStep(vbX, vbY)
        Me.DrawingPane_Paint()
    End Sub

    ''' <summary>
    ''' Static inBusy blocks reentry while a paint is running. The Finally resets it on every exit,
    ''' including the early Exit Sub for a zero-size pane.
    ''' </summary>
    Private Sub DrawingPane_Paint()
        Static inBusy As Boolean
        If inBusy Then Exit Sub

        inBusy = True
        Try
            If m_View.GraphBox_Width <= 0 Or m_View.GraphBox_Height <= 0 Then Exit Sub
            ' Each paint rebuilds the axis bitmap first, so the conversions use the current
            ' rectangle and range and earlier overlays are discarded.
            Me.GetBackgroundImage(m_View.GraphBox_Width, m_View.GraphBox_Height)

            Select Case m_View.InteractionState
                Case DistributionArtistDialogConfiguration.InteractionState.CompletedDrawing, DistributionArtistDialogConfiguration.InteractionState.DragInProgress
                    Select Case m_View.DialogConfiguration.DistributionFormat
                        Case ArtistCurveFormat.General, ArtistCurveFormat.Cumul, ArtistCurveFormat.CumulD
                            Me.DrawingPane_PaintXYCurve()
                        Case ArtistCurveFormat.Histogram
                            Me.DrawingPane_PaintHistogram()
                        Case ArtistCurveFormat.Discrete
                            Me.DrawingPane_PaintDiscrete()
                        Case Else
                            Throw New PalException("Distribution artist unexpected InteractionState enum at DrawingPane_Paint")
                    End Select
                Case DistributionArtistDialogConfiguration.InteractionState.DrawingInProgress, DistributionArtistDialogConfiguration.InteractionState.BlankDrawing
                    Me.DrawingPane_PaintDrawingInProgress()
                Case Else
                    Throw New PalException("Distribution artist unexpected InteractionState enum at DrawingPane_Paint")
            End Select
            'Paint the boundary lines into the background image
            If m_View.DialogConfiguration.DistributionFormat <> ArtistCurveFormat.Discrete Then _
                Me.DrawingPane_PaintBoundaryLines()

            'Paint tooltips directly on the window
            If m_View.InteractionState = DistributionArtistDialogConfiguration.InteractionState.DragInProgress Then
                If Not String.IsNullOrEmpty(m_DragTooltipText) Then _
                    Me.DrawingPane_PaintTooltipText(m_DragTooltipText, m_DragTooltipX, m_DragTooltipY)
            End If
        Finally
            inBusy = False
        End Try
    End Sub

    Private Sub DrawingPane_PaintTooltipText(p_TooltipText As String,
                                                p_XPosition As Double, p_YPosition As Double)

        ' The tooltip sits 10 pixels right of and below the given point, on a pale box padded by 5
        ' pixels.
        Dim l_XPosition As Double = p_XPosition + 10
        Dim l_YPosition As Double = p_YPosition + 10
        Dim l_Font As New Drawing.Font(New Drawing.FontFamily("Segoe UI"), 9 * 1.0F)

        Using l_Graphic As Drawing.Graphics = Drawing.Graphics.FromImage(m_View.BackgroundGraph)
            l_Graphic.SmoothingMode = Drawing.Drawing2D.SmoothingMode.AntiAlias

            Dim l_TooltipTextSize As System.Drawing.SizeF = l_Graphic.MeasureString(p_TooltipText, l_Font)
            Dim l_Width As Double = l_TooltipTextSize.Width
            Dim l_Height As Double = l_TooltipTextSize.Height

            'Draw back-shadow for the text field based on the size of the elements.
            Using l_GraphicsPath As Drawing.Drawing2D.GraphicsPath _
                    = New Drawing.Drawing2D.GraphicsPath

                l_GraphicsPath.AddRectangle(New Drawing.RectangleF(Convert.ToSingle(l_XPosition - 5), Convert.ToSingle(l_YPosition - 5), Convert.ToSingle(l_Width + 5), Convert.ToSingle(l_Height + 5)))
                l_Graphic.FillPath(New SolidBrush(Drawing.Color.FromArgb(255, 255, 225)), l_GraphicsPath)
                l_Graphic.DrawPath(New Drawing.Pen(Drawing.Color.Black), l_GraphicsPath)
            End Using
            l_Graphic.DrawString(p_TooltipText, l_Font, New SolidBrush(Drawing.Color.Black), New Drawing.PointF(Convert.ToSingle(l_XPosition), Convert.ToSingle(l_YPosition)))
        End Using
    End Sub

    Private Sub DrawingPane_PaintXYCurve()
        Dim pData(,) As Double = Nothing
        Dim l_NumPoints As Integer
        Dim l_Color As Color = Color.Blue

        ' The end points are included, so lines run from the minimum end dot through every point
        ' to the maximum end dot. Markers are drawn only at interior indices 1..N; the ends are
        ' left to DrawingPane_PaintBoundaryLines.
        l_NumPoints = DrawingPane_GetDrawingPoints(pData, True)

        Using l_Graphic As Drawing.Graphics = Drawing.Graphics.FromImage(m_BackgroundImage)
            Using l_Pen As New Drawing.Pen(Drawing.Color.Black)

                l_Graphic.SmoothingMode = Drawing.Drawing2D.SmoothingMode.AntiAlias
                l_Pen.Width = 2
                For index As Integer = 1 To l_NumPoints - 1
                    l_Graphic.DrawLine(l_Pen, Convert.ToSingle(pData(0, index - 1)), Convert.ToSingle(pData(1, index - 1)), Convert.ToSingle(pData(0, index)), Convert.ToSingle(pData(1, index)))
                Next
                l_Pen.Width = 1

                Using l_BrushSelected As New SolidBrush(Color.Blue)
                    For index As Integer = 1 To l_NumPoints - 2
                        Using l_GPth As New Drawing.Drawing2D.GraphicsPath
                            ' The selected point uses the selection colour. With no selection, the
                            ' hovered point gets a selection-coloured ring instead.
                            If m_View.SelectionMode = DistributionArtistDialogConfiguration.SelectionMode.CurvePoint And m_SelectionIndex = index Then
                                l_Color = m_SelectionColor
                            Else
                                l_Color = Color.Blue
                            End If
                            l_BrushSelected.Color = l_Color

                            l_GPth.AddEllipse(Convert.ToSingle(pData(0, index) - m_MarkerDefaultSize / 2), Convert.ToSingle(pData(1, index) - m_MarkerDefaultSize / 2), m_MarkerDefaultSize, m_MarkerDefaultSize)
                            l_Graphic.FillPath(l_BrushSelected, l_GPth)

                            If m_PotentialSelectionIndex = index And m_View.SelectionMode = DistributionArtistDialogConfiguration.SelectionMode.None Then
                                Dim l_SelectionPen As New Pen(m_SelectionColor) With {.Width = 2}
                                l_Graphic.DrawPath(l_SelectionPen, l_GPth)
                            End If
                        End Using
                    Next index
                End Using
            End Using
        End Using
    End Sub

    Private Sub DrawingPane_PaintDiscrete()
        Dim pData(,) As Double = Nothing
        Dim l_Index As Integer
        Dim l_Color As Color = Color.Blue

        ' Drawing form is :
        ' P[0,XNUM]: x coordinates
        ' P[1,XNUM]: y coordinates
        '
        ' Initialize drawing operation values
        '------------------------------------
        DrawingPane_GetDrawingPoints(pData, False)

        ' Each bar is a rectangle one marker wide whose right edge is at the point's pixel X. It
        ' runs from the point's height down to the Y = 0 baseline.
        Dim dataYOfX0 As Double = Me.DataYtoDrawingY(0.0)
        Using l_Graphic As Drawing.Graphics = Drawing.Graphics.FromImage(m_BackgroundImage)

            'Fill each discrete distribution bar with the appropriate color.
            Using l_BrushSelected As New SolidBrush(Color.Blue)
                l_Graphic.SmoothingMode = Drawing.Drawing2D.SmoothingMode.AntiAlias

                For l_Index = 1 To m_View.DialogConfiguration.NumberOfPoints
                    Dim x As Double = pData(0, l_Index)
                    Dim y As Double = pData(1, l_Index)
                    If m_View.SelectionMode = DistributionArtistDialogConfiguration.SelectionMode.DiscreteBarPoint And l_Index = m_SelectionIndex Then
                        l_Color = m_SelectionColor
                    Else
                        l_Color = Color.Blue
                    End If
                    l_BrushSelected.Color = l_Color

                    Using l_GPth As New Drawing.Drawing2D.GraphicsPath
                        Dim l_Rectangle As New RectangleF(Convert.ToSingle(x - m_MarkerDefaultSize), Convert.ToSingle(y), m_MarkerDefaultSize, Convert.ToSingle(dataYOfX0 - y))
                        l_GPth.AddRectangle(l_Rectangle)

                        ' Highlight the bar under the cursor.
                        Dim l_SelectionSafetyMargin As Integer = CInt(m_MarkerDefaultSize * 1.2)
                        ' The hover gradient applies only when nothing is selected and the cursor
                        ' is within 1.2 marker sizes of the point horizontally, and between just
                        ' above the bar top and just below the baseline.
                        If m_View.SelectionMode = DistributionArtistDialogConfiguration.SelectionMode.None And
                            m_CursorX >= x - l_SelectionSafetyMargin And m_CursorX <= x + l_SelectionSafetyMargin And
                            m_CursorY >= y - l_SelectionSafetyMargin And m_CursorY <= dataYOfX0 + l_SelectionSafetyMargin Then

                            Dim l_Brush As New LinearGradientBrush(l_Rectangle, m_SelectionColor, Color.Blue, LinearGradientMode.Vertical)
                            l_Graphic.FillPath(l_Brush, l_GPth)
                        Else
                            l_Graphic.FillPath(l_BrushSelected, l_GPth)
                        End If
                        l_Graphic.DrawRectangle(New Pen(Drawing.Color.Black), Convert.ToSingle(x - m_MarkerDefaultSize), Convert.ToSingle(y), m_MarkerDefaultSize, Convert.ToSingle(dataYOfX0 - y))
                    End Using
                Next l_Index
            End Using

        End Using

    End Sub

    Private Sub DrawingPane_PaintHistogram()
        Dim x0, x1 As Double
        Dim barX1, barX2, barY0, barY1 As Integer
        Dim l_Text As String
        ' Initialize drawing operation values
        '------------------------------------
        Dim l_Color As Color = Color.Blue
        Dim l_StringFont As FontFamily
        Dim l_FontSize As Single = 9
        Dim l_StringFormat As StringFormat = StringFormat.GenericDefault
        Dim l_ForeColor As Color = Color.White

        l_StringFont = New FontFamily("Segoe UI")
        Dim l_FontHeight As Drawing.Font = New Drawing.Font(l_StringFont, l_FontSize)
        Using l_Graphic As Drawing.Graphics = Drawing.Graphics.FromImage(m_BackgroundImage)
            Using l_Pen As New Drawing.Pen(Drawing.Color.Black)
                Using l_BrushSelected As New SolidBrush(Color.Blue)
                    l_Graphic.SmoothingMode = Drawing.Drawing2D.SmoothingMode.AntiAlias
                    ' Draw each histogram bar
                    '----------------------------------------------------------------
                    For l_BarIndex As Integer = 1 To m_View.DialogConfiguration.NumberOfPoints
                        Using l_GPth As New Drawing.Drawing2D.GraphicsPath()
                            ' Bars span their data bounds horizontally and run from the plot
                            ' bottom up to their height's pixel Y.
                            Me.GetHistogramBarBounds(l_BarIndex, x0, x1)
                            barX1 = CInt(Me.DataXToDrawingX(x0))
                            barX2 = CInt(Me.DataXToDrawingX(x1))
                            barY0 = m_PlotAreaRectangle.Top + m_PlotAreaRectangle.Height
                            barY1 = CInt(Me.DataYtoDrawingY(CDbl(m_DataValues(0, l_BarIndex - 1))))

                            If m_View.SelectionMode = DistributionArtistDialogConfiguration.SelectionMode.HistogramBar And m_SelectionIndex = l_BarIndex Then
                                l_Color = m_SelectionColor
                            Else
                                l_Color = Color.Blue
                            End If
                            l_BrushSelected.Color = l_Color

                            Dim l_Rectangle As New RectangleF(Convert.ToSingle(barX1), Convert.ToSingle(barY1), Convert.ToSingle(barX2 - barX1), Convert.ToSingle(barY0 - barY1))

                            l_GPth.AddRectangle(l_Rectangle)

                            ' The hovered bar gets a gradient only when nothing is selected, the
                            ' bar has a nonzero height, and the cursor is vertically within the
                            ' bar.
                            If m_PotentialSelectionIndex <> 0 And l_BarIndex = m_PotentialSelectionIndex And m_View.SelectionMode = DistributionArtistDialogConfiguration.SelectionMode.None _
                                And (barY0 - barY1) > 0 And m_CursorY >= barY1 And m_CursorY <= barY0 Then

                                Dim l_BrushLienarGradient As New System.Drawing.Drawing2D.LinearGradientBrush(l_Rectangle, m_SelectionColor, Drawing.Color.Blue, LinearGradientMode.Vertical)
                                l_Graphic.FillPath(l_BrushLienarGradient, l_GPth)
                            Else
                                l_Graphic.FillPath(l_BrushSelected, l_GPth)
                            End If

                            l_Graphic.DrawRectangle(New Pen(New SolidBrush(Drawing.Color.Black), 2), Convert.ToSingle(barX1), Convert.ToSingle(barY1), CSng(barX2 - barX1), CSng(barY0 - barY1))

                            ' Display the bar's percentage inside the bar, or above it if it 
                            ' does not fit, as long as it is not wider than the bar.
                            '------------------------------------------------------------
                            l_Text = (m_DataValues(0, l_BarIndex - 1) * 100).ToString("#0.00")
                            ' Heights are shown as percentages, so 0.4235 formats as 42.35. The
                            ' label is drawn only if it is narrower than the bar. It goes 5 pixels
                            ' inside the top if it fits the bar's height, and just above the bar
                            ' otherwise, in a colour that contrasts with the bar.
                            Dim l_StringSize As SizeF = l_Graphic.MeasureString(l_Text, l_FontHeight)
                            Dim l_StringUpperLeft As New PointF(Convert.ToSingle((barX2 + barX1 - l_StringSize.Width) / 2), Convert.ToSingle(barY1 - l_StringSize.Height))
                            If l_StringSize.Width < barX2 - barX1 Then
                                l_ForeColor = ColorUtil.TextConstrastColor(l_Color)
                                If l_StringSize.Height < barY0 - barY1 Then
                                    l_StringUpperLeft.Y = barY1 + 5
                                Else
                                    l_StringUpperLeft.Y = barY1 - l_StringSize.Height
                                End If
                                l_Graphic.DrawString(l_Text, l_FontHeight, New SolidBrush(l_ForeColor),
                                                        l_StringUpperLeft)
                                ' While a bar is selected, its fitted label already shows the
                                ' value, so the drag tooltip is cleared.
                                If m_View.SelectionMode = DistributionArtistDialogConfiguration.SelectionMode.HistogramBar Then
                                    m_DragTooltipText = Nothing
                                End If
                            End If
                        End Using

                    Next l_BarIndex

                End Using
            End Using
        End Using

    End Sub

    ''' <summary>
    ''' Convert the existing points to drawing coordinates using the plot area rectangle and
    ''' the graph's X range.
    ''' </summary>
    Private Function DrawingPane_GetDrawingPoints(ByRef p_DrawingPoints(,) As Double, p_IncludeMinAndMaxPoints As Boolean) As Integer
        ' Returns pixel coordinates, with X in row 0 and Y in row 1, and puts the points at
        ' indices 1..N. With end points, index 0 holds the minimum and N + 1 the maximum, at the
        ' bound probabilities, and the return value is N + 2. Without them, index 0 is left unset
        ' and the return value is N.
        Dim l_PointCount As Integer
        If p_IncludeMinAndMaxPoints = True Then
            l_PointCount = m_View.DialogConfiguration.NumberOfPoints + 2
            ReDim p_DrawingPoints(1, l_PointCount - 1)
            p_DrawingPoints(0, 0) = Me.DataXToDrawingX(m_View.DialogConfiguration.Minimum)
            p_DrawingPoints(1, 0) = Me.DataYtoDrawingY(If(m_View.DialogConfiguration.DistributionFormat = ArtistCurveFormat.CumulD, 1, 0))
            p_DrawingPoints(0, l_PointCount - 1) = Me.DataXToDrawingX(m_View.DialogConfiguration.Maximum)
            p_DrawingPoints(1, l_PointCount - 1) = Me.DataYtoDrawingY(If(m_View.DialogConfiguration.DistributionFormat = ArtistCurveFormat.Cumul, 1, 0))
        Else
            l_PointCount = m_View.DialogConfiguration.NumberOfPoints
            ReDim p_DrawingPoints(1, l_PointCount)
        End If
        For index As Integer = 1 To m_View.DialogConfiguration.NumberOfPoints
            p_DrawingPoints(0, index) = Me.DataXToDrawingX(m_DataValues(0, index - 1))
            p_DrawingPoints(1, index) = Me.DataYtoDrawingY(m_DataValues(1, index - 1))
        Next index
        Return l_PointCount
    End Function

    ''' <summary>
    ''' Shows the bounds at the Y = 0 baseline with dots and dashed lines. It then draws the stroke
    ''' so far as segments between adjacent buffer slots up to the current column, skipping any pair
    ''' where either slot is empty. Slot i is drawn at pixel X plot left + i.
    ''' </summary>
    Private Sub DrawingPane_PaintDrawingInProgress()
        ' Black background for min and max points
        '----------------------------------------
        Dim l_Min As Double = m_View.DialogConfiguration.Minimum
        Dim l_Max As Double = m_View.DialogConfiguration.Maximum

        '
        ' Initialize drawing operation values
        '------------------------------------
        Using l_Graphic As Drawing.Graphics = Drawing.Graphics.FromImage(m_BackgroundImage)

            l_Graphic.FillEllipse(New SolidBrush(Color.Black), New RectangleF(Convert.ToSingle(Me.DataXToDrawingX(l_Min) - 3.5), Convert.ToSingle(Me.DataYtoDrawingY(0.0) - 3), 7, 7))
            l_Graphic.FillEllipse(New SolidBrush(Color.Black), New RectangleF(Convert.ToSingle(Me.DataXToDrawingX(l_Max) - 3.5), Convert.ToSingle(Me.DataYtoDrawingY(0.0) - 3), 7, 7))

            ' Draw Min max lines
            Using l_Pen As New Drawing.Pen(Drawing.Color.Black)

                l_Graphic.SmoothingMode = Drawing.Drawing2D.SmoothingMode.Default
                l_Pen.Width = 1
                l_Pen.DashStyle = Drawing.Drawing2D.DashStyle.Dash
                l_Graphic.DrawLine(l_Pen, Convert.ToSingle(Me.DataXToDrawingX(l_Min)), Convert.ToSingle(Me.DataYtoDrawingY(0.0)), Convert.ToSingle(Me.DataXToDrawingX(l_Min)), Convert.ToSingle(Me.DataYtoDrawingY(1.0)))
                l_Graphic.DrawLine(l_Pen, Convert.ToSingle(Me.DataXToDrawingX(l_Max)), Convert.ToSingle(Me.DataYtoDrawingY(0.0)), Convert.ToSingle(Me.DataXToDrawingX(l_Max)), Convert.ToSingle(Me.DataYtoDrawingY(1.0)))

                l_Graphic.SmoothingMode = Drawing.Drawing2D.SmoothingMode.AntiAlias
                l_Pen.DashStyle = Drawing.Drawing2D.DashStyle.Solid
                l_Pen.Width = 2

                ' While drawing, draw the drawing data with the array we have drawn so far.
                '-------------------------------------------------
                If m_View.InteractionState = DistributionArtistDialogConfiguration.InteractionState.DrawingInProgress Then
                    Dim l_DrawingOffset As Double = m_PlotAreaRectangle.Left
                    For index As Integer = 1 To m_CurrentDrawingPosition
                        If CDbl(m_DrawingData.GetValue(index - 1)) <> DBL_NO_VALUE And
                                CDbl(m_DrawingData.GetValue(index)) <> DBL_NO_VALUE Then
                            l_Graphic.DrawLine(l_Pen, Convert.ToSingle(l_DrawingOffset + index - 1), Convert.ToSingle(CDec(m_DrawingData.GetValue(index - 1))), Convert.ToSingle(l_DrawingOffset + index), Convert.ToSingle(CDec(m_DrawingData.GetValue(index))))
                        End If
                    Next
                End If
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Perform a mouse moved drawing step
    ''' </summary>
    Private Sub DoDrawingStep(vbX As Integer, vbY As Integer)
        ' Converts pixel X to a buffer column and ignores leftward motion, so the stroke stays a
        ' function of X. Columns past the maximum boundary are clamped to it, and Y is clamped to
        ' the plot area.
        Dim l_NewDrawingPosition As Integer = vbX - m_PlotAreaRectangle.Left + 1

        If l_NewDrawingPosition < m_CurrentDrawingPosition Then Exit Sub
        If l_NewDrawingPosition > m_DrawingMaxIndex Then l_NewDrawingPosition = m_DrawingMaxIndex
        If vbY < m_PlotAreaRectangle.Top Then vbY = m_PlotAreaRectangle.Top
        If vbY > m_PlotAreaRectangle.Top + m_PlotAreaRectangle.Height Then vbY = m_PlotAreaRectangle.Top + m_PlotAreaRectangle.Height
        ' For a CDF, a point lower than the current one (a larger pixel Y) is raised to it, so the
        ' stroke never decreases. For example, with the current value at 200 and the cursor at
        ' 220, 200 is stored. A CCDF applies the mirror rule.
        If m_View.DialogConfiguration.DistributionFormat = ArtistCurveFormat.Cumul Then
            ' CDF; Fill-in
            '-------------
            If vbY > CInt(m_DrawingData.GetValue(m_CurrentDrawingPosition)) Then vbY = CInt(m_DrawingData.GetValue(m_CurrentDrawingPosition))
        ElseIf m_View.DialogConfiguration.DistributionFormat = ArtistCurveFormat.CumulD Then
            ' CCDF; Fill-in
            '-------------
            If vbY < CInt(m_DrawingData.GetValue(m_CurrentDrawingPosition)) Then vbY = CInt(m_DrawingData.GetValue(m_CurrentDrawingPosition))
        End If

        ' Store the new point in the data array and fill in between it and the current point
        '----------------------------------------------------------------------------
        m_DrawingData.SetValue(vbY, l_NewDrawingPosition)
        ' Fills every column between the last and new positions, so fast mouse moves leave no
        ' gaps.
        Me.LinearInterpolateBetweenPoints(m_DrawingData, m_CurrentDrawingPosition, l_NewDrawingPosition)
        m_CurrentDrawingPosition = l_NewDrawingPosition
    End Sub

    Private Sub DrawingOperation_End(vbX As Single, vbY As Single)
        ' 
        ' Structures used:
        '    m_DrawingMinIndex          - X-Axis pixel
        '    m_DrawingMaxIndex          - X-Axis pixel
        '    m_DrawingArraySize         - number of m_DrawingData values
        '    m_DrawingData              - Y-Axis Pixel values; lo to hi
        '    m_DataValues               - X values; lo to hi
        '                                 Y values; index lo to hi
        '    m_CurrentDrawingPosition   - the last drawn index of the cursor from lo to hi

        ' First, finish drawing the last set of vals
        '-------------------------------------------
        Me.DoDrawingStep(CInt(vbX), CInt(vbY))

        ' The stroke is closed at the maximum column: at the bottom for General, CCDF and
        ' histogram, at the top for a CDF, and at the release height for Discrete.
        Select Case m_View.DialogConfiguration.DistributionFormat
            Case ArtistCurveFormat.General, ArtistCurveFormat.CumulD, ArtistCurveFormat.Histogram
                m_DrawingData.SetValue(m_PlotAreaRectangle.Top + m_PlotAreaRectangle.Height, m_DrawingMaxIndex)
            Case ArtistCurveFormat.Cumul : m_DrawingData.SetValue(m_PlotAreaRectangle.Top, m_DrawingMaxIndex)
            Case ArtistCurveFormat.Discrete : m_DrawingData.SetValue(vbY, m_DrawingMaxIndex)
            Case Else
                Throw New PalException("Distribution Artist unexpected DistributionFormat enum at DrawingOperation_End")
        End Select
        Me.LinearInterpolateBetweenPoints(m_DrawingData, m_CurrentDrawingPosition, m_DrawingMaxIndex)
        m_CurrentDrawingPosition = m_DrawingMaxIndex

        Dim l_DrawingDataIndex As Integer
        Select Case m_View.DialogConfiguration.DistributionFormat
            ' Curve formats sample N points strictly inside the bounds, at fractions i / (N + 1).
            ' For example, bounds 0..10 with 4 points give X = 2, 4, 6 and 8. Each Y is the
            ' stroke's height at the matching column, converted to 0..1.
            Case ArtistCurveFormat.General, ArtistCurveFormat.Cumul, ArtistCurveFormat.CumulD
                ReDim m_DataValues(1, m_View.DialogConfiguration.NumberOfPoints - 1)
                For l_Index As Integer = 1 To m_View.DialogConfiguration.NumberOfPoints
                    l_DrawingDataIndex = CInt(m_DrawingMinIndex + l_Index * (m_DrawingMaxIndex - m_DrawingMinIndex) / (m_View.DialogConfiguration.NumberOfPoints + 1))
                    m_DataValues(0, l_Index - 1) = m_View.DialogConfiguration.Minimum + l_Index * (m_View.DialogConfiguration.Maximum - m_View.DialogConfiguration.Minimum) / (m_View.DialogConfiguration.NumberOfPoints + 1)
                    m_DataValues(1, l_Index - 1) = Me.DrawingYToDataY(CSng(m_DrawingData.GetValue(l_DrawingDataIndex)), False)
                Next
            ' Histograms sample each bar's height at its centre column, at fraction (i + 0.5) / N.
            Case ArtistCurveFormat.Histogram
                ReDim m_DataValues(0, m_View.DialogConfiguration.NumberOfPoints - 1)
                For l_Index As Integer = 0 To m_View.DialogConfiguration.NumberOfPoints - 1
                    l_DrawingDataIndex = CInt(m_DrawingMinIndex + (l_Index + 1 - 0.5) * (m_DrawingMaxIndex - m_DrawingMinIndex) / m_View.DialogConfiguration.NumberOfPoints)
                    m_DataValues(0, l_Index) = Me.DrawingYToDataY(CSng(m_DrawingData.GetValue(l_DrawingDataIndex)), False)
                Next
            ' Discrete places N points across the bounds, including both ends, at fractions i / (N
            ' - 1). For example, 0..10 with 3 points gives 0, 5 and 10. A single point sits at the
            ' midpoint of the bounds.
            Case ArtistCurveFormat.Discrete
                ReDim m_DataValues(1, m_View.DialogConfiguration.NumberOfPoints - 1)
                If m_View.DialogConfiguration.NumberOfPoints = 1 Then
                    l_DrawingDataIndex = CInt((m_DrawingMinIndex + m_DrawingMaxIndex) / 2.0)
                    m_DataValues(0, 0) = (m_View.DialogConfiguration.Minimum + m_View.DialogConfiguration.Maximum) / 2.0
                    m_DataValues(1, 0) = Me.DrawingYToDataY(CSng(m_DrawingData.GetValue(l_DrawingDataIndex)), False)
                Else
                    For index As Integer = 0 To m_View.DialogConfiguration.NumberOfPoints - 1
                        l_DrawingDataIndex = CInt(m_DrawingMinIndex + index * (m_DrawingMaxIndex - m_DrawingMinIndex) / (m_View.DialogConfiguration.NumberOfPoints - 1))
                        m_DataValues(0, index) = m_View.DialogConfiguration.Minimum + index * (m_View.DialogConfiguration.Maximum - m_View.DialogConfiguration.Minimum) / (m_View.DialogConfiguration.NumberOfPoints - 1)
                        m_DataValues(1, index) = Me.DrawingYToDataY(CSng(m_DrawingData.GetValue(l_DrawingDataIndex)), False)
                    Next
                End If
        End Select
        ' Completing the stroke enables dragging. The selection index is reset because the old one
        ' referred to discarded points.
        m_View.InteractionState = DistributionArtistDialogConfiguration.InteractionState.CompletedDrawing
        m_SelectionIndex = 0
        Me.UpdateWindow()
    End Sub

    ''' <summary>
    ''' Draws dashed bound lines from Y = 0 to Y = 1. Except for histograms, it also draws end dots
    ''' at the bound probabilities: the minimum at 1 for a CCDF and 0 otherwise, the maximum at 1
    ''' for a CDF and 0 otherwise. Selected lines and dots take the selection colour.
    ''' </summary>
    Private Sub DrawingPane_PaintBoundaryLines()
        Dim l_Color As Color = Color.Black
        ' Draw dashed vertical lines to show boundaries
        '----------------------------------------------
        Dim l_Min As Double = m_View.DialogConfiguration.Minimum
        Dim l_Max As Double = m_View.DialogConfiguration.Maximum

        Dim l_MinY As Double = IIf(m_View.DialogConfiguration.DistributionFormat = ArtistCurveFormat.CumulD, 1, 0)
        Dim l_MaxY As Double = IIf(m_View.DialogConfiguration.DistributionFormat = ArtistCurveFormat.Cumul, 1, 0)

        Using l_SysBrush As New SolidBrush(Drawing.Color.Gray)
            Using l_Brush As New SolidBrush(l_Color)
                Using l_Graphic As Drawing.Graphics = Drawing.Graphics.FromImage(m_BackgroundImage)
                    ' Draw the minimum and maximum boundary lines
                    '--------------------------------------------
                    l_Graphic.SmoothingMode = Drawing.Drawing2D.SmoothingMode.Default
                    Using l_GPth As New Drawing.Drawing2D.GraphicsPath
                        l_GPth.AddLine(Convert.ToSingle(Me.DataXToDrawingX(l_Min)), Convert.ToSingle(Me.DataYtoDrawingY(0.0)), Convert.ToSingle(Me.DataXToDrawingX(l_Min)), Convert.ToSingle(Me.DataYtoDrawingY(1.0)))
                        ' A boundary line takes the selection colour when it is selected as
                        ' BoundaryLine with index 1 (minimum) or 2 (maximum).
                        Using l_Pen As New Pen(New SolidBrush(IIf(m_View.SelectionMode = DistributionArtistDialogConfiguration.SelectionMode.BoundaryLine And
                                                                    m_SelectionIndex = 1, m_SelectionColor, Drawing.Color.Black)))
                            l_Pen.Width = 1
                            l_Pen.DashStyle = Drawing.Drawing2D.DashStyle.Dash
                            l_Graphic.DrawPath(l_Pen, l_GPth)
                        End Using
                    End Using
                    Using l_GPth As New Drawing.Drawing2D.GraphicsPath
                        l_GPth.AddLine(Convert.ToSingle(Me.DataXToDrawingX(l_Max)), Convert.ToSingle(Me.DataYtoDrawingY(0.0)), Convert.ToSingle(Me.DataXToDrawingX(l_Max)), Convert.ToSingle(Me.DataYtoDrawingY(1.0)))
                        Using l_Pen As New Pen(New SolidBrush(IIf(m_View.SelectionMode = DistributionArtistDialogConfiguration.SelectionMode.BoundaryLine And
                                                                    m_SelectionIndex = 2, m_SelectionColor, Drawing.Color.Black)))
                            l_Pen.Width = 1
                            l_Pen.DashStyle = Drawing.Drawing2D.DashStyle.Dash
                            l_Graphic.DrawPath(l_Pen, l_GPth)
                        End Using
                    End Using
                    l_Graphic.SmoothingMode = Drawing.Drawing2D.SmoothingMode.AntiAlias
                    ' Draw the minimum and maximum boundary points. 
                    '-----------------------------------------------
                    If m_View.DialogConfiguration.DistributionFormat <> ArtistCurveFormat.Histogram Then
                        Using l_GPth As New Drawing.Drawing2D.GraphicsPath
                            l_GPth.AddEllipse(Convert.ToSingle(Me.DataXToDrawingX(l_Min) - 3.5), Convert.ToSingle(Me.DataYtoDrawingY(l_MinY) - 3.5), 7, 7)
                            ' A boundary dot takes the selection colour when it is selected as
                            ' BoundaryPoint.
                            l_Brush.Color = IIf(m_View.SelectionMode = DistributionArtistDialogConfiguration.SelectionMode.BoundaryPoint And
                                                    m_SelectionIndex = 1, m_SelectionColor, Color.Black)
                            l_Graphic.FillPath(l_Brush, l_GPth)
                        End Using
                        Using l_GPth As New Drawing.Drawing2D.GraphicsPath
                            l_Brush.Color = IIf(m_View.SelectionMode = DistributionArtistDialogConfiguration.SelectionMode.BoundaryPoint And
                                                    m_SelectionIndex = 2, m_SelectionColor, Color.Black)
                            l_GPth.AddEllipse(Convert.ToSingle(Me.DataXToDrawingX(l_Max) - 3.5), Convert.ToSingle(Me.DataYtoDrawingY(l_MaxY) - 3.5), 7, 7)
                            l_Graphic.FillPath(l_Brush, l_GPth)
                        End Using
                    End If
                End Using
            End Using
        End Using
    End Sub

#Region "Drawing Pane Conversion Functions"

    ''' <summary>
    ''' Converts a point from data space to drawing space based on the graph's dimensions so all
    ''' points can be drawn to the front panel.
    ''' </summary>
    Private Function DataYtoDrawingY(p_YValue As Double) As Double
        ' Maps probability 0..1 onto the plot from bottom to top. For example, top 20, height 300
        ' and Y = 0.25 give 20 + 0.75 * 300 = 245. DBL_NO_VALUE passes through unchanged.
        If p_YValue = DBL_NO_VALUE Then Return DBL_NO_VALUE
        Return m_PlotAreaRectangle.Top + (1.0 - p_YValue) * m_PlotAreaRectangle.Height
    End Function

    Private Function DataXToDrawingX(p_XValue As Double) As Double
        If p_XValue = DBL_NO_VALUE Then Return DBL_NO_VALUE
        ' This is a linear map from the graph's X range, not from the bounds. For example, left
        ' 50, width 400, range 0..10 and X = 2.5 give 50 + 2.5 * 40 = 150.
        Return m_PlotAreaRectangle.Left + (p_XValue - m_GraphMinimumX) * m_PlotAreaRectangle.Width / (m_GraphMaximumX - m_GraphMinimumX)
    End Function

    ''' <summary>
    ''' Round a value to a multiple of the rounding scale (by default a fiftieth of the tick interval).
    ''' </summary>
    Private Function RoundValueToScaler(p_Value As Double, Optional p_RoundingScale As Double = -1.0) As Double
        ' Passing -1 selects the default scale. Adding 0.5 before CInt rounds the scaled value: a
        ' scale of 0.1 and a value of 1.23 give 12.8, CInt gives 13, and the result is 1.3. The
        ' Math.Round step rounds to 13 minus the order of magnitude decimal places. If either
        ' rounding throws, the catch returns the value after a string round trip.
        Try
            ' This code rounds the data values to a factor of the tick interval to make the resulting function numbers nicer.
            If p_RoundingScale = -1.0 Then p_RoundingScale = m_GraphTickInterval / 50
            Dim l_RoundedValue As Double = p_RoundingScale * CInt((p_Value / p_RoundingScale) + 0.5)
            If DoubleUtil.OrderOfMagnitude(l_RoundedValue) > (-1 * 12) Then
                'Remove floating point noise in the lower significant digits.
                l_RoundedValue = Math.Round(l_RoundedValue, -DoubleUtil.OrderOfMagnitude(l_RoundedValue) + 13)
            End If
            Return l_RoundedValue
        Catch
            Return CDbl(CStr(p_Value))
        End Try
    End Function

    ''' <summary>
    ''' Overwrites the inclusive range from first to last with a straight line. For example, 100 at
    ''' column 5 and 120 at column 9 give 100, 105, 110, 115 and 120. An empty first slot takes the
    ''' last value, making the fill flat.
    ''' </summary>
    Private Sub LinearInterpolateBetweenPoints(ByRef p_Array As Array, p_FirstPoint As Integer, p_LastPoint As Integer)
        If p_FirstPoint = p_LastPoint Then Exit Sub
        Dim l_First As Double = CDbl(p_Array.GetValue(p_FirstPoint))
        Dim l_Last As Double = CDbl(p_Array.GetValue(p_LastPoint))
        If l_First = DBL_NO_VALUE Then l_First = l_Last
        Dim l_Diff As Integer = p_LastPoint - p_FirstPoint
        For index As Integer = 0 To l_Diff
            p_Array.SetValue(l_First + (l_Last - l_First) * index / l_Diff, p_FirstPoint + index)
        Next
    End Sub

    ''' <summary>
    ''' Inverse of DataYtoDrawingY. A position above the plot returns 1 and one below returns 0,
    ''' unless p_NanIfOutOfRange is set, in which case both return DBL_NO_VALUE. Hit-testing uses
    ''' the sentinel, and stroke sampling and dragging use the clamp.
    ''' </summary>
    Private Function DrawingYToDataY(vbY As Single, p_NanIfOutOfRange As Boolean) As Double
        If vbY < m_PlotAreaRectangle.Top Then
            If p_NanIfOutOfRange Then
                Return DBL_NO_VALUE
            Else
                Return 1.0
            End If
        End If
        If vbY > m_PlotAreaRectangle.Top + m_PlotAreaRectangle.Height Then
            If p_NanIfOutOfRange Then
                Return DBL_NO_VALUE
            Else
                Return 0.0
            End If
        End If
        Return 1.0 - (CType(vbY, Double) - CType(m_PlotAreaRectangle.Top, Double)) / m_PlotAreaRectangle.Height
    End Function

    ''' <summary>
    ''' Inverse of DataXToDrawingX, with the same choice between the sentinel and clamping to the
    ''' graph's X range.
    ''' </summary>
    Private Function DrawingXtoDataX(x As Single, p_NanIfOutOfRange As Boolean) As Double
        If x < m_PlotAreaRectangle.Left Then
            Return If(p_NanIfOutOfRange, DBL_NO_VALUE, m_GraphMinimumX)
        End If
        If x > m_PlotAreaRectangle.Left + m_PlotAreaRectangle.Width Then
            Return If(p_NanIfOutOfRange, DBL_NO_VALUE, m_GraphMaximumX)
        End If
        Return m_GraphMinimumX + ((CType(x, Double) - CType(m_PlotAreaRectangle.Left, Double)) / m_PlotAreaRectangle.Width) * (m_GraphMaximumX - m_GraphMinimumX)
    End Function

#End Region

    Private Sub DragOperation_Start(x As Single, y As Single)
        ' A press enters a drag only when it hits something, and the new selection repaints
        ' immediately. The undo snapshot is taken before any movement, and the format cache is
        ' cleared because the drag will change the points.
        If Me.Selection_Set(x, y, False, True) Then
            m_View.InteractionState = DistributionArtistDialogConfiguration.InteractionState.DragInProgress
            ' The press X anchors the sticky-X behaviour in DoDrag.
            m_DragStickyX = x

            ' Drag difference can be undone at any time
            '------------------------------------------
            Me.DragOperation_SetupUndo()
            Me.CDFCache_Clear()
        End If
    End Sub

    Private Sub DragOperation_SetupUndo()
        m_DragUndoAvailable = True
        m_DragUndoArtistOptions = m_View.DialogConfiguration.Clone
        ' The points are copied, so edits made during the drag leave the snapshot intact.
        m_DragUndoDataValues = CType(m_DataValues.Clone, Double(,))
    End Sub

    Private Sub DragOperation_Move(x As Single, y As Single)
        ' If Min or Max come close to the edge of the graph, rescale the graph.
        Me.DoDrag(x, y)
        ' Moving a bound within a tenth of a tick of the axis edge triggers a full update;
        ' otherwise only the pane repaints.
        If m_View.DialogConfiguration.Minimum - m_GraphMinimumX < m_GraphTickInterval / 10 Or m_GraphMaximumX - m_View.DialogConfiguration.Maximum < m_GraphTickInterval / 10 Then
            Me.UpdateWindow()
        Else
            Me.DrawingPane_Paint()
        End If
    End Sub

    Private Sub DoDrag(x As Single, y As Single)
        Dim l_DragX, l_DragY As Double
        Dim l_KeyShiftDown As Boolean = False

        ' Don't start aligning x until we do it twice in a row, so that we don't jump when making 
        ' the initial change.
        If m_DragStickyX <> DBL_NO_VALUE Then
            ' Until the cursor first moves 15 pixels or more horizontally from the press,
            ' l_KeyShiftDown holds point X values fixed, so a vertical drag does not jitter X.
            ' Once that distance is reached, m_DragStickyX becomes DBL_NO_VALUE and the lock is
            ' off for the rest of the drag.
            If Math.Abs(x - m_DragStickyX) < 15 Then
                l_KeyShiftDown = True
            Else
                m_DragStickyX = DBL_NO_VALUE
            End If
        End If

        ' X snaps to the default rounding scale, and Y is clamped to 0..1.
        l_DragX = Me.RoundValueToScaler(Me.DrawingXtoDataX(x, False), -1)
        l_DragY = Me.DrawingYToDataY(y, False)

        Select Case m_View.SelectionMode
            Case DistributionArtistDialogConfiguration.SelectionMode.HistogramBar
                '-------------------------------------------------------------------------------
                m_DataValues(0, m_SelectionIndex - 1) = l_DragY
                m_DragTooltipText = Localizer.MiscText("GraphDragYCoordinate", (l_DragY * 100).ToString("#0.00"), Nothing, Nothing)
                m_DragTooltipX = Me.DataXToDrawingX(l_DragX)
                m_DragTooltipY = Me.DataYtoDrawingY(l_DragY)
            Case DistributionArtistDialogConfiguration.SelectionMode.BoundaryPoint
                '----------------------------------------------------------------------------------------------------------------------------------
                Select Case m_SelectionIndex
                    Case 1
                        ' When only the bound moves, the minimum cannot pass the first point.
                        ' Moving it inward is refused if the remaining span would be too small to
                        ' show a thousandth of it, in which case the bound stays where it was.
                        If l_DragX > m_DataValues(0, 0) Then l_DragX = m_DataValues(0, 0)
                        If l_DragX > m_View.DialogConfiguration.Minimum Then
                            If Not Me.ValidateMinMaxRange(l_DragX, m_View.DialogConfiguration.Maximum, 1000) Then l_DragX = m_View.DialogConfiguration.Minimum
                        End If
                        m_View.DialogConfiguration.Minimum = l_DragX
                    Case 2
                        ' The maximum mirrors this against the last point.
                        If l_DragX < m_DataValues(0, m_View.DialogConfiguration.NumberOfPoints - 1) Then l_DragX = m_DataValues(0, m_View.DialogConfiguration.NumberOfPoints - 1)
                        If l_DragX < m_View.DialogConfiguration.Maximum Then
                            If Not Me.ValidateMinMaxRange(m_View.DialogConfiguration.Minimum, l_DragX, 1000) Then l_DragX = m_View.DialogConfiguration.Maximum
                        End If
                        m_View.DialogConfiguration.Maximum = l_DragX
                    Case Else
                        Throw New PalException("Distribution Artist unexpected enum at DoDrag")
                End Select
                m_DragTooltipText = Localizer.MiscText("GraphDragXCoordinate", Me.XDisplayText(l_DragX), Nothing, Nothing)
                m_DragTooltipX = Me.DataXToDrawingX(l_DragX)
                m_DragTooltipY = Me.DataYtoDrawingY(0.0)
            Case DistributionArtistDialogConfiguration.SelectionMode.BoundaryLine
                '-------------------------------------------------------------------------------
                Select Case m_SelectionIndex
                    Case 1
                        ' A bound line cannot cross the other bound; it stops a hundredth of the
                        ' graph's X range short of it.
                        If l_DragX >= m_View.DialogConfiguration.Maximum Then l_DragX = m_View.DialogConfiguration.Maximum - (m_GraphMaximumX - m_GraphMinimumX) / 100
                        If l_DragX > m_View.DialogConfiguration.Minimum Then
                            If Not Me.ValidateMinMaxRange(l_DragX, m_View.DialogConfiguration.Maximum, 1000) Then l_DragX = m_View.DialogConfiguration.Minimum
                        End If
                        m_View.DialogConfiguration.Minimum = l_DragX
                    Case 2
                        If l_DragX <= m_View.DialogConfiguration.Minimum Then l_DragX = m_View.DialogConfiguration.Minimum + (m_GraphMaximumX - m_GraphMinimumX) / 100
                        If l_DragX < m_View.DialogConfiguration.Maximum Then
                            If Not Me.ValidateMinMaxRange(m_View.DialogConfiguration.Minimum, l_DragX, 1000) Then l_DragX = m_View.DialogConfiguration.Maximum
                        End If
                        m_View.DialogConfiguration.Maximum = l_DragX
                    Case Else
                        Throw New PalException("Distribution Artist unexpected enum at DoDrag")
                End Select
                If m_View.DialogConfiguration.DistributionFormat <> ArtistCurveFormat.Histogram Then
                    ' All points stretch with the bounds and are computed from the undo snapshot,
                    ' so each move maps from the original positions rather than from the previous
                    ' move. For example, snapshot bounds of 0..10, a point at 5 and a new minimum
                    ' of 2 give 2 + 5 * 8 / 10 = 6. Histograms need nothing here because bar
                    ' positions derive from the bounds.
                    For index As Integer = 1 To m_View.DialogConfiguration.NumberOfPoints
                        m_DataValues(0, index - 1) = m_View.DialogConfiguration.Minimum + (m_DragUndoDataValues(0, index - 1) - m_DragUndoArtistOptions.Minimum) * (m_View.DialogConfiguration.Maximum - m_View.DialogConfiguration.Minimum) / (m_DragUndoArtistOptions.Maximum - m_DragUndoArtistOptions.Minimum)
                    Next
                End If
                m_DragTooltipText = Localizer.MiscText("GraphDragXCoordinate", Me.XDisplayText(Me.RoundValueToScaler(l_DragX, -1)), Nothing, Nothing)
                m_DragTooltipX = Me.DataXToDrawingX(l_DragX)
                m_DragTooltipY = Me.DataYtoDrawingY(0.0)
            Case DistributionArtistDialogConfiguration.SelectionMode.CurvePoint
                'Keeps the x values increasing so that points don't pass each other.
                '---------------------------------------------------------------
                If m_SelectionIndex > 1 Then
                    ' A curve point is confined between its neighbours, or between a neighbour and
                    ' the bound at either end, so the points keep their X order.
                    If l_DragX < m_DataValues(0, m_SelectionIndex - 2) Then l_DragX = m_DataValues(0, m_SelectionIndex - 2)
                Else
                    If l_DragX < m_View.DialogConfiguration.Minimum Then l_DragX = m_View.DialogConfiguration.Minimum
                End If
                If m_SelectionIndex < m_View.DialogConfiguration.NumberOfPoints Then
                    If l_DragX > m_DataValues(0, m_SelectionIndex) Then l_DragX = m_DataValues(0, m_SelectionIndex)
                Else
                    If l_DragX > m_View.DialogConfiguration.Maximum Then l_DragX = m_View.DialogConfiguration.Maximum
                End If
                ' Within the sticky zone, the point keeps its stored X and the tooltip shows that
                ' X; only Y changes.
                If l_KeyShiftDown Then
                    l_DragX = m_DataValues(0, m_SelectionIndex - 1)
                Else
                    m_DataValues(0, m_SelectionIndex - 1) = l_DragX
                End If
                m_DataValues(1, m_SelectionIndex - 1) = l_DragY
                ' The drag may break CDF order, so the neighbours are pushed to the dragged
                ' height.
                Me.EnforceMonotonicity(m_SelectionIndex)
                m_DragTooltipText = Localizer.MiscText("GraphDragXCoordinate", Me.XDisplayText(Me.RoundValueToScaler(l_DragX, -1)), Nothing, Nothing) + "    "
                If m_View.DialogConfiguration.DistributionFormat = ArtistCurveFormat.Cumul Or m_View.DialogConfiguration.DistributionFormat = ArtistCurveFormat.CumulD Then
                    m_DragTooltipText += Localizer.MiscText("GraphDragPCoordinate", CStr(Math.Round(l_DragY, 3)), Nothing, Nothing)
                Else
                    m_DragTooltipText += Localizer.MiscText("GraphDragYCoordinate", CStr(Math.Round(l_DragY, 3)), Nothing, Nothing)
                End If
                m_DragTooltipX = Me.DataXToDrawingX(l_DragX)
                m_DragTooltipY = Me.DataYtoDrawingY(l_DragY)
            Case DistributionArtistDialogConfiguration.SelectionMode.DiscreteBarPoint
                ' Outside the sticky zone, a discrete point may move anywhere, and the bounds
                ' stretch outward to contain it. Order is restored by sorting when the drag ends.
                If Not l_KeyShiftDown Then
                    ' Extend min/max if needed.
                    '----------------------------------------------------------------------
                    m_DataValues(0, m_SelectionIndex - 1) = l_DragX
                    If l_DragX > m_View.DialogConfiguration.Maximum Then m_View.DialogConfiguration.Maximum = l_DragX
                    If l_DragX < m_View.DialogConfiguration.Minimum Then m_View.DialogConfiguration.Minimum = l_DragX
                End If
                m_DataValues(1, m_SelectionIndex - 1) = l_DragY

                m_DragTooltipText = Localizer.MiscText("GraphDragXCoordinate", Me.XDisplayText(Me.RoundValueToScaler(l_DragX, -1)), Nothing, Nothing) + "    "

                If m_View.DialogConfiguration.DistributionFormat = ArtistCurveFormat.Cumul Or m_View.DialogConfiguration.DistributionFormat = ArtistCurveFormat.CumulD Then
                    m_DragTooltipText += Localizer.MiscText("GraphDragPCoordinate", CStr(Math.Round(l_DragY, 3)), Nothing, Nothing)
                Else
                    m_DragTooltipText += Localizer.MiscText("GraphDragYCoordinate", CStr(Math.Round(l_DragY, 3)), Nothing, Nothing)
                End If
                m_DragTooltipX = Me.DataXToDrawingX(l_DragX)
                m_DragTooltipY = Me.DataYtoDrawingY(l_DragY)
        End Select
    End Sub

    Private Sub DragOperation_End(x As Integer, y As Integer)
        ' The release position is applied once more before the selection is dropped.
        Me.DoDrag(x, y)
        Me.Selection_Clear(False)
        m_View.InteractionState = DistributionArtistDialogConfiguration.InteractionState.CompletedDrawing
        m_DragStickyX = DBL_NO_VALUE
        ' Keep the discrete points sorted by value.
        '----------------------------------------------------------------------
        If m_View.DialogConfiguration.DistributionFormat = ArtistCurveFormat.Discrete Then
            ' An exchange sort on X that swaps X and probability together. It is needed because
            ' discrete drags can reorder points, and UpdateInternalWindow takes the bounds from
            ' the first and last X.
            Dim l_Temp As Double
            For index As Integer = 1 To m_View.DialogConfiguration.NumberOfPoints
                For index2 As Integer = index + 1 To m_View.DialogConfiguration.NumberOfPoints
                    If (m_DataValues(0, index - 1) > m_DataValues(0, index2 - 1)) Then
                        l_Temp = m_DataValues(0, index - 1)
                        m_DataValues(0, index - 1) = m_DataValues(0, index2 - 1)
                        m_DataValues(0, index2 - 1) = l_Temp
                        l_Temp = m_DataValues(1, index - 1)
                        m_DataValues(1, index - 1) = m_DataValues(1, index2 - 1)
                        m_DataValues(1, index2 - 1) = l_Temp
                    End If
                Next index2
            Next index
        End If
        ' With the text cleared, DrawingPane_Paint stops drawing the tooltip.
        m_DragTooltipText = ""
        m_DragTooltipX = DBL_NO_VALUE
        m_DragTooltipY = DBL_NO_VALUE
        Me.UpdateWindow()
    End Sub

    Private Sub DragOperation_ApplyUndo(sender As Object, e As System.EventArgs)
        ' Restores the configuration fields and the points from the drag snapshot, then discards
        ' the snapshot so the undo applies only once. The format cache is cleared because it
        ' described the curve before the undo.
        If m_DragUndoAvailable Then

            With m_View.DialogConfiguration
                .DateMode = m_DragUndoArtistOptions.DateMode
                .DistributionFormat = m_DragUndoArtistOptions.DistributionFormat
                .DistributionName = m_DragUndoArtistOptions.DistributionName
                .Maximum = m_DragUndoArtistOptions.Maximum
                .Minimum = m_DragUndoArtistOptions.Minimum
                .NumberOfPoints = m_DragUndoArtistOptions.NumberOfPoints
            End With
            m_DataValues = CType(m_DragUndoDataValues.Clone, Double(,))
            Me.DragOperation_ClearUndo()
            Me.CDFCache_Clear()
            Me.UpdateWindow()
        End If
    End Sub

    Private Sub DragOperation_ClearUndo()
        m_DragUndoAvailable = False
        m_DragUndoDataValues = Nothing
    End Sub

    ''' <summary>
    ''' Assigns the cached array itself, not a copy, so the live curve and the cache share storage
    ''' until CDFCache_Clear runs.
    ''' </summary>
    Private Sub CDF_CacheRestore()
        m_View.DialogConfiguration.DistributionFormat = m_CDFCacheFormat
        m_View.DialogConfiguration.NumberOfPoints = m_CDFCacheNumPoints
        m_DataValues = m_CDFCacheData
        m_View.DialogConfiguration.Minimum = m_CDFCacheMinimum
        m_View.DialogConfiguration.Maximum = m_CDFCacheMaximum
    End Sub

    ''' <summary>
    ''' Snapshots the current curve. The points are cloned, so conversions that later replace
    ''' m_DataValues leave the cache intact.
    ''' </summary>
    Private Sub CDFCache_CopyFromCurrentCurve()
        m_CDFCacheAvailable = True
        m_CDFCacheFormat = m_View.DialogConfiguration.DistributionFormat
        m_CDFCacheNumPoints = m_View.DialogConfiguration.NumberOfPoints
        m_CDFCacheData = CType(m_DataValues.Clone, Double(,))
        m_CDFCacheMinimum = m_View.DialogConfiguration.Minimum
        m_CDFCacheMaximum = m_View.DialogConfiguration.Maximum
    End Sub

    Private Sub ChangeDistributionFormat_GeneralSource(p_NewFormat As ArtistCurveFormat)
        ' The point count carries over, and the bounds are left as they are.
        m_View.DialogConfiguration.NumberOfPoints = m_CDFCacheNumPoints

        Select Case p_NewFormat
            Case ArtistCurveFormat.Histogram
                ' A General curve becomes a histogram by using its Y values, in order, as bar
                ' heights. The X positions are dropped and the bars are spread evenly over the
                ' bounds.
                ReDim m_DataValues(0, m_CDFCacheNumPoints - 1)
                For index As Integer = 1 To m_CDFCacheNumPoints
                    m_DataValues(0, index - 1) = m_CDFCacheData(1, index - 1)
                Next index
            Case ArtistCurveFormat.Cumul, ArtistCurveFormat.CumulD
                ReDim m_DataValues(1, m_CDFCacheNumPoints - 1)
                Dim l_PreviousX As Double
                Dim l_PreviousY As Double
                Dim l_CurrentX As Double
                Dim l_CurrentY As Double
                Dim l_Sum As Double
                ' Integrates the density with trapezoids, starting at the minimum with height 0
                ' and running through each point. For example, bounds 0..4 with points (1, 1) and
                ' (3, 1) give areas of 0.5 and 2, then a tail of 0.5, for a total of 3. The CDF
                ' values are then 0.1667 and 0.8333, and a CCDF takes 1 minus each.
                For index As Integer = 0 To m_CDFCacheNumPoints - 1
                    ' The first segment starts at the minimum with zero height.
                    '-------------------------------------------------
                    If index = 0 Then
                        l_PreviousX = Me.m_View.DialogConfiguration.Minimum
                        l_PreviousY = 0.0
                    Else
                        l_PreviousX = m_CDFCacheData(0, index - 1)
                        l_PreviousY = m_CDFCacheData(1, index - 1)
                    End If
                    l_CurrentX = m_CDFCacheData(0, index)
                    l_CurrentY = m_CDFCacheData(1, index)
                    l_Sum = l_Sum + (l_CurrentX - l_PreviousX) * (l_PreviousY + l_CurrentY) / 2
                    m_DataValues(0, index) = l_CurrentX
                    m_DataValues(1, index) = l_Sum
                Next index
                ' The tail triangle treats the density as falling to 0 at the maximum, matching
                ' the end dot painted there.
                l_Sum = l_Sum + (Me.m_View.DialogConfiguration.Maximum - l_CurrentX) * (l_CurrentY / 2.0)
                For index As Integer = 0 To m_CDFCacheNumPoints - 1
                    m_DataValues(1, index) = m_DataValues(1, index) / l_Sum
                    If p_NewFormat = ArtistCurveFormat.CumulD Then
                        m_DataValues(1, index) = 1.0 - m_DataValues(1, index)
                    End If
                Next index
            Case ArtistCurveFormat.Discrete
                ' General and Discrete share the (x, y) layout, so the points are copied as they
                ' are.
                m_DataValues = CType(m_CDFCacheData.Clone, Double(,))
            Case Else
                Throw New PalException("Distribution Artist unexpected RiskArtistCurveFormat enum at ChangeDistributionFormat_GeneralSource")
        End Select
    End Sub

    Private Sub ChangeDistributionFormat_HistogramSource(p_NewFormat As ArtistCurveFormat)
        m_View.DialogConfiguration.NumberOfPoints = m_CDFCacheNumPoints

        Select Case p_NewFormat
            Case ArtistCurveFormat.General, ArtistCurveFormat.Discrete
                ' Each bar becomes a point at its centre with its height. For example, 0..10 with
                ' 4 bars puts points at 1.25, 3.75, 6.25 and 8.75.
                ReDim m_DataValues(1, m_CDFCacheNumPoints - 1)
                Dim l_Min As Double
                Dim l_Max As Double
                For index As Integer = 0 To m_CDFCacheNumPoints - 1
                    Me.GetHistogramBarBounds(index + 1, l_Min, l_Max)
                    m_DataValues(0, index) = (l_Min + l_Max) / 2.0
                    m_DataValues(1, index) = m_CDFCacheData(0, index)
                Next index
            Case ArtistCurveFormat.Cumul, ArtistCurveFormat.CumulD
                ' A single bar becomes one point at the middle of the bounds, with probability
                ' 0.5.
                If m_CDFCacheNumPoints <= 1 Then
                    m_View.DialogConfiguration.NumberOfPoints = 1
                    ReDim m_DataValues(1, 0)
                    m_DataValues(0, 0) = (m_View.DialogConfiguration.Minimum + m_View.DialogConfiguration.Maximum) / 2.0
                    m_DataValues(1, 0) = 0.5
                Else
                    m_View.DialogConfiguration.NumberOfPoints = m_CDFCacheNumPoints
                    ReDim m_DataValues(1, m_View.DialogConfiguration.NumberOfPoints - 1)
                    Dim l_Min As Double
                    Dim l_Max As Double
                    Dim l_Sum As Double = 0.0
                    ' Each bar adds its area, and a point is placed at the bar's right edge. For
                    ' example, heights 1 and 3 over 0..10 give areas of 5 and 15, so the points
                    ' sit at 5 and 10 with sums of 5 and 20, normalised to 0.25 and 1. The extra
                    ' term after the loop is zero because the last bar's right edge is the
                    ' maximum.
                    For index As Integer = 0 To m_View.DialogConfiguration.NumberOfPoints - 1
                        Me.GetCDFCacheHistogramBounds(index + 1, l_Min, l_Max)
                        'add a point at the right edge of the bar
                        m_DataValues(0, index) = l_Max
                        l_Sum += (m_CDFCacheData(0, index) * (l_Max - l_Min))
                        m_DataValues(1, index) = l_Sum
                    Next index
                    l_Sum = l_Sum + (m_CDFCacheData(0, m_CDFCacheNumPoints - 1) * (m_View.DialogConfiguration.Maximum - l_Max))
                    For index As Integer = 0 To m_View.DialogConfiguration.NumberOfPoints - 1
                        m_DataValues(1, index) = m_DataValues(1, index) / l_Sum
                    Next
                End If
                If p_NewFormat = ArtistCurveFormat.CumulD Then
                    For index As Integer = 0 To m_View.DialogConfiguration.NumberOfPoints - 1
                        m_DataValues(1, index) = 1.0 - m_DataValues(1, index)
                    Next
                End If
            Case Else
                Throw New PalException("Distribution Artist unexpected RiskArtistCurveFormat enum at ChangeDistributionFormat_HistogramSource")
        End Select
    End Sub

    ''' <summary>
    ''' Same as GetHistogramBarBounds, but the bar count comes from the cache instead of the view;
    ''' the bounds are the current ones.
    ''' </summary>
    Private Sub GetCDFCacheHistogramBounds(p_BarIndex As Integer, ByRef p_BarMinimum As Double, ByRef p_BarMaximum As Double)
        Dim l_DistMax As Double = CType(m_View.DialogConfiguration.Maximum, Double)
        Dim l_BarWidth As Double
        Dim l_DistMin As Double = m_View.DialogConfiguration.Minimum

        If p_BarIndex < 1 Or p_BarIndex > m_CDFCacheNumPoints Then Throw New PalException("Distribution Artist incorrect BarIndex")
        l_BarWidth = (l_DistMax - l_DistMin) / m_CDFCacheNumPoints
        p_BarMinimum = l_DistMin + (p_BarIndex - 1) * l_BarWidth
        p_BarMaximum = l_DistMin + p_BarIndex * l_BarWidth

    End Sub

    Private Sub ChangeDistributionFormat_CumulativeSource(p_NewFormat As ArtistCurveFormat)
        m_View.DialogConfiguration.NumberOfPoints = m_CDFCacheNumPoints

        Select Case p_NewFormat
            ' This case is reached only for the opposite cumulative format, since choosing the
            ' same format would have restored the cache. The probabilities flip to 1 - p at the
            ' same X values.
            Case ArtistCurveFormat.Cumul, ArtistCurveFormat.CumulD
                ReDim m_DataValues(1, m_CDFCacheNumPoints - 1)
                For index As Integer = 0 To m_CDFCacheNumPoints - 1
                    m_DataValues(0, index) = m_CDFCacheData(0, index)
                    m_DataValues(1, index) = 1.0 - m_CDFCacheData(1, index)
                Next index
            ' The cumulative probabilities become bar heights and are then scaled so the tallest
            ' is 1. FunctionPoints_Normalize reads the format from the view, which
            ' ChangeDistributionFormat set before dispatching, so it scales row 0 here.
            Case ArtistCurveFormat.Histogram
                ReDim m_DataValues(0, m_CDFCacheNumPoints - 1)
                For index As Integer = 0 To m_CDFCacheNumPoints - 1
                    m_DataValues(0, index) = m_CDFCacheData(1, index)
                Next index
                Me.FunctionPoints_Normalize()
            ' General and Discrete copy the pairs and scale Y to a maximum of 1.
            Case ArtistCurveFormat.General
                ReDim m_DataValues(1, m_CDFCacheNumPoints - 1)
                For index As Integer = 0 To m_CDFCacheNumPoints - 1
                    m_DataValues(0, index) = m_CDFCacheData(0, index)
                    m_DataValues(1, index) = m_CDFCacheData(1, index)
                Next index
                Me.FunctionPoints_Normalize()
            Case ArtistCurveFormat.Discrete
                ReDim m_DataValues(1, m_CDFCacheNumPoints - 1)
                For index As Integer = 0 To m_CDFCacheNumPoints - 1
                    m_DataValues(0, index) = m_CDFCacheData(0, index)
                    m_DataValues(1, index) = m_CDFCacheData(1, index)
                Next index
                Me.FunctionPoints_Normalize()
            Case Else
                Throw New PalException("DistributionArtist unexpected RiskArtistCurveFormat enum at ChangeDistributionFormat_CumulativeSource")
        End Select
    End Sub

    Private Sub ChangeDistributionFormat_DiscreteSource(p_NewFormat As ArtistCurveFormat)
        ' A single-point source has equal bounds after UpdateInternalWindow, so they are widened
        ' by 1 on each side to give a nonzero span.
        If m_CDFCacheNumPoints = 1 Then
            m_View.DialogConfiguration.Minimum = m_View.DialogConfiguration.Minimum - 1.0
            m_View.DialogConfiguration.Maximum = m_View.DialogConfiguration.Maximum + 1.0
        End If

        m_View.DialogConfiguration.NumberOfPoints = m_CDFCacheNumPoints
        Dim l_Sum As Double
        Dim l_DestinationIndex As Integer
        Dim l_NewX As Double

        Select Case p_NewFormat
            ' A discrete set becomes a General curve by copying the pairs and scaling them to a
            ' maximum of 1.
            Case ArtistCurveFormat.General
                m_DataValues = CType(m_CDFCacheData.Clone, Double(,))
                Me.FunctionPoints_Normalize()
            Case ArtistCurveFormat.Histogram
                ReDim m_DataValues(0, m_CDFCacheNumPoints - 1)
                For index As Integer = 0 To m_CDFCacheNumPoints - 1
                    m_DataValues(0, index) = m_CDFCacheData(1, index)
                Next
                Me.FunctionPoints_Normalize()
            Case ArtistCurveFormat.Cumul, ArtistCurveFormat.CumulD

                ' If we can, fill out the distribution with extra points to give steps.
                '-----------------------------------------------
                If m_CDFCacheNumPoints * 2 - 2 < MAX_NUM_ARTIST_POINTS Then
                    ' Each jump gets two points, one before and one after it, except the first
                    ' (after only) and the last (before only), which gives 2N - 2 points. For
                    ' example, X values 1, 2 and 3 with p 0.2, 0.5 and 0.3 give (1, 0.2), (2,
                    ' 0.2), (2, 0.7) and (3, 0.7).
                    m_View.DialogConfiguration.NumberOfPoints = 2 * m_CDFCacheNumPoints - 2
                    ReDim m_DataValues(1, m_View.DialogConfiguration.NumberOfPoints - 1)
                    l_DestinationIndex = 0
                    l_Sum = 0.0
                    For index As Integer = 0 To m_CDFCacheNumPoints - 1
                        l_NewX = m_CDFCacheData(0, index)
                        If index <> 0 Then
                            m_DataValues(0, l_DestinationIndex) = l_NewX
                            m_DataValues(1, l_DestinationIndex) = l_Sum
                            l_DestinationIndex = l_DestinationIndex + 1

                        End If
                        l_Sum = l_Sum + m_CDFCacheData(1, index)
                        If index <> m_CDFCacheNumPoints - 1 Then
                            m_DataValues(0, l_DestinationIndex) = l_NewX
                            m_DataValues(1, l_DestinationIndex) = l_Sum
                            l_DestinationIndex = l_DestinationIndex + 1
                        End If
                    Next
                Else
                    ' Otherwise, leave the CDF with as many points as it had
                    '-------------------------------------------------------
                    m_View.DialogConfiguration.NumberOfPoints = m_CDFCacheNumPoints
                    ' Above the limit, each X simply gets the running sum.
                    ReDim m_DataValues(1, m_CDFCacheNumPoints - 1)
                    For index As Integer = 0 To m_CDFCacheNumPoints - 1
                        m_DataValues(0, index) = m_CDFCacheData(0, index)
                        l_Sum = l_Sum + m_CDFCacheData(1, index)
                        m_DataValues(1, index) = l_Sum
                    Next index
                End If
                ' The sums are scaled as fractions of the total of all weights, so weights that do
                ' not add up to 1 still give a CDF that reaches 1 at the maximum bound. A CCDF
                ' takes 1 minus each value.
                For index As Integer = 0 To m_View.DialogConfiguration.NumberOfPoints - 1
                    m_DataValues(1, index) = m_DataValues(1, index) / l_Sum
                    If p_NewFormat = ArtistCurveFormat.CumulD Then
                        m_DataValues(1, index) = 1.0 - m_DataValues(1, index)
                    End If
                Next
            Case Else
                Throw New PalException("Distribution Artist unexpected RiskArtistCurveFormat enum at ChangeDistributionFormat_DiscreteSource")
        End Select
    End Sub

    ''' <summary>
    ''' Check data points to see if they are empty or degenerate.
    ''' </summary>
    Private Function DataPoints_DataIsDegenerate() As Boolean
        ' Returns True when the drawing is not completed, or when a histogram, General or Discrete
        ' curve has all-zero values. A completed cumulative curve always returns False. The result
        ' enables or blocks fitting.
        Dim l_Degenerate As Boolean = False
        If m_View.InteractionState <> DistributionArtistDialogConfiguration.InteractionState.CompletedDrawing Then
            l_Degenerate = True
        Else
            Select Case m_View.DialogConfiguration.DistributionFormat
                Case ArtistCurveFormat.Histogram
                    For index As Integer = 0 To m_View.DialogConfiguration.NumberOfPoints - 1
                        If m_DataValues(0, index) <> 0.0 Then Return False
                    Next
                    l_Degenerate = True
                Case ArtistCurveFormat.General, ArtistCurveFormat.Discrete
                    For index As Integer = 0 To m_View.DialogConfiguration.NumberOfPoints - 1
                        If m_DataValues(1, index) <> 0.0 Then Return False
                    Next
                    l_Degenerate = True
                Case ArtistCurveFormat.Cumul, ArtistCurveFormat.CumulD
                    l_Degenerate = False
                Case Else
                    Throw New ArgumentOutOfRangeException("DistributionFormat")
            End Select
        End If
        Return l_Degenerate
    End Function

    Private Function ConstructRiskFunction() As String
        Dim l_RiskFunction As String
        ' Builds the function text through a FitLib handle. It sets the default for the format,
        ' then the bounds as arguments 0 and 1 (except for Discrete), then the tables. It then
        ' reads the text back and appends the name and date attributes. On the normal return path,
        ' both handles are freed.
        Dim l_Handle As IntPtr = FitLib.DistNew()
        Select Case m_View.DialogConfiguration.DistributionFormat
            Case ArtistCurveFormat.General
                FitLib.DistDefault(l_Handle, DistributionType.General)
            Case ArtistCurveFormat.Cumul
                FitLib.DistDefault(l_Handle, DistributionType.Cumul)
            Case ArtistCurveFormat.CumulD
                FitLib.DistDefault(l_Handle, DistributionType.CumulD)
            Case ArtistCurveFormat.Histogram
                FitLib.DistDefault(l_Handle, DistributionType.Histogram)
            Case ArtistCurveFormat.Discrete
                FitLib.DistDefault(l_Handle, DistributionType.Discrete)
            Case Else
                Throw New PalException("Distribution Artist unexpected RiskArtistCurveFormat enum at ConstructRiskFunction")
        End Select

        'This can be a date or a number
        'If date we set placeholder values out of legal range and replace them with date functions below
        Dim dblMinDist As Double = m_View.DialogConfiguration.Minimum
        Dim dblMaxDist As Double = m_View.DialogConfiguration.Maximum
        ' Date serials are round-tripped through Date only when they are valid, as during loading.
        If m_View.DialogConfiguration.DateMode Then
            If DateUtil.IsValidDateSerial(dblMinDist) Then dblMinDist = Date.FromOADate(dblMinDist).ToOADate
            If DateUtil.IsValidDateSerial(dblMaxDist) Then dblMaxDist = Date.FromOADate(dblMaxDist).ToOADate
        End If
        If m_View.DialogConfiguration.DistributionFormat <> ArtistCurveFormat.Discrete Then
            ' In date mode the bounds are set to two fixed negative sentinels. The Replace calls
            ' below swap those sentinels for date function text after FitLib has built the string.
            If m_View.DialogConfiguration.DateMode Then
                FitLib.DistSetArg(l_Handle, 0, -81234123)
                FitLib.DistSetArg(l_Handle, 1, -81234124)
            Else
                FitLib.DistSetArg(l_Handle, 0, dblMinDist)
                FitLib.DistSetArg(l_Handle, 1, dblMaxDist)
            End If
        End If

        Dim tempHandle As IntPtr
        If m_View.DialogConfiguration.DistributionFormat = ArtistCurveFormat.Histogram Then
            ' Histograms pass only the N heights, as table 1; the bounds define where the bars
            ' sit.
            Dim dArr(m_View.DialogConfiguration.NumberOfPoints) As Double
            For index As Integer = 0 To UBound(dArr) - 1
                dArr(index) = m_DataValues(0, index)
            Next
            FitLib.DistSetTable(l_Handle, 1, CShort(m_View.DialogConfiguration.NumberOfPoints), dArr)
        Else
            Dim l_XTable(m_View.DialogConfiguration.NumberOfPoints) As Double
            Dim l_YTable(m_View.DialogConfiguration.NumberOfPoints) As Double
            For index As Integer = 0 To m_View.DialogConfiguration.NumberOfPoints - 1
                ' X values snap to the default rounding scale and are clamped to the bounds.
                ' Probabilities are rounded to 3 decimals, the same precision CopyData uses.
                l_XTable(index) = Me.RoundValueToScaler(m_DataValues(0, index), -1)
                If l_XTable(index) < dblMinDist Then l_XTable(index) = dblMinDist
                If l_XTable(index) > dblMaxDist Then l_XTable(index) = dblMaxDist
                l_YTable(index) = Math.Round(m_DataValues(1, index), 3)
            Next
            FitLib.DistSetTable(l_Handle, 0, CShort(m_View.DialogConfiguration.NumberOfPoints), l_XTable)
            FitLib.DistSetTable(l_Handle, 1, CShort(m_View.DialogConfiguration.NumberOfPoints), l_YTable)
        End If

        l_RiskFunction = FitLib.DistGetRiskFunction(l_Handle)

        If m_View.DialogConfiguration.DateMode And Not m_View.DialogConfiguration.DistributionFormat = ArtistCurveFormat.Histogram And Not m_View.DialogConfiguration.DistributionFormat = ArtistCurveFormat.Discrete Then
            Dim l_Dist As Distribution
            l_Dist = New Distribution(l_RiskFunction)
            tempHandle = FitLib.DistNew()
            FitLib.DistSetRiskFunction(tempHandle, l_RiskFunction, False)
        End If

        'Replace the date placeholders with date functions.
        If m_View.DialogConfiguration.DateMode Then
            l_RiskFunction = l_RiskFunction.Replace("-81234123", DateTimeFunction.USFunctionFromDate(Date.FromOADate(dblMinDist)))
            l_RiskFunction = l_RiskFunction.Replace("-81234124", DateTimeFunction.USFunctionFromDate(Date.FromOADate(dblMaxDist)))
        End If

        ' Dropping the closing parenthesis lets RiskName and RiskIsDate be appended as extra
        ' arguments inside the same call before the parenthesis is restored.
        l_RiskFunction = StringUtil.RemoveTrailingString(l_RiskFunction, ")")
        If m_View.DialogConfiguration.DistributionName <> Nothing Then
            l_RiskFunction += String.Format(",RiskName(""{0}"")", m_View.DialogConfiguration.DistributionName)
        End If
        If m_View.DialogConfiguration.DateMode Then
            l_RiskFunction += ",RiskIsDate(True)"
        End If
        l_RiskFunction += ")"
        If l_Handle <> IntPtr.Zero Then
            FitLib.DistFree(l_Handle)
            l_Handle = IntPtr.Zero
        End If

        If tempHandle <> IntPtr.Zero Then
            FitLib.DistFree(tempHandle)
            tempHandle = IntPtr.Zero
        End If
        Return l_RiskFunction
    End Function

    ''' <summary>
    ''' Does the actual display of the context menu
    ''' </summary>
    Private Sub ContextMenu_ShowDrawingPaneRightClickMenu(vbX As Integer, vbY As Integer, sender As Object)
        Dim l_Inbounds As Boolean
        Dim l_ContextMenu As DevExpress.Utils.Menu.DXPopupMenu = New DevExpress.Utils.Menu.DXPopupMenu(Nothing)
        Dim l_Dirty As Boolean = False

        ' The click coordinates become data values, or DBL_NO_VALUE outside the plot. Being in
        ' bounds requires X in [minimum, maximum) and Y below 1, so either sentinel fails the
        ' test.
        m_ClickDataX = Me.DrawingXtoDataX(vbX, True)
        m_ClickDataY = Me.DrawingYToDataY(vbY, True)
        l_Inbounds = (m_ClickDataX >= m_View.DialogConfiguration.Minimum And
                        m_ClickDataX < m_View.DialogConfiguration.Maximum And
                        m_ClickDataY < 1.0)

        ' Clear all menu items from the context menu.
        '-------------------------------------
        l_ContextMenu.Items.Clear()
        l_ContextMenu.MenuViewType = DevExpress.Utils.Menu.MenuViewType.Menu
        ' Undo is available after a drag
        '--------------------------------
        If m_DragUndoAvailable Then
            ' Undo is listed first whenever a drag snapshot exists, even when the click is not on
            ' the drawing.
            DXPopupMenuUtil.AddMenuItem(l_ContextMenu,
                Localizer.MenuItemText("PopupMenu", "UndoDrag", Nothing, Nothing, Nothing),
                AddressOf Me.DragOperation_ApplyUndo,
                True, False, Nothing, Nothing)
        End If

        ' Right-Click option menu sets
        '-----------------------------------------------------
        If vbX <> 0 And vbY <> 0 And m_View.InteractionState = DistributionArtistDialogConfiguration.InteractionState.CompletedDrawing Then
            ' Select what is under the cursor
            Me.Selection_Set(vbX, vbY, True, False)
            ' The right-click hit is saved because the menu handlers run later, after hovering may
            ' have changed the live selection.
            m_ClickSelectionMode = m_View.SelectionMode
            m_ClickSelectedPoint = m_SelectionIndex

            ' Should we add a new point?
            If (m_View.DialogConfiguration.DistributionFormat = ArtistCurveFormat.General Or
                m_View.DialogConfiguration.DistributionFormat = ArtistCurveFormat.Cumul Or
                m_View.DialogConfiguration.DistributionFormat = ArtistCurveFormat.CumulD) And
                m_View.SelectionMode = DistributionArtistDialogConfiguration.SelectionMode.None And
                l_Inbounds And
                m_View.DialogConfiguration.NumberOfPoints < MAX_NUM_ARTIST_POINTS Then
                ' Add Point is offered for curve formats when the click is on empty space inside
                ' the bounds and the point cap has not been reached.
                DXPopupMenuUtil.AddMenuItem(l_ContextMenu,
                    Localizer.MenuItemText("PopupMenu", "AddPoint", Nothing, Nothing, Nothing),
                    AddressOf Me.ContextMenu_AddDataPoint,
                    True, False, Nothing, Nothing)
                l_Dirty = True
            End If
            If Not (m_View.DialogConfiguration.DistributionFormat = ArtistCurveFormat.Histogram) And
               m_View.SelectionMode = DistributionArtistDialogConfiguration.SelectionMode.CurvePoint And
               m_View.DialogConfiguration.NumberOfPoints > 1 Then
                ' Remove Point is offered on a selected curve point when more than one point
                ' remains.
                DXPopupMenuUtil.AddMenuItem(l_ContextMenu,
                    Localizer.MenuItemText("PopupMenu", "RemovePoint", Nothing, Nothing, Nothing),
                    AddressOf Me.ContextMenu_RemovePoint,
                    True, False, Nothing, Nothing)
                l_Dirty = True
            End If
            If (m_View.DialogConfiguration.DistributionFormat = ArtistCurveFormat.Histogram And
                 m_View.SelectionMode = DistributionArtistDialogConfiguration.SelectionMode.HistogramBar And
                 m_View.DialogConfiguration.NumberOfPoints < MAX_NUM_ARTIST_POINTS) Or
               (m_View.DialogConfiguration.DistributionFormat = ArtistCurveFormat.Discrete And
                 m_View.SelectionMode = DistributionArtistDialogConfiguration.SelectionMode.None And
                 l_Inbounds And
                 m_View.DialogConfiguration.NumberOfPoints < MAX_NUM_ARTIST_POINTS) Then
                ' Add Bar is offered on a selected histogram bar, which is then duplicated, or on
                ' empty space inside discrete bounds, where a point is added at the click.
                DXPopupMenuUtil.AddMenuItem(l_ContextMenu,
                    Localizer.MenuItemText("PopupMenu", "AddBar", Nothing, Nothing, Nothing),
                    AddressOf Me.ContextMenu_AddBar,
                    True, False, Nothing, Nothing)
                l_Dirty = True
            End If
            If (m_View.DialogConfiguration.DistributionFormat = ArtistCurveFormat.Histogram And
                  m_View.SelectionMode = DistributionArtistDialogConfiguration.SelectionMode.HistogramBar And
                  m_View.DialogConfiguration.NumberOfPoints > 1) Or
                 (m_View.DialogConfiguration.DistributionFormat = ArtistCurveFormat.Discrete And
                  (m_View.SelectionMode = DistributionArtistDialogConfiguration.SelectionMode.DiscreteBarPoint Or
                   m_View.SelectionMode = DistributionArtistDialogConfiguration.SelectionMode.DiscreteBar) And
                  m_View.DialogConfiguration.NumberOfPoints > 1) Then
                ' Remove Bar is offered on a selected histogram bar, or on a discrete bar or bar
                ' point, as long as more than one remains.
                DXPopupMenuUtil.AddMenuItem(l_ContextMenu,
                    Localizer.MenuItemText("PopupMenu", "RemoveBar", Nothing, Nothing, Nothing),
                    AddressOf Me.ContextMenu_RemoveBar,
                    True, False, Nothing, Nothing)
                l_Dirty = True
            End If
        End If
        ' Commands that we always have available
        '----------------------------------------------------

        DXPopupMenuUtil.AddMenuItem(l_ContextMenu,
            Localizer.MenuItemText("PopupMenu", "DrawNewCurve", Nothing, Nothing, Nothing),
            AddressOf Me.DoDrawNewCurve, True, l_Dirty, Nothing, Nothing)
        ' Fitting is enabled only when the data is not degenerate. Draw New Curve, Copy Graph and
        ' Copy Data are always listed.
        DXPopupMenuUtil.AddMenuItem(l_ContextMenu,
            Localizer.MenuItemText("PopupMenu", "FitCurve", Nothing, Nothing, Nothing),
            AddressOf Me.ContextMenu_FitCurve, Not (Me.DataPoints_DataIsDegenerate()), False, Nothing, Nothing)
        DXPopupMenuUtil.AddMenuItem(l_ContextMenu,
            Localizer.MenuItemText("PopupMenu", "CopyGraph", Nothing, Nothing, Nothing),
            AddressOf Me.ContextMenu_CopyGraph, True, True, Nothing, Nothing)
        DXPopupMenuUtil.AddMenuItem(l_ContextMenu,
            Localizer.MenuItemText("PopupMenu", "CopyData", Nothing, Nothing, Nothing),
            AddressOf ContextMenu_CopyData, True, False, Nothing, Nothing)

        ' Show the menu.
        '----------------------------------------------------------------------
        Dim l_ControlMenu As System.Windows.Forms.Control = DirectCast(sender, System.Windows.Forms.Control)
        ' The menu opens at the current mouse position, converted to the sender control's
        ' coordinates.
        l_ContextMenu.ShowPopup(l_ControlMenu, l_ControlMenu.PointToClient(System.Windows.Forms.Control.MousePosition))
    End Sub

    Private Sub ContextMenu_AddDataPoint(sender As Object, e As System.EventArgs)
        ' Uses the saved right-click position, so the point lands where the menu was opened.
        Me.AddDataPoint(m_ClickDataX, m_ClickDataY)
    End Sub

    Private Sub ContextMenu_RemovePoint(sender As Object, e As System.EventArgs)
        Me.RemoveDataPoint(m_ClickSelectedPoint)
    End Sub

    Private Sub ContextMenu_AddBar(sender As Object, e As System.EventArgs)
        If m_View.DialogConfiguration.DistributionFormat = ArtistCurveFormat.Histogram Then
            ' Histograms insert a copy of the clicked bar; discrete curves add a point at the
            ' click position.
            Me.InsertHistogramBar(m_ClickSelectedPoint)
        Else
            Me.AddDataPoint(m_ClickDataX, m_ClickDataY)
        End If
    End Sub

    Private Sub ContextMenu_RemoveBar(sender As Object, e As System.EventArgs)
        If m_View.DialogConfiguration.DistributionFormat = ArtistCurveFormat.Histogram Then
            Me.RemoveHistogramBar(m_ClickSelectedPoint)
            Return
        End If
        Me.RemoveDataPoint(m_ClickSelectedPoint)
    End Sub

    Private Sub ContextMenu_FitCurve(sender As Object, e As System.EventArgs)
        ' Fitting runs only on non-degenerate data.
        If Not Me.DataPoints_DataIsDegenerate Then Me.FitCurve()
    End Sub

    Private Sub ContextMenu_CopyGraph(sender As Object, e As System.EventArgs)
        m_View.CopyGraph()
    End Sub

    Private Sub ContextMenu_CopyData(sender As Object, e As System.EventArgs)
        Me.CopyData()
    End Sub

    Private Sub FitCurve()
        ' Only a completed drawing is fitted, and only for the CDF format or a format whose
        ' numeric value is 0. Any other format shows a warning instead.
        If m_View.InteractionState = DistributionArtistDialogConfiguration.InteractionState.CompletedDrawing Then
            If CInt(m_View.DialogConfiguration.DistributionFormat) <> 0 And Not m_View.DialogConfiguration.DistributionFormat = ArtistCurveFormat.Cumul Then
                DirectCast(g_Context, WinFormsProductContext).DisplayFormMessage(CType(m_View, System.Windows.Forms.Form), Me.Localizer.Message("FitDataPointsWarning", Nothing, Nothing, Nothing), Nothing)
            Else
                Try
                    Dim l_ActiveFormPoints(,) As Double
                    ' The fit receives N + 2 points: the minimum at probability 0, then the
                    ' points, then the maximum at 1 for a CDF and 0 otherwise.
                    ReDim l_ActiveFormPoints(1, m_View.DialogConfiguration.NumberOfPoints + 1)
                    l_ActiveFormPoints(0, 0) = m_View.DialogConfiguration.Minimum
                    l_ActiveFormPoints(1, 0) = 0.0
                    For i As Integer = 1 To m_View.DialogConfiguration.NumberOfPoints
                        l_ActiveFormPoints(0, i) = m_DataValues(0, i - 1)
                        l_ActiveFormPoints(1, i) = m_DataValues(1, i - 1)
                    Next
                    l_ActiveFormPoints(0, m_View.DialogConfiguration.NumberOfPoints + 1) = m_View.DialogConfiguration.Maximum
                    l_ActiveFormPoints(1, m_View.DialogConfiguration.NumberOfPoints + 1) = CType(IIf(m_View.DialogConfiguration.DistributionFormat = ArtistCurveFormat.Cumul, 1, 0), Double)
                    ' X values must strictly increase, so any that don't are nudged one
                    ' hundred-millionth of the span past their predecessor. For example, bounds
                    ' 0..10 give a nudge of 1e-7.
                    For index As Integer = 2 To m_View.DialogConfiguration.NumberOfPoints + 2
                        If l_ActiveFormPoints(0, index - 1) <= l_ActiveFormPoints(0, index - 2) Then l_ActiveFormPoints(0, index - 1) = l_ActiveFormPoints(0, index - 2) + (m_View.DialogConfiguration.Maximum - m_View.DialogConfiguration.Minimum) / 100000000
                    Next

                    Dim l_FitDefinition As New FitDefinition(g_Context, m_View.DialogConfiguration.DistributionFormat, l_ActiveFormPoints, m_View.DialogConfiguration.DateMode, m_View.DialogConfiguration.DistributionName)
                    ' Failures while building or running the fit are shown as an error on this
                    ' form, and the drawing is left unchanged.
                    DistributionFitting.PerformFitInteractively(l_FitDefinition, False, CType(m_View, System.Windows.Forms.Form))
                Catch ex As Exception
                    DirectCast(g_Context, WinFormsProductContext).DisplayFormError(CType(m_View, System.Windows.Forms.Form), ex.Message, Nothing, Nothing, Nothing, -1)
                End Try
            End If
        End If
    End Sub

End Class
