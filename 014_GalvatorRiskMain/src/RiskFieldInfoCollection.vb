' Holds RiskFieldInfo objects on top of PalFieldInfoCollection and adds typed lookups. Every
' lookup filters the items through OfType(Of RiskFieldInfo), so items of any other type are
' skipped and integer positions count only RiskFieldInfo items. Lookups by name or common type
' scan linearly and return the first match, or Nothing when none matches. The integer lookup
' throws ArgumentOutOfRangeException for a position outside the filtered items.
Imports Galvator.DT.CoreUI

''' <summary>
''' Defines a collection of RiskFieldInfo's.
''' </summary>

Public Class RiskFieldInfoCollection
    Inherits PalFieldInfoCollection

    Public Sub New(p_Name As String, p_Caption As String)
        MyBase.New(p_Name, p_Caption)
    End Sub

    Public Sub New(p_Collection As RiskFieldInfoCollection)
        MyBase.New(p_Collection)
    End Sub

    Public Overloads Sub Add(p_Field As RiskFieldInfo)
        MyBase.Add(p_Field)
    End Sub

#Region "Enumeration"

    Default Public Overloads ReadOnly Property Item(p_FieldName As String) As RiskFieldInfo
        Get
            Return CType(Me, IEnumerable).OfType(Of RiskFieldInfo).Where(Function(x) x.Name = p_FieldName).FirstOrDefault()
        End Get
    End Property

    Default Public Overloads ReadOnly Property Item(p_Index As Integer) As RiskFieldInfo
        Get
            Return CType(Me, IEnumerable).OfType(Of RiskFieldInfo).ElementAt(p_Index)
        End Get
    End Property

    Default Public Overloads ReadOnly Property Item(p_CommonType As RiskFieldCommonType) As RiskFieldInfo
        Get
            Return CType(Me, IEnumerable).OfType(Of RiskFieldInfo).Where(Function(x) x.CommonType = p_CommonType).FirstOrDefault()
        End Get
    End Property

    Public Overloads Function GetEnumerator() As IEnumerator(Of RiskFieldInfo)
        Return CType(Me, IEnumerable).OfType(Of RiskFieldInfo).GetEnumerator()
    End Function

#End Region

    ''' <summary>
    ''' Copies through the copy constructor, so the clone keeps the RiskFieldInfoCollection type.
    ''' </summary>
    Public Overrides Function Clone() As Object
        Return New RiskFieldInfoCollection(Me)
    End Function

End Class
