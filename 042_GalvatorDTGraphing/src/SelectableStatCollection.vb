''' <summary>
''' Ordered list of SelectableStatDefinition entries belonging to one Graph. Its selection state
''' round-trips through a brace-wrapped, comma-separated definition string: the getter writes one
''' token per entry that needs recording, with a "-" prefix for deselected ones. The setter resets
''' every selection and then hands each token to the first still-unmatched compatible entry,
''' redefining it when the statistic allows. The last assigned string is kept so that entries added
''' later can take their state from it, and Clone carries that string over along with the entries.
''' </summary>
Friend Class SelectableStatCollection : Inherits ReadOnlyCollectionBase : Implements ICloneable

    ''' <summary>
    ''' Used only as the initial capacity; the Add methods do not check it.
    ''' </summary>
    Public Const MAX_NUM_ELEMENTS As Integer = 256

    Private m_Graph As Graph
    ''' <summary>
    ''' Holds the raw value last assigned, braces included, rather than a regenerated string.
    ''' </summary>
    Private m_DefinitionString As String = ""


    Public Sub New(ByVal p_Graph As Graph)
		MyBase.New()
		m_Graph = p_Graph
		Me.InnerList.Capacity = MAX_NUM_ELEMENTS
	End Sub

	Private Function System_ICloneable_Clone() As Object Implements ICloneable.Clone
		Return Clone()
	End Function

	Friend Overloads Function Clone() As SelectableStatCollection
		Dim newCollection As New SelectableStatCollection(m_Graph)
		Dim SSD As SelectableStatDefinition
		' Each copy references the same Statistic object as the original, so a Redefine on one is
		' seen by both. Passing False keeps the copied selection from being overwritten.
		For Each SSD In Me.InnerList
			newCollection.Add(SSD.StatisticDefinition, SSD.Selected, SSD.SelectedByDefault, False, SSD.InternalName)
		Next SSD
		newCollection.m_DefinitionString = m_DefinitionString
		Return newCollection
    End Function

    Friend Property DefinitionString As String
        Get
            Dim defstring As String = ""
            Dim stat As SelectableStatDefinition
            Dim include As Boolean
            ' Example: a selected ordinary statistic A, an unselected non-redefinable B, and a
            ' custom C that is selected by default but now cleared produce "{A,-C}", using each
            ' statistic's own DefinitionString.
            For Each stat In Me
                If TypeOf stat.StatisticDefinition Is CustomStatistic Then
                    ' Custom statistics are written only when they differ from their default,
                    ' which the setter restores for unlisted ones.
                    include = Not (stat.Selected = stat.SelectedByDefault)
                Else
                    ' Redefinable statistics are always written, even when unselected (as "-X"),
                    ' so their parameters survive a round trip.
                    include = stat.Selected Or stat.StatisticDefinition.Redefinable
                End If
                If include Then
                    If defstring <> "" Then
                        defstring = defstring & ","
                    End If
                    If Not stat.Selected Then
                        defstring = defstring & "-"
                    End If
                    defstring = defstring & stat.StatisticDefinition.DefinitionString
                End If
            Next stat
            Return "{" & defstring & "}"
        End Get
        Set(ByVal Value As String)
            ' One flag per current entry, so each entry is matched by at most one token. A
            ' repeated token therefore goes to the next compatible entry.
            Dim handled(InnerList.Count - 1) As Boolean

            m_DefinitionString = Value

            'remove excess braces
            Value = Value.TrimStart(New Char() {"{"c})
            Value = Value.TrimEnd(New Char() {"}"c})

            Dim stat As SelectableStatDefinition
            ' Every entry not named in the string ends up in this reset state: custom statistics
            ' at their default, others cleared.
            For Each stat In Me
                If TypeOf stat.StatisticDefinition Is CustomStatistic Then
                    stat.Selected = stat.SelectedByDefault
                Else
                    stat.Selected = False
                End If
            Next stat

            Dim defstrings() As String = Value.Split(","c)
            Dim defstring As String
            Dim stat_selected As Boolean
            For Each defstring In defstrings
                defstring = Trim(defstring)
                ' A leading "-" means deselect, and TrimStart strips every leading dash, not just
                ' one.
                stat_selected = Not defstring.StartsWith("-")
                If Not stat_selected Then
                    defstring = defstring.TrimStart(New Char() {"-"c})
                End If
                ' Tokens with no unmatched compatible entry are silently ignored.
                stat = FindCompatibleStatistic(defstring, handled)
                If stat IsNot Nothing Then
                    If stat.StatisticDefinition.Redefinable Then
                        stat.StatisticDefinition.Redefine(defstring)
                    End If
                    stat.Selected = stat_selected
                End If
            Next defstring
        End Set
    End Property

    ''' <summary>
    ''' Linear scan in list order that returns the first compatible entry not yet flagged. It marks
    ''' that entry in the caller's array, which must have at least one slot per entry.
    ''' </summary>
    Private Function FindCompatibleStatistic(ByVal p_DefinitionString As String, ByVal ignoreList As Boolean()) As SelectableStatDefinition

        Dim Stat As SelectableStatDefinition
        Dim ctr As Integer
        For ctr = 0 To InnerList.Count - 1
            If Not ignoreList(ctr) Then
                Stat = Me(ctr)
                If (Stat.StatisticDefinition.IsCompatibleDefinition(p_DefinitionString)) Then
                    ignoreList(ctr) = True
                    Return Stat
                End If
            End If
        Next ctr
        Return Nothing

    End Function

    ''' <summary>
    ''' Applies the same token parsing as the DefinitionString setter to a single entry, without
    ''' match tracking. If several tokens are compatible, each overwrites the last, so the final one
    ''' wins.
    ''' </summary>
    Private Sub ApplyDefinitionStringToStatDefinition(p_DefString As String, p_StatDefinition As SelectableStatDefinition)

        If TypeOf (p_StatDefinition.StatisticDefinition) Is CustomStatistic Then
            p_StatDefinition.Selected = p_StatDefinition.SelectedByDefault
        Else
            p_StatDefinition.Selected = False
        End If

        p_DefString = p_DefString.TrimStart(New Char() {"{"c})
        p_DefString = p_DefString.TrimEnd(New Char() {"}"c})

        Dim defstrings() As String = p_DefString.Split(","c)
        For Each defstring As String In defstrings
            defstring = Trim(defstring)
            Dim selectedState As Boolean = Not defstring.StartsWith("-")
            If Not selectedState Then
                defstring = defstring.TrimStart(New Char() {"-"c})
            End If
            If p_StatDefinition.StatisticDefinition.IsCompatibleDefinition(defstring) Then
                If p_StatDefinition.StatisticDefinition.Redefinable Then
                    p_StatDefinition.StatisticDefinition.Redefine(defstring)
                End If
                p_StatDefinition.Selected = selectedState
            End If
        Next

    End Sub

    Default Public Overloads ReadOnly Property Item(p_Index As Integer) As SelectableStatDefinition
        Get
            Return CType(Me.InnerList(p_Index), SelectableStatDefinition)
		End Get
	End Property

	''' <summary>
	''' Linear search that returns the first entry with this internal name and throws
	''' ArgumentException when none matches.
	''' </summary>
	Default Public Overloads ReadOnly Property Item(ByVal p_InternalName As String) As SelectableStatDefinition
		Get
            Dim Stat As SelectableStatDefinition
            For Each Stat In InnerList
                If Stat.InternalName = p_InternalName Then
                    Return Stat
				End If
			Next Stat
            Throw New ArgumentException("InternalName")
		End Get
	End Property

	''' <summary>
	''' In exact mode the statistic's definition string is compared; otherwise the entry's internal
	''' name is compared instead.
	''' </summary>
	Friend ReadOnly Property HasItem(p_DefinitionString As String, Optional p_ExactDefinition As Boolean = True) As Boolean
		Get
			Dim Stat As SelectableStatDefinition
			For Each Stat In Me.InnerList
				If p_ExactDefinition Then
					If Stat.StatisticDefinition.DefinitionString = p_DefinitionString Then Return True
				Else
					If Stat.InternalName = p_DefinitionString Then Return True
				End If
			Next Stat
			Return False
		End Get
	End Property

	''' <summary>
	''' Adds the entry as given, without applying the remembered definition string.
	''' </summary>
	Friend Overloads Sub Add(p_LegendStatistic As SelectableStatDefinition)
		Me.InnerList.Add(p_LegendStatistic)
	End Sub

	Friend Overloads Sub Add(p_StatisticDefinition As Statistic, ByVal p_SelectedByDefault As Boolean, p_InternalName As String)
		' The entry starts out selected exactly when it is selected by default.
		Dim NewStat As New SelectableStatDefinition(m_Graph, p_StatisticDefinition, p_SelectedByDefault, p_SelectedByDefault, p_InternalName)
		Me.InnerList.Add(NewStat)
	End Sub

	Friend Overloads Sub Add(p_StatisticDefinition As Statistic, ByVal p_Selected As Boolean, ByVal p_SelectedByDefault As Boolean, p_ApplyDefinitionString As Boolean, p_InternalName As String)
		Dim NewStat As New SelectableStatDefinition(m_Graph, p_StatisticDefinition, p_Selected, p_SelectedByDefault, p_InternalName)
        ' Lets an entry added after the string was assigned take the selection and redefinition
        ' that the string gives it.
        If p_ApplyDefinitionString Then
            ApplyDefinitionStringToStatDefinition(m_DefinitionString, NewStat)
        End If
        Me.InnerList.Add(NewStat)
	End Sub

	Public ReadOnly Property SelectedCount() As Integer
		Get
			' Recounted on every call by scanning all entries.
			Dim Count As Integer
			Dim Stat As SelectableStatDefinition
			For Each Stat In Me.InnerList
				If Stat.Selected Then Count += 1
			Next Stat
			Return Count
		End Get
	End Property

End Class
