' Serves as the base panel for one tab of an OptionsDialog, where derived controls override the
' empty hooks to load values, read them back, configure themselves, validate and react to dialog
' events. AttachToDialog places the control on its tab and records the dialog and tab, which
' ValidateControl needs when a check fails. A failed check selects the owning tab and highlights
' the offending control while the message shows, then restores its colors. Mouse clicks on
' disabled child controls are routed to DisabledControlClicked.
Imports Galvator.DecisionTools.Core

Namespace Dialog
'Purpose: Define a class that controls the dynamic 
'   properties of a set of controls.
Public Class OptionsControl

#Region " Instance Fields "
    Private m_PreventRecursion As Boolean
    Private m_Graph As Graph
    Private WithEvents m_Dialog As OptionsDialog
    Private m_TabPage As TabPage
#End Region
#Region "Constructors"
    ''' <summary>
    ''' Chains to the parameterless constructor so InitializeComponent runs before the graph is
    ''' stored; that constructor alone leaves Graph as Nothing.
    ''' </summary>
    Protected Sub New(ByVal p_Graph As Graph)
        Me.New()
        m_Graph = p_Graph
    End Sub

    Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub
#End Region
#Region " Attaching To Dialog "
    ''' <summary>
    ''' Setting Parent to the tab page is what makes the control appear there, at the given
    ''' location.
    ''' </summary>
    Friend Sub AttachToDialog(ByVal p_Dialog As OptionsDialog, ByVal p_TabPage As TabPage, ByVal position As Point)
        m_Dialog = p_Dialog
        m_TabPage = p_TabPage
        Me.Location = position
        Me.Parent = p_TabPage
    End Sub
#End Region
#Region " Properties "
    Public ReadOnly Property Graph() As Graph
        Get
            Return m_Graph
        End Get
    End Property
    Public ReadOnly Property Dialog() As OptionsDialog
        Get
            Return m_Dialog
        End Get
    End Property
    Public ReadOnly Property TabPage() As TabPage
        Get
            Return m_TabPage
        End Get
    End Property
    Protected Property PreventRecursion() As Boolean
        Get
            Return m_PreventRecursion
        End Get
        Set(ByVal value As Boolean)
            m_PreventRecursion = value
        End Set
    End Property
#End Region
#Region " Update and Validate Control "
    Public Overridable ReadOnly Property SuppressDisplay() As Boolean
        Get
            Return False
        End Get
    End Property

    Friend Overridable Sub PutValuesIntoControl()
    End Sub
    Friend Overridable Sub GetValuesFromControl()
    End Sub
    Public Overridable Sub ConfigureControl()
        'configure dynamic settings based on current dialog conditions
    End Sub

    Public Function ValidateControl() As Boolean
        Dim errControl As Control = Nothing
        Dim errMsg As String = ""
        ' The base DoControlValidation always passes; overrides report the failing control and
        ' message through the ByRef arguments.
        If DoControlValidation(errControl, errMsg) Then
            Return True
        Else
            m_Dialog.TabControlMain.SelectedTab = m_TabPage
            ' Colors are saved only when a control was reported, so both restores below are
            ' guarded by the same check.
            Dim saveBackColor As Color
            Dim saveForeColor As Color
            If Not errControl Is Nothing Then
                saveBackColor = errControl.BackColor
                saveForeColor = errControl.ForeColor
                errControl.Focus()
                errControl.BackColor = Drawing.Color.FromKnownColor(KnownColor.Highlight)
                errControl.ForeColor = Drawing.Color.FromKnownColor(KnownColor.HighlightText)
            End If
            ' The highlight colors stay on while DisplayProgramMessage runs and are put back after
            ' it returns, with a text box left fully selected.
            DisplayProgramMessage(errMsg)
            If Not errControl Is Nothing Then
                If TypeOf errControl Is TextBox Then DirectCast(errControl, TextBox).SelectAll()
                errControl.BackColor = saveBackColor
                errControl.ForeColor = saveForeColor
            End If

            Return False
        End If
    End Function
    Protected Overridable Function DoControlValidation(ByRef errControl As Control, ByRef errMsg As String) As Boolean
        Return True
    End Function
#End Region
#Region " Context and Context Help "
    Public Overridable Function ActivateContext(ByVal contextObject As Object) As Boolean
        Return False
    End Function

    Public Overridable ReadOnly Property HelpContextString() As String
        Get
            Return ""
        End Get
    End Property
#End Region
#Region " Events "
    Public Overridable Sub CurveDeletedEventHandler(ByVal p_CurveIndex As Integer) Handles m_Dialog.CurveDeleted
    End Sub

    Public Overridable Sub MouseDownEventHandler(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDown
        For Each ctrl As Control In Me.Controls
            ' Only visible, disabled, direct children qualify; e.Location and child Bounds share
            ' this control's client coordinates, so Contains tests the click directly, and the
            ' first match wins.
            If ctrl.Visible And Not ctrl.Enabled And ctrl.Parent Is Me Then
                If ctrl.Bounds.Contains(e.Location) Then
                    DisabledControlClicked(ctrl)
                    Exit For
                End If
            End If
        Next
    End Sub
    Friend Overridable Sub DisabledControlClicked(ByVal p_Control As Control)
        'dummy method
    End Sub
#End Region

End Class
End Namespace
