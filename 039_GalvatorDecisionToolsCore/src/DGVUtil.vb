''' <summary>
''' Prepares Windows Forms DataGridView controls. InitializeControl sets the font, row header
''' sizing, cell selection and virtual mode, and it clears every column, so it has to run before the
''' column helpers or it removes what they added. AddTextColumn and AddCheckBoxColumn each append
''' one column and return it so the caller can adjust it further. Text columns cannot be sorted by
''' header click. A negative width, the default, makes the column fill the leftover space instead of
''' taking a fixed width.
''' </summary>
Public Class DGVUtil
    Public Shared Sub InitializeControl(ByVal p_Grid As DataGridView, ByVal p_VirtualMode As Boolean)
        With p_Grid
            .Font = New System.Drawing.Font("Tahoma", 8.25!, _
                                            System.Drawing.FontStyle.Regular, _
                                            System.Drawing.GraphicsUnit.Point, _
                                            CType(0, Byte))
            .RowHeadersWidthSizeMode = DataGridViewRowHeadersWidthSizeMode.DisableResizing
            .Columns.Clear()
            .SelectionMode = DataGridViewSelectionMode.CellSelect
            .VirtualMode = p_VirtualMode
        End With
    End Sub

    Public Shared Function AddTextColumn(ByVal p_Grid As DataGridView,
                                         ByVal p_ColumnName As String,
                                         ByVal p_HeaderText As String,
                                         Optional ByVal p_ColumnWidth As Integer = -1,
                                         Optional ByVal p_ReadOnly As Boolean = False,
                                         Optional ByVal p_Resizable As Boolean = True) As DataGridViewTextBoxColumn

        Dim ind As Integer = p_Grid.Columns.Add(p_ColumnName, p_HeaderText)
        ' Columns.Add with a name and a header creates a DataGridViewTextBoxColumn, so this cast
        ' holds; the index that Add returns is how the new column is found.
        Dim col As DataGridViewTextBoxColumn = CType(p_Grid.Columns(ind), DataGridViewTextBoxColumn)
        With col
            If p_ColumnWidth < 0 Then
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
            Else
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                .Width = p_ColumnWidth
            End If
            .ReadOnly = p_ReadOnly
            .SortMode = DataGridViewColumnSortMode.NotSortable
            If p_Resizable Then
                .Resizable = DataGridViewTriState.True
            Else
                .Resizable = DataGridViewTriState.False
            End If
        End With

        Return col
    End Function
    Public Shared Function AddCheckBoxColumn(ByVal p_Grid As DataGridView, ByVal p_ColumnName As String) As DataGridViewCheckBoxColumn
        Dim retVal As New DataGridViewCheckBoxColumn
        retVal.Name = p_ColumnName
        retVal.TrueValue = True
        retVal.FalseValue = False
        retVal.Width = 25
        retVal.Resizable = DataGridViewTriState.False
        p_Grid.Columns.Add(retVal)
        Return retVal
    End Function


End Class
