Imports Galvator.DT.CoreUI
Imports Galvator.DT.Simulation

''' <summary>
''' Implements common code for controlling modeless Addin windows.
''' </summary>
''' <remarks>
''' <para>The controller records key pieces of information to facilitate
''' reuse of code for:</para>
''' <list type="bullet">
''' <item>closing a window,</item>
''' <item>positioning of windows,</item>
''' <item>localization of windows,</item>
''' <item>and tracking of a window's controller.</item>
''' </list>
''' <para>It also defines a moderate number of common methods
''' which trigger actions on the underlying window.</para>
''' <para><b>Subclass Notes:</b></para>
''' <para>Subclasses should typically override the constructor, <see
''' cref="DefaultFormPosition"/>, and <see cref="UpdateWindow"/> and possibly <see
''' cref="OnFormClosed"/> and <see cref="OnFormLoad"/>.</para>
''' <para><b>Window Position Memory</b></para>
''' <para>When p_UsesPositionMemory is <c>True</c>, <see cref="Display"/> recalls
''' the position stored in the <see cref="AddinWindowManager"/> for the form's
''' type, and <see cref="OnFormClosed"/> stores the position when the window
''' is closed.  A window manager must be given to use position memory.</para>
''' </remarks>
Public Class AddinModelessWindowController

#Region "Control Data"
    ''' <summary>
    ''' The AddinContext for this controller.
    ''' </summary>
    Private m_Context As AddinContext
    ''' <summary>
    ''' The window list for this controller.
    ''' </summary>
    Private m_WindowManager As AddinWindowManager
    ''' <summary>
    ''' Does the controller use position memory?
    ''' </summary>
    Private m_UsesPositionMemory As Boolean
    ''' <summary>
    ''' The modeless window associated with this controller.
    ''' </summary>
    Private WithEvents m_Form As GalvatorForm
#End Region

#Region "Constructors"
    ''' <summary>
    ''' The internal constructor.
    ''' </summary>
    ''' <param name="p_Context">The current context.</param>
    ''' <param name="p_Form">The modeless form.</param>
    ''' <param name="p_WindowManager">The window manager.</param>
    ''' <param name="p_UsesPositionMemory">Does the window use position memory?</param>
    Protected Sub New(ByVal p_Context As AddinContext,
                      ByVal p_Form As GalvatorForm,
                      Optional ByVal p_WindowManager As AddinWindowManager = Nothing,
                      Optional ByVal p_UsesPositionMemory As Boolean = False)

        ' Display reads and OnFormClosed writes position memory through m_WindowManager, so a
        ' manager is required up front when memory is on. Without this check those calls would
        ' fail later with a null reference.
        If (p_UsesPositionMemory And p_WindowManager Is Nothing) = True Then
            Throw New ArgumentNullException("You must specify an window manager is you are using position memory.")
        End If

        m_Context = p_Context
        m_Form = p_Form
        m_WindowManager = p_WindowManager
        m_UsesPositionMemory = p_UsesPositionMemory

    End Sub
#End Region

#Region "Form Access"
    ''' <summary>
    ''' Gets a reference to the modeless window
    ''' associated with this controller.
    ''' </summary>
    Public ReadOnly Property Form() As Form
        Get
            Return m_Form
        End Get
    End Property

    ''' <summary>
    ''' Gets a reference to the current <see cref="FormLocalizer"/>
    ''' associated with this form.
    ''' </summary>
    Public ReadOnly Property Localizer() As FormLocalizer
        Get
            ' Like Form, this holds only until CloseWindow sets m_Form to Nothing. After that it
            ' throws.
            Return m_Form.Localizer
        End Get
    End Property
#End Region

#Region "Enabled Mode"
    ''' <summary>
    ''' Provides direct access to the underlying operating
    ''' system's enabledness of this form and its children.
    ''' </summary>
    Public Property Enabled() As Boolean
        Get
            ' This reads the operating system state of the handle, not the Windows Forms Enabled
            ' property. Reading Form.Handle creates the handle if it does not exist yet.
            Return WindowAPI.IsEnabled(Form.Handle)
        End Get

        Set(value As Boolean)
            If value = True Then
                WindowAPI.Enable(Form.Handle)
            Else
                WindowAPI.Disable(Form.Handle)
            End If
        End Set
    End Property
#End Region

#Region "Location Management"

    ''' <summary>
    ''' Displays the modeless window.
    ''' </summary>
    ''' <param name="p_Position">The position of the window.</param>
    ''' <remarks>
    ''' <para>If no position is given, the remembered position is used
    ''' when position memory is on, otherwise the
    ''' <see cref="DefaultFormPosition"/>.  The controller is added to
    ''' the window manager, if there is one.</para>
    ''' </remarks>
    Public Overridable Sub Display(Optional ByVal p_Position As FormPosition = Nothing)
        ' Precedence is the explicit argument, then the remembered position (only with memory on),
        ' then DefaultFormPosition. An unknown key returns Nothing and so falls through to the
        ' default.
        If p_Position Is Nothing Then
            If m_UsesPositionMemory Then
                ' The key is the form's full type name, so every instance of one form class shares
                ' a single remembered position.
                p_Position = m_WindowManager.PositionMemory(Form.GetType.ToString)
            End If
            If p_Position Is Nothing Then
                p_Position = DefaultFormPosition
            End If
        End If

        ' The window is shown before it is listed, so the manager only holds displayed windows.
        ' Calling Display twice adds this controller twice, and one Remove takes out only one of
        ' the entries.
        m_Context.DisplayModelessWindow(Form, Nothing, p_Position)

        If m_WindowManager IsNot Nothing Then
            m_WindowManager.Add(Me)
        End If
    End Sub

    ''' <summary>
    ''' Defines the initial size and location of the window
    ''' when no other position is given.
    ''' </summary>
    Protected Overridable ReadOnly Property DefaultFormPosition() As FormPosition
        Get
            ' The default position is built relative to Excel's main window.
            Return New FormPosition(m_Context.ExcelHwnd, 1.0)
        End Get
    End Property

    ''' <summary>
    ''' Closes the modeless window.
    ''' </summary>
    Public Overridable Sub CloseWindow()
        ' Close raises FormClosing and FormClosed synchronously, and both handlers use Form. So
        ' m_Form is cleared only after Close returns. Once cleared, a second call does nothing,
        ' and WithEvents unhooks the handlers.
        If Form IsNot Nothing Then
            Form.Close()
            m_Form = Nothing
        End If
    End Sub

