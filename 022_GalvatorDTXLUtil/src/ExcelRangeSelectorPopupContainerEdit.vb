' Shows a PalExcelRangeSelectorPopupControl inside a DevExpress popup container edit, placing the
' popup at a stored starting point with a caller-chosen width. Initialize must run first: it hosts
' the custom control in a new PopupContainerControl and attaches that container to the edit's
' parent. Each popup form this edit creates reports its resizes and its first showing. That keeps
' the height stored here, so the popup reopens at the size the user left and can only be stretched
' vertically. The event-args class carries a request mode and an optional range string.
Imports System
Imports Microsoft.VisualBasic
Imports System.ComponentModel
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Popup

<ToolboxItem(False)> _
Friend Class ExcelRangeSelectorPopupContainerEdit
    Inherits DevExpress.XtraEditors.PopupContainerEdit

    Dim m_PopupContainer As DevExpress.XtraEditors.PopupContainerControl
    Dim m_CustomControl As PalExcelRangeSelectorPopupControl
    Dim m_StartingPoint As Point
    ''' <summary>
    ''' Starts at 0, so the popup's width comes only from what is assigned through CustomWidth.
    ''' </summary>
    Dim m_CustomWidth As Integer
    ''' <summary>
    ''' Shared by the size calculations and the SizeChanged handler; the calculations only raise it,
    ''' while a user resize can set it to any height the form allows.
    ''' </summary>
    Dim m_CustomHeight As Integer

    Public Sub New()
    End Sub

    Public Property StartingPoint As Point
        Get
            Return m_StartingPoint
        End Get
        Set(p_value As Point)
            m_StartingPoint = p_value
        End Set
    End Property

    Public Property CustomWidth As Integer
        Get
            Return m_CustomWidth
        End Get
        Set(p_value As Integer)
            m_CustomWidth = p_value
        End Set
    End Property

    Public Function Initialize(p_CustomPopupControl As PalExcelRangeSelectorPopupControl, p_StartingPoint As Point) As DevExpress.XtraEditors.PopupContainerControl
        m_CustomControl = p_CustomPopupControl
        m_StartingPoint = p_StartingPoint

        m_PopupContainer = New DevExpress.XtraEditors.PopupContainerControl()
        Me.Properties.PopupControl = m_PopupContainer

        m_PopupContainer.Controls.Add(m_CustomControl)
        m_CustomControl.Dock = DockStyle.Fill

        ' Needs Me.Parent to be set already, so call this after the edit is placed on its parent
        ' and before the popup is first opened.
        Me.Parent.Controls.Add(m_PopupContainer)
        Return m_PopupContainer
    End Function

    Protected Overrides Function CreatePopupForm() As PopupBaseForm
        ' No popup form is made until Initialize has assigned PopupControl.
        If Properties.PopupControl Is Nothing Then
            Return Nothing
        End If
        Dim popupForm As ExcelRangeSelectorPopupForm = New ExcelRangeSelectorPopupForm(Me)
        ' These handlers keep m_CustomHeight in step with the form and fix its size limits once it
        ' is first shown.
        AddHandler popupForm.SizeChanged, New EventHandler(AddressOf popupForm_SizeChanged)
        AddHandler popupForm.Shown, New EventHandler(AddressOf popupForm_Shown)

        Return popupForm
    End Function

    Protected Overrides Function CalcPopupFormBounds(ByVal size As Size) As Rectangle
        ' The size argument is ignored; the height comes from the form's own calculation for the
        ' custom control and is only kept if it exceeds the stored height. With a stored 300 and a
        ' calculated 250, the bounds are StartingPoint with size (m_CustomWidth, 300).
        Dim calc As Size = (TryCast(Me.GetPopupEditForm(), ExcelRangeSelectorPopupForm)).CalcFormSize(m_CustomControl.Size)

        If calc.Height > m_CustomHeight Then
            m_CustomHeight = calc.Height
        End If
        Return New Rectangle(StartingPoint, New Size(m_CustomWidth, m_CustomHeight))
    End Function

    Protected Overrides Function CalcPopupFormSize() As Size
        Dim sz As Size = MyBase.CalcPopupFormSize()

        ' Same rule as the bounds: the base size can enlarge the stored height but never shrink
        ' it, and its width is replaced by m_CustomWidth.
        If sz.Height > m_CustomHeight Then
            m_CustomHeight = sz.Height
        End If

        Return New Size(m_CustomWidth, m_CustomHeight)
    End Function

    Private Sub popupForm_SizeChanged(ByVal sender As Object, ByVal e As EventArgs)
        Dim form As ExcelRangeSelectorPopupForm = TryCast(sender, ExcelRangeSelectorPopupForm)
        ' Stores the height the user resized to, so the next bounds calculation reopens the popup
        ' at that height.
        m_CustomHeight = form.Height
    End Sub

    Private Sub popupForm_Shown(ByVal sender As Object, ByVal e As EventArgs)
        Dim form As ExcelRangeSelectorPopupForm = TryCast(sender, ExcelRangeSelectorPopupForm)

        ' The first shown size becomes the minimum, and the maximum keeps that width, so only
        ' height changes: a form shown 200 high can grow to 2000.
        form.MinimumSize = form.Size
        form.MaximumSize = New Size(form.Width, form.Height * 10)
    End Sub
End Class

Friend Class ExcelRangeSelectorPopupEventArgs
    Inherits EventArgs

    Private m_RequestMode As ExcelRangeSelector.RangeRequestMode
    Public ReadOnly Property RequestMode As ExcelRangeSelector.RangeRequestMode
        Get
            Return m_RequestMode
        End Get
    End Property


    Private m_StringRange As String
    Public ReadOnly Property StringRange As String
        Get
            Return m_StringRange
        End Get
    End Property

    ''' <summary>
    ''' The range string is optional and stays Nothing when only a request mode is given.
    ''' </summary>
    Public Sub New(p_RequestMode As ExcelRangeSelector.RangeRequestMode, Optional p_StringRange As String = Nothing)
        m_RequestMode = p_RequestMode
        m_StringRange = p_StringRange
    End Sub
End Class

Friend Class ExcelRangeSelectorPopupForm
    Inherits PopupContainerForm

    Public Sub New(ByVal p_OwnerEdit As ExcelRangeSelectorPopupContainerEdit)
        MyBase.New(p_OwnerEdit)
    End Sub

    ''' <summary>
    ''' Gets the height of the sizing bar of this form.
    ''' </summary>
    ''' <value>The height</value>
    Public ReadOnly Property BarSizeHeight() As Integer
        Get
            ' DirectCast throws InvalidCastException if ViewInfo is not the sizeable popup view
            ' info type.
            Return DirectCast(Me.ViewInfo, DevExpress.XtraEditors.Popup.SimplePopupBaseSizeableFormViewInfo).SizeBarRect.Height
        End Get
    End Property
End Class
