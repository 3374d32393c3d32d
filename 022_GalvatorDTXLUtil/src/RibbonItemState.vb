''' <summary>
''' Holds the state of a set of ribbon commands.   
''' </summary>
Public Class RibbonState
    ''' <summary>
    ''' Keyed by command name. Both Add overloads use Dictionary.Add, so adding the same name twice
    ''' throws ArgumentException.
    ''' </summary>
    Dim m_Items As New Dictionary(Of String, RibbonItemState)

    ''' <summary>
    ''' Constructor.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' The parameter order here (enabled, toggled, visible) differs from RibbonItemState's
    ''' constructor (visible, enabled, toggled), and the call reorders them. Label and the tip
    ''' fields stay Nothing.
    ''' </summary>
    Public Sub Add(ByVal p_CommandName As String, Optional ByVal p_Enabled As Boolean = True, Optional ByVal p_Toggled As Boolean = False, Optional ByVal p_Visible As Boolean = True, Optional ByVal p_Text As String = "")
        m_Items.Add(p_CommandName, New RibbonItemState(p_CommandName, p_Visible, p_Enabled, p_Toggled, p_Text))
    End Sub

    Public Sub Add(ByVal p_RibbonItemState As RibbonItemState)
        m_Items.Add(p_RibbonItemState.CommandName, p_RibbonItemState)
    End Sub

    ''' <summary>
    ''' Returns the state of an individual command.   
    ''' </summary>
    ''' <param name="p_CommandName"></param>
    ''' <returns>Nothing if there's no entry for this command.   Otherwise, the <c>RibbonItemState</c> object that represents the command</returns>
    Public Function GetItem(ByVal p_CommandName As String) As RibbonItemState
        ' A missing name makes the indexer throw; the exception is caught and Nothing is returned.
        ' A Nothing name also yields Nothing.
        Try
            Return m_Items(p_CommandName)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    Friend Function ConvertToArray() As Object(,)
        ' Each row holds one field and each column one command, in dictionary enumeration order.
        ' Rows 0 to 8 are name, visible, enabled, toggled, custom text, label, screentip, supertip
        ' and keytip. Three commands give Object(8, 2); an empty set gives upper bound -1, a
        ' zero-length second dimension.
        Dim Result(8, m_Items.Count - 1) As Object

        Dim i As Integer = 0
        For Each kvp In m_Items
            With kvp.Value
                Result(0, i) = .CommandName
                Result(1, i) = .Visible
                Result(2, i) = .Enabled
                Result(3, i) = .Toggled
                Result(4, i) = .CustomText
                Result(5, i) = .Label
                Result(6, i) = .Screentip
                Result(7, i) = .Supertip
                Result(8, i) = .Keytip
            End With
            i += 1
        Next
        Return Result
    End Function
End Class

Public Class RibbonItemState
    Public CommandName As String
    Public Visible As Boolean
    Public Enabled As Boolean
    Public Toggled As Boolean
    Public CustomText As String
    Public Label As String
    Public Screentip As String
    Public Supertip As String
    Public Keytip As String

    ''' <summary>
    ''' Leaves Label, Screentip, Supertip and Keytip as Nothing; the second constructor sets them.
    ''' </summary>
    Public Sub New(ByVal p_CommandName As String, Optional p_Visible As Boolean = True, Optional p_Enabled As Boolean = True, Optional p_Toggled As Boolean = False, Optional p_CustomText As String = "")
        MyBase.New()
        CommandName = p_CommandName
        Visible = p_Visible
        Enabled = p_Enabled
        Toggled = p_Toggled
        CustomText = p_CustomText
    End Sub

    Public Sub New(ByVal p_CommandName As String, ByVal p_Label As String, ByVal p_Screentip As String, p_Supertip As String, Optional p_Keytip As String = "", Optional p_Visible As Boolean = True, Optional p_Enabled As Boolean = True, Optional p_Toggled As Boolean = False, Optional p_CustomText As String = "")
        MyBase.New()
        CommandName = p_CommandName
        Label = p_Label
        Screentip = p_Screentip
        Supertip = p_Supertip
        Keytip = p_Keytip
        Visible = p_Visible
        Enabled = p_Enabled
        Toggled = p_Toggled
        CustomText = p_CustomText
    End Sub

End Class
