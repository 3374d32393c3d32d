' Wraps a private List(Of T) and forwards every IList(Of T) member to it unchanged. None of its
' members is Overridable, so a derived class that needs different behaviour hides members with
' Overloads, and that behaviour only applies when the derived type is used.
Imports System.Collections

Public Class PalGenericCollection(Of T)
  Implements IList(Of T)

  ''' <summary>
  ''' The list is created once and never replaced; as a List(Of T), it reports IsReadOnly as False
  ''' and raises ArgumentOutOfRangeException for a bad index.
  ''' </summary>
  Private ReadOnly m_List As IList(Of T) = New List(Of T)

  Public Function IndexOf(item As T) As Integer Implements IList(Of T).IndexOf
    Return m_List.IndexOf(item)
  End Function

  Public Sub Insert(index As Integer, item As T) Implements IList(Of T).Insert
    m_List.Insert(index, item)
  End Sub

  Public Sub RemoveAt(index As Integer) Implements IList(Of T).RemoveAt
    m_List.RemoveAt(index)
  End Sub

  Public Property Item(index As Integer) As T Implements IList(Of T).Item
    Get
      Return m_List(index)
    End Get
    Set(value As T)
      m_List(index) = value
    End Set
  End Property

  Public Sub Add(item As T) Implements ICollection(Of T).Add
    m_List.Add(item)
  End Sub

  Public Sub Clear() Implements ICollection(Of T).Clear
    m_List.Clear()
  End Sub

  Public Function Contains(item As T) As Boolean Implements ICollection(Of T).Contains
    Return m_List.Contains(item)
  End Function

  Public Sub CopyTo(array() As T, arrayIndex As Integer) Implements ICollection(Of T).CopyTo
    m_List.CopyTo(array, arrayIndex)
  End Sub

  Public ReadOnly Property Count() As Integer Implements ICollection(Of T).Count
    Get
      Return m_List.Count
    End Get
  End Property

  Public ReadOnly Property IsReadOnly() As Boolean Implements ICollection(Of T).IsReadOnly
    Get
      Return m_List.IsReadOnly
    End Get
  End Property

  Public Function Remove(item As T) As Boolean Implements ICollection(Of T).Remove
    Return m_List.Remove(item)
  End Function

  ''' <summary>
  ''' Changing the collection while a For Each over this enumerator is running makes the list's
  ''' enumerator throw InvalidOperationException.
  ''' </summary>
  Public Function GetEnumerator() As IEnumerator(Of T) Implements IEnumerable(Of T).GetEnumerator
    Return DirectCast(m_List, IList(Of T)).GetEnumerator()
  End Function

  Private Function IEnumerable_GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
    Return GetEnumerator()
  End Function
End Class
