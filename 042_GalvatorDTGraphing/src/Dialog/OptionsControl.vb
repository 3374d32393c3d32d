Imports Galvator.DT.CoreUI
Imports Galvator.DT.Core
Imports DevExpress.XtraTab

Namespace Dialog
''' <summary>
''' Base class for one options page. The dialog calls PutValuesIntoControl, ConfigureControl,
''' ValidateControl and GetValuesFromControl on every page. The base versions do nothing or accept.
''' </summary>
Friend Class OptionsControl
    Inherits PalUserControl

    Private m_PreventRecursion As Boolean
    Private m_Graph As Graph

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    Private WithEvents m_Dialog As OptionsDialog
    Private m_TabPage As XtraTabPage

    ''' <summary>
    ''' Only this constructor sets m_Graph. The parameterless one leaves Graph as Nothing.
    ''' </summary>
    Protected Sub New(ByVal p_Graph As Graph) 'not used (so far)

        Me.New()

        m_Graph = p_Graph

    End Sub

    '----------------------------------------------------------------------------------------
    '------------------------------------- TAB CONTROLS -------------------------------------
    '----------------------------------------------------------------------------------------
    ' These routines are used for options tabs (pages) that are child controls of the settings dialog.
    ' These tab routines will remain unless the dialog is significantly redesigned.
    ' Note that this Class, and its derived classes, bear the level-specific
    ' Implementation routines.
    '----------------------------------------------------------------------------------------

    ' Attach the control to the options dialog.
    Friend Sub AttachToDialog(ByVal p_Dialog As OptionsDialog, ByVal p_TabPage As XtraTabPage, position As System.Drawing.Point)

        ' m_Dialog is WithEvents, so this assignment also hooks CurveDeletedEventHandler to this
        ' dialog's CurveDeleted event.
        m_Dialog = p_Dialog
        m_TabPage = p_TabPage
        Me.Location = position
        Me.Parent = p_TabPage
        ' With Dock set to Fill, the page's layout replaces the given position.
        Me.Dock = Windows.Forms.DockStyle.Fill

    End Sub

    ' Access to the graph
    Public ReadOnly Property Graph() As Graph
        Get
            Return m_Graph
        End Get
    End Property
    ' Access to the dialog
    Public ReadOnly Property Dialog() As OptionsDialog
        Get
            Return m_Dialog
        End Get
    End Property
    ' Access to the tab/page that contains this control
    Public ReadOnly Property TabPage() As XtraTabPage
        Get
            Return m_TabPage
        End Get
    End Property
    ' This flag is used to prevent recursion when updating the dialog.
    ' If your control needs to update something in the dialog when the user modifies a value,
    ' be sure to check for recursion across controls as in:
    '
    ' If PreventRecursion Then
    '   Exit Sub
    ' Else
    '   PreventRecursion = True
    ' End If
    ' ... [Modify other controls]
    ' PreventRecursion = False
    Protected Property PreventRecursion() As Boolean
        Get
            Return m_PreventRecursion
        End Get
        Set(ByVal p_Value As Boolean)
            m_PreventRecursion = p_Value
        End Set
    End Property

    ' Derived classes may return True by overriding this property to prevent the control from being displayed
    Public Overridable ReadOnly Property SuppressDisplay() As Boolean
        Get
            Return False
        End Get
    End Property

    ' Take the option values from the graph and put them into the dialog.
    Friend Overridable Sub PutValuesIntoControl()

    End Sub

    ' Get values from control and put into graph
    Friend Overridable Sub GetValuesFromControl()

    End Sub

    ' Adjust the appearance of the control according to current selections.
    ' This is called prior to display and whenever the graph type has changed.
    Public Overridable Sub ConfigureControl()
    End Sub

    ' performs validation and issues error message box, if necessary
    ' Derived class implementors should override the other DoControlValidation method!
    ' returns true if validation succeeds
    Public Function ValidateControl() As Boolean

        Dim errControl As System.Windows.Forms.Control = Nothing
        Dim errMessage As String = ""

        ' DoControlValidation is the override point. This wrapper adds page selection,
        ' highlighting and the message.
        If DoControlValidation(errControl, errMessage) Then
            Return True
        Else
            Debug.Assert(false)
            ' The page is selected first, so the focused and highlighted control is visible while
            ' the message is shown.
            m_Dialog.TabControlMain.SelectedTabPage = m_TabPage

            Dim restoreBackColor As Color
            Dim restoreForeColor As Color

            ' Colors are saved here and restored once the message call returns.
            If errControl IsNot Nothing Then
                restoreBackColor = errControl.BackColor
                restoreForeColor = errControl.ForeColor
                errControl.Focus()
                errControl.BackColor = Color.FromKnownColor(System.Drawing.KnownColor.Highlight)
                errControl.ForeColor = Color.FromKnownColor(System.Drawing.KnownColor.HighlightText)
            End If
            ' With an empty message, validation still fails and the page and control are still
            ' selected.
            If Not String.IsNullOrEmpty(errMessage) Then

                Dim form As System.Windows.Forms.Form = Me.FindForm()
                If m_Graph Is Nothing Then
                    System.Windows.Forms.MessageBox.Show(form, errMessage)
                ElseIf form IsNot Nothing Then
                    m_Graph.WinFormsProductContext.DisplayFormMessage(form, errMessage, Nothing)
                Else
                    m_Graph.WinFormsProductContext.DisplayAppMessage(errMessage, False, Nothing)
                End If
            End If
            If errControl IsNot Nothing Then
                ' Only a standard TextBox gets its text selected. Other editors just receive
                ' focus.
                If TypeOf errControl Is System.Windows.Forms.TextBox Then
                    CType(errControl, System.Windows.Forms.TextBox).SelectAll()
                End If
                errControl.BackColor = restoreBackColor
                errControl.ForeColor = restoreForeColor
            End If
            Return False
        End If

    End Function

    ' must be overridden to perform validation (issuing an error message) and return:
    ' true if valid, false if not
    Protected Overridable Function DoControlValidation(ByRef errControl As System.Windows.Forms.Control, ByRef errMsg As String) As Boolean
        Return True
    End Function


    ' Called whenever the current context changes. A selected curve becomes selected or deselected, for example.
    ' It is up to the implementor to determine what this means and whether the current control must be reconfigured.
    ' Return True if the control is reconfigured.
    ' When a context item is selected, this will be called on the first tab/page with context == Nothing and then on all tabs/pages with context == item.
    Public Overridable Function ActivateContext(contextObject As Object) As Boolean
        Return False
    End Function

    Public Overridable ReadOnly Property HelpContextString As String
        Get
            Return ""
        End Get
    End Property

    ' Derived classes may (but usually don't) override to respond to Graph event. 
    Overridable Sub CurveDeletedEventHandler(ByVal p_CurveIndex As Integer) Handles m_Dialog.CurveDeleted
        ' Every attached page receives this event. Overrides must not call the base, which asserts
        ' in debug builds.
        Debug.Assert(False) ' derived class does not implement this event
    End Sub

    'sometime (non-skewed) controls are disabled, but we still want to know the user's intention
    Overridable Sub MouseDownEventHandler(sender As Object, e As MouseEventArgs) Handles Me.MouseDown
        ' A click on a disabled child arrives here in this control's client coordinates, the same
        ' ones its children's Bounds use. Only the first matching visible disabled child is
        ' reported.
        For Each ctrl As Windows.Forms.Control In Me.Controls
            If (ctrl.Visible) And (Not ctrl.Enabled) And (ctrl.Parent Is Me) Then
                If ctrl.Bounds.Contains(e.Location) Then
                    DisabledControlClicked(ctrl)
                    Return 'bail
                End If
            End If
        Next

    End Sub

    'override in derived classes
    Friend Overridable Sub DisabledControlClicked(p_Control As Windows.Forms.Control)
    End Sub


End Class
End namespace
