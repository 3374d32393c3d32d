' Keeps user-defined distribution definitions and per-user lists of distribution function names in
' the current user's registry branch. PredefinedDistributionCollection loads one
' PredefinedDistribution per subkey of the Distributions key, and writes or deletes entries
' through each item's PersistToRegistry and RemoveFromRegistry. Each PredefinedDistribution stores
' its definition in US formula form under a URL-encoded key name and translates it to the local
' form on demand. DistributionTypeList holds a most-recent-first list of names stored as one
' comma-separated value under Function Lists. It is filtered by function category on load and
' rewritten after each change.
Imports Galvator.DT.Core
Imports Galvator.DT.Native
Imports Microsoft.Win32

Partial Public Class PredefinedDistributionCollection
    Implements IEnumerable(Of PredefinedDistribution)
    Private m_Context As RiskContext

    ' Stores their own definitions in registry under the user's root key: \Distributions\<distributionName>


    ' Public: 

    Public Sub New(p_Context As RiskContext)
        MyBase.New()
        m_Context = p_Context

        ' Each subkey name under Distributions is an item's URL-encoded storage name. A missing
        ' key leaves keyNames as Nothing and the collection empty.
        Dim rootKey As String = m_Context.RootRegistryKey(RegistryBranch.CurrentUserDecisionTools) & "\Distributions"
        Dim keyNames() As String = Nothing
        Using hkey As RegistryKey = RegistryUtil.OpenKey(rootKey)
            If Not hkey Is Nothing Then
                keyNames = hkey.GetSubKeyNames()
            End If
        End Using
        If Not keyNames Is Nothing Then
            For Each name As String In keyNames
                ' Passing True makes the item decode its name and read its definition and
                ' description from that subkey.
                Dim distro As New PredefinedDistribution(p_Context, name, True)
                m_Items.Add(distro)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Tries the localized default name with counter 1, 2, 3 and so on, and returns the first one
    ''' not already used. For example, if the names for 1 and 2 exist, the name built from 3 is
    ''' returned. The loop only ends by returning.
    ''' </summary>
    Public Function GetUnusedDefaultName() As String
        ' Find first unused default name.
        Dim counter As Integer = 1

        While True
            Dim candidateName As String = m_Context.ResourceString(LocalizedStringCategory.General, "Distribution_PredefinedDistribution_DefaultName", CStr(counter))
            If Not ContainsItem(candidateName) Then
                Return candidateName
            End If
            counter += 1
        End While

        Return Nothing ' make compiler happy
    End Function

    Public ReadOnly Property AllNames() As IEnumerable(Of String)
        Get
            Dim ret As New List(Of String)()

            For Each predefined As PredefinedDistribution In m_Items
                ret.Add(predefined.Name)
            Next

            Return ret
        End Get
    End Property

    ''' <summary>
    ''' Linear search by display name using StrComp. It returns the first match, or Nothing when no
    ''' item has that name.
    ''' </summary>
    Default Public ReadOnly Property Item(p_Name As String) As PredefinedDistribution
        Get
            For Each distro As PredefinedDistribution In m_Items
                If StrComp(distro.Name, p_Name) = 0 Then
                    Return distro
                End If
            Next
            Return Nothing
        End Get
    End Property

    Default Public ReadOnly Property Item(p_Index As Integer) As PredefinedDistribution
        Get
            Return m_Items(p_Index)
        End Get
    End Property

    ''' <summary>
    ''' Returns -1 when no item matches.
    ''' </summary>
    Public ReadOnly Property IndexOf(p_Name As String) As Integer
        Get
            For i As Integer = 0 To m_Items.Count - 1
                If StrComp(m_Items(i).Name, p_Name) = 0 Then
                    Return i
                End If
            Next
            Return -1
        End Get
    End Property

    Public ReadOnly Property ContainsItem(p_Name As String) As Boolean
        Get
            For Each distro As PredefinedDistribution In m_Items
                If StrComp(distro.Name, p_Name) = 0 Then
                    Return True
                End If
            Next
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Membership is decided by Collection.Contains rather than by name. The registry entry is
    ''' rewritten whether or not the item was new.
    ''' </summary>
    Public Sub UpdateItem(p_Item As PredefinedDistribution)
        If Not m_Items.Contains(p_Item) Then
            m_Items.Add(p_Item)
        End If
        p_Item.PersistToRegistry()
    End Sub

    ''' <summary>
    ''' An unknown name throws InvalidOperationException. Otherwise the registry key is deleted
    ''' before the item leaves the list.
    ''' </summary>
    Public Sub RemoveItem(p_Name As String)
        Dim toRemove As PredefinedDistribution = Item(p_Name)
        If toRemove Is Nothing Then
            Throw New InvalidOperationException("Collection doesn't contain the specified item.")
        End If

        toRemove.RemoveFromRegistry()
        m_Items.Remove(toRemove)
    End Sub

    Public Function GetEnumerator() As System.Collections.Generic.IEnumerator(Of PredefinedDistribution) Implements System.Collections.Generic.IEnumerable(Of PredefinedDistribution).GetEnumerator
        Return m_Items.GetEnumerator()
    End Function

    ' System.Collections.IEnumerable.GetEnumerator
    Private Function GetEnumerator1() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        Return m_Items.GetEnumerator()
    End Function

    '   Private: 

    Private m_Items As New System.Collections.ObjectModel.Collection(Of PredefinedDistribution)()
