' Records where a form should be placed as a reference point plus an anchor that says which corner
' of the form, or its centre, sits on that point, and optionally a fixed size or a scale factor
' for the form's own size. Each constructor gets the point from a different source: a form's own
' bounds, a given point, the rectangle of a window handle, or a screen's working area. ApplyToForm
' then works out the final size, moves the form so its anchor lands on the point, sets the bounds,
' and saves the result in the form's Tag. It must run after the form is created and before it is
' shown.
Imports System.Drawing
Public Class FormPosition

    'Use AnchorPoint.Center to center the form on the point
    Public Enum AnchorPoint
        UpperLeft
        LowerRight
        Center
        UpperRight
        LowerLeft
    End Enum

    'Initializes the FormPosition from a Form object.
    '
    'We use the Form's WindowState for determining whether to look at the RestoreBounds or the
    'current location and DesktopBounds.
    '
    Public Sub New(ByVal p_SourceForm As Form)
        ' The window state is captured so that ApplyToForm can maximize the form again. Only this
        ' constructor sets it; every other constructor leaves it Normal.
        m_WindowState = p_SourceForm.WindowState

        If m_WindowState = FormWindowState.Normal Then
            m_Location = p_SourceForm.Location
            m_Size = p_SourceForm.DesktopBounds.Size
        Else
            ' When a form is maximized or minimized, its Location and Size describe that state, so
            ' RestoreBounds gives the normal-state rectangle.
            m_Location = p_SourceForm.RestoreBounds.Location
            m_Size = p_SourceForm.RestoreBounds.Size
        End If

        m_AnchorPoint = AnchorPoint.UpperLeft
        m_UseSizeInformation = True
        m_InflationFactor = 1.0
    End Sub

    Public Sub New(ByVal p_Location As Point, Optional p_TryToCenterOnLocation As Boolean = False, Optional p_InflationFactor As Double = 1.0)
        m_Location = p_Location
        m_AnchorPoint = If(p_TryToCenterOnLocation, AnchorPoint.Center, AnchorPoint.UpperLeft)
        m_UseSizeInformation = False
        m_Size = Size.Empty
        m_InflationFactor = p_InflationFactor
    End Sub

    Public Sub New(ByVal p_Hwnd As IntPtr, Optional p_InflationFactor As Double = 1.0)
        Dim l_windows_rect As Rectangle = WindowAPI.Rectangle(p_Hwnd)
        ' This gives the centre of the window, using integer division: a rectangle from (100,200)
        ' to (500,600) gives (300,400).
        m_Location = New Point((l_windows_rect.Left + l_windows_rect.Right) \ 2, (l_windows_rect.Top + l_windows_rect.Bottom) \ 2)
        m_AnchorPoint = AnchorPoint.Center
        m_UseSizeInformation = False
        m_Size = Size.Empty
        m_InflationFactor = p_InflationFactor
    End Sub

    Public Sub New(ByVal p_Screen As Screen, Optional p_PercentageSize As Double = Double.NaN)
        Dim l_screen_rect = p_Screen.WorkingArea
        m_Location = New Point((l_screen_rect.Left + l_screen_rect.Right) \ 2, (l_screen_rect.Top + l_screen_rect.Bottom) \ 2)
        m_AnchorPoint = AnchorPoint.Center
        If Double.IsNaN(p_PercentageSize) Then
            m_UseSizeInformation = False
            m_Size = Size.Empty
        Else
            m_UseSizeInformation = True
            ' The value is used as a fraction, not a percentage: 0.5 on a 1920x1040 working area
            ' gives 960x520. Convert.ToInt32 rounds each product to the nearest whole number.
            m_Size = New Size(Convert.ToInt32(p_PercentageSize * l_screen_rect.Width), Convert.ToInt32(p_PercentageSize * l_screen_rect.Height))
        End If
    End Sub

    Public Sub New(ByVal p_Hwnd As IntPtr, ByVal p_Form As Form, ByVal p_AnchorPoint As AnchorPoint)
        Dim l_windows_rect = WindowAPI.Rectangle(p_Hwnd)
        Select Case p_AnchorPoint
            Case AnchorPoint.Center
                m_Location = New Point((l_windows_rect.Left + l_windows_rect.Right) \ 2, (l_windows_rect.Top + l_windows_rect.Bottom) \ 2)
            Case AnchorPoint.LowerRight
                ' Corner anchors are pulled 10 pixels inside the window, so the form's corner
                ' overlaps the target window rather than touching its edge.
                m_Location = New Point(l_windows_rect.Right - 10, l_windows_rect.Bottom - 10)
            Case AnchorPoint.UpperLeft
                m_Location = New Point(l_windows_rect.X + 10, l_windows_rect.Y + 10)
            Case AnchorPoint.UpperRight
                m_Location = New Point(l_windows_rect.Right - 10, l_windows_rect.Y + 10)
            Case AnchorPoint.LowerLeft
                m_Location = New Point(l_windows_rect.X + 10, l_windows_rect.Bottom - 10)
        End Select

        m_AnchorPoint = p_AnchorPoint
        m_UseSizeInformation = False
        ' m_InflationFactor is not set here, so its field default of 1.0 applies.
        m_Size = Size.Empty
    End Sub

    Public Sub New(ByVal p_Screen As Screen, ByVal p_AnchorPoint As AnchorPoint, Optional p_InflationFactor As Double = 1.0)
        Dim l_screen_rect = p_Screen.WorkingArea
        Select Case p_AnchorPoint
            Case AnchorPoint.UpperLeft
                m_Location = l_screen_rect.Location
            Case AnchorPoint.Center
                ' Screen corners are used exactly, with no inset. With LowerRight, ApplyToForm
                ' then subtracts the form size, so the form ends at the working area's right and
                ' bottom edges.
                m_Location = DrawingUtil.RectCenter(l_screen_rect)
            Case AnchorPoint.LowerRight
                m_Location = DrawingUtil.RectBottomRight(l_screen_rect)
            Case AnchorPoint.UpperRight
                m_Location = New Point(l_screen_rect.Right, l_screen_rect.Top)
            Case AnchorPoint.LowerLeft
                m_Location = New Point(l_screen_rect.Left, l_screen_rect.Bottom)
        End Select
        m_AnchorPoint = p_AnchorPoint
        m_UseSizeInformation = False
        m_Size = Size.Empty
        m_InflationFactor = p_InflationFactor
    End Sub

    ' Applies the various reference points, sizing info, etc to set the location of the form.
    ' Sets p_Form.StartPosition to FormStartPosition.Manual. This function
    ' only works if the form is already created and it is called before showing the form.
    Public Sub ApplyToForm(ByVal p_Form As Form)
        ' Manual placement stops the form's StartPosition from overriding the bounds set below
        ' when the form is shown.
        p_Form.StartPosition = FormStartPosition.Manual

        Dim l_proposed_size As Size
        If m_UseSizeInformation Then
            ' A fixed size wins, and m_InflationFactor is ignored in this branch.
            l_proposed_size = m_Size
        Else
            If m_InflationFactor <> 1.0 Then
                ' CInt rounds the scaled size: an 800x600 form with a factor of 1.25 becomes
                ' 1000x750.
                l_proposed_size = New Size(CInt(p_Form.Size.Width * m_InflationFactor), CInt(p_Form.Size.Height * m_InflationFactor))
            Else
                l_proposed_size = p_Form.Size
            End If
        End If

        Dim l_final_location As Point
        Select Case m_AnchorPoint
            Case AnchorPoint.UpperLeft
                l_final_location = m_Location
            Case AnchorPoint.Center
                l_final_location = m_Location
                ' The point becomes the form's centre: point (300,400) with a 200x100 form gives a
                ' top-left of (200,350).
                l_final_location.X -= l_proposed_size.Width \ 2
                l_final_location.Y -= l_proposed_size.Height \ 2
                Dim l_screen_rect As Rectangle = Screen.FromPoint(m_Location).WorkingArea

                ' Only the Center anchor is clamped to the working area of the screen that holds
                ' the point. The right and bottom edges are pulled in first, then the left and
                ' top. A 2000-wide form on a 0 to 1920 area goes to X = -80 and then back to X =
                ' 0, so its top-left stays visible.
                If l_final_location.X + l_proposed_size.Width > l_screen_rect.Right Then
                    l_final_location.X = l_screen_rect.Right - l_proposed_size.Width
                End If
                If l_final_location.Y + l_proposed_size.Height > l_screen_rect.Bottom Then
                    l_final_location.Y = l_screen_rect.Bottom - l_proposed_size.Height
                End If

                If l_final_location.X < l_screen_rect.X Then
                    l_final_location.X = l_screen_rect.X
                End If
                If l_final_location.Y < l_screen_rect.Y Then
                    l_final_location.Y = l_screen_rect.Y
                End If

            Case AnchorPoint.LowerRight
                l_final_location = m_Location
                l_final_location.X -= l_proposed_size.Width
                l_final_location.Y -= l_proposed_size.Height

            Case AnchorPoint.UpperRight
                l_final_location = m_Location
                l_final_location.X -= l_proposed_size.Width

            Case AnchorPoint.LowerLeft
                l_final_location = m_Location
                l_final_location.Y -= l_proposed_size.Height

            Case Else
                ' Reached only by an AnchorPoint value cast from an integer outside the enum.
                Throw New ArgumentOutOfRangeException("AnchorPoint")
        End Select

        p_Form.SetBounds(l_final_location.X, l_final_location.Y, l_proposed_size.Width, l_proposed_size.Height)

        ' Also restores the maximized window state
        ' and tags the Form with its bounds
        If m_WindowState = FormWindowState.Maximized Then
            p_Form.WindowState = FormWindowState.Maximized
        End If

        ' Any earlier Tag is replaced by the final rectangle, unless the size worked out to 0x0.
        If Not l_proposed_size.IsEmpty Then
            p_Form.Tag = New Rectangle(l_final_location, l_proposed_size)
        End If
    End Sub

    ''' <summary>
    ''' Whether this point is the form's top-left, a corner or its centre depends on m_AnchorPoint.
    ''' </summary>
    Private m_Location As Point
    Private m_AnchorPoint As AnchorPoint

    ''' <summary>
    ''' When True, m_Size is used as is; when False, the form keeps its own size, scaled by
    ''' m_InflationFactor.
    ''' </summary>
    Private m_UseSizeInformation As Boolean
    Private m_Size As Size

    ''' <summary>
    ''' This factor only takes effect when m_UseSizeInformation is False.
    ''' </summary>
    Private m_InflationFactor As Double = 1.0

    Private m_WindowState As FormWindowState = FormWindowState.Normal
End Class
