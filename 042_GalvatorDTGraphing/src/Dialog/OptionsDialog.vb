' Runs the graph options dialog. DisplayDialog binds it to a graph, lets the graph add its option
' tabs through AddDialogTab, and then passes each phase to the options control on every tab page:
' loading values, configuring, activating a context object, validating on OK and writing values
' back. The dialog also holds working copies of the graph's colors and distribution format, plus
' log-scale flags, which are reachable through its Friend properties. After the modal loop closes,
' the graph is marked dirty: fully on OK, and for drawing only on any other result. OnCurveDeleted
' relays a curve index to every options control attached to this dialog, because each one handles
' CurveDeleted through its dialog reference.
Imports DevExpress.XtraEditors
Imports DevExpress.XtraTab

Imports Galvator.DT.CoreUI
Imports Galvator.DT.Core
Imports Galvator.DT.Native

Imports System.Windows.Forms

Namespace Dialog
Friend NotInheritable Class OptionsDialog
Inherits GalvatorDialog

#Region " Private variables "

    ''' <summary>
    ''' Assigned in DisplayDialog. Localized strings, settings and help all read from it, so the
    ''' dialog has to be launched through DisplayDialog.
    ''' </summary>
    Private m_Graph As Graph
    Private m_InitialFocusControl As Windows.Forms.Control
    ''' <summary>
    ''' Working copies taken from the graph when DisplayDialog starts and exposed through the Friend
    ''' properties below.
    ''' </summary>
    Private m_GraphForegroundColor As System.Drawing.Color
    Private m_GraphBackgroundColor As System.Drawing.Color
    Private m_GraphPlotAreaColor As System.Drawing.Color
    ''' <summary>
    ''' Filled only when the graph is a DistributionGraph; for any other graph it keeps its default
    ''' or previous value.
    ''' </summary>
    Private m_DistributionDisplayFormat As DistributionDisplayFormat
    ''' <summary>
    ''' DisplayDialog does not load the log-scale flags; they change only through their properties.
    ''' </summary>
    Private m_XAxisLogScale As Boolean
    Private m_YAxisLogScale As Boolean
#End Region ' Private variables

#Region " Constructors "

    Public Sub New(ByVal p_Context As WinFormsProductContext)
        MyBase.New(p_Context)
        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

#End Region ' Constructor

#Region " Properties "

    Friend Property GraphForegroundColor() As System.Drawing.Color
        Get
            Return m_GraphForegroundColor
        End Get
        Set(ByVal p_Value As System.Drawing.Color)
            m_GraphForegroundColor = p_Value
        End Set
    End Property

    Friend Property GraphBackgroundColor() As System.Drawing.Color
        Get
            Return m_GraphBackgroundColor
        End Get
        Set(ByVal p_Value As System.Drawing.Color)
            m_GraphBackgroundColor = p_Value
        End Set
    End Property

    Friend Property GraphPlotAreaColor() As System.Drawing.Color
        Get
            Return m_GraphPlotAreaColor
        End Get
        Set(ByVal p_Value As System.Drawing.Color)
            m_GraphPlotAreaColor = p_Value
        End Set
    End Property

    Friend Property DistributionDisplayFormat() As DistributionDisplayFormat
        Get
            Return m_DistributionDisplayFormat
        End Get
        Set(ByVal p_Value As DistributionDisplayFormat)
            m_DistributionDisplayFormat = p_Value
        End Set
    End Property

    Friend Property XAxisLogScale() As Boolean
        Get
            Return m_XAxisLogScale
        End Get
        Set(ByVal p_Value As Boolean)
            m_XAxisLogScale = p_Value
        End Set
    End Property

    Friend Property YAxisLogScale() As Boolean
        Get
            Return m_YAxisLogScale
        End Get
        Set(ByVal p_Value As Boolean)
            m_YAxisLogScale = p_Value
        End Set
    End Property

#End Region ' Properties

#Region " Dialog initialization "

    ' Launch the dialog (instantiates the dialog)
    Public Function DisplayDialog(ByVal theGraph As Graph, ByVal owner As IWin32Window, contextObject As Object) As DialogResult

        ' This must be assigned first, because every later step reads strings or settings from the
        ' graph.
        m_Graph = theGraph

        ' Get the strings
        Me.OKButtonText = m_Graph.GetString("CommonString_CommandButtonText_OK")
        Me.CancelButtonText = m_Graph.GetString("CommonString_CommandButtonText_Cancel")
        Me.Text = m_Graph.GetString("OptionsDialog_WindowCaption")

        m_GraphForegroundColor = m_Graph.ForegroundColor
        m_GraphBackgroundColor = m_Graph.BackgroundColor
        m_GraphPlotAreaColor = m_Graph.PlotArea.Color
        If TypeOf m_Graph Is DistributionGraph Then m_DistributionDisplayFormat = CType(m_Graph, DistributionGraph).DistributionDisplayFormat

        ' Uses the same test as DoHelp, so the Help button is shown only when pressing it would
        ' display help.
        Me.HelpButtonVisible = m_Graph.ControlHost IsNot Nothing AndAlso m_Graph.ControlHost.GraphOptionsHelpEnabled

        ' Now add other tabs/pages.
        m_Graph.ConstructOptionsDialog(Me)

        ' Every language except Chinese switches the tab strip to Tahoma 8.25 point; Chinese keeps
        ' the font set in the designer.
        If theGraph.AppContext.Language <> Language.Chinese Then
            TabControlMain.Font = New System.Drawing.Font("Tahoma", 8.25!)
        End If
        ' Values are loaded into each tab before ConfigureDialog, so configuration acts on the
        ' current selections. High-DPI scaling runs once all tabs exist.
        PutValues()
        ConfigureDialog()
        WinFormUtil.ScaleControlsForHighDPI(Me)

        ' The context is activated after values and layout are in place, so a tab that
        ' reconfigures for it starts from the loaded values.
        ActivateContext(contextObject)
        ' all set -- launch the dialog
        Dim theResult As DialogResult
        If owner Is Nothing Then
            theResult = Me.ShowDialog()
        Else
            theResult = Me.ShowDialog(owner)
        End If

        ' OnOKClick only allows an OK result after ValidateDialog has passed, so GetValues writes
        ' back checked values. OK marks everything dirty, while cancel still requests a redraw.
        If theResult = Windows.Forms.DialogResult.OK Then
            GetValues()
            theGraph.AddDirt(DirtyState.All, InfoPanelDirtyState.None)
        Else
            theGraph.AddDirt(DirtyState.Drawing, InfoPanelDirtyState.None)
        End If
        Return theResult

    End Function

    ''' <summary>
    ''' Stops at the first options control that accepts the context and returns True, so later tabs
    ''' are not asked. A Nothing context skips every tab. TryCast lets children that are not options
    ''' controls pass without error.
    ''' </summary>
    Private Function ActivateContext(contextObject As Object) As Boolean

        If contextObject IsNot Nothing Then

            For Each page As XtraTabPage In TabControlMain.TabPages

                For Each ctrl As Windows.Forms.Control In page.Controls
                    Dim optionsControl As OptionsControl = TryCast(ctrl, OptionsControl)
                    If optionsControl IsNot Nothing AndAlso optionsControl.ActivateContext(contextObject) Then
                        Return True
                    End If
                Next
            Next
        End If

        Return False

    End Function

    ''--------------------------------------------------------------------------------------------------------------
    '' Add a new options tab to the options dialog
    '' p_TabName - the name of the tab (the label that appears on the tab)
    '' p_OptionsControl - the options control placed on the tab page
    '' Returns - TabPage object added (available if needed by caller).
    ''--------------------------------------------------------------------------------------------------------------
    Friend Function AddDialogTab(p_TabName As String, p_OptionsControl As OptionsControl) As XtraTabPage
        'add a new tab and user control
        Dim tabPg As New XtraTabPage
        With tabPg
            .Name = p_TabName
            .Text = p_TabName
        End With

        Me.TabControlMain.TabPages.Add(tabPg)

        ' AttachToDialog makes the tab page the parent and docks the control to fill it, so the
        ' (0,0) location is replaced by the docked layout.
        p_OptionsControl.AttachToDialog(Me, tabPg, New Point(0, 0))

        ' Each added control is scaled with the dialog's own factor as it arrives.
        WinFormUtil.ScaleControlsForHighDPI(p_OptionsControl, Me.DPIScaleFactor)

        Return tabPg

    End Function

    Private Sub PutValues()

        For Each page As XtraTabPage In TabControlMain.TabPages
            For Each ctrl As Windows.Forms.Control In page.Controls
                ' CType requires every direct child of each tab page to be an OptionsControl; any
                ' other control throws InvalidCastException. GetValues, ConfigureDialog and
                ' ValidateDialog share this rule.
                CType(ctrl, OptionsControl).PutValuesIntoControl()
            Next
        Next

    End Sub

    Private Sub GetValues()

        For Each page As XtraTabPage In TabControlMain.TabPages
            For Each ctrl As Windows.Forms.Control In page.Controls
                CType(ctrl, OptionsControl).GetValuesFromControl()
            Next
        Next

    End Sub

    ' Configure the dialog given current selections
    Friend Sub ConfigureDialog()

        ' traverse through each of the controls and configure
        For Each page As XtraTabPage In TabControlMain.TabPages
            ' ConfigureDialog is Friend so that tabs can run it again when a selection such as the
            ' graph type changes.
            For Each ctrl As Windows.Forms.Control In page.Controls
                CType(ctrl, OptionsControl).ConfigureControl()
            Next
        Next

    End Sub

    Private Function ValidateDialog() As Boolean

        ' traverse through each of the controls and perform validation (with error reporting)
        For Each page As XtraTabPage In TabControlMain.TabPages
            For Each ctrl As Windows.Forms.Control In page.Controls
                ' Returns at the first invalid control. ValidateControl has already selected that
                ' control's tab and shown its message, so the remaining tabs are not checked.
                If Not (CType(ctrl, OptionsControl).ValidateControl()) Then
                    Debug.Assert(False)
                    Return False
                End If
            Next
        Next

        Return True

    End Function