#End Region

#Region "Window Updating and Survival Checks"
    ''' <summary>
    ''' Synchronizes the initial form state or 
    ''' forces a redo of the current selection detail.
    ''' </summary>
    ''' <remarks>
    ''' <para>At this level, this is a no-op.</para>
    ''' </remarks>
    Public Overridable Sub UpdateWindow()
    End Sub

    ''' <summary>
    ''' Forces a repaint of this modeless window.
    ''' </summary>
    Public Overridable Sub RefreshWindow()
        ' Needs an open window, because Form is Nothing after CloseWindow.
        Form.Refresh()
    End Sub

    ''' <summary>
    ''' Activates the window.
    ''' </summary>
    Public Overridable Sub ActivateWindow()
        Form.Activate()
    End Sub

    ''' <summary>
    ''' Checks for invalidity of this form following a simulation
    ''' state change or result disposition.
    ''' </summary>
    ''' <returns><c>True</c> if this form is still valid, 
    ''' <c>False</c> if it is not.</returns>
    ''' <remarks>
    ''' <para>If this method returns <c>False</c>, you
    ''' should not call <see cref="UpdateWindow"/>
    ''' on it.</para>
    ''' <para>At this level, this always returns <c>True</c>.</para>
    ''' </remarks>
    Public Overridable Function SurvivalCheck() As Boolean
        Return True
    End Function
#End Region

#Region "Subclass Interface"
    ''' <summary>
    ''' Returns the activation to Excel and releases the form
    ''' from its parent when the window is closing.
    ''' </summary>
    Private Sub FormClosing() Handles m_Form.FormClosing
        ' Forces activation to go to Excel proper.
        WindowAPI.SetForegroundWindow( _
            XLApplication.Hwnd(m_Context.ExcelApplication), False)

        ' Retaking ownership of the form from Excel is critical
        ' as otherwise we will likely crash Excel.
        WindowAPI.ChangeParent(Form.Handle, IntPtr.Zero)
    End Sub

    ''' <summary>
    ''' Handles the closed window.
    ''' </summary>
    Private Sub FormClosed() Handles m_Form.FormClosed
        ' Remove myself from the WindowManager.
        If m_WindowManager IsNot Nothing Then
            ' The controller is removed before OnFormClosed runs, so subclass cleanup already sees
            ' a manager without this window. Remove does nothing if the window was never
            ' displayed.
            m_WindowManager.Remove(Me)
        End If

        ' Call the "do cleanup" method.
        Try
            ' A failure in subclass cleanup is reported and goes no further than this close event.
            OnFormClosed()
        Catch ex As Exception
            m_Context.DisplayAppException( _
                ex, "Error closing window.", False)
        End Try
    End Sub

    ''' <summary>
    ''' Handles cleanup when the window is closed.
    ''' </summary>
    ''' <remarks>
    ''' <para>Never adds a form to <see cref="AddinWindowManager"/>.</para>
    ''' </remarks>
    Protected Overridable Sub OnFormClosed()
        ' Take care of the position memory.
        If m_UsesPositionMemory Then
            ' This stores under the same key that Display reads, replacing any earlier entry. Form
            ' is still set here because CloseWindow clears m_Form only after Close returns.
            m_WindowManager.PositionMemory(Form.GetType.ToString) = _
                New FormPosition(Form)
        End If
    End Sub
