' Lets the user tick variables of a data set in a modal grid and hands back the ticked ones.
' ShowWindow builds one Variable record per data set entry, pre-ticking those already in the
' caller's list, then shows the dialog over the parent window. Records share the data set's index
' order, so the ticked entries are read back by position. OK only closes the dialog when at least
' one variable is ticked and, if a maximum was given, no more than that. ShowWindow disposes the
' form when it finishes, so each instance serves a single call.
Imports Galvator.DT.XLUtil
Imports Galvator.DT.CoreUI
Imports Galvator.DT.Core


Public Class SelectVariablesDialog

    ''' <summary>
    ''' One grid row; Checked is the only value that changes after creation, and Format holds the
    ''' number format's category text in the context language.
    ''' </summary>
    Private Class Variable
        Public Sub New(ByVal p_Name As String, ByVal p_Checked As Boolean, ByVal p_Format As String)
            m_Name = p_Name
            Me.Checked = p_Checked
            m_Format = p_Format
        End Sub
        Public Property [Checked] As Boolean
        Public ReadOnly Property Name As String
            Get
                Return m_Name
            End Get
        End Property
        Public ReadOnly Property Format As String
            Get
                Return m_Format
            End Get
        End Property
        Private ReadOnly m_Name As String
        Private ReadOnly m_Format As String
    End Class

    Private m_Parent As SummaryWindow
    Private m_DataSet As DataSet
    Private m_MaximumAllowed As Integer
    ''' <summary>
    ''' Holds one record per data set entry, in the same index order; GridVariables_GetSelectedItems
    ''' depends on that alignment.
    ''' </summary>
    Private m_VariableRecords() As Variable

    ''' <summary>
    ''' A negative p_MaximumAllowed, such as the default -1, turns off the upper limit in
    ''' ValidateDialog.
    ''' </summary>
    Public Sub New(ByVal p_AppContext As AddinContext, ByVal p_Parent As SummaryWindow, ByVal p_DataSet As DataSet, Optional ByVal p_MaximumAllowed As Integer = -1)
        MyBase.New(p_AppContext)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        m_Parent = p_Parent
        m_DataSet = p_DataSet
        m_MaximumAllowed = p_MaximumAllowed

        Localizer.SetWindowCaption(Nothing, Nothing, Nothing, Nothing)

        DXGridColumnType.Caption = Localizer.GridColumnHeader(DXGridVariables, "Type", Nothing, Nothing, Nothing)
        DXGridColumnVariable.Caption = Localizer.GridColumnHeader(DXGridVariables, "Variable", Nothing, Nothing, Nothing)

        Me.HelpButtonVisible = False

        With DXGridViewVariables
            'Apply standard Galvator grid settings
            DXGridUtil.ApplyGridViewDefaults(DXGridViewVariables, True, True, False, True)

            'Workaround for bug in DevExpress saving in 2012.1.0.1033
            .OptionsBehavior.EditorShowMode = DevExpress.Utils.EditorShowMode.MouseDown
        End With
    End Sub

    ''' <summary>
    ''' p_SelectedList is both input (the pre-ticked variables) and output; it is replaced only when
    ''' the dialog ends with OK.
    ''' </summary>
    Public Function ShowWindow(ByRef p_SelectedList As List(Of DataVariable)) As Boolean
        Try
            'Initialize controls
            Call GridVariables_InitializeControl(m_DataSet, p_SelectedList)

            'Show the modal window
            Me.ShowDialog(New HwndWrapper(m_Parent.Handle))

            If Me.DialogResult = Windows.Forms.DialogResult.OK Then
                p_SelectedList = Me.GridVariables_GetSelectedItems(m_DataSet)
            End If

            Return Me.DialogResult = Windows.Forms.DialogResult.OK
        Finally
            ' This runs even if ShowDialog throws, so the references are always cleared and the
            ' form disposed.
            m_Parent = Nothing
            m_DataSet = Nothing
            Me.Dispose()
        End Try
    End Function

    'Data validation for the form
    Private Function ValidateDialog() As Boolean
        Dim oSelectedList As List(Of DataVariable) = Me.GridVariables_GetSelectedItems(m_DataSet)

        If oSelectedList.Count = 0 Then
            Me.Context.DisplayFormError(Me, Me.Localizer.Message("SelectAtLeastOneVariable", Nothing, Nothing, Nothing), Me.DXGridVariables, Nothing, Nothing, -1)
            Return False
        ElseIf m_MaximumAllowed >= 0 And oSelectedList.Count > m_MaximumAllowed Then
            Me.Context.DisplayFormError(Me, Me.Localizer.Message("SelectAtMostXVariables", CStr(m_MaximumAllowed), Nothing, Nothing), Me.DXGridVariables, Nothing, Nothing, -1)
            Return False
        Else
            Return True
        End If
    End Function

    '***** Started Methods for Grid Variables *****
    Private Sub GridVariables_InitializeControl(ByVal p_DataSet As DataSet, ByVal p_SelectedList As List(Of DataVariable))
        ' An upper bound of Count - 1 gives Count slots; an empty data set gives an empty array,
        ' and the loop does not run.
        ReDim m_VariableRecords(p_DataSet.Count - 1)
        For iIndex As Integer = 0 To p_DataSet.Count - 1
            Dim oVariable As DataVariable = p_DataSet.Item(iIndex)
            ' A row starts ticked when the caller's list Contains this DataVariable, using the
            ' list's equality test.
            m_VariableRecords(iIndex) = New Variable(oVariable.Name, p_SelectedList.Contains(oVariable), oVariable.ParsedNumberFormat.CategoryText(Me.Context.Language))
        Next

        DXGridVariables.DataSource = m_VariableRecords
    End Sub

    Private Function GridVariables_GetSelectedItems(ByVal p_DataSet As DataSet) As List(Of DataVariable)
        Dim oSelectedList As New List(Of DataVariable)
        For iIndex As Integer = 0 To p_DataSet.Count - 1
            ' Assumes the data set still has the count it had when the records were built.
            If m_VariableRecords(iIndex).Checked Then
                oSelectedList.Add(p_DataSet.Item(iIndex))
            End If
        Next

        Return oSelectedList
    End Function
    '***** Finished Methods for Grid Variables *****

    Protected Overrides Sub OnOKClick(sender As Object, e As EventArgs)
        If ValidateDialog() Then
            Me.DialogResult = Windows.Forms.DialogResult.OK
            Me.Close()
        Else
            ' Setting None keeps the modal dialog open so the user can correct the ticks.
            Me.DialogResult = Windows.Forms.DialogResult.None
        End If
    End Sub

    ''' <summary>
    ''' DialogResult is not set to OK here, so ShowWindow returns False and leaves the caller's list
    ''' unchanged.
    ''' </summary>
    Protected Overrides Sub OnCancelClick(sender As Object, e As EventArgs)
        Me.Close()
    End Sub

End Class