End Class

Partial Public Class DistributionTypeList
    Implements System.Collections.Generic.IEnumerable(Of String)
    Private m_Context As RiskContext

    ' Maintains list of recently used or favorite distribution types, presumably maintained the same order as UI.

    Public Sub New(p_Context As RiskContext,
                   p_RegistryValueName As String,
                   p_IsTimeSeriesList As Boolean,
                   Optional p_MaxCount As Integer = Integer.MaxValue,
                   Optional p_DefaultList As IEnumerable(Of String) = Nothing)
        ' Any exception during loading leaves the list empty, so callers never see a partial load.
        Try
            m_Context = p_Context
            m_RegistryValueName = p_RegistryValueName
            m_MaxCount = p_MaxCount
            m_DefaultList = p_DefaultList

            ' An absent or empty stored value means the default list is used, or an empty list if
            ' there is none. The default list is not cut to p_MaxCount.
            Dim listValue As String = PersistenceStore.ReadValue(m_RegistryValueName, Nothing, CStr(Nothing))
            Dim rawList As List(Of String)
            If String.IsNullOrEmpty(listValue) Then
                If p_DefaultList Is Nothing Then
                    m_InnerList.Clear()
                    Exit Sub
                End If
                rawList = New List(Of String)(p_DefaultList)
            Else
                ' Stored names are cut to p_MaxCount before filtering, so the filtered list can be
                ' shorter than the limit.
                rawList = New List(Of String)(listValue.Split(",").Take(p_MaxCount))
            End If

            ' Only keep those functions that exist and that match our category requirement.
            For i As Integer = rawList.Count - 1 To 0 Step -1
                ' Walking backward lets RemoveAt drop entries without shifting ones not yet
                ' visited. Time-series lists keep only TimeSeriesAll names and other lists keep
                ' only DistributionsAll names; the Boolean argument differs between the two
                ' checks.
                If p_IsTimeSeriesList Then
                    If RiskFunctions.IdentifyFunctionMainCategory(p_Context, rawList(i), False) <> RiskFunctions.Category.TimeSeriesAll Then
                        rawList.RemoveAt(i)
                    End If
                Else
                    If RiskFunctions.IdentifyFunctionMainCategory(p_Context, rawList(i), True) <> RiskFunctions.Category.DistributionsAll Then
                        rawList.RemoveAt(i)
                    End If
                End If
            Next

            m_InnerList.AddRange(rawList)
        Catch ex As Exception
            ' Eat exception; InnerList, either empty or partially loaded, will be returned.
            m_InnerList.Clear()
        End Try
    End Sub

    Private Sub PersistChanges()
        Dim listValue As String = String.Join(",", m_InnerList)
        ' A list equal to the default is written as an empty string, so later loads follow the
        ' default list rather than a stored copy of it. Example: with default A,B, the list A,B
        ' writes an empty value while B,A is written as B,A.
        If Not m_DefaultList Is Nothing AndAlso listValue = String.Join(",", m_DefaultList) Then
            listValue = ""
        ElseIf Not m_DefaultList Is Nothing AndAlso m_InnerList.Count = 0 Then
            ' An emptied list is written as a lone separator, so the next load keeps it empty
            ' instead of falling back to the default list.
            listValue = ","
        End If
        PersistenceStore.WriteValue(m_RegistryValueName, "", listValue)
    End Sub

    ' Store in hidden values of the user's "Function Lists" key.
    Private ReadOnly Property PersistenceStore() As PersistenceStore
        Get
            ' A new store object is built on each access, with its path under the user's root key.
            Return New PersistenceStore(PersistenceStore.StorageLocation.Registry, m_Context.RootRegistryKey(RegistryBranch.CurrentUserDecisionTools) & "\Function Lists")
        End Get
    End Property

    ' Public:
    ' GetEnumerator (IEnumerable(Of String).GetEnumerator, IEnumerable.GetEnumerator)

    Public Function GetEnumerator() As System.Collections.Generic.IEnumerator(Of String) Implements System.Collections.Generic.IEnumerable(Of String).GetEnumerator
        Return m_InnerList.GetEnumerator()
    End Function

    Private Function GetEnumerator1() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        Return m_InnerList.GetEnumerator()
    End Function

    ''' <summary>
    ''' Moves the name to the front, dropping any existing copy first so no duplicate arises.
    ''' Example: with max 3 and list B,C,D, adding A gives A,B,C,D, and D is then removed, leaving
    ''' A,B,C.
    ''' </summary>
    Public Sub Add(p_FunctionName As String)
        If m_InnerList.Contains(p_FunctionName) Then
            m_InnerList.Remove(p_FunctionName)
        End If
        m_InnerList.Insert(0, p_FunctionName)
        If m_InnerList.Count > m_MaxCount Then
            m_InnerList.RemoveAt(m_InnerList.Count - 1)
        End If

        PersistChanges()
    End Sub

    ''' <summary>
    ''' Nothing is written when the name isn't present.
    ''' </summary>
    Public Sub Remove(p_FunctionName As String)
        If m_InnerList.Contains(p_FunctionName) Then
            m_InnerList.Remove(p_FunctionName)
            PersistChanges()
        End If
    End Sub

    ''' <summary>
    ''' Builds a new list with every occurrence of the old name replaced in place. The change is
    ''' persisted only if the old name was found.
    ''' </summary>
    Public Sub Replace(p_OldFunctionName As String, p_NewFunctionName As String)
        If m_InnerList.Contains(p_OldFunctionName) Then
            m_InnerList = m_InnerList.Select(Function(x) (If(x = p_OldFunctionName, p_NewFunctionName, x))).ToList()
            PersistChanges()
        End If
    End Sub

    ' Private:

    Private m_RegistryValueName As String
    Private m_MaxCount As Integer
    Private m_InnerList As New List(Of String)
    Private m_DefaultList As IEnumerable(Of String)
