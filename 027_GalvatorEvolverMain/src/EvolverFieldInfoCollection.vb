' Holds EvolverFieldInfo columns in a PalFieldInfoCollection and adds typed lookups by name, by
' position and by common type. Every lookup and the typed enumerator filter with OfType, so
' entries that are not EvolverFieldInfo are skipped, and positions count only EvolverFieldInfo
' entries.
Option Strict On
Option Explicit On

Imports Galvator.DT.CoreUI

Imports System.Linq
Imports System.Collections.Generic
Imports System.ComponentModel

Public Class EvolverFieldInfoCollection
    Inherits PalFieldInfoCollection

    Public Sub New(ByVal p_Name As String, ByVal p_Caption As String)
        MyBase.New(p_Name, p_Caption)
    End Sub

    Public Sub New(ByVal p_Collection As EvolverFieldInfoCollection)
        MyBase.New(p_Collection)
    End Sub

    Public Overloads Sub Add(ByVal p_Field As EvolverFieldInfo)
        MyBase.Add(p_Field)
    End Sub

    Default Public Overloads ReadOnly Property Item(ByVal p_FieldName As String) As EvolverFieldInfo
        Get
            ' Scans linearly and returns the first field with that name, or Nothing when there is
            ' none.
            Return Me.OfType(Of EvolverFieldInfo)().Where(Function(x) x.Name = p_FieldName).FirstOrDefault
        End Get
    End Property

    Default Public Overloads ReadOnly Property Item(ByVal p_Index As Integer) As EvolverFieldInfo
        Get
            ' Unlike the name and type lookups, an index out of range throws (ElementAt) instead
            ' of returning Nothing.
            Return Me.OfType(Of EvolverFieldInfo)().ElementAt(p_Index)
        End Get
    End Property

    Default Public Overloads ReadOnly Property Item(ByVal p_CommonType As EvolverFieldCommonType) As EvolverFieldInfo
        Get
            ' Fields built by name all have CommonType None, so looking up None returns the first
            ' of them.
            Return Me.OfType(Of EvolverFieldInfo)().Where(Function(x) x.CommonType = p_CommonType).FirstOrDefault
        End Get
    End Property

    ''' <summary>
    ''' When the static type is this collection, For Each binds to this overload and yields typed
    ''' EvolverFieldInfo items.
    ''' </summary>
    Public Overloads Function GetEnumerator() As System.Collections.Generic.IEnumerator(Of EvolverFieldInfo)
        Return Me.OfType(Of EvolverFieldInfo)().GetEnumerator
    End Function

    Public Overrides Function Clone() As Object
        Return New EvolverFieldInfoCollection(Me)
    End Function

End Class
