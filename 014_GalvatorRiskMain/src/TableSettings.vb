' Stores and restores per-table column options for a shared RiskFieldInfoCollection: visibility,
' fixed position, grouping, merging and percentile captions. GetPersistenceString flattens the
' current field state into five Name=Value| strings, and SetPersistenceString parses such strings
' back onto the fields, so the state lives in the fields and this class keeps no copy. The
' constructor builds the strings from the fields as given, uses them as fallbacks when reading the
' store, and applies the result back to the same fields. SaveAsDefaults writes the current strings
' out, and Clone copies the field collection and reloads it through internal defaults.
Imports Galvator.DT.Core

Partial Public Class TableSettings
    Implements ICloneable
    Private m_Context As RiskContext

#Region "Member Variables"

    Private m_DefaultsRegistryPath As String

#End Region

#Region "Member Accessors"

    Private _Help As HelpContext
    Public Property Help As HelpContext
        Get
            Return _Help
        End Get
        Set(ByVal value As HelpContext)
            _Help = value
        End Set
    End Property

    ''' <summary>
    ''' The collection passed to the constructor is kept by reference, so the constructor's read and
    ''' any later SetPersistenceString call change the caller's RiskFieldInfo objects directly.
    ''' </summary>
    Private _TableFields As RiskFieldInfoCollection
    Public ReadOnly Property TableFields As RiskFieldInfoCollection
        Get
            Return _TableFields
        End Get
    End Property

    Private _ParentRegistryKey As String
    Public ReadOnly Property ParentRegistryKey As String
        Get
            Return _ParentRegistryKey
        End Get
    End Property

#End Region

#Region "Constructor"

    Public Sub New(ByVal p_Context As RiskContext, ByVal p_TableFields As RiskFieldInfoCollection, ByVal p_ParentRegistryKey As String, Optional ByVal p_UseInternalDefaults As Boolean = False)
        m_Context = p_Context
        ' With settings root R, parent key P and a collection named Results, the path is
        ' R\P\Results Table, so each table under a parent gets its own key.
        m_DefaultsRegistryPath = String.Format("{0}\{1}\{2} Table", p_Context.SettingDefaults(False), p_ParentRegistryKey, p_TableFields.Name)
        _TableFields = p_TableFields
        _ParentRegistryKey = p_ParentRegistryKey

        Dim l_Store As PersistenceStore

        If p_UseInternalDefaults Then
            l_Store = New PersistenceStore(PersistenceStore.StorageLocation.InternalDefaults, Nothing)
        Else
            l_Store = New PersistenceStore(PersistenceStore.StorageLocation.Registry, m_DefaultsRegistryPath)
        End If

        ReadProperties(l_Store)
    End Sub