End Class

Partial Public Class PredefinedDistribution
    Private m_Context As RiskContext

    ' User interface for these is handled differently but otherwise these match iPredefinedDistribution so we can
    ' more easily reuse building blocks like DistributionPickerControl.

    ' Public: members

    Public Sub New(p_Context As RiskContext,
                   p_Name As String,
                   p_ReadSettingsFromRegistry As Boolean)
        MyBase.New()
        m_Context = p_Context

        ' Registry-loaded items keep their encoded key name in m_StorageName. New items have
        ' m_StorageName set to Nothing, which RemoveFromRegistry treats as nothing stored yet.
        If p_ReadSettingsFromRegistry Then
            m_StorageName = p_Name

            ' Predefined names as stored in registry are URL encoded so that they avoid slashes.
            m_Name = Net.WebUtility.UrlDecode(m_StorageName)

            Dim store As PersistenceStore = Me.PersistenceStore
            m_USDefinition = store.ReadValue("Definition", m_StorageName, CStr(Nothing))
            m_Description = store.ReadValue("Description", m_StorageName, CStr(Nothing))
        Else
            m_Name = p_Name
            m_USDefinition = Nothing
            m_Description = Nothing

            m_StorageName = Nothing
        End If
    End Sub
    Public Sub PersistToRegistry()
        ' Deleting the old key first handles renames: the entry under the previous encoded name
        ' goes away and a new one is written under the current name. Example: the name My/Dist
        ' becomes the key My%2FDist.
        RemoveFromRegistry()
        m_StorageName = Net.WebUtility.UrlEncode(m_Name)

        Dim store As PersistenceStore = Me.PersistenceStore
        store.WriteValue("Definition", m_StorageName, m_USDefinition)
        store.WriteValue("Description", m_StorageName, m_Description)
    End Sub

    Public Sub RemoveFromRegistry()
        If Not m_StorageName Is Nothing Then
            Dim distroKey As String = Me.PersistenceStore.StoragePath & "\" & m_StorageName
            ' Clearing m_StorageName marks the item as no longer stored, so a repeat call does
            ' nothing.
            RegistryUtil.DeleteKey(distroKey)
            m_StorageName = Nothing
        End If
    End Sub

    Public ReadOnly Property PersistenceStore() As PersistenceStore
        Get
            Return New PersistenceStore(PersistenceStore.StorageLocation.Registry, m_Context.RootRegistryKey(RegistryBranch.CurrentUserDecisionTools) & "\Distributions")
        End Get
    End Property

    Public ReadOnly Property Context() As RiskContext
        Get
            Return m_Context
        End Get
    End Property
    Public Property Name() As String
        Get
            Return m_Name
        End Get
        Set(value As String)
            ' Renaming changes only the in-memory name; the registry key follows on the next
            ' PersistToRegistry.
            m_Name = value
        End Set
    End Property
    ''' <summary>
    ''' The Boolean index picks the form: True reads or writes the local-language formula, and False
    ''' the US form that is stored.
    ''' </summary>
    Default Public Property Definition(p_LocalFormat As Boolean) As String
        Get
            If p_LocalFormat Then
                ' The local form is translated from the US definition on first use and cached
                ' until the definition is set again.
                If m_CachedLocalDefinition Is Nothing Then
                    m_CachedLocalDefinition = m_Context.ExcelLocalization.TranslateFormula(m_USDefinition)
                End If
                Return m_CachedLocalDefinition
            Else
                Return m_USDefinition
            End If
        End Get
        Set(value As String)
            If p_LocalFormat Then
                ' Setting the local form stores its US translation and caches the given text.
                ' Setting the US form drops the cache, so the next local read translates afresh.
                m_USDefinition = m_Context.ExcelLocalization.TranslateFormula(value, DT.XLUtil.TranslateFormulaMode.LocalToUS)
                m_CachedLocalDefinition = value
            Else
                m_USDefinition = value
                m_CachedLocalDefinition = Nothing
            End If
        End Set
    End Property
    Public Property Description() As String
        Get
            Return m_Description
        End Get
        Set(value As String)
            m_Description = value
        End Set
    End Property

    Public ReadOnly Property FunctionName() As String
        Get
            ' Drops a leading = and takes the text before the first (. For example, =Fn(10,1)
            ' gives Fn.
            Return StringUtil.RemoveLeadingString(m_USDefinition, "=").Split("(")(0)
        End Get
    End Property

    ' Private: members

    Private m_Name, m_StorageName As String
    Private m_USDefinition, m_CachedLocalDefinition As String
    Private m_Description As String
End Class
