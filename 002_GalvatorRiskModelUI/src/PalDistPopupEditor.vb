Imports DevExpress.XtraEditors
Imports DevExpress.XtraBars
Imports DevExpress.XtraEditors.Controls
Imports Galvator.Risk.Main
Imports Galvator.DT.CoreUI

''' <summary>
''' Drop-down editor whose popup control (TControl) edits a popup info (TInfo); it works as
''' PalDistLegendStatisticsPopupEditor does. Each editor names its info, its control and its display text.
''' </summary>
Public MustInherit Class PalDistPopupEditor(Of TInfo As Class, TControl As Control)
    Inherits PopupContainerEdit

    ''' <summary>
    ''' The context is kept so that each ShowPopup can build its popup control with it.
    ''' </summary>
    Private m_Context As RiskContext
    Private m_BarManager As BarManager
    Private m_Info As TInfo
    ''' <summary>
    ''' The container and the control exist only while the popup is open: ShowPopup creates them and
    ''' ClosePopup disposes of them.
    ''' </summary>
    Private m_PopupContainer As PopupContainerControl
    Private m_PopupControl As TControl

    ''' <summary>
    ''' Must run before the popup can open. Until then ShowPopup does nothing and the editor shows
    ''' "Uninitialized".
    ''' </summary>
    Public Sub Initialize(p_Context As RiskContext, p_BarManager As BarManager)
        m_Context = p_Context
        m_BarManager = p_BarManager
        m_Info = NewInfo(p_Context)
    End Sub

    ''' <summary>
    ''' The same object that GetState fills when the popup is accepted, so callers read the edited
    ''' values here after it closes.
    ''' </summary>
    Public ReadOnly Property PopupInfo As TInfo
        Get
            Return m_Info
        End Get
    End Property

    Protected MustOverride Function NewInfo(p_Context As RiskContext) As TInfo
    Protected MustOverride Function NewPopupControl(p_Context As RiskContext) As TControl
    Protected MustOverride Sub SetState(p_Control As TControl, p_Info As TInfo)
    ''' <summary>Validates the control's entries and, when they are valid, reads them into the info.</summary>
    Protected MustOverride Function GetState(p_Control As TControl, p_Info As TInfo) As Boolean
    Protected MustOverride Function DisplayText(p_Info As TInfo) As String

    Private Sub PalDistPopupEditor_QueryDisplayText(sender As Object, e As QueryDisplayTextEventArgs) Handles Me.QueryDisplayText
        e.DisplayText = If(m_Info Is Nothing, "Uninitialized", DisplayText(m_Info))
    End Sub

    ''' <summary>
    ''' A new control and container are built on every opening, so the control's state comes only
    ''' from SetState.
    ''' </summary>
    Public Overrides Sub ShowPopup()
        If m_Info Is Nothing Then Return
        m_PopupControl = NewPopupControl(m_Context)
        WinFormUtil.RemoveIconsFromTextEditContextMenu(m_PopupControl, m_BarManager)
        m_PopupContainer = New PopupContainerControl()
        m_PopupContainer.Controls.Add(m_PopupControl)
        ' The container is added to the editor's parent and removed again in ClosePopup.
        Me.Parent.Controls.Add(m_PopupContainer)
        Me.Properties.PopupControl = m_PopupContainer
        Me.Properties.PopupSizeable = False
        Me.Properties.ShowPopupCloseButton = False
        Me.Properties.ShowPopupShadow = True
        ' The minimum size equals the control's size and resizing is off, so the popup always
        ' matches the control.
        Me.Properties.PopupFormSize = New System.Drawing.Size(m_PopupControl.Width, m_PopupControl.Height)
        Me.Properties.PopupFormMinSize = Me.Properties.PopupFormSize
        SetState(m_PopupControl, m_Info)
        ' The mask is shown only on a GalvatorForm; ClosePopup hides it again.
        Dim parentForm = TryCast(Me.FindForm(), GalvatorForm)
        If parentForm IsNot Nothing Then parentForm.DisplayPopupMask(Sub()
                                                                      End Sub)
        DoShowPopup()
    End Sub

    Protected Overrides Sub ClosePopup(closeMode As PopupCloseMode)
        ' Static locals are kept per instance. This flag makes any nested call made during a close
        ' return at once.
        Static m_DoingClosePopup As Boolean = False
        If m_DoingClosePopup Then Return
        m_DoingClosePopup = True
        Try
            If Not Me.IsPopupOpen Then Return
            ' Cancel skips GetState, so the edits are dropped. Any other close with refused
            ' entries returns here with the popup still open and the info unchanged.
            If closeMode <> PopupCloseMode.Cancel AndAlso Not GetState(m_PopupControl, m_Info) Then Return
            Dim parentForm = TryCast(Me.FindForm(), GalvatorForm)
            If parentForm IsNot Nothing Then parentForm.HidePopupMask()
            DoClosePopup(closeMode)
            ' The teardown runs only after the popup has closed; the references are cleared so the
            ' next ShowPopup builds fresh ones.
            Me.Parent.Controls.Remove(m_PopupContainer)
            m_PopupControl.Dispose()
            m_PopupControl = Nothing
            m_PopupContainer.Dispose()
            m_PopupContainer = Nothing
        Finally
            m_DoingClosePopup = False
        End Try
    End Sub
End Class
