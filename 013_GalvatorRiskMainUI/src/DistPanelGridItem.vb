' Abstract base for one row of a DevExpress vertical grid that edits a value tied to an Excel
' cell. The constructor stores the context, cell, grid, names and tooltip, and builds the grid's
' EditorRow with its caption, unbound data type and optional read-only state. Derived row kinds
' must supply GridValue and may override FlexValue (which throws here), RowEditorStyle (None here)
' and the empty EditorActivated hook. Helpers check whether text parses as an Excel formula, read
' a numeric index out of the internal name, and build a hover tooltip with any error text
' appended.
Imports Galvator.DT.XLUtil
Imports Microsoft.Office.Interop

Friend MustInherit Class DistPanelGridItem

#Region "Properties"
    Private _Context As Main.RiskContext
    ''' <summary>
    ''' Get the RiskContext
    ''' </summary>
    Public ReadOnly Property Context() As Main.RiskContext
        Get
            Return _Context
        End Get
    End Property

    Private _Cell As Excel.Range
    Public ReadOnly Property Cell As Excel.Range
        Get
            Return _Cell
        End Get
    End Property

    Private _GridControl As DevExpress.XtraVerticalGrid.VGridControl
    Public ReadOnly Property GridControl As DevExpress.XtraVerticalGrid.VGridControl
        Get
            Return _GridControl
        End Get
    End Property

    Private _InternalName As String
    Public ReadOnly Property InternalName As String
        Get
            Return _InternalName
        End Get
    End Property

    Private _Caption As String
    Public ReadOnly Property Caption As String
        Get
            Return _Caption
        End Get
    End Property

    Private _CaptionHTML As String
    Public ReadOnly Property CaptionHTML As String
        Get
            Return _CaptionHTML
        End Get
    End Property

    Private _GridRow As DevExpress.XtraVerticalGrid.Rows.EditorRow
    Public ReadOnly Property GridRow As DevExpress.XtraVerticalGrid.Rows.EditorRow
        Get
            Return _GridRow
        End Get
    End Property

    Private _TooltipText As String
    Public ReadOnly Property TooltipText As String
        Get
            Return _TooltipText
        End Get
    End Property

    ''' <summary>
    ''' Each derived row kind decides how its value is read from and written to the grid row.
    ''' </summary>
    Public MustOverride Property GridValue As Object

    ' Shared by the row kinds: the text manager parses the row text relative to the cell, and the
    ' display text and flexible value are cached in each other's terms.
    Protected m_TextManager As ExcelDisplayTextManager
    Protected m_DisplayText As String
    Protected m_DisplayTextIsDirty As Boolean
    Protected m_FlexValue As FlexibleValue
    Protected m_FlexValueIsDirty As Boolean

#End Region

#Region "Construction"
    Protected Sub New(ByVal p_Context As Main.RiskContext, ByVal p_Cell As Excel.Range, ByVal p_GridControl As DevExpress.XtraVerticalGrid.VGridControl, ByVal p_InternalName As String, ByVal p_Caption As String, ByVal p_TooltipText As String, ByVal p_DataType As DevExpress.Data.UnboundColumnType, ByVal p_ReadOnly As Boolean, ByVal p_CaptionHTML As String)

        _Context = p_Context
        _Cell = p_Cell
        _GridControl = p_GridControl
        _InternalName = p_InternalName
        _Caption = p_Caption
        _CaptionHTML = p_CaptionHTML
        _TooltipText = p_TooltipText

        ' Both the row name and its Tag carry the internal name, which DistributionIndex also
        ' parses.
        _GridRow = New DevExpress.XtraVerticalGrid.Rows.EditorRow(p_InternalName)
        _GridRow.Tag = p_InternalName
        _GridRow.Properties.Caption = p_Caption
        _GridRow.Properties.UnboundType = p_DataType
        ' Only the read-only case changes the row; otherwise the new row keeps its editor
        ' defaults.
        If p_ReadOnly Then
            _GridRow.Properties.AllowEdit = False
            _GridRow.Properties.ReadOnly = True
        End If
    End Sub

