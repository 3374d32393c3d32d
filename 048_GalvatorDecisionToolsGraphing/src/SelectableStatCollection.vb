Imports System.Collections.ObjectModel
''' <summary>
''' A read-only collection of <see cref="SelectableStatDefinition">SelectableStatDefinition</see> objects.
''' </summary>
Friend Class SelectableStatCollection
    Inherits ReadOnlyCollectionBase
    Implements ICloneable

    ''' <summary>
    ''' Initial capacity of the collection.
    ''' </summary>
    Public Const MAX_NUM_ELEMENTS As Integer = 256

    ''' <summary>
    ''' Constructs the collection.
    ''' </summary>
    Public Sub New(ByVal p_Graph As Graph)
        m_Graph = p_Graph
        ' Sets only the starting capacity; InnerList still grows past 256 items.
        Me.InnerList.Capacity = MAX_NUM_ELEMENTS
    End Sub

    ''' <summary>
    ''' Replicates the current object
    ''' </summary>
    Private Function CloneObject() As Object Implements ICloneable.Clone
        Return Clone()
    End Function
    Overloads Friend Function Clone() As SelectableStatCollection
        Dim l_OriginalItem As SelectableStatDefinition
        ' Items are added without applying a definition string, and the string is copied
        ' afterwards, so the clone keeps each item's current selection. The Statistic objects
        ' are shared, not copied, so Redefine on one affects both collections.
        Dim l_NewStatCollection As New SelectableStatCollection(m_Graph)
        For Each l_OriginalItem In InnerList
            l_NewStatCollection.Add(l_OriginalItem.StatisticDefinition, l_OriginalItem.Selected, l_OriginalItem.SelectedByDefault, False, l_OriginalItem.InternalName)
        Next
        l_NewStatCollection.m_DefinitionString = m_DefinitionString
        Return l_NewStatCollection
    End Function

    ''' <summary>
    ''' Returns the set of statistics from this collection which are to be displayed on the graph legend.
    ''' </summary>
    ''' <returns>Definition strings for selected statistics</returns>
    Friend Property DefinitionString() As String

        Get
            Dim l_MustWriteDefinition As Boolean
            Dim l_Item As SelectableStatDefinition
            Dim l_DefString As String = ""
            For Each l_Item In Me
                ' Custom statistics are written only when their selection differs from the
                ' default. Built-ins are written whenever selected, and redefinable ones
                ' always, so their redefined form survives even when turned off.
                If TypeOf (l_Item.StatisticDefinition) Is CustomStatistic Then
                    l_MustWriteDefinition = (l_Item.Selected <> l_Item.SelectedByDefault)
                Else
                    l_MustWriteDefinition = (l_Item.Selected Or l_Item.StatisticDefinition.Redefinable)
                End If
                If l_MustWriteDefinition Then
                    If l_DefString <> "" Then
                        l_DefString &= ","
                    End If
                    If Not l_Item.Selected Then
                        ' A leading "-" records an item that is written but not selected.
                        ' Example: a selected "A", an unselected redefinable "B" and a
                        ' default-on custom "C" turned off give "{A,-B,-C}". Nothing to write
                        ' gives "{}".
                        l_DefString &= "-"
                    End If
                    l_DefString &= l_Item.StatisticDefinition.DefinitionString
                End If
            Next
            Return "{" & l_DefString & "}"
        End Get

        Set(ByVal value As String)
            Dim values() As String
            Dim l_DefinitionProcessed(Me.InnerList.Count - 1) As Boolean
            Dim l_ProcessedFlag As Boolean
            Dim l_StatDefinition As SelectableStatDefinition
            Dim l_CurrentDefString As String

            ' The raw text, braces included, is kept so that items added later through Add can
            ' have it applied.
            m_DefinitionString = value

            ' Removes every leading "{" and every trailing "}", not just one pair.
            value = value.TrimStart(New Char() {"{"}).TrimEnd(New Char() {"}"})

            ' Reset the selection of every statistic
            For Each l_StatDefinition In Me
                ' Every item is reset first, so an entry missing from the string leaves a
                ' custom statistic at its default and a built-in turned off.
                If TypeOf (l_StatDefinition.StatisticDefinition) Is CustomStatistic Then
                    l_StatDefinition.Selected = l_StatDefinition.SelectedByDefault
                Else
                    ' Turn off builtin statistics
                    l_StatDefinition.Selected = False
                End If
            Next

            ' When applying the builtin statistics, make sure that unprocessed custom statistics are turned
            ' off.  Note that if a definition contained both a custom statistic and a builtin statistic that
            ' matched it, then the builtin statistic would win out because it comes first.
            values = value.Split(New Char() {","c})
            ' An empty value still yields one empty entry. Each entry claims the first
            ' compatible item not yet claimed, so a repeated entry goes to the next compatible
            ' item. Entries matching nothing are ignored.
            For Each l_CurrentDefString In values
                l_CurrentDefString = Trim(l_CurrentDefString)
                l_ProcessedFlag = Not l_CurrentDefString.StartsWith("-")
                If Not l_ProcessedFlag Then
                    l_CurrentDefString = l_CurrentDefString.TrimStart(New Char() {"-"c})
                End If

                ' If we find a match, then change the StatDefinitions so that it specifies the legend statistic chosen
                l_StatDefinition = Me.FindCompatibleStatistic(l_CurrentDefString, l_DefinitionProcessed)
                If Not l_StatDefinition Is Nothing Then
                    ' FindCompatibleStatistic will have already marked this as definition-processed
                    If l_StatDefinition.StatisticDefinition.Redefinable Then
                        l_StatDefinition.StatisticDefinition.Redefine(l_CurrentDefString)
                    End If
                    ' Selected marks the graph dirty only when the value actually changes.
                    l_StatDefinition.Selected = l_ProcessedFlag  ' But let it be as specified
                End If
            Next l_CurrentDefString
        End Set
    End Property

    ''' <summary>
    ''' ignoreList is changed in place; that claimed flag is what stops two entries from
    ''' selecting the same item.
    ''' </summary>
    Private Function FindCompatibleStatistic(ByVal p_DefinitionString As String, ByVal ignoreList() As Boolean) As SelectableStatDefinition
        For i As Integer = 0 To Me.InnerList.Count - 1
            If Not ignoreList(i) Then
                Dim l_StatDefinition As SelectableStatDefinition = CType(Me.InnerList(i), SelectableStatDefinition)
                If l_StatDefinition.StatisticDefinition.IsCompatibleDefinition(p_DefinitionString) Then
                    ignoreList(i) = True
                    Return l_StatDefinition
                End If
            End If
        Next
        Return Nothing
    End Function

    Private Sub ApplyDefinitionStringToStatDefinition(ByVal p_DefString As String, ByVal p_StatDefinition As SelectableStatDefinition)
        ' When applying the builtin statistics, make sure that unprocessed custom statistics are turned
        ' off.  Note that if a definition contained both a custom statistic and a builtin statistic that
        ' matched it, then the builtin statistic would win out because it comes first.
        Dim l_ProcessedFlag As Boolean
        ' Same reset as the setter, so an item not named in the string ends at its default if
        ' custom and off if built-in.
        If TypeOf p_StatDefinition.StatisticDefinition Is CustomStatistic Then
            p_StatDefinition.Selected = p_StatDefinition.SelectedByDefault
        Else
            p_StatDefinition.Selected = False
        End If

        ' Unlike the setter, nothing is claimed here. Every compatible entry is applied in
        ' turn, so the last matching entry decides the selection and the redefinition.
        p_DefString = p_DefString.TrimStart("{").TrimEnd("}")
        Dim values() As String = p_DefString.Split(New Char() {","c})
        Dim l_CurrentDefString As String
        For Each l_CurrentDefString In values
            l_CurrentDefString = Trim(l_CurrentDefString)
            l_ProcessedFlag = Not l_CurrentDefString.StartsWith("-")
            If Not l_ProcessedFlag Then
                l_CurrentDefString = l_CurrentDefString.TrimStart(New Char() {"-"c})
            End If

            ' If we find a match, then change the StatDefinition so that it specifies that the statistic chosen
            ' is to be displayed in the legend
            If p_StatDefinition.StatisticDefinition.IsCompatibleDefinition(l_CurrentDefString) Then
                If p_StatDefinition.StatisticDefinition.Redefinable Then
                    p_StatDefinition.StatisticDefinition.Redefine(l_CurrentDefString)
                End If
                p_StatDefinition.Selected = l_ProcessedFlag  ' But let it be as specified
            End If
        Next l_CurrentDefString
    End Sub

    ''' <summary>
    ''' Allows access to statistics in the collection based on the sequence in which they were added
    ''' </summary>
    Public ReadOnly Property Item(ByVal p_Index As Integer) As SelectableStatDefinition
        Get
            Return CType(Me.InnerList(p_Index), SelectableStatDefinition)
        End Get
    End Property

    ''' <summary>
    ''' Allows a statistic to be found using its internal-statistic name
    ''' </summary>
    Public ReadOnly Property Item(ByVal p_InternalName As String) As SelectableStatDefinition
        Get
            Dim l_StatDefinition As SelectableStatDefinition
            For Each l_StatDefinition In Me.InnerList
                ' Returns the first item with that internal name, and throws ArgumentException
                ' when none exists.
                If l_StatDefinition.InternalName = p_InternalName Then
                    Return l_StatDefinition
                End If
            Next
            Throw (New ArgumentException("InternalName"))
        End Get
    End Property

    ''' <summary>
    ''' Indicates if a statistic exists which has been defined by p_DefinitionString
    ''' </summary>
    Friend ReadOnly Property HasItem(ByVal p_DefinitionString As String, _
        Optional ByVal p_ExactDefinition As Boolean = True) As Boolean
        Get
            Dim l_StatDefinition As SelectableStatDefinition
            For Each l_StatDefinition In Me.InnerList
                ' Exact mode compares each statistic's definition string; otherwise only
                ' internal names are compared.
                If p_ExactDefinition Then
                    If l_StatDefinition.StatisticDefinition.DefinitionString <> p_DefinitionString Then
                        Continue For
                    Else
                        Return True
                    End If
                Else ' Check internal names only
                    If l_StatDefinition.InternalName = p_DefinitionString Then
                        Return True
                    End If
                End If
            Next
            Return False
        End Get
    End Property

    Friend Sub Add(ByVal p_LegendStatistic As SelectableStatDefinition)
        Me.InnerList.Add(p_LegendStatistic)
    End Sub

    Friend Sub Add(ByVal p_StatisticDefinition As Statistic, ByVal p_SelectedByDefault As Boolean, ByVal p_InternalName As String)
        ' Selected starts equal to the default.
        Dim lStatDef As New SelectableStatDefinition(m_Graph, p_StatisticDefinition, p_SelectedByDefault, p_SelectedByDefault, p_InternalName)
        Me.InnerList.Add(lStatDef)
    End Sub

    Friend Sub Add(ByVal p_StatisticDefinition As Statistic, ByVal p_Selected As Boolean, ByVal p_SelectedByDefault As Boolean, _
        ByVal p_ApplyDefinitionString As Boolean, ByVal p_InternalName As String)
        Dim lStatDef As New SelectableStatDefinition(m_Graph, p_StatisticDefinition, p_Selected, p_SelectedByDefault, p_InternalName)
        If p_ApplyDefinitionString Then
            ' Applied before insertion, so an item added after the definition string was set
            ' still takes its saved selection.
            ApplyDefinitionStringToStatDefinition(m_DefinitionString, lStatDef)
        End If

        Me.InnerList.Add(lStatDef)
    End Sub


    ''' <summary>
    ''' Returns the number of legend statistics (currently) marked as enabled
    ''' </summary>
    ''' <returns>Returns the number of enabled statistics</returns>
    Public ReadOnly Property SelectedCount() As Integer
        Get
            Dim l_StatTypeItem As SelectableStatDefinition
            Dim l_Count As Integer
            For Each l_StatTypeItem In Me.InnerList
                If l_StatTypeItem.Selected Then l_Count += 1
            Next
            Return l_Count
        End Get
    End Property

    ''' <summary>
    ''' String giving which statistics have been selected for display on the graph
    ''' </summary>
    Private m_DefinitionString As String = ""
    Private m_Graph As Graph
End Class
