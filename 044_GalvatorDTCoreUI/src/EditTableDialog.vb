' Shows a caller-supplied table of numbers in a DevExpress grid with unbound columns and lets the
' user edit, add and delete rows. Each column comes from one field description and gets its own
' DisplayTextManager, which turns stored doubles into display text and reads typed values back.
' The grid never holds the data itself: the CustomUnboundColumnData handler reads and writes the
' caller's list directly, so edits land in that list as they happen. Row inserts and deletes, from
' the new-item row, the context menu or the grid, change the same list and then raise RowAdded or
' RowDeleted. DisplayEditor shows the dialog modally and returns True only when OK passes
' validation.
Imports DevExpress.Data
Imports DevExpress.Utils.Menu
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports Galvator.DT.Core
Imports Galvator.DT.Core.Log

Public Class EditTableDialog
    Inherits GalvatorDialog
    Implements IEditTableDialog

    Private m_ParentForm As Form
    Private m_Position As FormPosition
    Private m_FieldInfoCollection As PalFieldInfoCollection
    ''' <summary>
    ''' One manager per field, at the same index as the field and its grid column; sized in the
    ''' constructor and filled while columns are built.
    ''' </summary>
    Private m_Managers() As DisplayTextManager
    ''' <summary>
    ''' The list passed in by the caller, not a copy; each row array has one slot per field, and
    ''' date fields are stored as OLE Automation date numbers.
    ''' </summary>
    Private m_Data As List(Of Double())
    ''' <summary>
    ''' When True, the grid offers no add or delete options and the context menu gets no row items.
    ''' </summary>
    Private m_FixedNumberOfRows As Boolean

    Public Event DisplayHelp() Implements IEditTableDialog.DisplayHelp
    Public Event RowAdded(p_GridData As List(Of Double()), p_Index As Integer) Implements IEditTableDialog.RowAdded
    Public Event RowDeleted(p_GridData As List(Of Double()), p_Index As Integer, p_DeletedRow As Double()) Implements IEditTableDialog.RowDeleted

    Friend Sub New(p_Context As WinFormsProductContext, p_FieldInfoCollection As PalFieldInfoCollection, p_Data As List(Of Double()), p_FixedNumberOfRows As Boolean, Optional p_ParentForm As Form = Nothing, Optional p_Position As FormPosition = Nothing)
        MyBase.New(p_Context)

        MyBase.HelpButtonVisible = False

        InitializeComponent()

        m_ParentForm = p_ParentForm
        m_Position = p_Position
        m_FieldInfoCollection = p_FieldInfoCollection
        ' The upper bound is Count - 1, so the array has exactly one slot per field; it must exist
        ' before ApplyCustomizationsToGridView fills it.
        ReDim m_Managers(p_FieldInfoCollection.Count - 1)
        m_Data = p_Data
        m_FixedNumberOfRows = p_FixedNumberOfRows

        If Not String.IsNullOrEmpty(p_FieldInfoCollection.Caption) Then
            Me.Text = p_FieldInfoCollection.Caption
        End If

        ' Columns are built here, during construction, so an unsupported field type throws before
        ' the dialog can be shown.
        ApplyCustomizationsToGridView(DXGridViewMain, p_FieldInfoCollection, p_Data.Count, p_FixedNumberOfRows)
    End Sub

    ''' <summary>
    ''' Columns are added in field order after clearing, and the unbound data handler relies on each
    ''' column handle matching its field index.
    ''' </summary>
    Private Sub ApplyCustomizationsToGridView(ByRef p_GridView As GridView, p_Fields As PalFieldInfoCollection, p_RowCount As Integer, p_FixedNumberOfRows As Boolean)
        DXGridUtil.ApplyGridViewDefaults(p_GridView, True, True, True, True)
        ' The unbound source starts with one grid row per data row; later inserts must keep its
        ' row count in step with m_Data.
        DXGridUtil.AttachUnboundSource(p_GridView, p_RowCount)
        With p_GridView
            If p_FixedNumberOfRows Then
                .OptionsBehavior.AllowAddRows = DevExpress.Utils.DefaultBoolean.False
                .OptionsBehavior.AllowDeleteRows = DevExpress.Utils.DefaultBoolean.False
                .OptionsView.NewItemRowPosition = NewItemRowPosition.None
            Else
                .OptionsBehavior.AllowAddRows = DevExpress.Utils.DefaultBoolean.True
                .OptionsBehavior.AllowDeleteRows = DevExpress.Utils.DefaultBoolean.True
                .OptionsView.NewItemRowPosition = NewItemRowPosition.Bottom
            End If
            .OptionsBehavior.EditingMode = GridEditingMode.Default
            .OptionsEditForm.ActionOnModifiedRowChange = EditFormModifiedAction.[Nothing]

            .Columns.Clear()
            For i As Integer = 0 To p_Fields.Count - 1
                Dim field As PalFieldInfo = p_Fields(i)
                ' Columns hold strings because the grid shows the text produced by the managers,
                ' not the raw doubles.
                Dim gcol As GridColumn = DXGridUtil.AddUnboundGridColumn(p_GridView, field.Name, field.Caption, DevExpress.Data.UnboundColumnType.String, field.Width, field.IsFixed, field.AllowEdit, field.AllowSort, field.AllowMove, field.AllowShowHide, field.AllowFilter, field.AllowResize, field.AllowMerge, field.CellHorzAlignment, field.HeaderHorzAlignment, True, False, False)
                gcol.ToolTip = field.Note
                gcol.AppearanceCell.Options.UseBackColor = True
                gcol.AppearanceCell.BackColor = field.CellBackColor
                gcol.OptionsColumn.AllowFocus = field.AllowFocus

                Dim textEditor As New RepositoryItemTextEdit
                gcol.ColumnEdit = textEditor
                m_Managers(i) = New DisplayTextManager(textEditor)
                ' Only Decimal and DateTime fields are handled; any other type throws
                ' NotImplementedException.
                Select Case field.DataType
                    Case PalFieldDataType.Decimal
                        m_Managers(i).ConfigureDoubleField(Context, Nothing, TextManagerPercentSupport.DisallowPercent, Nothing, Nothing, False, False, Double.NaN, Double.NaN)
                    Case PalFieldDataType.DateTime
                        m_Managers(i).ConfigureDateField(Context, Nothing, Nothing, False, Nothing, False, Nothing, Nothing)
                    Case Else
                        Throw New NotImplementedException("EditTableDialog: data type " + field.DataType.ToString + " is not supported.")
                End Select
            Next
        End With
    End Sub

    Public ReadOnly Property Data As List(Of Double()) Implements IEditTableDialog.Data
        Get
            Return m_Data
        End Get
    End Property

    Public Function DisplayEditor() As Boolean Implements IEditTableDialog.DisplayEditor
        Return Me.Context.DisplayModalDialog(Me, m_ParentForm, m_Position) = DialogResult.OK
    End Function

    ''' <summary>
    ''' Checks each editable column row by row and stops at the first failing cell; columns with
    ''' AllowEdit off are never checked.
    ''' </summary>
    Private Function Validate() As Boolean
        For colIndex As Integer = 0 To m_FieldInfoCollection.Count - 1
            If m_FieldInfoCollection(colIndex).AllowEdit Then
                Dim fieldName As String = m_FieldInfoCollection(colIndex).Name
                Dim caption As String = m_FieldInfoCollection(colIndex).Caption
                For rowIndex As Integer = 0 To Me.m_Data.Count - 1
                    If Not m_Managers(colIndex).ValidateInteractive_GridItem(caption, Me.DXGridViewMain, fieldName, rowIndex, Nothing, TextManagerComparisonCriteria.None, True, Nothing, Nothing) Then
                        Return False
                    End If
                Next
            End If
        Next
        Return True
    End Function

    Protected Overrides Sub OnOKClick(ByVal sender As Object, ByVal e As System.EventArgs)
        ' If validation fails, DialogResult is not set here, so OK does not end the dialog with an
        ' OK result.
        MyBase.OnOKClick(sender, e)
        If Validate() Then
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
        End If
    End Sub

    Protected Overrides Sub OnHelpClick(ByVal sender As Object, ByVal e As System.EventArgs)
        MyBase.OnHelpClick(sender, e)
        RaiseEvent DisplayHelp()
    End Sub

    ''' <summary>
    ''' Maps each grid cell to m_Data(row)(field). On get, a date field converts its stored number
    ''' first, for example 1.5 becomes noon on 31 Dec 1899. On set, the value is read back from the
    ''' active editor through the manager rather than taken from e.Value.
    ''' </summary>
    Private Sub DXGridViewMain_CustomUnboundColumnData(sender As Object, e As CustomColumnDataEventArgs) Handles DXGridViewMain.CustomUnboundColumnData
        Dim rowIndex As Integer = e.ListSourceRowIndex
        Dim colIndex As Integer = e.Column.ColumnHandle
        ' Rows or columns outside m_Data are ignored, so handles with no data row behind them read
        ' and write nothing.
        If rowIndex < Me.m_Data.Count Then
            Dim rows As Double() = Me.m_Data.Item(rowIndex)
            If colIndex < rows.Length Then
                If e.IsGetData Then
                    If m_FieldInfoCollection(colIndex).DataType = PalFieldDataType.DateTime Then
                        e.Value = Me.m_Managers(colIndex).DateToDisplayText(Date.FromOADate(rows(colIndex)))
                    Else
                        e.Value = Me.m_Managers(colIndex).DoubleToDisplayText(rows(colIndex))
                    End If
                ElseIf e.IsSetData AndAlso (e.Value IsNot Nothing) Then
                    Dim validatedValue As Double
                    If m_FieldInfoCollection(colIndex).DataType = PalFieldDataType.DateTime Then
                        Dim asDate As Date? = Me.m_Managers(colIndex).ReadDateFromControl
                        If asDate.HasValue Then
                            DateUtil.TryConvertToOADate(asDate.Value, validatedValue)
                        Else
                            validatedValue = Double.NaN
                        End If
                    Else
                        validatedValue = Me.m_Managers(colIndex).ReadDoubleFromControl
                    End If
                    ' NaN means the text could not be read as a value, so the stored number stays
                    ' unchanged.
                    If Not Double.IsNaN(validatedValue) Then
                        rows(colIndex) = validatedValue
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Handles the bottom new-item row: it inserts a row of zeros into m_Data first, so later cell
    ''' writes have an array to land in.
    ''' </summary>
    Private Sub DXGridViewMain_InitNewRow(sender As Object, e As InitNewRowEventArgs) Handles DXGridViewMain.InitNewRow
        'AddAt the end if the handle is negative, which is the case if the new row 
        'is first in view.
        Dim rowIndex As Integer = If(e.RowHandle < 0, Me.m_Data.Count, e.RowHandle)

        ' A new Double array of Count elements starts with every value at zero.
        Me.m_Data.Insert(rowIndex, New Double(m_FieldInfoCollection.Count - 1) {})
        RaiseEvent RowAdded(Me.m_Data, rowIndex)

        Me.DXGridViewMain.RefreshData()
    End Sub

    Private Sub DXGridViewMain_RowDeleted(sender As Object, e As RowDeletedEventArgs) Handles DXGridViewMain.RowDeleted
        ' The row is taken before removal so RowDeleted handlers still get its values along with
        ' its former index.
        Dim deletedRow As Double() = Me.m_Data.Item(e.ListSourceIndex)
        Me.m_Data.RemoveAt(e.ListSourceIndex)
        RaiseEvent RowDeleted(Me.m_Data, e.ListSourceIndex, deletedRow)

        Me.DXGridViewMain.RefreshData()
    End Sub

    Private Sub DXGridViewMain_PopupMenuShowing(sender As Object, e As PopupMenuShowingEventArgs) Handles DXGridViewMain.PopupMenuShowing
        ' Row items are added only when rows may change; the Nothing check skips clicks where the
        ' grid builds no menu.
        If e.Menu IsNot Nothing AndAlso Not m_FixedNumberOfRows Then
            ' The menu is shown at the position where a user right-clicks a control.
            ' The menu contains the "Insert a row" item to insert a row before a row over which a user right-clicks the mouse button.
            With DirectCast(e.Menu, DXSubMenuItem).Items
                .Add(New DXMenuItem(Localizer.MenuItemText("DXGridMainRightClickMenu", "InsertRow", Nothing, Nothing, Nothing), AddressOf DXGridInsertRow))
                .Add(New DXMenuItem(Localizer.MenuItemText("DXGridMainRightClickMenu", "DeleteRow", Nothing, Nothing, Nothing), AddressOf DXGridDeleteRow))
            End With
        End If
    End Sub

    ''' <summary>
    ''' Inserts an empty row before the focused row. A negative or out-of-range handle appends
    ''' instead, so with 3 rows and no focused row the new row goes to index 3.
    ''' </summary>
    Private Sub DXGridInsertRow()
        With Me.DXGridViewMain
            Dim rowIndex As Integer = .FocusedRowHandle
            If rowIndex < 0 OrElse rowIndex > Me.m_Data.Count Then
                rowIndex = Me.m_Data.Count
            End If
            Me.m_Data.Insert(rowIndex, New Double(m_FieldInfoCollection.Count - 1) {})
            ' This path does not go through the new-item row, so the unbound source's row count is
            ' raised by hand to match m_Data.
            TryCast(.GridControl.DataSource, UnboundSource).SetRowCount(Me.m_Data.Count)
            RaiseEvent RowAdded(Me.m_Data, rowIndex)

            .RefreshData()
            ' Opens an editor on the focused cell so the user can start typing at once.
            .ShowEditor()
        End With
    End Sub

    Private Sub DXGridDeleteRow()
        ' Each deleted row raises the grid's RowDeleted event, whose handler removes it from
        ' m_Data.
        Me.DXGridViewMain.DeleteSelectedRows()
    End Sub

End Class
