' Drives a clickable step-by-step navigator drawn with named shapes on example worksheets, and
' lays those shapes out on demand. Every behaviour starts from IdentifyShape, which parses a shape
' name of the form Prefix_Uniquifier_Step into a ShapeInfo; the handlers then loop over the
' sheet's shapes and show, hide or recolour them by type and step number. HandleExampleFileOpen
' and the expand handler both finish by selecting step 1, so step 1 is the default view.
' StandardizeExampleFileFormatting is a separate layout pass that moves and sizes the same named
' shapes and sets column widths for one of the StandardizationType layouts.
Option Strict On

Imports System.IO
Imports Microsoft.Office.Interop

Imports Galvator.DT.Core

Public Class ExampleNavigator

  ''' <summary>
  ''' Result of parsing one shape name; a zeroed value (from Dim ... = Nothing) has Type None,
  ''' Uniquifier Nothing and ExampleStep 0, which is also what a name without a second or third
  ''' segment leaves behind.
  ''' </summary>
  Private Structure ShapeInfo
    Public Property Type As ShapeType

    Public Property Uniquifier As String

    Public Property ExampleStep As Integer
  End Structure

  ''' <summary>
  ''' None must stay first so that a zeroed ShapeInfo reads as an unrecognised shape that every
  ''' handler ignores.
  ''' </summary>
  Private Enum ShapeType
    None
    Action
    HeaderText
    ExampleStep
    Collapser
    Expander
    Instructions
    NextFile
  End Enum

  ''' <summary>
  ''' Values run from 0 (GettingStarted) to 8 (CorrelateInputs); these numbers are what the user
  ''' types in StandardizeExampleFileFormatting.
  ''' </summary>
  Private Enum StandardizationType
    GettingStarted
    DataVisualization
    SingleFit
    FitTS
    DefineTS
    OptimizationRecipe
    OptimizationBudget
    OptimizationGrouping
    CorrelateInputs
  End Enum

  ''' <summary>
  ''' Each prefix is compared against the whole text before the first underscore of a shape name,
  ''' e.g. "ExampleAction_A_2" has prefix ExampleAction, uniquifier "A" and step 2.
  ''' </summary>
  Private Const SHAPE_PREFIX_ACTION As String = "ExampleAction"
  Private Const SHAPE_PREFIX_HEADER_TEXT As String = "ExampleHeaderText"
  Private Const SHAPE_PREFIX_EXAMPLESTEP As String = "ExampleStep"
  Private Const SHAPE_PREFIX_COLLAPSER As String = "ExampleCollapser"
  Private Const SHAPE_PREFIX_EXPANDER As String = "ExampleExpander"
  Private Const SHAPE_PREFIX_INSTRUCTIONS As String = "ExampleInstructions"
  Private Const SHAPE_PREFIX_NEXT_FILE As String = "ExampleNextFile"
  ''' <summary>
  ''' Looked up by its exact name only; its first segment does not equal any prefix, so
  ''' IdentifyShape returns None for it and the expand, collapse and open handlers leave it alone.
  ''' </summary>
  Private Const SHAPE_PREFIX_NEXT_FILE_LABEL As String = "ExampleNextFileLabel"

  Private Const RANGE_NAME_EXAMPLE_NAVIGATION_ROW As String = "ExampleNavigationRow"
  Private Const RANGE_NAME_EXAMPLE_NEXT_FILE_NAME As String = "ExampleNextFileName"
  Private Const RANGE_NAME_EXAMPLE_PRODUCT_NAME As String = "ExampleProductName"

  ''' <summary>
  ''' The file counts as a navigable example only when the workbook carries the product-name defined
  ''' name and its text equals the add-in's product name exactly, with case significant (binary
  ''' compare).
  ''' </summary>
  Public Shared Function IsNavigableExampleFile(p_Context As AddinContext, p_Workbook As Excel.Workbook) As Boolean
    Dim productName As String = XLWorkbook.DefinedNameGetStringValue(p_Workbook, RANGE_NAME_EXAMPLE_PRODUCT_NAME, Nothing)
    If productName Is Nothing Then
      Return False
    End If
    Return StrComp(productName, p_Context.ProductName, CompareMethod.Binary) = 0
  End Function

  ''' <summary>
  ''' On open, clears the glow on every recognised navigator shape of the active sheet, then
  ''' highlights step 1. If the active sheet is not a worksheet the cast throws, and that failure,
  ''' like any other here, is caught and ignored.
  ''' </summary>
  Public Shared Sub HandleExampleFileOpen(p_COntext As AddinContext, p_Workbook As Excel.Workbook)
    Dim ws As Excel.Worksheet
    Try
      ' Reset some example file formatting
      ws = CType(p_Workbook.ActiveSheet, Excel.Worksheet)
      For Each shape As Excel.Shape In ws.Shapes
        Dim info As ShapeInfo = IdentifyShape(shape.Name)
        If info.Type <> ShapeType.None Then
          SetShapeGlow(shape, False)
        End If
      Next

      SelectExampleStep(ws, 1)
    Catch excp As Exception
    End Try
  End Sub

  ''' <summary>
  ''' Entry point for a click on a named shape. Instructions, ExampleStep and unrecognised shapes
  ''' fall through the Select without effect; any exception is shown through the context with a
  ''' localised message instead of propagating.
  ''' </summary>
  Public Shared Sub HandleShapeClick(p_Context As AddinContext, p_Worksheet As Excel.Worksheet, p_ShapeName As String)
    Try
      Dim info As ShapeInfo = IdentifyShape(p_ShapeName)
      Select Case info.Type
        Case ShapeType.Expander
          ExpandExampleNavigator(p_Worksheet)
        Case ShapeType.Collapser
          CollapseExampleNavigator(p_Worksheet)
        Case ShapeType.Action
          SelectExampleStep(p_Worksheet, info.ExampleStep)
        Case ShapeType.HeaderText
          SelectExampleStep(p_Worksheet, info.ExampleStep)
        Case ShapeType.NextFile
          SwitchToNextFile(p_Context, p_Worksheet)
      End Select
      GCUtil.CollectAndRunFinalizers()
    Catch excp As Exception
      p_Context.DisplayAppException(excp, LocalizationMessage(p_Context, "NavigatingExampleError"), False)
    End Try
  End Sub

  ''' <summary>
  ''' Grows the navigation row to 100 points (skipped if the named row is missing), shows the
  ''' navigator buttons, headers, instructions and collapser, and hides the expander. ExampleStep
  ''' content is not touched in this loop; SelectExampleStep then shows only step 1's content.
  ''' </summary>
  Private Shared Sub ExpandExampleNavigator(p_Worksheet As Excel.Worksheet)
    Dim navigationRow As Excel.Range = FindExampleNavigationRow(p_Worksheet)
    If navigationRow IsNot Nothing Then
      navigationRow.RowHeight = 100
    End If
    For Each shape As Excel.Shape In p_Worksheet.Shapes
      Dim info As ShapeInfo = IdentifyShape(shape.Name)
      Select Case info.Type
        Case ShapeType.Action, ShapeType.HeaderText, ShapeType.NextFile
          SetShapeVisibility(shape, True)
        Case ShapeType.Collapser
          SetShapeVisibility(shape, True)
        Case ShapeType.Expander
          SetShapeVisibility(shape, False)
        Case ShapeType.Instructions
          SetShapeVisibility(shape, True)
      End Select
    Next
    SelectExampleStep(p_Worksheet, 1)
  End Sub

  ''' <summary>
  ''' Hides every recognised shape except the expander, including all ExampleStep content, then
  ''' shrinks the navigation row to the height of the row directly below it.
  ''' </summary>
  Private Shared Sub CollapseExampleNavigator(p_Worksheet As Excel.Worksheet)
    For Each shape As Excel.Shape In p_Worksheet.Shapes
      Dim info As ShapeInfo = IdentifyShape(shape.Name)
      If info.Type <> ShapeType.None Then
        SetShapeVisibility(shape, info.Type = ShapeType.Expander)
      End If
    Next
    Dim navigationRow As Excel.Range = FindExampleNavigationRow(p_Worksheet)
    If navigationRow IsNot Nothing Then
      navigationRow.RowHeight = navigationRow.Offset(1, 0).RowHeight
    End If
  End Sub

  ''' <summary>
  ''' Marks one step as current: its action button and header get the selected colours, every other
  ''' step's get the unselected ones, and only ExampleStep shapes whose number equals p_ExampleStep
  ''' stay visible. ExampleStep shapes named without a step number carry step 0 and so are hidden
  ''' for any step from 1 up.
  ''' </summary>
  Private Shared Sub SelectExampleStep(p_Worksheet As Excel.Worksheet, p_ExampleStep As Integer)
    For Each shape As Excel.Shape In p_Worksheet.Shapes
      Dim info As ShapeInfo = IdentifyShape(shape.Name)
      Select Case info.Type
        Case ShapeType.Action
          SetActionButtonColors(shape, p_ExampleStep = info.ExampleStep)
        Case ShapeType.HeaderText
          SetHeaderTextColors(shape, p_ExampleStep = info.ExampleStep)
        Case ShapeType.ExampleStep
          SetShapeVisibility(shape, p_ExampleStep = info.ExampleStep)
      End Select
    Next
  End Sub

  ''' <summary>
  ''' Opens the next example named by a sheet-level defined name, resolved relative to the folder of
  ''' the current workbook, then closes the current one. Opening happens first, so if the open
  ''' throws, the current workbook is still there.
  ''' </summary>
  Private Shared Sub SwitchToNextFile(p_Context As AddinContext, p_Worksheet As Excel.Worksheet)
    Dim workbook As Excel.Workbook = XLWorksheet.ParentWorkbook(p_Worksheet)
    Dim excelApp As Excel.Application = workbook.Application
    Dim nextFileName As String = XLWorksheet.DefinedNameGetStringValue(p_Worksheet, RANGE_NAME_EXAMPLE_NEXT_FILE_NAME, Nothing)
    If String.IsNullOrWhiteSpace(nextFileName) Then
      Throw New PalDisplayableException(LocalizationMessage(p_Context, "NextFileExampleNotSpecified"))
    End If
    ' A workbook folder F and a name N give F\N; N may itself contain a subfolder part, since it
    ' is appended as is.
    Dim newFilePath As String = workbook.Path & "\" & nextFileName
    If Not File.Exists(newFilePath) Then
      Throw New PalDisplayableException(LocalizationMessage(p_Context, "ExampleFileNotExist", newFilePath))
    End If
    excelApp.Workbooks.Open(newFilePath)
    XLWorkbook.CloseSilently(workbook)
  End Sub

  Private Shared Sub SetShapeVisibility(p_Shape As Excel.Shape, p_Visible As Boolean)
    ' Converts the Boolean into the Office tri-state that Shape.Visible expects.
    p_Shape.Visible = CType(If(p_Visible, Microsoft.Office.Core.MsoTriState.msoTrue, Microsoft.Office.Core.MsoTriState.msoFalse), Microsoft.Office.Core.MsoTriState)
  End Sub

  Private Shared Sub SetShapeGlow(p_Shape As Excel.Shape, p_GlowState As Boolean)
    ' True gives a 5-point glow; False gives a radius just above zero rather than exactly zero.
    p_Shape.Glow.Radius = If(p_GlowState, 5.0F, 0.00000001F)
  End Sub

  ''' <summary>
  ''' Selected buttons get the same ARGB(255, 0, 112, 192) colour for outline and text; unselected
  ''' ones get a black outline with dark gray text.
  ''' </summary>
  Private Shared Sub SetActionButtonColors(p_Shape As Excel.Shape, p_Selected As Boolean)
    Dim lineColor As Color = If(p_Selected, Color.FromArgb(255, 0, 112, 192), Color.Black)
    Dim textColor As Color = If(p_Selected, Color.FromArgb(255, 0, 112, 192), Color.DarkGray)

    p_Shape.Line.ForeColor.RGB = ColorUtil.ColorToCOMRGBInteger(lineColor, False)
    p_Shape.TextFrame2.TextRange.Font.Fill.ForeColor.RGB = ColorUtil.ColorToCOMRGBInteger(textColor, False)
  End Sub

  Private Shared Sub SetHeaderTextColors(p_Shape As Excel.Shape, p_Selected As Boolean)
    ' Header shapes use one colour for both outline and text: black when selected, dark gray
    ' otherwise.
    Dim rgbColor As Integer = ColorUtil.ColorToCOMRGBInteger(If(p_Selected, Color.Black, Color.DarkGray), False)
    p_Shape.Line.ForeColor.RGB = rgbColor
    p_Shape.TextFrame2.TextRange.Font.Fill.ForeColor.RGB = rgbColor
  End Sub

  ''' <summary>
  ''' Returns Nothing when the sheet has no range of that name (Range throws), so the expand and
  ''' collapse handlers skip the row-height change.
  ''' </summary>
  Private Shared Function FindExampleNavigationRow(p_Worksheet As Excel.Worksheet) As Excel.Range
    Try
      Return p_Worksheet.Range(RANGE_NAME_EXAMPLE_NAVIGATION_ROW)
    Catch e As Exception
      Return Nothing
    End Try
  End Function

  ''' <summary>
  ''' Splits into at most three parts, so any further underscores stay inside the step part, and
  ''' CInt on that text then throws. Any exception, including a non-numeric step, turns the result
  ''' into type None, but a uniquifier already read is kept. Example: "ExampleStep_GlowB_3" gives
  ''' ExampleStep, "GlowB", step 3.
  ''' </summary>
  Private Shared Function IdentifyShape(p_ShapeName As String) As ShapeInfo
    Dim info As ShapeInfo = Nothing
    Try
      Dim parts As String() = p_ShapeName.Split(New Char() {"_"c}, 3)
      Select Case parts(0)
        Case SHAPE_PREFIX_ACTION
          info.Type = ShapeType.Action
        Case SHAPE_PREFIX_HEADER_TEXT
          info.Type = ShapeType.HeaderText
        Case SHAPE_PREFIX_EXAMPLESTEP
          info.Type = ShapeType.ExampleStep
        Case SHAPE_PREFIX_COLLAPSER
          info.Type = ShapeType.Collapser
        Case SHAPE_PREFIX_EXPANDER
          info.Type = ShapeType.Expander
        Case SHAPE_PREFIX_INSTRUCTIONS
          info.Type = ShapeType.Instructions
        Case SHAPE_PREFIX_NEXT_FILE
          info.Type = ShapeType.NextFile
        Case Else
          info.Type = ShapeType.None
      End Select
      If parts.Length >= 2 Then
        info.Uniquifier = parts(1)
      End If
      If parts.Length >= 3 Then
        info.ExampleStep = CInt(parts(2))
      End If
    Catch excp As Exception
      info.Type = ShapeType.None
    End Try
    Return info
  End Function

  ''' <summary>
  ''' Returns the first shape, in collection order, with the given type and step; step 0 matches
  ''' shapes whose name has no third segment (or an explicit 0).
  ''' </summary>
  Private Shared Function FindShape(p_Worksheet As Excel.Worksheet, p_Type As ShapeType, p_StepIndex As Integer) As Excel.Shape
    For Each shape As Excel.Shape In p_Worksheet.Shapes
      Dim info As ShapeInfo = IdentifyShape(shape.Name)
      If info.Type = p_Type AndAlso info.ExampleStep = p_StepIndex Then
        Return shape
      End If
    Next
    Return Nothing
  End Function

  ''' <summary>
  ''' Asks for a layout number and re-lays out the sheet. The typed text is converted numerically,
  ''' so 0 means GettingStarted and 8 CorrelateInputs; any other number reaches Case Else and
  ''' throws, and non-numeric text fails in the conversion itself.
  ''' </summary>
  Public Shared Sub StandardizeExampleFileFormatting(p_Context As AddinContext, p_Worksheet As Excel.Worksheet)
    Dim selectedType As StandardizationType = CType(InputBox(LocalizationMessage(p_Context, "StandarizationType")), StandardizationType)
    Select Case selectedType
      Case StandardizationType.GettingStarted,
           StandardizationType.DataVisualization,
           StandardizationType.SingleFit,
           StandardizationType.FitTS,
           StandardizationType.DefineTS,
           StandardizationType.OptimizationRecipe,
           StandardizationType.OptimizationBudget,
           StandardizationType.OptimizationGrouping,
           StandardizationType.CorrelateInputs
        ' The layout steps run at 100% zoom and the window is left at 90% afterwards.
        p_Worksheet.Application.ActiveWindow.Zoom = 100
        FormatAndAlignStepSelectorShapes(p_Context, p_Worksheet, selectedType)
        AlignAndConfigureGlowShapes(p_Context, p_Worksheet, selectedType)
        AlignAndConfigureStepShapes(p_Context, p_Worksheet, selectedType)
        AlignAndConfigureImageShapes(p_Context, p_Worksheet, selectedType)
        ' Column widths are set after the shapes are placed. Glow shapes are set to move and size
        ' with cells, so they stretch with the new widths, while step-selector, step and image
        ' shapes only move.
        ConfigureColumWidths(p_Context, p_Worksheet, selectedType)
        ' Clears the fill colour of every cell on the sheet.
        p_Worksheet.Cells.Interior.ColorIndex = Excel.XlColorIndex.xlColorIndexAutomatic
        p_Worksheet.Application.ActiveWindow.Zoom = 90
      Case Else
        Throw New ArgumentOutOfRangeException("Unknown Standardization Type")
    End Select
  End Sub

  ''' <summary>
  ''' Stacks the action buttons down a column, each with its header below it. Steps are visited 1,
  ''' 2, 3... until the first missing action number, so a gap in numbering ends the layout there. A
  ''' sheet without action step 1 is rejected.
  ''' </summary>
  Private Shared Sub FormatAndAlignStepSelectorShapes(p_Context As AddinContext, p_Worksheet As Excel.Worksheet,
                                                      p_StandardizationType As StandardizationType)
    ' Check if at least first action exists
    If ExampleNavigator.FindShape(p_Worksheet, ExampleNavigator.ShapeType.Action, 1) Is Nothing Then
      Throw New PalDisplayableException(LocalizationMessage(p_Context, "RootExampleActionShapeNotFound"))
    End If

    ' Buttons start horizontally at the centre of column A and vertically at the top of row 5.
    Dim left As Single = CSng(CType(p_Worksheet.Columns(1), Excel.Range).Left) + CSng(CType(p_Worksheet.Columns(1), Excel.Range).Width) / 2
    Dim top As Single = CSng(CType(p_Worksheet.Rows(5), Excel.Range).Top)

    Dim stepIndex As Integer = 1
    Do
      Dim actShape As Excel.Shape = ExampleNavigator.FindShape(p_Worksheet, ExampleNavigator.ShapeType.Action, stepIndex)
      If actShape Is Nothing Then
        Exit Do
      End If
      Dim stepText As String = actShape.TextEffect.Text
      If Not String.IsNullOrEmpty(stepText) Then
        stepText = StringUtil.RemoveTrailingString(stepText, ".")
        actShape.TextEffect.Text = stepText
      End If
      actShape.Left = left
      ' Aspect lock is released so width and height can both be set to 36, giving a square, and is
      ' locked again afterwards.
      actShape.LockAspectRatio = Microsoft.Office.Core.MsoTriState.msoFalse
      actShape.Width = 36
      actShape.Height = 36
      actShape.TextEffect.FontName = "Arial"
      actShape.TextEffect.FontSize = 16
      actShape.LockAspectRatio = Microsoft.Office.Core.MsoTriState.msoTrue
      actShape.TextFrame2.WordWrap = Microsoft.Office.Core.MsoTriState.msoFalse
      actShape.Placement = Excel.XlPlacement.xlMove
      actShape.Top = top

      ' Each step's block is 36 + 7.82 for the button plus 54 + 15.6 for a header, i.e. 113.42
      ' points per step when both exist; without a header the next button follows 43.82 points
      ' lower.
      top += CSng(actShape.Height) + 7.82!
      Dim headerShape As Excel.Shape = ExampleNavigator.FindShape(p_Worksheet, ExampleNavigator.ShapeType.HeaderText, stepIndex)
      If headerShape IsNot Nothing Then
        headerShape.Left = left - 10
        headerShape.Top = top
        headerShape.TextFrame2.AutoSize = Microsoft.Office.Core.MsoAutoSize.msoAutoSizeNone
        headerShape.TextEffect.FontName = "Arial"
        headerShape.TextEffect.FontSize = 12.5
        headerShape.Width = 115
        headerShape.Height = 54
        headerShape.Placement = Excel.XlPlacement.xlMove
        top += CSng(headerShape.Height) + 10 * 1.56!
      End If
      stepIndex += 1
    Loop

    ' The next-file button is looked up with step 0, so it must be named without a step number;
    ' only its horizontal position is aligned with the buttons.
    Dim nextFileShape As Excel.Shape = ExampleNavigator.FindShape(p_Worksheet, ExampleNavigator.ShapeType.NextFile, 0)
    If nextFileShape IsNot Nothing Then
      nextFileShape.Left = left
    End If

    ' The next-file label is moved to the left edge of column D; if no shape has that name, the
    ' lookup throws and the label is left as it is.
    Try
      Dim labelShape As Excel.Shape = p_Worksheet.Shapes.Item(ExampleNavigator.SHAPE_PREFIX_NEXT_FILE_LABEL)
      Dim parentColLeft As Single = CSng(CType(p_Worksheet.Columns(4), Excel.Range).Left)
      labelShape.Left = parentColLeft
    Catch e As Exception
      'nop
    End Try
  End Sub

  Private Shared Sub ConfigureColumWidths(p_Context As AddinContext, p_Worksheet As Excel.Worksheet,
                                          p_StandardizationType As StandardizationType)
    ' Entry i applies to column i + 1, so GettingStarted sets A to 9, B to 9, C to 7, D to 39 and
    ' so on. An entry of -1 leaves that column's width unchanged, and columns past the end of the
    ' array are not touched.
    Dim colWidths As Single()
    Select Case p_StandardizationType
      Case StandardizationType.GettingStarted
        colWidths = New Single() {9, 9, 7, 39, 17, 3, 3, 10, 10, 10, 3, 10, 10, 10, 10, 3, 3}
      Case StandardizationType.DataVisualization
        colWidths = New Single() {-1, -1, -1, 8, 18, 18, 18, 18, 3, 3, -1, -1, -1, -1, -1, -1, -1, -1, 3}
      Case StandardizationType.SingleFit
        colWidths = New Single() {-1, -1, -1, 8, 18, 18, 18, 18, 3, 3, -1, -1, -1, -1, -1, -1, -1, -1, 3}
      Case StandardizationType.FitTS
        colWidths = New Single() {-1, -1, -1, 10, 20, 3, 3, -1, -1, -1, -1, -1, -1, 3}
      Case StandardizationType.DefineTS
        colWidths = New Single() {-1, -1, -1, -1, -1, 3, 3, -1, -1, -1, -1, -1, -1, 3}
      Case StandardizationType.OptimizationRecipe
        colWidths = New Single() {-1, -1, -1, -1, -1, -1, -1, -1, -1, -1, -1, -1, 3, -1, -1, 3, 3}
      Case StandardizationType.OptimizationBudget
        colWidths = New Single() {-1, -1, -1, -1, -1, -1, -1, -1, -1, -1, 3, 3}
      Case StandardizationType.OptimizationGrouping
        colWidths = New Single() {-1, -1, -1, -1, -1, -1, -1, -1, -1, -1, 3, -1, 3}
      Case StandardizationType.CorrelateInputs
        colWidths = New Single() {-1, -1, -1, -1, -1, 3, -1, -1, -1, -1, 11, 11, 11, 11, 11, 3, 3}
      Case Else
        Throw New ArgumentOutOfRangeException("Unknown Standardization Type")
    End Select
    For colIndex As Integer = 0 To colWidths.Length - 1
      If colWidths(colIndex) > 0 Then
        CType(p_Worksheet.Columns(colIndex + 1), Excel.Range).ColumnWidth = colWidths(colIndex)
      End If
    Next

  End Sub

  ''' <summary>
  ''' Handles ExampleStep shapes whose uniquifier starts with "Glow" (any case). Each one is moved
  ''' to the anchor cell picked by its Glow letter for this layout, or left where it is when there
  ''' is no anchor, then snapped so that all four edges lie on cell gridlines.
  ''' </summary>
  Private Shared Sub AlignAndConfigureGlowShapes(p_Context As AddinContext, p_Worksheet As Excel.Worksheet,
                                                 p_StandardizationType As StandardizationType)
    For Each shape As Excel.Shape In p_Worksheet.Shapes
      Dim info As ShapeInfo = IdentifyShape(shape.Name)
      Dim uniquifier As String = info.Uniquifier

      ' A shape of type ExampleStep must have a uniquifier segment here, since StartsWith is
      ' called on it directly.
      If info.Type = ShapeType.ExampleStep AndAlso uniquifier.StartsWith("Glow", StringComparison.InvariantCultureIgnoreCase) Then
        Dim anchor As Excel.Range = Nothing

        Select Case p_StandardizationType
          Case StandardizationType.GettingStarted
            anchor = Nothing
          Case StandardizationType.DataVisualization
            ' The optional arguments fill slots A to E in order, so a layout listing fewer cells
            ' leaves the later letters without an address.
            anchor = GetGlowAnchorCell(uniquifier, p_Worksheet, "E4")
          Case StandardizationType.SingleFit
            anchor = GetGlowAnchorCell(uniquifier, p_Worksheet, "F4", "E4")
          Case StandardizationType.FitTS
            anchor = GetGlowAnchorCell(uniquifier, p_Worksheet, "E5", "E167", "E89")
          Case StandardizationType.DefineTS
            anchor = GetGlowAnchorCell(uniquifier, p_Worksheet, "D7", "E13")
          Case StandardizationType.OptimizationRecipe
            anchor = GetGlowAnchorCell(uniquifier, p_Worksheet, "D4", "E5", "N5", "D11", "J11")
          Case StandardizationType.OptimizationBudget
            anchor = GetGlowAnchorCell(uniquifier, p_Worksheet, "D4", "E4", "F15", "E4", "I4")
          Case StandardizationType.OptimizationGrouping
            anchor = GetGlowAnchorCell(uniquifier, p_Worksheet, "E4", "O4", "E6", "L6", "N27")
          Case StandardizationType.CorrelateInputs
            anchor = GetGlowAnchorCell(uniquifier, p_Worksheet, "D4", "D10", "K10", "D17", "K17")
          Case Else
            Throw New ArgumentOutOfRangeException("Unknown Standardization Type")
        End Select

        shape.Placement = Excel.XlPlacement.xlMoveAndSize
        If anchor IsNot Nothing Then
          shape.Left = CSng(anchor.Left)
          shape.Top = CSng(anchor.Top)
        End If

        ' Snap the shape top/left to the nearest edge of its top-left cell
        Dim verticalMidPoint As Single = shape.Top
        Dim horizontalMidPoint As Single = shape.Left
        Dim topLeftAnchor As Excel.Range = shape.TopLeftCell
        Dim topDistance As Single = verticalMidPoint - CSng(topLeftAnchor.Top)
        Dim bottomDistance As Single = CSng(topLeftAnchor.Top) + CSng(topLeftAnchor.Height) - verticalMidPoint
        shape.Top = CSng(topLeftAnchor.Top) + If(topDistance <= bottomDistance, 0, CSng(topLeftAnchor.Height))
        Dim leftDistance As Single = horizontalMidPoint - CSng(topLeftAnchor.Left)
        Dim rightDistance As Single = CSng(topLeftAnchor.Left) + CSng(topLeftAnchor.Width) - horizontalMidPoint
        shape.Left = CSng(topLeftAnchor.Left) + If(leftDistance <= rightDistance, 0, CSng(topLeftAnchor.Width))

        ' Snap the shape bottom/right to the nearest edge of its bottom-right cell
        Dim height As Single = shape.Height
        verticalMidPoint = shape.Top + shape.Height
        horizontalMidPoint = shape.Left
        Dim originalRightMid As Single = shape.Left + shape.Width
        Dim bottomRightAnchor As Excel.Range = shape.BottomRightCell
        topDistance = verticalMidPoint - CSng(bottomRightAnchor.Top)
        bottomDistance = CSng(bottomRightAnchor.Top) + CSng(bottomRightAnchor.Height) - verticalMidPoint
        shape.Height = CSng(bottomRightAnchor.Top) + If(topDistance <= bottomDistance, 0, CSng(bottomRightAnchor.Height)) - shape.Top
        leftDistance = originalRightMid - CSng(bottomRightAnchor.Left)
        rightDistance = CSng(bottomRightAnchor.Left) + CSng(bottomRightAnchor.Width) - originalRightMid
        shape.Width = CSng(bottomRightAnchor.Left) + If(leftDistance <= rightDistance, 0, CSng(bottomRightAnchor.Width)) - horizontalMidPoint
      End If
    Next
  End Sub

  ''' <summary>
  ''' Chooses the address by the first Glow letter that matches, checked A to E with a
  ''' case-sensitive prefix test, so "GlowAB" maps to slot A. A uniquifier with none of these
  ''' prefixes yields Nothing, and the caller then leaves the shape's position unchanged.
  ''' </summary>
  Private Shared Function GetGlowAnchorCell(p_UniquifierName As String, p_Worksheet As Excel.Worksheet, Optional p_GlowA As String = Nothing,
                                            Optional p_GlowB As String = Nothing, Optional p_GlowC As String = Nothing,
                                            Optional p_GlowD As String = Nothing, Optional p_GlowE As String = Nothing) As Excel.Range
    If p_UniquifierName.StartsWith("GlowA") Then
      Return CType(p_Worksheet.Range(p_GlowA), Excel.Range)
    ElseIf p_UniquifierName.StartsWith("GlowB") Then
      Return CType(p_Worksheet.Range(p_GlowB), Excel.Range)
    ElseIf p_UniquifierName.StartsWith("GlowC") Then
      Return CType(p_Worksheet.Range(p_GlowC), Excel.Range)
    ElseIf p_UniquifierName.StartsWith("GlowD") Then
      Return CType(p_Worksheet.Range(p_GlowD), Excel.Range)
    ElseIf p_UniquifierName.StartsWith("GlowE") Then
      Return CType(p_Worksheet.Range(p_GlowE), Excel.Range)
    End If

    Return Nothing
  End Function

  ''' <summary>
  ''' Moves every ExampleStep shape whose uniquifier starts with "Step" to a single anchor cell for
  ''' the layout, so the content of all steps sits on the same spot. SelectExampleStep then shows
  ''' only one step's content at a time. For GettingStarted the shapes are not moved, but they are
  ''' still resized to fit their text and set to move with cells.
  ''' </summary>
  Private Shared Sub AlignAndConfigureStepShapes(p_Context As AddinContext, p_Worksheet As Excel.Worksheet,
                                                 p_StandardizationType As StandardizationType)
    For Each shape As Excel.Shape In p_Worksheet.Shapes
      Dim info As ShapeInfo = IdentifyShape(shape.Name)
      Dim uniquifier As String = info.Uniquifier

      If info.Type = ShapeType.ExampleStep AndAlso uniquifier.StartsWith("Step", StringComparison.InvariantCultureIgnoreCase) Then
        Dim anchor As Excel.Range = Nothing

        Select Case p_StandardizationType
          Case StandardizationType.GettingStarted
            ' Nothing for the root
          Case StandardizationType.DataVisualization
            anchor = CType(p_Worksheet.Range("K4"), Excel.Range)
          Case StandardizationType.SingleFit
            anchor = CType(p_Worksheet.Range("K4"), Excel.Range)
          Case StandardizationType.FitTS
            anchor = CType(p_Worksheet.Range("H4"), Excel.Range)
          Case StandardizationType.DefineTS
            anchor = CType(p_Worksheet.Range("H6"), Excel.Range)
          Case StandardizationType.OptimizationRecipe
            anchor = CType(p_Worksheet.Range("D16"), Excel.Range)
          Case StandardizationType.OptimizationBudget
            anchor = CType(p_Worksheet.Range("D20"), Excel.Range)
          Case StandardizationType.OptimizationGrouping
            anchor = CType(p_Worksheet.Range("D31"), Excel.Range)
          Case StandardizationType.CorrelateInputs
            anchor = CType(p_Worksheet.Range("R4"), Excel.Range)
          Case Else
            Throw New ArgumentOutOfRangeException("Unknown Standardization Type")
        End Select
        If anchor IsNot Nothing Then
          shape.Left = CSng(anchor.Left)
          shape.Top = CSng(anchor.Top)
        End If
        ' Shape size follows its text, and the shape keeps its size when columns change because it
        ' only moves with cells.
        shape.TextFrame2.AutoSize = Microsoft.Office.Core.MsoAutoSize.msoAutoSizeShapeToFitText
        shape.Placement = Excel.XlPlacement.xlMove
      End If
    Next
  End Sub

  ''' <summary>
  ''' Same anchoring as the step text shapes, for uniquifiers starting with "Image", but the size of
  ''' the shape is left as it is.
  ''' </summary>
  Private Shared Sub AlignAndConfigureImageShapes(p_Context As AddinContext, p_Worksheet As Excel.Worksheet,
                                                  p_StandardizationType As StandardizationType)
    For Each shape As Excel.Shape In p_Worksheet.Shapes
      Dim info As ShapeInfo = IdentifyShape(shape.Name)
      Dim uniquifier As String = info.Uniquifier

      If info.Type = ShapeType.ExampleStep AndAlso uniquifier.StartsWith("Image", StringComparison.InvariantCultureIgnoreCase) Then
        Dim anchor As Excel.Range = Nothing

        Select Case p_StandardizationType
          Case StandardizationType.GettingStarted
            ' Nothing for the root
          Case StandardizationType.DataVisualization
            anchor = CType(p_Worksheet.Range("T4"), Excel.Range)
          Case StandardizationType.SingleFit
            anchor = CType(p_Worksheet.Range("T4"), Excel.Range)
          Case StandardizationType.FitTS
            anchor = CType(p_Worksheet.Range("O4"), Excel.Range)
          Case StandardizationType.DefineTS
            anchor = CType(p_Worksheet.Range("O6"), Excel.Range)
          Case StandardizationType.OptimizationRecipe
            anchor = CType(p_Worksheet.Range("R16"), Excel.Range)
          Case StandardizationType.OptimizationBudget
            anchor = CType(p_Worksheet.Range("M20"), Excel.Range)
          Case StandardizationType.OptimizationGrouping
            anchor = CType(p_Worksheet.Range("Q16"), Excel.Range)
          Case StandardizationType.CorrelateInputs
            anchor = CType(p_Worksheet.Range("R28"), Excel.Range)
          Case Else
            Throw New ArgumentOutOfRangeException("Unknown Standardization Type")
        End Select
        If anchor IsNot Nothing Then
          shape.Left = CSng(anchor.Left)
          shape.Top = CSng(anchor.Top)
        End If
        shape.Placement = Excel.XlPlacement.xlMove
      End If
    Next
  End Sub

  ''' <summary>
  ''' Resource keys are the given value prefixed with "Message_", and up to three format arguments
  ''' are passed through.
  ''' </summary>
  Private Shared Function LocalizationMessage(p_Context As ProductContext, p_Value As String,
                                              Optional p_Arg0 As String = Nothing, Optional p_Arg1 As String = Nothing,
                                              Optional p_Arg2 As String = Nothing) As String
    Return p_Context.ResourceString(LocalizedStringCategory.Message, "Message_" & p_Value, p_Arg0, p_Arg1, p_Arg2, Nothing)
  End Function

End Class
