' Holds the shared state of tornado graphs: a set of suppressed bar names and two bar-splitting
' flags. Only the suppressed names and BarSplittingEnabled are persisted, written as a byte count,
' the names, then a boolean. The reader must consume them in that same order behind version gates.
' Changing suppression marks the graph for recalculation, while toggling splitting marks only a
' redraw.
Option Explicit On
Option Strict On

Public MustInherit Class TornadoBaseGraph
    Inherits Graph

#Region " Construction "

    Public Sub New(ByVal p_GraphUsage As GraphUsage, ByVal p_DeserializationString As String, ByVal p_AppContext As Core.ProductContext)
        MyBase.New(p_GraphUsage, p_DeserializationString, p_AppContext)
    End Sub
    Public Sub New(ByVal p_GraphUsage As GraphUsage, ByVal p_Language As LanguageID, ByVal p_DeserializationString As String)
        MyBase.New(p_GraphUsage, p_Language, p_DeserializationString)
    End Sub
    ''' <summary>
    ''' Runs with a Nothing reader for a new graph, leaving no suppressed bars and splitting
    ''' enabled. Streams older than 1011 carry no names, and those older than 1016 carry no
    ''' splitting flag, so the defaults stay.
    ''' </summary>
    Friend Overrides Sub ConstructDerivedClassSubObjects(ByVal gr As GraphReader)
        m_SuppressedBars = New Collection
        m_BarSplittingEnabled = True

        If gr IsNot Nothing Then
            If gr.Version >= 1011 Then
                Dim iBarIndex As Integer

                ' The count byte is read once as the loop's upper bound, and then each name
                ' follows it in the stream.
                For iBarIndex = 0 To gr.ReadByte - 1
                    Dim Name As String = gr.ReadString
                    ' The name is used as both item and key, so a duplicate name in the stream
                    ' makes Collection.Add throw.
                    m_SuppressedBars.Add(Name, Name)
                Next iBarIndex

            End If

            If gr.Version >= 1016 Then
                m_BarSplittingEnabled = gr.ReadBoolean()
            End If
        End If
    End Sub
    Friend Overrides Sub SerializeDerivedClassSubObjects(ByVal gw As GraphWriter)
        ' The count is stored in one byte, so more than 255 suppressed bars makes CByte throw an
        ' overflow.
        gw.Write(CByte(m_SuppressedBars.Count))

        For Each sName As String In m_SuppressedBars
            gw.Write(sName)
        Next sName

        ' Written after the names to match the order in which ConstructDerivedClassSubObjects
        ' reads it.
        gw.Write(m_BarSplittingEnabled)
    End Sub

#End Region

#Region " Properties "

    ''' <summary>
    ''' Not serialized. Setting it to True forces the legend visible, but setting it to False leaves
    ''' the legend as it was.
    ''' </summary>
    Private m_BarSplittingAllowed As Boolean

    Public Property BarSplittingAllowed() As Boolean
        Get
            Return m_BarSplittingAllowed
        End Get
        Set(ByVal value As Boolean)
            m_BarSplittingAllowed = value
            If value Then Legend.Visible = True
        End Set
    End Property

    Private m_BarSplittingEnabled As Boolean

    Public Property BarSplittingEnabled() As Boolean
        Get
            Return m_BarSplittingEnabled
        End Get
        Set(ByVal value As Boolean)
            m_BarSplittingEnabled = value
            ' Marks only drawing as dirty, because splitting does not change bar positions.
            AddDirt(DirtyState.Drawing, InfoPanelDirtyState.None)
        End Set
    End Property

#End Region

#Region " Suppressed Bars "

    Private m_SuppressedBars As Collection

    Friend Sub SuppressTornadoBar(ByVal p_BarName As String)
        ' Suppressing a name that is already present raises a duplicate-key error, which is
        ' swallowed here, so repeating the call changes nothing in the set.
        On Error Resume Next
        m_SuppressedBars.Add(p_BarName, p_BarName)
        On Error GoTo 0

        ' Needs a full recalculation, because bar position maps leave out suppressed bars.
        AddDirt(DirtyState.Calculation, InfoPanelDirtyState.None)
    End Sub
    Friend Sub RestoreAllTornadoBars()

        m_SuppressedBars.Clear()
        AddDirt(DirtyState.Calculation, InfoPanelDirtyState.None)

    End Sub
    Friend Function BarIsSuppressed(ByVal p_BarName As String) As Boolean
        ' Looks the name up as a Collection key, not as an item value.
        Return m_SuppressedBars.Contains(p_BarName)
    End Function
    Friend Function HasSuppressedBars() As Boolean
        Return m_SuppressedBars.Count > 0
    End Function

#End Region

End Class
