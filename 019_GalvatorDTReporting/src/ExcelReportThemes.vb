Imports Excel = Microsoft.Office.Interop.Excel

''' <summary>
''' The report theme: fill, font and border colours of report headers and tables, by ThemeItem.
''' </summary>
Public NotInheritable Class ExcelReportThemes

    ''' <summary>
    ''' Only shared members follow, and the private constructor means the class is never
    ''' instantiated; callers reach everything through the class name.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' The colour of a theme item as an Excel (OLE) colour, or with p_OfficeThemeIndex the Office theme colour
    ''' (XlThemeColor) the item follows.
    ''' </summary>
    Public Shared ReadOnly Property ThemeColor(ByVal p_Item As ThemeItem, ByVal p_OfficeThemeIndex As Boolean) As Integer
        Get
            ' Each item maps to one fixed pair: an XlThemeColor index when p_OfficeThemeIndex is
            ' True, otherwise a literal RGB value. For example, ReportHeader with False gives
            ' RGB(220, 230, 241) = 220 + 230*256 + 241*65536 = 15853276.
            Select Case p_Item
                Case ThemeItem.ReportHeader
                    Return If(p_OfficeThemeIndex, Excel.XlThemeColor.xlThemeColorLight2, RGB(220, 230, 241))
                Case ThemeItem.TableTitle
                    Return If(p_OfficeThemeIndex, Excel.XlThemeColor.xlThemeColorAccent1, RGB(79, 129, 189))
                Case ThemeItem.TableTitleFont
                    Return If(p_OfficeThemeIndex, Excel.XlThemeColor.xlThemeColorLight1, RGB(255, 255, 255))
                ' Several items follow the same Office theme colour but differ in their RGB tint.
                ' TableTitle, ReportTableHeader and TableLighterBorder all give Accent1 as an
                ' index but three different RGB values.
                Case ThemeItem.ReportTableHeader
                    Return If(p_OfficeThemeIndex, Excel.XlThemeColor.xlThemeColorAccent1, RGB(184, 204, 228))
                Case ThemeItem.ModelTableHeader
                    Return If(p_OfficeThemeIndex, Excel.XlThemeColor.xlThemeColorAccent3, RGB(196, 215, 155))
                Case ThemeItem.ModelTableInterior
                    Return If(p_OfficeThemeIndex, Excel.XlThemeColor.xlThemeColorAccent3, RGB(235, 241, 222))
                Case ThemeItem.TableLighterBorder
                    Return If(p_OfficeThemeIndex, Excel.XlThemeColor.xlThemeColorAccent1, RGB(149, 179, 215))
                Case ThemeItem.TableDarkerBorder
                    Return If(p_OfficeThemeIndex, Excel.XlThemeColor.xlThemeColorDark2, RGB(54, 96, 146))
                Case ThemeItem.DataBackground
                    Return If(p_OfficeThemeIndex, Excel.XlThemeColor.xlThemeColorLight1, RGB(255, 255, 255))
                ' A ThemeItem without a Case here throws instead of falling back to a default
                ' colour, so a new item must be added to this Select.
                Case Else
                    Throw New ArgumentOutOfRangeException("Item")
            End Select
        End Get
    End Property

    Public Shared Sub ApplyThemeToRangeBackground(ByVal p_Range As Excel.Range, ByVal p_Item As ThemeItem)
        ' Only the fill is set, always from the RGB value and never from the theme index; font and
        ' borders are left as they are.
        p_Range.Interior.Color = ThemeColor(p_Item, False)
    End Sub

    ''' <summary>Header row(s): header fill, bold text, darker line under the header.</summary>
    Public Shared Sub ApplyThemeToTableTopHeader(ByVal p_Range As Excel.Range,
                                                 Optional ByVal p_InsideBorders As InsideBorderType = InsideBorderType.Vertical,
                                                 Optional ByVal p_TableType As TableType = TableType.Report)
        ' The top and left headers differ only in their default inside lines and in which edge
        ' gets the darker line.
        ApplyHeader(p_Range, p_InsideBorders, p_TableType, Excel.XlBordersIndex.xlEdgeBottom)
    End Sub

    ''' <summary>Row-title column(s): header fill, bold text, darker line right of the titles.</summary>
    Public Shared Sub ApplyThemeToTableLeftHeader(ByVal p_Range As Excel.Range,
                                                  Optional ByVal p_InsideBorders As InsideBorderType = InsideBorderType.Horizontal,
                                                  Optional ByVal p_TableType As TableType = TableType.Report)
        ApplyHeader(p_Range, p_InsideBorders, p_TableType, Excel.XlBordersIndex.xlEdgeRight)
    End Sub

    ''' <summary>Data cells: white for reports, the model tint for model tables; lighter inside lines.</summary>
    Public Shared Sub ApplyThemeToTableInterior(ByRef p_Range As Excel.Range,
                                                Optional ByVal p_InsideBorders As InsideBorderType = InsideBorderType.HorizontalAndVertical,
                                                Optional ByVal p_TableType As TableType = TableType.Report)
        ' TableType.Model picks the model tint; every other table type gets the white data
        ' background.
        p_Range.Interior.Color = ThemeColor(If(p_TableType = TableType.Model, ThemeItem.ModelTableInterior, ThemeItem.DataBackground), False)
        ApplyInsideBorders(p_Range, p_InsideBorders)
    End Sub

    ''' <summary>Darker medium line round the whole table.</summary>
    Public Shared Sub ApplyThemeToTableOutsideBorder(ByVal p_Range As Excel.Range)
        ' Each outer edge is set on its own at medium weight, and inside lines are not touched. A
        ' header call made afterwards on a range sharing one of these edges resets that edge to a
        ' thin line.
        For Each l_Edge In {Excel.XlBordersIndex.xlEdgeLeft, Excel.XlBordersIndex.xlEdgeTop, Excel.XlBordersIndex.xlEdgeRight, Excel.XlBordersIndex.xlEdgeBottom}
            SetBorder(p_Range, l_Edge, ThemeItem.TableDarkerBorder, Excel.XlBorderWeight.xlMedium)
        Next
    End Sub

    ''' <summary>One thin line of a theme colour along the given edge.</summary>
    Public Shared Sub ApplyThemeToBorder(ByVal p_Range As Excel.Range, ByVal p_Item As ThemeItem, ByVal p_Edge As Excel.XlBordersIndex)
        ' Unlike the outside border, this draws a single edge at thin weight with whatever item
        ' colour the caller gives.
        SetBorder(p_Range, p_Edge, p_Item, Excel.XlBorderWeight.xlThin)
    End Sub

    ''' <summary>
    ''' Both header methods share this path. p_TableType chooses the header fill, and p_Edge is the
    ''' single edge that gets the darker thin line.
    ''' </summary>
    Private Shared Sub ApplyHeader(ByVal p_Range As Excel.Range, ByVal p_InsideBorders As InsideBorderType, ByVal p_TableType As TableType, ByVal p_Edge As Excel.XlBordersIndex)
        p_Range.Interior.Color = ThemeColor(If(p_TableType = TableType.Model, ThemeItem.ModelTableHeader, ThemeItem.ReportTableHeader), False)
        p_Range.Font.Bold = True
        ApplyInsideBorders(p_Range, p_InsideBorders)
        SetBorder(p_Range, p_Edge, ThemeItem.TableDarkerBorder, Excel.XlBorderWeight.xlThin)
    End Sub

    ''' <summary>None clears the inside lines; Ignore leaves them as they are.</summary>
    Private Shared Sub ApplyInsideBorders(ByVal p_Range As Excel.Range, ByVal p_InsideBorders As InsideBorderType)
        ' Ignore returns before any border is read or written, so existing inside lines survive.
        If p_InsideBorders = InsideBorderType.Ignore Then Return
        ' For example, Vertical makes l_Horizontal False and l_Vertical True: vertical inside
        ' lines get hairlines and horizontal ones are cleared. None makes both False and clears
        ' both.
        Dim l_Horizontal = (p_InsideBorders = InsideBorderType.Horizontal OrElse p_InsideBorders = InsideBorderType.HorizontalAndVertical)
        Dim l_Vertical = (p_InsideBorders = InsideBorderType.Vertical OrElse p_InsideBorders = InsideBorderType.HorizontalAndVertical)
        For Each l_Pair In {Tuple.Create(Excel.XlBordersIndex.xlInsideHorizontal, l_Horizontal), Tuple.Create(Excel.XlBordersIndex.xlInsideVertical, l_Vertical)}
            If l_Pair.Item2 Then
                SetBorder(p_Range, l_Pair.Item1, ThemeItem.TableLighterBorder, Excel.XlBorderWeight.xlHairline)
            Else
                ' An inside line that is not wanted is removed outright, so formatting left from
                ' an earlier call does not remain.
                p_Range.Borders(l_Pair.Item1).LineStyle = Excel.XlLineStyle.xlLineStyleNone
            End If
        Next
    End Sub

    ''' <summary>
    ''' Every line this class draws goes through here: continuous style, the given weight, and the
    ''' item's RGB colour, never its theme index.
    ''' </summary>
    Private Shared Sub SetBorder(ByVal p_Range As Excel.Range, ByVal p_Index As Excel.XlBordersIndex, ByVal p_Item As ThemeItem, ByVal p_Weight As Excel.XlBorderWeight)
        With p_Range.Borders(p_Index)
            .LineStyle = Excel.XlLineStyle.xlContinuous
            .Weight = p_Weight
            .Color = ThemeColor(p_Item, False)
        End With
    End Sub

End Class
