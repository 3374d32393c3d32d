' Abstract base for tornado graphs that keeps a name-keyed set of suppressed bars plus two
' input-shading flags. ConstructDerivedClassSubObjects and SerializeDerivedClassSubObjects read
' and write the suppressed names and InputShadingEnabled in the same order, with the reads gated
' on the stored version. Suppressing or restoring bars marks the graph for recalculation, while
' toggling input shading only marks it for redrawing.
Imports Galvator.DecisionTools.Core
Imports System.Drawing

#If TORNADO Then
Public MustInherit Class TornadoBaseGraph
    Inherits Graph

#Region " Construction "
    Public Sub New(ByVal p_GraphUsage As GraphUsage, ByVal p_DeserializationString As String, ByVal p_AppContext As DecisionToolsContext)
        MyBase.New(p_GraphUsage, p_DeserializationString, p_AppContext)
    End Sub
    Public Sub New(ByVal p_GraphUsage As GraphUsage, ByVal p_Language As LanguageID, ByVal p_DeserializationString As String)
        MyBase.New(p_GraphUsage, p_Language, p_DeserializationString)
    End Sub
    Friend Overrides Sub ConstructDerivedClassSubObjects(ByVal gr As GraphReader)
        m_SuppressedBars = New Collection
        m_InputShadingEnabled = True
        If gr IsNot Nothing Then
            ' Data older than version 1011 holds no suppressed names, and data older than 1016
            ' holds no shading flag. In those cases the defaults set above stand, so older graphs
            ' show every bar with shading enabled.
            If gr.Version >= 1011 Then
                Dim p_Count As Integer = gr.ReadByte
                For i As Int32 = 0 To p_Count - 1
                    Dim p_Name As String = gr.ReadString
                    m_SuppressedBars.Add(p_Name, p_Name)
                Next
            End If

            If gr.Version >= 1016 Then
                m_InputShadingEnabled = gr.ReadBoolean
            End If
        End If
    End Sub
    Friend Overrides Sub SerializeDerivedClassSubObjects(ByVal gw As GraphWriter)
        ' The write order must match the reader: count byte, then names, then the shading flag.
        ' CByte raises OverflowException for more than 255 names.
        gw.Write(CByte(m_SuppressedBars.Count))
        Dim p_Name As String
        For Each p_Name In m_SuppressedBars
            gw.Write(p_Name)
        Next
        gw.Write(m_InputShadingEnabled)
    End Sub
#End Region

#Region " Member Variables & Properties "
    ''' <summary>
    ''' This flag is not written or read by the serialization routines above.
    ''' </summary>
    Private m_InputShadingAllowed As Boolean

    Public Property InputShadingAllowed() As Boolean
        Get
            Return m_InputShadingAllowed
        End Get
        Set(ByVal Value As Boolean)
            m_InputShadingAllowed = Value
            ' Allowing shading forces the legend visible, while disallowing it leaves the legend
            ' as it is.
            If Value Then Legend.Visible = True
        End Set
    End Property
#End Region

#Region " Suppressed Bars "
    Private m_SuppressedBars As Collection
    Private m_InputShadingEnabled As Boolean

    Public Property InputShadingEnabled() As Boolean
        Get
            Return m_InputShadingEnabled
        End Get
        Set(ByVal value As Boolean)
            m_InputShadingEnabled = value
            AddDirt(DirtyState.Drawing, InfoPanelDirtyState.None)
        End Set
    End Property


    Friend Sub SuppressTornadoBar(ByVal p_BarName As String)
        ' The collection is keyed by name, so suppressing a bar twice raises a duplicate-key error
        ' that is ignored here. The dirt is still added either way.
        On Error Resume Next
        m_SuppressedBars.Add(p_BarName, p_BarName)
        On Error GoTo 0
        AddDirt(DirtyState.Calculation, InfoPanelDirtyState.None)
    End Sub

    Friend Sub RestoreAllTornadoBars()
        m_SuppressedBars.Clear()
        AddDirt(DirtyState.Calculation, InfoPanelDirtyState.None)
    End Sub

    Friend Function BarIsSuppressed(ByVal p_BarName As String) As Boolean
        Return m_SuppressedBars.Contains(p_BarName)
    End Function

    Friend Function HasSuppressedBars() As Boolean
        Return m_SuppressedBars.Count > 0
    End Function
#End Region

End Class
#End If
