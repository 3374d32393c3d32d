' Builds the column descriptions used by Risk tables on top of PalFieldInfo, and tags each one
' with a RiskFieldCommonType. A field can be copied from another field, created by name with an
' optional group index, or built from a common type. The common-type constructor takes its name
' from the enum member and its caption and note from RiskTable's localized lookups. It then
' applies a fixed per-type preset through Initialize, which assigns every behaviour flag, so any
' flag set earlier is overwritten. Clone goes through the copy constructor, so copies keep their
' common type.
Imports Galvator.DT.CoreUI

''' <summary>
''' Defines an extension of a PalFieldInfo object for Risk products.
''' </summary>

Public Class RiskFieldInfo
    Inherits PalFieldInfo

    ''' <summary>
    ''' Copies a field. The source goes to the base copy constructor, and the common type is held in
    ''' a field of this class, so it is set here afterwards.
    ''' </summary>
    Public Sub New(p_Field As RiskFieldInfo)
        MyBase.New(p_Field)
        _CommonType = p_Field.CommonType
    End Sub

    ''' <summary>
    ''' Creates a field with no common type. A group index of 0 or more allows grouping at that
    ''' position and starts the field grouped. -1, or any lower value, leaves the grouping settings
    ''' as the base constructor made them.
    ''' </summary>
    Public Sub New(p_Name As String, Optional p_Caption As String = "", Optional p_GroupIndex As Integer = -1)
        MyBase.New(p_Name, p_Caption, Nothing)
        _CommonType = RiskFieldCommonType.None
        If p_GroupIndex > -1 Then
            AllowGroup = True
            GroupIndex = p_GroupIndex
            GroupEnabled = True
        End If
    End Sub

    ''' <summary>
    ''' Builds a preset field for one common type. The enum member name becomes Name, and the same
    ''' name keys the caption and note resources: Mean gives Name "Mean" and caption key
    ''' "Table_FieldCaption_Mean". The base gets an empty name and caption because both are filled
    ''' in just below.
    ''' </summary>
    Public Sub New(p_Context As RiskContext, p_CommonType As RiskFieldCommonType)
        MyBase.New("", "", Nothing)
        _CommonType = p_CommonType
        Name = p_CommonType.ToString()
        Caption = RiskTable.FieldCaption(p_Context, p_CommonType)
        Note = RiskTable.FieldDescription(p_Context, p_CommonType)
        ' Each case passes only the settings that differ from Initialize's defaults. Every setting
        ' a case leaves out is reset to that default, not kept from the base object. Types listed
        ' in one case get identical presets.
        Select Case p_CommonType

            ' Status is a locked, non-printing column: every interaction flag is off, it stays
            ' fixed and visible, and its cells are centred.
            Case RiskFieldCommonType.Status
                Initialize(p_GroupIndex:=-1, p_AllowCustomization:=False, p_AllowEdit:=False, p_AllowShowHide:=False, p_AllowSort:=False, p_AllowFocus:=False, p_AllowMove:=False, p_AllowMerge:=False, p_AllowResize:=False, p_IsFixed:=True, p_Visible:=True, p_Width:=0, p_Printable:=False, p_DataType:=PalFieldDataType.String, p_CellHorzAlignment:=PalFieldHorzAlignment.Center)

            ' Group indices 0 to 3 go to DataType, Workbook, Worksheet and Category with
            ' GroupEnabled set, so a new table starts grouped in that order. Of these four, only
            ' DataType cannot be hidden.
            Case RiskFieldCommonType.DataType
                Initialize(p_GroupIndex:=0, p_GroupEnabled:=True, p_IsFixed:=True, p_AllowShowHide:=False, p_AllowSort:=True, p_Width:=100, p_DataType:=PalFieldDataType.String)

            Case RiskFieldCommonType.Workbook
                Initialize(p_GroupIndex:=1, p_GroupEnabled:=True, p_IsFixed:=True, p_AllowSort:=True, p_Width:=100, p_DataType:=PalFieldDataType.String)

            Case RiskFieldCommonType.Worksheet
                Initialize(p_GroupIndex:=2, p_GroupEnabled:=True, p_IsFixed:=True, p_AllowSort:=True, p_Width:=100, p_DataType:=PalFieldDataType.String)

            Case RiskFieldCommonType.Category
                Initialize(p_GroupIndex:=3, p_GroupEnabled:=True, p_IsFixed:=True, p_AllowSort:=True, p_Width:=100, p_DataType:=PalFieldDataType.String)

            ' Target takes group index 4, which makes AllowGroup true. GroupEnabled keeps its
            ' default of False, so grouping is allowed but not switched on at first.
            Case RiskFieldCommonType.Target
                Initialize(p_GroupIndex:=4, p_AllowSort:=True, p_Width:=100, p_DataType:=PalFieldDataType.String)

            ' Name is the only fixed column that also allows merging, and it cannot be hidden.
            Case RiskFieldCommonType.Name
                Initialize(p_GroupIndex:=-1, p_IsFixed:=True, p_AllowShowHide:=False, p_AllowSort:=True, p_AllowMerge:=True, p_Width:=0, p_DataType:=PalFieldDataType.String)

            Case RiskFieldCommonType.Simulation
                Initialize(p_GroupIndex:=-1, p_IsFixed:=True, p_AllowSort:=True, p_Width:=50, p_DataType:=PalFieldDataType.Double)

            Case RiskFieldCommonType.SimulationName
                Initialize(p_GroupIndex:=-1, p_IsFixed:=True, p_AllowShowHide:=False, p_AllowSort:=True, p_Width:=0, p_DataType:=PalFieldDataType.String)

            Case RiskFieldCommonType.Cell
                Initialize(p_GroupIndex:=-1, p_IsFixed:=True, p_AllowSort:=True, p_Width:=50, p_DataType:=PalFieldDataType.String)

            Case RiskFieldCommonType.Function
                Initialize(p_GroupIndex:=-1, p_AllowSort:=True, p_AllowMerge:=True, p_HeaderHorzAlignment:=PalFieldHorzAlignment.Near, p_CellHorzAlignment:=PalFieldHorzAlignment.Near)

            Case RiskFieldCommonType.Graph
                Initialize(p_GroupIndex:=-1, p_Width:=100, p_HeaderHorzAlignment:=PalFieldHorzAlignment.Center, p_CellHorzAlignment:=PalFieldHorzAlignment.Center)

            Case RiskFieldCommonType.Minimum, RiskFieldCommonType.Mean, RiskFieldCommonType.Maximum, RiskFieldCommonType.Median, RiskFieldCommonType.Mode, RiskFieldCommonType.StdDeviation
                Initialize(p_GroupIndex:=-1, p_Width:=100)

            ' These statistics start hidden. AllowShowHide keeps its default of True, so they can
            ' still be shown.
            Case RiskFieldCommonType.Variance, RiskFieldCommonType.Skewness, RiskFieldCommonType.Kurtosis
                Initialize(p_GroupIndex:=-1, p_Visible:=False, p_Width:=100)

            Case RiskFieldCommonType.LPercentile, RiskFieldCommonType.UPercentile
                Initialize(p_GroupIndex:=-1, p_Width:=100)

            Case RiskFieldCommonType.Errors
                Initialize(p_GroupIndex:=-1, p_Width:=50)

            Case RiskFieldCommonType.Value
                Initialize(p_GroupIndex:=-1, p_AllowShowHide:=False, p_Width:=100)

            Case RiskFieldCommonType.FilterType, RiskFieldCommonType.FilterValueType
                ' The four filter-setting types here and in the next case are the only presets
                ' with AllowEdit on. None of them can be hidden.
                Initialize(p_GroupIndex:=-1, p_AllowEdit:=True, p_AllowShowHide:=False, p_Width:=100, p_HeaderHorzAlignment:=PalFieldHorzAlignment.Near, p_CellHorzAlignment:=PalFieldHorzAlignment.Near)

            Case RiskFieldCommonType.FilterMin, RiskFieldCommonType.FilterMax
                Initialize(p_GroupIndex:=-1, p_AllowEdit:=True, p_AllowShowHide:=False, p_Width:=100)

            Case RiskFieldCommonType.FilteredValues
                Initialize(p_GroupIndex:=-1, p_Width:=50)

            Case RiskFieldCommonType.Rank
                ' Rank is the only preset that lets its header text wrap.
                Initialize(p_GroupIndex:=-1, p_IsFixed:=True, p_AllowShowHide:=False, p_Width:=50,
                           p_HeaderHorzAlignment:=PalFieldHorzAlignment.Center, p_CellHorzAlignment:=PalFieldHorzAlignment.Center, p_AllowHeaderWrap:=True)

            Case RiskFieldCommonType.BaseValue
                Initialize(p_GroupIndex:=-1, p_Width:=100)

            Case RiskFieldCommonType.Step
                Initialize(p_GroupIndex:=-1, p_IsFixed:=True, p_AllowSort:=True, p_Width:=50, p_DataType:=PalFieldDataType.Double)

            Case RiskFieldCommonType.ID, RiskFieldCommonType.InputRowIndex, RiskFieldCommonType.Iteration
                Initialize(p_GroupIndex:=-1, p_IsFixed:=True, p_AllowSort:=True, p_Width:=50, p_DataType:=PalFieldDataType.Double)

            Case RiskFieldCommonType.SimCount, RiskFieldCommonType.FilterCount
                Initialize(p_GroupIndex:=-1, p_Width:=50)

            Case RiskFieldCommonType.RiskCoeffOfVar, RiskFieldCommonType.RiskErrorMean, RiskFieldCommonType.Range, RiskFieldCommonType.CriticalityIndex, RiskFieldCommonType.ContributionToVariance, RiskFieldCommonType.ScenarioValue
                Initialize(p_GroupIndex:=-1, p_Width:=100)

            Case RiskFieldCommonType.FilterIsEmpty, RiskFieldCommonType.FunctionType, RiskFieldCommonType.Description, RiskFieldCommonType.ReferencePeriod, RiskFieldCommonType.AdditionalInfo, RiskFieldCommonType.Comment, RiskFieldCommonType.Gradient, RiskFieldCommonType.InputSubCategory, RiskFieldCommonType.Scenario, RiskFieldCommonType.FilterDesc
                Initialize(p_GroupIndex:=-1, p_AllowSort:=True, p_Width:=100, p_DataType:=PalFieldDataType.String)

            Case RiskFieldCommonType.Lock, RiskFieldCommonType.Collect, RiskFieldCommonType.Correlate, RiskFieldCommonType.MultiWay, RiskFieldCommonType.TimeSeries
                ' Flag columns: Boolean data, sortable and centred.
                Initialize(p_GroupIndex:=-1, p_AllowSort:=True, p_Width:=50, p_DataType:=PalFieldDataType.Boolean, p_HeaderHorzAlignment:=PalFieldHorzAlignment.Center, p_CellHorzAlignment:=PalFieldHorzAlignment.Center)

            Case RiskFieldCommonType.RangeName, RiskFieldCommonType.FunctionCategory, RiskFieldCommonType.FormulaName, RiskFieldCommonType.Formula, RiskFieldCommonType.Tag, RiskFieldCommonType.CustomStatFunctions
                Initialize(p_GroupIndex:=-1, p_AllowSort:=True, p_Width:=100, p_DataType:=PalFieldDataType.String)

            ' RiskFieldCommonType.None, and any member without a case above, has no preset, so
            ' construction fails for it.
            Case Else
                Throw New ArgumentOutOfRangeException("CommonType")

        End Select
    End Sub

    ''' <summary>
    ''' Applies a complete set of field settings in one call. Name, caption and note change only
    ''' when a non-Nothing value is passed, which lets the common-type constructor keep its
    ''' localized text. Every other property is assigned on each call, from the argument or its
    ''' default.
    ''' </summary>
    Private Sub Initialize(Optional p_Name As String = Nothing,
                           Optional p_Caption As String = Nothing,
                           Optional p_Description As String = Nothing,
                           Optional p_GroupIndex As Integer = -1,
                           Optional p_GroupEnabled As Boolean = False,
                           Optional p_IsFixed As Boolean = False,
                           Optional p_AllowCustomization As Boolean = True,
                           Optional p_AllowEdit As Boolean = False,
                           Optional p_AllowShowHide As Boolean = True,
                           Optional p_AllowSort As Boolean = False,
                           Optional p_AllowFocus As Boolean = True,
                           Optional p_AllowMerge As Boolean = False,
                           Optional p_AllowMove As Boolean = True,
                           Optional p_AllowResize As Boolean = True,
                           Optional p_MergeEnabled As Boolean = False,
                           Optional p_Visible As Boolean = True,
                           Optional p_Width As Integer = 0,
                           Optional p_Printable As Boolean = True,
                           Optional p_DataType As PalFieldDataType = PalFieldDataType.String,
                           Optional p_HeaderHorzAlignment As PalFieldHorzAlignment = PalFieldHorzAlignment.Default,
                           Optional p_CellHorzAlignment As PalFieldHorzAlignment = PalFieldHorzAlignment.Default,
                           Optional p_AllowHeaderWrap As Boolean = False,
                           Optional p_AllowCellWrap As Boolean = False)
        If p_Name IsNot Nothing Then
            Name = p_Name
        End If
        If p_Caption IsNot Nothing Then
            Caption = p_Caption
        End If
        If p_Description IsNot Nothing Then
            Note = p_Description
        End If
        GroupIndex = p_GroupIndex
        AllowCustomization = p_AllowCustomization
        ' AllowGroup is not a parameter; it follows the group index, so 0 or more allows grouping
        ' and -1 disallows it. A preset therefore cannot be groupable without a position.
        AllowGroup = p_GroupIndex >= 0
        AllowEdit = p_AllowEdit
        AllowShowHide = p_AllowShowHide
        AllowSort = p_AllowSort
        AllowFocus = p_AllowFocus
        AllowMerge = p_AllowMerge
        AllowMove = p_AllowMove
        AllowResize = p_AllowResize
        AllowHeaderWrap = p_AllowHeaderWrap
        AllowCellWrap = p_AllowCellWrap
        GroupEnabled = p_GroupEnabled
        MergeEnabled = p_MergeEnabled
        IsFixed = p_IsFixed
        Visible = p_Visible
        Width = p_Width
        DataType = p_DataType
        Printable = p_Printable
        HeaderHorzAlignment = p_HeaderHorzAlignment
        CellHorzAlignment = p_CellHorzAlignment
    End Sub

#Region "Properties"

    ''' <summary>
    ''' Set only by the constructors; it is None for fields created by name.
    ''' </summary>
    Private _CommonType As RiskFieldCommonType

    Public ReadOnly Property CommonType As RiskFieldCommonType
        Get
            Return _CommonType
        End Get
    End Property

#End Region

#Region "Methods"

    ''' <summary>
    ''' Uses the copy constructor, so the clone is a RiskFieldInfo with the same common type.
    ''' </summary>
    Public Overrides Function Clone() As Object
        Return New RiskFieldInfo(Me)
    End Function

#End Region

End Class
