' Builds the column descriptors for a summary data grid, one per value of the
' DataViewerSummaryColumn enum, each with a key name, a localized caption and description, default
' visibility, width and alignment. The collection constructor walks the enum and creates a
' DataViewerSummaryFieldInfo for each value, passing itself as parent so that the field can reach
' the product context for its localized strings. Callers find a column through the default Item
' property by enum value. P1Value and P2Value keep the two percentile thresholds inside the
' captions of the two percentile columns. Clone on both classes uses copy constructors that carry
' over the context or the summary column.
Imports Galvator.DT.Core
Imports Galvator.DT.CoreUI

''' <summary>
''' A collection of <see cref="PalFieldInfo"/> objects dedicated to
''' the summary grid columns.
''' </summary>
Public Class DataViewerSummaryFieldInfoCollection
    Inherits PalFieldInfoCollection

    ''' <summary>
    ''' The product context.
    ''' </summary>
    Public ReadOnly Property Context As WinFormsProductContext

    ''' <summary>
    ''' Constructor.
    ''' </summary>
    ''' <param name="p_Name"></param>
    ''' <param name="p_Caption"></param>
    ''' <param name="p_Context"></param>
    Public Sub New(ByVal p_Name As String, ByVal p_Caption As String, ByVal p_Context As WinFormsProductContext)
        MyBase.New(p_Name, p_Caption)
        ' Context must be set before the loop, because each field constructor reads
        ' p_Parent.Context to create its string server.
        _Context = p_Context
        ' Enum.GetValues returns the values in ascending order of their underlying numbers, so the
        ' columns are added in that order. Any enum value without a Case in the field constructor
        ' makes this constructor throw ArgumentOutOfRangeException.
        For Each _Enum As Object In [Enum].GetValues(GetType(DataViewerSummaryColumn))
            Dim _Value As DataViewerSummaryColumn = CType(_Enum, DataViewerSummaryColumn)
            Dim _FieldInfo As DataViewerSummaryFieldInfo = New DataViewerSummaryFieldInfo(_Value, Me)
            Add(_FieldInfo)
        Next
    End Sub

    ''' <summary>
    ''' Clone constructor: shallow copy.
    ''' </summary>
    ''' <param name="p_Collection"></param>
    Public Sub New(ByVal p_Collection As DataViewerSummaryFieldInfoCollection)
        ' The base constructor copies the items, and only Context is copied at this level.
        MyBase.New(p_Collection)
        _Context = p_Collection.Context
    End Sub

    ''' <summary>
    ''' Gets the field with the given summary column.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal p_SummaryColumn As DataViewerSummaryColumn) As DataViewerSummaryFieldInfo
        Get
            ' OfType skips items that are not summary fields. The scan is linear, the first match
            ' in collection order wins, and Nothing is returned when no field has that column.
            Dim query = From field In Me.OfType(Of DataViewerSummaryFieldInfo)() Where field.SummaryColumn = p_SummaryColumn
            Return query.FirstOrDefault()
        End Get
    End Property

    ''' <summary>
    ''' There is no backing field, so the caption text is the only storage. The getter parses the
    ''' label back, for example the default caption built from 0.05, and the value is only as exact
    ''' as that label text.
    ''' </summary>
    Public Property P1Value As Double
        Get
            Return FormatUtil.UnformatPercentileLabel(Item(DataViewerSummaryColumn.P1).Caption, False)
        End Get
        Set(value As Double)
            Item(DataViewerSummaryColumn.P1).Caption = FormatUtil.FormatPercentileLabel(value, False)
        End Set
    End Property

    ''' <summary>
    ''' Works like P1Value but on the upper percentile column, whose caption starts out as the label
    ''' for 0.95.
    ''' </summary>
    Public Property P2Value As Double
        Get
            Return FormatUtil.UnformatPercentileLabel(Item(DataViewerSummaryColumn.P2).Caption, False)
        End Get
        Set(value As Double)
            Item(DataViewerSummaryColumn.P2).Caption = FormatUtil.FormatPercentileLabel(value, False)
        End Set
    End Property

    ''' <inheritdoc/>
    Public Overrides Function Clone() As Object
        ' Cloning through the copy constructor keeps the derived type and its Context.
        Return New DataViewerSummaryFieldInfoCollection(Me)
    End Function
End Class

''' <summary>
''' A <see cref="PalFieldInfo"/> that represents a column in the summary data grid.
''' </summary>
Public Class DataViewerSummaryFieldInfo
    Inherits PalFieldInfo

    ''' <summary>
    ''' The summary column.
    ''' </summary>
    Public ReadOnly Property SummaryColumn As DataViewerSummaryColumn

    ''' <summary>
    ''' Constructor
    ''' </summary>
    ''' <param name="p_SummaryColumn"></param>
    ''' <param name="p_Parent"></param>
    Public Sub New(p_SummaryColumn As DataViewerSummaryColumn, p_Parent As DataViewerSummaryFieldInfoCollection)
        ' The base gets an empty name and caption, and Initialize fills them in below according to
        ' the column.
        MyBase.New("", "", p_Parent)
        _SummaryColumn = p_SummaryColumn
        Dim _Context As WinFormsProductContext = p_Parent.Context
        ' Each field creates its own string server from the parent's context, so creating the
        ' collection builds one string server per column.
        Dim _StringServer As StringServer = _Context.CreateStringServer(LocalizedStringCategory.Text, "DT.DataViewer.FieldInfo")

        ' Only Name is fixed. Graph aligns its header and cells to the far side. Median, Mode,
        ' Variance, Skewness and Kurtosis start hidden, and every other column starts visible.
        Select Case p_SummaryColumn
            Case DataViewerSummaryColumn.Name
                Initialize("Name", _StringServer.ResourceString("ColumnName_Name"), _StringServer.ResourceString("ColumnDescription_Name"), True, True, 100, PalFieldHorzAlignment.Near)
            Case DataViewerSummaryColumn.Graph
                Initialize("Graph", _StringServer.ResourceString("ColumnName_Graph"), _StringServer.ResourceString("ColumnDescription_Graph"), True, False, 100, PalFieldHorzAlignment.Far, PalFieldHorzAlignment.Far)
            Case DataViewerSummaryColumn.Minimum
                ' Statistic captions come from the context's enum strings instead of the string
                ' server, so they match the statistic names used elsewhere through EnumString.
                Initialize("Min", _Context.EnumString(DistributionStatistic.Minimum, False), _StringServer.ResourceString("ColumnDescription_Min"), True)
            Case DataViewerSummaryColumn.Mean
                Initialize("Mean", _Context.EnumString(DistributionStatistic.Mean, False), _StringServer.ResourceString("ColumnDescription_Mean"), True)
            Case DataViewerSummaryColumn.Maximum
                Initialize("Max", _Context.EnumString(DistributionStatistic.Maximum, False), _StringServer.ResourceString("ColumnDescription_Max"), True)
            Case DataViewerSummaryColumn.Median
                Initialize("Median", _Context.EnumString(DistributionStatistic.Median, False), _StringServer.ResourceString("ColumnDescription_Median"), False)
            Case DataViewerSummaryColumn.Mode
                Initialize("Mode", _Context.EnumString(DistributionStatistic.Mode, False), _StringServer.ResourceString("ColumnDescription_Mode"), False)
            Case DataViewerSummaryColumn.StdDev
                Initialize("SD", _Context.EnumString(DistributionStatistic.StdDeviation, False), _StringServer.ResourceString("ColumnDescription_SD"), True)
            Case DataViewerSummaryColumn.Variance
                Initialize("Variance", _Context.EnumString(DistributionStatistic.Variance, False), _StringServer.ResourceString("ColumnDescription_Variance"), False)
            Case DataViewerSummaryColumn.Skewness
                Initialize("Skewness", _Context.EnumString(DistributionStatistic.Skewness, False), _StringServer.ResourceString("ColumnDescription_Skewness"), False)
            Case DataViewerSummaryColumn.Kurtosis
                Initialize("Kurtosis", _Context.EnumString(DistributionStatistic.Kurtosis, False), _StringServer.ResourceString("ColumnDescription_Kurtosis"), False)
            Case DataViewerSummaryColumn.P1
                ' The caption is the formatted percentile label, which P1Value parses back, and
                ' the description is the name of the Custom statistic.
                Initialize("LPercentile", FormatUtil.FormatPercentileLabel(0.05, False), _Context.EnumString(DistributionStatistic.Custom, False), True)
            Case DataViewerSummaryColumn.P2
                Initialize("UPercentile", FormatUtil.FormatPercentileLabel(0.95, False), _Context.EnumString(DistributionStatistic.Custom, False), True)
            Case DataViewerSummaryColumn.Count
                ' Count is the only column narrower than the default width of 100.
                Initialize("Count", _StringServer.ResourceString("ColumnName_Count"), _StringServer.ResourceString("ColumnDescription_Count"), True, False, 50)
            Case Else
                ' Unhandled values throw here, and that exception passes up through the collection
                ' constructor's loop.
                Throw New ArgumentOutOfRangeException(p_SummaryColumn.ToString())
        End Select
    End Sub

    ''' <summary>
    ''' Clone constructor: shallow copy.
    ''' </summary>
    ''' <param name="p_Field"></param>
    Public Sub New(ByVal p_Field As DataViewerSummaryFieldInfo)
        MyBase.New(p_Field)
        ' The base copy constructor does not cover SummaryColumn, so it is copied here, keeping
        ' Item lookups working on clones.
        _SummaryColumn = p_Field.SummaryColumn
    End Sub

    ''' <inheritdoc/>
    Public Overrides Function Clone() As Object
        ' Returns a new field of the same derived type through the copy constructor.
        Return New DataViewerSummaryFieldInfo(Me)
    End Function

    ''' <summary>
    ''' Applies every layout property in one call. AllowShowHide and AllowResize are set to True for
    ''' every column. When a case leaves out the optional arguments, the column is not fixed, is 100
    ''' wide and aligns its header and cells to the near side.
    ''' </summary>
    Private Sub Initialize(
        ByVal p_Name As String,
        ByVal p_Caption As String,
        ByVal p_Description As String,
        ByVal p_Visible As Boolean,
        Optional ByVal p_IsFixed As [Boolean] = False,
        Optional ByVal p_Width As Int32 = 100,
        Optional p_HeaderHorzAlignment As PalFieldHorzAlignment = PalFieldHorzAlignment.Near,
        Optional p_CellHorzAlignment As PalFieldHorzAlignment = PalFieldHorzAlignment.Near)
        Name = p_Name
        Caption = p_Caption
        Note = p_Description
        Visible = p_Visible
        IsFixed = p_IsFixed
        Width = p_Width
        AllowShowHide = True
        AllowResize = True
        HeaderHorzAlignment = p_HeaderHorzAlignment
        CellHorzAlignment = p_CellHorzAlignment
    End Sub
End Class
