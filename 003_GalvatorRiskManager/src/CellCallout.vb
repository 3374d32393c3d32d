Imports Galvator.DT.XLUtil

''' <summary>
''' A frame drawn round an Excel cell while a window or dialog works on it. It shows with its
''' window (at once if the window is already visible), follows the cell as the sheet scrolls,
''' hides while the cell is off-screen, and closes with its window.
''' </summary>
Friend Class CellCallout
    Inherits Form

    Private Const c_FrameWidth As Integer = 3

    Private ReadOnly m_Context As AddinContext
    Private ReadOnly m_AnchorCell As Microsoft.Office.Interop.Excel.Range
    Private WithEvents m_OwnerForm As Form
    Private WithEvents m_Timer As Timer
    Private m_ManuallyHidden As Boolean = False
    Private m_Shown As Boolean = False

    ''' <param name="p_Context">Add-in context (callouts stay put while it disables updating).</param>
    ''' <param name="p_AnchorCell">The cell framed.</param>
    ''' <param name="p_OwnerForm">The window working on the cell; the callout closes with it.</param>
    Public Sub New(ByVal p_Context As AddinContext, ByVal p_AnchorCell As Microsoft.Office.Interop.Excel.Range, ByVal p_OwnerForm As Form)
        m_Context = p_Context
        m_AnchorCell = p_AnchorCell
        m_OwnerForm = p_OwnerForm
        FormBorderStyle = FormBorderStyle.None
        ShowInTaskbar = False
        StartPosition = FormStartPosition.Manual
        ' The inside of the frame is see-through, so the cell stays readable.
        BackColor = Color.Magenta
        TransparencyKey = Color.Magenta
        TopMost = True
        ' The timer shows the frame once its window is visible (unless the caller shows it
        ' first) and then keeps it on the cell.
        m_Timer = New Timer With {.Interval = 250}
        m_Timer.Start()
    End Sub

    Public ReadOnly Property AnchorCell As Microsoft.Office.Interop.Excel.Range
        Get
            Return m_AnchorCell
        End Get
    End Property

    ''' <summary>
    ''' Set while a dialog hides the callout for a moment (e.g. while a range is picked).
    ''' </summary>
    Public Property ManuallyHidden As Boolean
        Get
            Return m_ManuallyHidden
        End Get
        Set(value As Boolean)
            m_ManuallyHidden = value
            UpdateCallout()
        End Set
    End Property

    ''' <summary>
    ''' Move the frame onto the cell's current screen position, or hide it while the cell is not
    ''' on screen.
    ''' </summary>
    Public Sub UpdateCallout()
        If IsDisposed Then Return
        ' During a simulation the context turns updating off; the frame stays where it is.
        If Not m_Context.CellCalloutUpdatingEnabled Then Return
        Dim l_Bounds As Rectangle = Rectangle.Empty
        If Not m_ManuallyHidden AndAlso (m_OwnerForm Is Nothing OrElse m_OwnerForm.Visible) Then
            Try
                l_Bounds = XLRange.ScreenPosition(m_AnchorCell)
            Catch ex As Exception
                l_Bounds = Rectangle.Empty
            End Try
        End If
        If l_Bounds.IsEmpty Then
            If Visible Then Hide()
        Else
            l_Bounds.Inflate(c_FrameWidth, c_FrameWidth)
            If Bounds <> l_Bounds Then Bounds = l_Bounds
            ' Before the owner's first Show call the frame is only placed.
            If Not Visible AndAlso m_Shown Then Visible = True
        End If
    End Sub

    Protected Overrides Sub OnVisibleChanged(e As EventArgs)
        MyBase.OnVisibleChanged(e)
        If Visible AndAlso Not m_Shown Then
            m_Shown = True
            UpdateCallout()
        End If
    End Sub

    Protected Overrides Sub OnPaint(e As PaintEventArgs)
        MyBase.OnPaint(e)
        Using l_Pen As New Pen(Color.Red, c_FrameWidth)
            e.Graphics.DrawRectangle(l_Pen, c_FrameWidth \ 2, c_FrameWidth \ 2, Width - c_FrameWidth, Height - c_FrameWidth)
        End Using
    End Sub

    Protected Overrides ReadOnly Property ShowWithoutActivation As Boolean
        Get
            Return True
        End Get
    End Property

    Protected Overrides Sub OnFormClosed(e As FormClosedEventArgs)
        m_Timer.Stop()
        m_Timer.Dispose()
        m_OwnerForm = Nothing
        MyBase.OnFormClosed(e)
    End Sub

    Private Sub Timer_Tick(sender As Object, e As EventArgs) Handles m_Timer.Tick
        If IsDisposed Then Return
        If Not m_Shown Then
            If m_OwnerForm Is Nothing OrElse m_OwnerForm.Visible Then Show()
        Else
            UpdateCallout()
        End If
    End Sub

    Private Sub OwnerForm_FormClosed(sender As Object, e As FormClosedEventArgs) Handles m_OwnerForm.FormClosed
        Close()
    End Sub

    Private Sub OwnerForm_VisibleChanged(sender As Object, e As EventArgs) Handles m_OwnerForm.VisibleChanged
        If m_Shown Then UpdateCallout()
    End Sub

End Class
