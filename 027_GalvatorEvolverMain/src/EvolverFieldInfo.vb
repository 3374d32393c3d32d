' Describes one Evolver table column as a PalFieldInfo tagged with an EvolverFieldCommonType. A
' field is built in one of three ways: by copying another field, by name with an optional group
' index, or from a common type. The common-type route fetches a localized caption and description
' through EvolverTable, then hands a fixed set of flags for that type to Initialize. Clone goes
' through the copy constructor, so a cloned field keeps its CommonType.
Option Strict On
Option Explicit On

Imports Galvator.DT.Core
Imports Galvator.DT.CoreUI

''' <summary>
''' Specialization of PalFieldInfo for Evolver
''' </summary>
''' <remarks></remarks>
Public Class EvolverFieldInfo
    Inherits PalFieldInfo

    ''' <summary>
    ''' Set only by the constructors and exposed read-only through CommonType; a field built by name
    ''' always gets None.
    ''' </summary>
    Private _CommonType As EvolverFieldCommonType

    ''' <summary>
    ''' The base constructor copies the inherited column settings, and the common type is copied
    ''' here; Clone relies on this so the copy keeps its type.
    ''' </summary>
    Public Sub New(ByVal p_Field As EvolverFieldInfo)
        MyBase.New(p_Field)
        Me._CommonType = p_Field.CommonType
    End Sub

    ''' <summary>
    ''' The default group index of -1 means not grouped, and any value of 0 or more turns grouping
    ''' on. Only the three grouping properties are set here, without going through Initialize, so
    ''' every other flag keeps the base class's value.
    ''' </summary>
    Public Sub New(ByVal p_Name As String, Optional ByVal p_Caption As String = "", Optional ByVal p_GroupIndex As Integer = -1)
        MyBase.New(p_Name, p_Caption, Nothing)
        Me._CommonType = EvolverFieldCommonType.None
        If p_GroupIndex > -1 Then
            '  if this field has a grouped index, set it
            Me.AllowGroup = True
            Me.GroupIndex = p_GroupIndex
            Me.GroupEnabled = True
        End If
    End Sub

    ''' <summary>
    ''' Name becomes the enum member name, for example "Workbook". Caption and Note are looked up
    ''' under resource keys built from that name, such as "Table_FieldCaption_Workbook".
    ''' </summary>
    Public Sub New(ByVal p_Context As EvolverContext, ByVal p_CommonType As EvolverFieldCommonType)
        MyBase.New("", "", Nothing)
        Me._CommonType = p_CommonType
        Me.Name = p_CommonType.ToString
        Me.Caption = EvolverTable.FieldCaption(p_Context, p_CommonType)
        Me.Note = EvolverTable.FieldDescription(p_Context, p_CommonType)
        ' DataType, Workbook, Worksheet and Category get group indices 0 to 3 in that order, so
        ' they are the only presets that can be grouped. Name and Function allow merging. Function
        ' is the only preset that is not fixed.
        Select Case p_CommonType
            Case EvolverFieldCommonType.Status
                ' Status is the only preset that turns off moving and resizing, and the only one
                ' that turns off customization, printing, sorting and focus. All other presets
                ' leave AllowMove and AllowResize at Initialize's default of True.
                Initialize(p_IsFixed:=True, p_AllowCustomization:=False, p_AllowEdit:=False, p_AllowShowHide:=False, p_AllowSort:=False, p_AllowFocus:=False, p_AllowMerge:=False, p_AllowMove:=False, p_AllowResize:=False, p_MergeEnabled:=False, p_Visible:=True, p_Width:=0, p_Printable:=False, p_DataType:=PalFieldDataType.[Object], p_HeaderHorzAlignment:=PalFieldHorzAlignment.[Default], p_CellHorzAlignment:=PalFieldHorzAlignment.Center)
            Case EvolverFieldCommonType.DataType
                Initialize(p_GroupIndex:=0, p_GroupEnabled:=True, p_IsFixed:=True, p_AllowCustomization:=True, p_AllowEdit:=False, p_AllowShowHide:=False, p_AllowSort:=True, p_AllowFocus:=True, p_AllowMerge:=False, p_MergeEnabled:=False, p_Visible:=True, p_Width:=100, p_Printable:=True, p_DataType:=PalFieldDataType.[String])
            Case EvolverFieldCommonType.Workbook
                Initialize(p_GroupIndex:=1, p_GroupEnabled:=True, p_IsFixed:=True, p_AllowCustomization:=True, p_AllowEdit:=False, p_AllowShowHide:=True, p_AllowSort:=True, p_AllowFocus:=True, p_AllowMerge:=False, p_MergeEnabled:=False, p_Visible:=True, p_Width:=100, p_Printable:=True, p_DataType:=PalFieldDataType.[String])
            Case EvolverFieldCommonType.Worksheet
                Initialize(p_GroupIndex:=2, p_GroupEnabled:=True, p_IsFixed:=True, p_AllowCustomization:=True, p_AllowEdit:=False, p_AllowShowHide:=True, p_AllowSort:=True, p_AllowFocus:=True, p_AllowMerge:=False, p_MergeEnabled:=False, p_Visible:=True, p_Width:=100, p_Printable:=True, p_DataType:=PalFieldDataType.[String])
            Case EvolverFieldCommonType.Category
                Initialize(p_GroupIndex:=3, p_GroupEnabled:=True, p_IsFixed:=True, p_AllowCustomization:=True, p_AllowEdit:=False, p_AllowShowHide:=True, p_AllowSort:=True, p_AllowFocus:=True, p_AllowMerge:=False, p_MergeEnabled:=False, p_Visible:=True, p_Width:=100, p_Printable:=True, p_DataType:=PalFieldDataType.[String])
            Case EvolverFieldCommonType.Name
                Initialize(p_IsFixed:=True, p_AllowCustomization:=True, p_AllowEdit:=False, p_AllowShowHide:=False, p_AllowSort:=True, p_AllowFocus:=True, p_AllowMerge:=True, p_MergeEnabled:=False, p_Visible:=True, p_Width:=0, p_Printable:=True, p_DataType:=PalFieldDataType.[String])
            Case EvolverFieldCommonType.Cell
                Initialize(p_IsFixed:=True, p_AllowCustomization:=True, p_AllowEdit:=False, p_AllowShowHide:=True, p_AllowSort:=True, p_AllowFocus:=True, p_AllowMerge:=False, p_MergeEnabled:=False, p_Visible:=True, p_Width:=50, p_Printable:=True, p_DataType:=PalFieldDataType.[String])
            Case EvolverFieldCommonType.Function
                Initialize(p_IsFixed:=False, p_AllowCustomization:=True, p_AllowEdit:=False, p_AllowShowHide:=True, p_AllowSort:=True, p_AllowFocus:=True, p_AllowMerge:=True, p_MergeEnabled:=False, p_Visible:=True, p_Width:=0, p_Printable:=True, p_DataType:=PalFieldDataType.[Object], p_HeaderHorzAlignment:=PalFieldHorzAlignment.Near, p_CellHorzAlignment:=PalFieldHorzAlignment.Near)
            ' None, SolverInfo_min and SolverInfo_max have no preset and throw. The resource
            ' lookups above have already run by this point.
            Case Else
                Throw New ArgumentOutOfRangeException("CommonType")
        End Select
    End Sub

    ''' <summary>
    ''' Name, Caption and Note are overwritten only when a non-Nothing value is passed, and no
    ''' caller passes one, so the values the constructor set survive. Every other property is always
    ''' assigned. An omitted argument therefore resets that property to the default listed here
    ''' rather than keeping the base class's value.
    ''' </summary>
    Private Sub Initialize(Optional ByVal p_Name As String = Nothing,
                           Optional ByVal p_Caption As String = Nothing,
                           Optional ByVal p_Description As String = Nothing,
                           Optional ByVal p_GroupIndex As Integer = -1,
                           Optional ByVal p_GroupEnabled As Boolean = False,
                           Optional ByVal p_IsFixed As Boolean = False,
                           Optional ByVal p_AllowCustomization As Boolean = True,
                           Optional ByVal p_AllowEdit As Boolean = False,
                           Optional ByVal p_AllowShowHide As Boolean = True,
                           Optional ByVal p_AllowSort As Boolean = False,
                           Optional ByVal p_AllowFocus As Boolean = True,
                           Optional ByVal p_AllowMerge As Boolean = False,
                           Optional ByVal p_AllowMove As Boolean = True,
                           Optional ByVal p_AllowResize As Boolean = True,
                           Optional ByVal p_MergeEnabled As Boolean = False,
                           Optional ByVal p_Visible As Boolean = True,
                           Optional ByVal p_Width As Integer = 0,
                           Optional ByVal p_Printable As Boolean = True,
                           Optional ByVal p_DataType As PalFieldDataType = PalFieldDataType.[Object],
                           Optional ByVal p_HeaderHorzAlignment As PalFieldHorzAlignment = PalFieldHorzAlignment.[Default],
                           Optional ByVal p_CellHorzAlignment As PalFieldHorzAlignment = PalFieldHorzAlignment.[Default])
        If Not p_Name Is Nothing Then
            Name = p_Name
        End If
        If Not p_Caption Is Nothing Then
            Caption = p_Caption
        End If
        If Not p_Description Is Nothing Then
            Note = p_Description
        End If
        GroupIndex = p_GroupIndex
        AllowCustomization = p_AllowCustomization
        ' Grouping is allowed exactly when a group index is given: -1 gives False, while 0 to 3
        ' (DataType through Category) give True.
        AllowGroup = p_GroupIndex >= 0
        AllowEdit = p_AllowEdit
        AllowShowHide = p_AllowShowHide
        AllowSort = p_AllowSort
        AllowFocus = p_AllowFocus
        AllowMerge = p_AllowMerge
        AllowMove = p_AllowMove
        AllowResize = p_AllowResize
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

    Public ReadOnly Property CommonType() As EvolverFieldCommonType
        Get
            Return Me._CommonType
        End Get
    End Property

    ''' <summary>
    ''' Returned as Object to match the base signature, but the instance is always an
    ''' EvolverFieldInfo made by the copy constructor.
    ''' </summary>
    Public Overrides Function Clone() As Object
        Return New EvolverFieldInfo(Me)
    End Function

End Class