#End Region

#Region "OnLoad Processing"
    ''' <summary>
    ''' A hook for anything you want to do on load.
    ''' </summary>
    Private Sub FormLoad() Handles m_Form.Load
        OnFormLoad()
    End Sub

    ''' <summary>
    ''' A hook for anything you want to do on load.
    ''' </summary>
    Protected Overridable Sub OnFormLoad()
    End Sub

    ' Fixes a problem with window re-display on the primary monitor.
    Private Sub Form_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_Form.Shown

        ' This only acts when the form ended up on a different monitor from Excel's main window.
        If Not Screen.FromHandle(Form.Handle).Equals(Screen.FromHandle(m_Context.ExcelHwnd)) Then

            ' Some window managers will make the window go back to monitor 1 when it is reopened.  The following code gets the
            ' form opened where the user wanted it to open. 
            Dim rect As Rectangle
            Dim objTagValue As Object = Form.Tag
            ' A Rectangle in Tag is taken as the intended bounds. Otherwise the current desktop
            ' bounds are reused.
            If Not (objTagValue Is Nothing) AndAlso TypeOf objTagValue Is Rectangle Then
                rect = DirectCast(objTagValue, Rectangle)
            Else
                rect = Form.DesktopBounds
            End If
            ' Pending window messages are processed before the form is moved.
            Application.DoEvents()

            ' Multi-Monitor dialog resizing:
            ' ensures that the dialog is relocated to the previous screen, since that is where the coordinates pertain to
            Form.Location = New Point(Form.Location.X + 1, Form.Location.Y)
            ' The one-pixel move is processed as its own move before the final bounds are set. For
            ' example, a Tag of (1930, 100, 400, 300) ends with exactly those desktop bounds.
            Application.DoEvents()
            Form.DesktopBounds = rect

        End If
    End Sub

    ''' <summary>
    ''' Handles the "dead box cursor" bug by disabling the cancel key
    ''' when the form is deactivated.
    ''' </summary>
    ''' <param name="sender">The sender of this event.</param>
    ''' <param name="e">The EventArgs = Empty.</param>
    ''' <remarks>
    ''' <para>The dead box cursor arises from a bug in the Excel
    ''' internalization of the ESCAPE KEY for canceling a cursor
    ''' mode (eg. SHIFT-F8, SCROLLLOCK).  When Excel or a form
    ''' in Excel is active, the ESC key properly releases the
    ''' cursor and restores the mouse position to it's original
    ''' value.  However, when the focus moves from Excel to a
    ''' modeless form, pressing the ESC key returns the mouse cursor
    ''' to normal, but does not move the mouse back to its original
    ''' spot.  This creates a "dead box cursor".</para>
    ''' <para>The code preemptively disables the CANCEL.KEY function
    ''' and therefore disables the offending SHIFT-F8/... shortcuts.</para>
    ''' </remarks>
    Private Sub m_Form_Deactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_Form.Deactivate
        ' Disable the cancel key combinations.
        Try
            ' Every failure is swallowed so that deactivation never raises. The cancel key then
            ' stays as it was.
            m_Context.ExcelApplication.ExecuteExcel4Macro("CANCEL.KEY(FALSE)")
        Catch excp As Exception

        End Try
    End Sub
#End Region
End Class