#End Region

#Region "Flexible values"
    ''' <summary>
    ''' Get or set the value in flexible format.
    ''' </summary>
    Public Overridable Property FlexValue() As FlexibleValue
        Get
            ' The base class throws on both get and set, so only row kinds that override this
            ' property can be asked for a flexible value.
            Throw New ArgumentOutOfRangeException("This DistPanel item doesn't support flexible values.")
        End Get
        Set(ByVal value As FlexibleValue)
            Throw New ArgumentOutOfRangeException("This DistPanel item doesn't support flexible values.")
        End Set
    End Property

    Public Overridable ReadOnly Property RowEditorStyle As PalDistributionPanel.RowEditorStyle
        Get
            ' Row kinds that don't override this report no special editor style.
            Return PalDistributionPanel.RowEditorStyle.None
        End Get
    End Property

    Public Overridable Sub EditorActivated()

    End Sub

#End Region

#Region "Other Properties"
    Public ReadOnly Property DistributionIndex() As Integer
        Get
            'InternalName should be something like "RiskShifted(2)".  We need to extract 
            'the index within the parentheses.

            Dim intLeft As Integer = InternalName.IndexOf("("c)
            ' Only the first "(" and the first ")" are used, e.g. "RiskShifted(2)" gives intLeft
            ' 11 and intRight 13.
            Dim intRight As Integer = InternalName.IndexOf(")"c)
            ' A missing parenthesis yields 0, which can't be told apart from a real index of 0.
            If intLeft < 0 Or intRight < 0 Then Return 0 'shouldn't happen ...
            ' For the example, Substring(12, 1) is "2", giving 2; text between the parentheses
            ' that isn't a number makes CType throw.
            Return CType(InternalName.Substring(intLeft + 1, intRight - intLeft - 1), Integer)
        End Get
    End Property

#End Region

#Region "Helper functions"
    Protected Function TextIsValidFormulaSyntax(ByVal p_Text As String) As Boolean
        ' Surrounding spaces are removed first, so " =A1" still counts as a formula.
        p_Text = Trim(p_Text)
        If Not p_Text.StartsWith("=") Then Return False
        Try
            ' Validity rests only on whether building the parsed formula throws; any exception
            ' counts as invalid, and the object is disposed at once.
            Using PF As New DT.ParseExcelFormula.ParsedExcelFormula(Context.NativeContext, True, p_Text)
                'Nothing to do here ..
            End Using
        Catch ex As Exception
            Return False
        End Try

        Return True
    End Function


#End Region

#Region "Tooltips"
    Public Function CreateTooltip() As DevExpress.Utils.ToolTipControlInfo
        'If there is no tooltip then return Nothing here. Otherwise, create the tooltip.
        If String.IsNullOrEmpty(TooltipText) Then
            Return Nothing
        Else
            Dim theTT As New DevExpress.Utils.ToolTipControlInfo
            theTT.Object = Me
            theTT.AllowHtmlText = DevExpress.Utils.DefaultBoolean.True
            ' The HTML caption is used whenever it isn't Nothing, so an empty HTML caption gives
            ' an empty title rather than the plain caption.
            theTT.Title = If(CaptionHTML, Caption)
            theTT.Text = TooltipText
            ' The error text follows one blank line after the normal tooltip text.
            If HasErrorTooltip Then theTT.Text += Environment.NewLine & Environment.NewLine & ErrorTooltip
            Return theTT
        End If

    End Function

    Public Property ErrorTooltip As String

    Public ReadOnly Property HasErrorTooltip As Boolean
        Get
            ' Error text made only of whitespace counts as no error.
            Return Not String.IsNullOrWhiteSpace(ErrorTooltip)
        End Get
    End Property

#End Region

End Class