#End Region ' Dialog initialization

#Region " Implementation "

    Protected Overrides Sub OnOKClick(sender As Object, e As EventArgs)

        MyBase.OnOKClick(sender, e)

        ' Setting DialogResult to None keeps the modal dialog open for correction. Telemetry is
        ' recorded only on a valid OK, and the null-conditional calls skip it when no context or
        ' telemetry object exists.
        If ValidateDialog() Then
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
            Me.Context?.Telemetry?.RecordEvent_GraphingOptionsWindow_Edit()
        Else
            ' do not close
            Me.DialogResult = System.Windows.Forms.DialogResult.None
        End If

    End Sub

    Protected Overrides Sub OnHelpClick(sender As Object, e As EventArgs)

        MyBase.OnHelpClick(sender, e)
        DoHelp()

    End Sub

    Private Sub OptionsDialog_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown

        ' F1 does the same as the Help button, and marking the key handled stops further
        ' processing of it.
        If e.KeyCode = Windows.Forms.Keys.F1 Then
            e.Handled = True
            DoHelp()
        End If

    End Sub

    Private Sub DoHelp()

        ' Without a control host, or with graph options help disabled, help does nothing.
        If m_Graph.ControlHost IsNot Nothing AndAlso m_Graph.ControlHost.GraphOptionsHelpEnabled Then
            m_Graph.ControlHost.DisplayGraphOptionsHelp()
        End If

    End Sub

#End Region ' Implementation

    Public Event CurveDeleted(p_CurveIndex As Integer)
    ''' <summary>
    ''' The base OptionsControl handler fails a debug assertion, so an attached tab that does not
    ''' override CurveDeletedEventHandler trips it when this event is raised.
    ''' </summary>
    Friend Sub OnCurveDeleted(p_CurveIndex As Integer)
        RaiseEvent CurveDeleted(p_CurveIndex)
    End Sub

End Class

End Namespace