#End Region

    Public Sub SaveAsDefaults()
        Dim l_Store As New PersistenceStore(PersistenceStore.StorageLocation.Registry, m_DefaultsRegistryPath)
        WriteProperties(l_Store)
    End Sub

    Private Sub ReadProperties(ByVal p_Store As PersistenceStore)
        Dim l_DefaultVisibleFieldString As String = Nothing
        Dim l_DefaultFixedFieldString As String = Nothing
        Dim l_DefaultGroupFieldsString As String = Nothing
        Dim l_DefaultMergedFieldsString As String = Nothing
        Dim l_DefaultPercentileFieldsString As String = Nothing

        ' The strings built from the fields as passed in become the fallbacks below. A key missing
        ' from the store therefore leaves the matching field options unchanged when
        ' SetPersistenceString reapplies them.
        GetPersistenceString(l_DefaultVisibleFieldString, l_DefaultFixedFieldString, l_DefaultGroupFieldsString, l_DefaultMergedFieldsString, l_DefaultPercentileFieldsString)

        Dim l_GroupFieldsString As String = p_Store.ReadValue("GroupFields", Nothing, l_DefaultGroupFieldsString)
        Dim l_FixedFieldsString As String = p_Store.ReadValue("FixedFields", Nothing, l_DefaultFixedFieldString)
        Dim l_VisibleFieldsString As String = p_Store.ReadValue("VisibleFields", Nothing, l_DefaultVisibleFieldString)
        Dim l_MergedFieldsString As String = p_Store.ReadValue("MergedFields", Nothing, l_DefaultMergedFieldsString)
        Dim l_PercentileFieldString As String = p_Store.ReadValue("PercentileFields", Nothing, l_DefaultPercentileFieldsString)

        ' The argument order differs from the reads above: visible, fixed, group, merged, then
        ' percentile, matching SetPersistenceString's parameters.
        SetPersistenceString(l_VisibleFieldsString, l_FixedFieldsString, l_GroupFieldsString, l_MergedFieldsString, l_PercentileFieldString)
    End Sub

    Private Sub WriteProperties(ByVal p_Store As PersistenceStore)
        Dim l_DefaultVisibleFieldString As String = Nothing
        Dim l_DefaultFixedFieldString As String = Nothing
        Dim l_DefaultGroupFieldsString As String = Nothing
        Dim l_DefaultMergedFieldsString As String = Nothing
        Dim l_DefaultPercentileFieldsString As String = Nothing

        ' Despite the local names, these strings hold the fields' current values, so
        ' SaveAsDefaults stores whatever state the table has at that moment.
        GetPersistenceString(l_DefaultVisibleFieldString, l_DefaultFixedFieldString, l_DefaultGroupFieldsString, l_DefaultMergedFieldsString, l_DefaultPercentileFieldsString)

        p_Store.WriteValue("GroupFields", Nothing, l_DefaultGroupFieldsString)
        p_Store.WriteValue("FixedFields", Nothing, l_DefaultFixedFieldString)
        p_Store.WriteValue("VisibleFields", Nothing, l_DefaultVisibleFieldString)
        p_Store.WriteValue("MergedFields", Nothing, l_DefaultMergedFieldsString)
        p_Store.WriteValue("PercentileFields", Nothing, l_DefaultPercentileFieldsString)
    End Sub

    Public Sub GetPersistenceString(ByRef p_VisibleFieldsString As String, ByRef p_FixedFieldsString As String, ByRef p_GroupFieldsString As String, ByRef p_MergedFieldsString As String, ByRef p_PercentileFieldsString As String)
        ' Initialize
        p_GroupFieldsString = ""
        p_FixedFieldsString = ""
        p_VisibleFieldsString = ""
        p_MergedFieldsString = ""
        p_PercentileFieldsString = ""

        ' Fields whose AllowCustomization is False are left out, so on reload they keep whatever
        ' values the collection already has. For field A visible and field B hidden, the visible
        ' string becomes A=True|B=False|, with a separator after every entry.
        For Each l_FieldInfo As RiskFieldInfo In TableFields
            ' Do not save out non-user-changeable fields
            If l_FieldInfo.AllowCustomization Then
                p_VisibleFieldsString &= String.Format("{0}={1}|", l_FieldInfo.Name, l_FieldInfo.Visible)
                p_FixedFieldsString &= String.Format("{0}={1}|", l_FieldInfo.Name, l_FieldInfo.IsFixed)
                p_GroupFieldsString &= String.Format("{0}={1}|", l_FieldInfo.Name, l_FieldInfo.GroupEnabled)
                p_MergedFieldsString &= String.Format("{0}={1}|", l_FieldInfo.Name, l_FieldInfo.MergeEnabled)

                ' Only fields whose name contains Percentile contribute a caption entry. The
                ' caption is written as it stands, so a caption containing = or | will not split
                ' back into the same Name=Caption pair.
                If l_FieldInfo.Name.Contains("Percentile") Then
                    p_PercentileFieldsString &= String.Format("{0}={1}|", l_FieldInfo.Name, l_FieldInfo.Caption)
                End If
            End If
        Next
    End Sub

    Public Sub SetPersistenceString(ByVal p_VisibleFieldsString As String, ByVal p_FixedFieldsString As String, ByVal p_GroupFieldsString As String, ByVal p_MergedFieldsString As String, ByVal p_PercentileFieldsArray As String)
        ' Initialize
        Dim l_VisibleFields() As String = If(String.IsNullOrEmpty(p_VisibleFieldsString), New String() {}, p_VisibleFieldsString.Split("|"c))
        Dim l_FixedFields() As String = If(String.IsNullOrEmpty(p_FixedFieldsString), New String() {}, p_FixedFieldsString.Split("|"c))
        Dim l_GroupFields() As String = If(String.IsNullOrEmpty(p_GroupFieldsString), New String() {}, p_GroupFieldsString.Split("|"c))
        Dim l_MergedFields() As String = If(String.IsNullOrEmpty(p_MergedFieldsString), New String() {}, p_MergedFieldsString.Split("|"c))
        Dim l_PercentileFields() As String = If(String.IsNullOrEmpty(p_PercentileFieldsArray), New String() {}, p_PercentileFieldsArray.Split("|"c))

        For Each l_Member As String In l_VisibleFields
            Dim l_Split() As String = l_Member.Split("="c)
            ' Entries that do not split into exactly one name and one value are skipped. So are
            ' names for which the collection lookup returns Nothing.
            If l_Split.Length = 2 Then
                Dim l_ColInfo As RiskFieldInfo = TableFields(l_Split.FirstOrDefault)
                If l_ColInfo IsNot Nothing Then
                    With l_ColInfo
                        ' The property is passed ByRef, so VB copies the parsed result back into
                        ' Visible. When the text is not a valid Boolean, TryParse yields False and
                        ' the field is set to False rather than left unchanged.
                        Boolean.TryParse(l_Split.LastOrDefault, .Visible)
                    End With
                End If
            End If
        Next

        For Each l_Member As String In l_FixedFields
            Dim l_Split() As String = l_Member.Split("="c)
            If l_Split.Length = 2 Then
                Dim l_ColInfo As RiskFieldInfo = TableFields(l_Split.FirstOrDefault)
                If l_ColInfo IsNot Nothing Then
                    With l_ColInfo
                        Boolean.TryParse(l_Split.LastOrDefault, .IsFixed)
                    End With
                End If
            End If
        Next

        For Each l_Member As String In l_GroupFields
            Dim l_Split() As String = l_Member.Split("="c)
            If l_Split.Length = 2 Then
                Dim l_ColInfo As RiskFieldInfo = TableFields(l_Split.FirstOrDefault)
                If l_ColInfo IsNot Nothing Then
                    With l_ColInfo
                        Boolean.TryParse(l_Split.LastOrDefault, .GroupEnabled)
                    End With
                End If
            End If
        Next

        For Each l_Member As String In l_MergedFields
            Dim l_Split() As String = l_Member.Split("="c)
            If l_Split.Length = 2 Then
                Dim l_ColInfo As RiskFieldInfo = TableFields(l_Split.FirstOrDefault)
                If l_ColInfo IsNot Nothing Then
                    With l_ColInfo
                        Boolean.TryParse(l_Split.LastOrDefault, .MergeEnabled)
                    End With
                End If
            End If
        Next

        For Each l_Member As String In l_PercentileFields
            Dim l_Split() As String = l_Member.Split("="c)
            If l_Split.Length = 2 Then
                Dim l_ColInfo As RiskFieldInfo = TableFields(l_Split.FirstOrDefault)
                If l_ColInfo IsNot Nothing Then
                    ' This name check mirrors GetPersistenceString, so a stored caption is applied
                    ' only to percentile fields, even if another field's name appears in the
                    ' string.
                    If l_ColInfo.Name.Contains("Percentile") Then
                        l_ColInfo.Caption = l_Split.LastOrDefault
                    End If
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Equality covers the parent key, the help context and the field collection, each compared by
    ''' its own Equals; the context and the registry path are not compared.
    ''' </summary>
    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        Dim l_Other As TableSettings = TryCast(obj, TableSettings)
        If l_Other Is Nothing Then
            Return False
        End If
        If Not Me.ParentRegistryKey.Equals(l_Other.ParentRegistryKey) Then
            Return False
        End If
        If Not Me.Help.Equals(l_Other.Help) Then
            Return False
        End If
        If Not Me.TableFields.Equals(l_Other.TableFields) Then
            Return False
        End If
        Return True
    End Function

    Private Function ICloneable_Clone() As Object Implements ICloneable.Clone
        Return Me.Clone
    End Function

    Public Function Clone() As TableSettings
        Dim l_TableFields = CType(Me.TableFields.Clone, RiskFieldInfoCollection)
        ' The clone reads through internal defaults instead of the registry, using the copied
        ' fields' own strings as fallbacks, and then receives the same Help reference and context.
        Return New TableSettings(m_Context, l_TableFields, Me.ParentRegistryKey, True) With {.Help = Me.Help}
    End Function
End Class
