' Provides an edit box whose drop-down panel is built fresh each time it opens and torn down when
' it closes. Initialize must run first; until then the box shows a placeholder and opening does
' nothing. On open, the panel is filled from the shared info object. On a non-cancel close, the
' panel is validated and written back into that object, whose DisplayText then fills the box.
Imports DevExpress.XtraEditors
Imports DevExpress.XtraBars
Imports DevExpress.XtraEditors.Controls
Imports Galvator.Risk.Main
Imports Galvator.DT.CoreUI
Imports System.ComponentModel

<ToolboxItem(True)> _
Public Class PalDistLegendStatisticsPopupEditor
    Inherits PopupContainerEdit

    Private m_Context As RiskContext
    Private m_BarManager As BarManager

    ''' <summary>
    ''' Shared settings that each panel reads on open and writes on accepted close; Nothing until
    ''' Initialize runs.
    ''' </summary>
    Private m_Info As PalDistLegendStatisticsPopupInfo

    Private m_PopupContainer As PopupContainerControl
    Private m_PopupControl As PalDistLegendStatisticsPopupControl

    Public Sub Initialize(p_Context As RiskContext, p_BarManager As BarManager)
        m_Context = p_Context
        m_BarManager = p_BarManager

        m_Info = New PalDistLegendStatisticsPopupInfo(p_Context)
    End Sub

    Public ReadOnly Property PopupInfo As PalDistLegendStatisticsPopupInfo
        Get
            Return m_Info
        End Get
    End Property

    Private Sub PalDistDelimiterPopupEditor_QueryDisplayText(sender As Object, e As QueryDisplayTextEventArgs) Handles Me.QueryDisplayText
        If m_Info Is Nothing Then
            e.DisplayText = "Uninitialized"
        Else
            e.DisplayText = m_Info.DisplayText
        End If
    End Sub

    Public Overrides Sub ShowPopup()
        If m_Info Is Nothing Then Return

        ' create popup control
        m_PopupControl = New PalDistLegendStatisticsPopupControl(m_Context)
        WinFormUtil.RemoveIconsFromTextEditContextMenu(m_PopupControl, m_BarManager)

        ' create popup container
        m_PopupContainer = New PopupContainerControl()
        m_PopupContainer.Controls.Add(m_PopupControl)
        ' Hosts the container on the editor's parent so the popup has an owner; ClosePopup removes
        ' it again.
        Me.Parent.Controls.Add(m_PopupContainer)
        ' assign popup container to PopupControl Properties 
        Me.Properties.PopupControl = m_PopupContainer

        Me.Properties.PopupSizeable = False
        Me.Properties.ShowPopupCloseButton = False

        Me.Properties.ShowPopupShadow = True
        ' Size and minimum both match the panel, and with PopupSizeable False the popup keeps
        ' exactly that size.
        Me.Properties.PopupFormSize = New System.Drawing.Size(m_PopupControl.Width, m_PopupControl.Height)
        Me.Properties.PopupFormMinSize = New System.Drawing.Size(m_PopupControl.Width, m_PopupControl.Height)

        m_PopupControl.SetState(m_Info)

        Dim parentForm = Me.FindForm()
        If (parentForm IsNot Nothing AndAlso TypeOf (parentForm) Is GalvatorForm) Then
            ' The mask shown here is hidden again in ClosePopup.
            CType(parentForm, GalvatorForm).DisplayPopupMask(
                Sub()
                End Sub)
        End If

        DoShowPopup()
    End Sub

    Protected Overrides Sub ClosePopup(closeMode As PopupCloseMode)
        ' A Static flag shared across calls makes any nested close during this close return at
        ' once.
        Static m_DoingClosePopup As Boolean = False
        If m_DoingClosePopup Then Return
        m_DoingClosePopup = True
        Try
            If Not Me.IsPopupOpen Then Return

            If (closeMode <> PopupCloseMode.Cancel) Then
                ' A failed validation returns with the popup still open and nothing saved; Finally
                ' still clears the flag.
                If Not m_PopupControl.ValidatePopup() Then
                    Return
                End If
                ' Cancel skips this, so the info keeps its earlier values.
                m_PopupControl.GetState(m_Info)
            End If

            Dim parentForm = Me.FindForm()
            If (parentForm IsNot Nothing AndAlso TypeOf (parentForm) Is GalvatorForm) Then
                CType(parentForm, GalvatorForm).HidePopupMask()
            End If

            DoClosePopup(closeMode)

            ' remove the popup container from the Parent controls
            Me.Parent.Controls.Remove(m_PopupContainer)
            ' Both controls are disposed and cleared so the next ShowPopup builds new ones.
            m_PopupControl.Dispose()
            m_PopupControl = Nothing
            m_PopupContainer.Dispose()
            m_PopupContainer = Nothing
        Finally
            m_DoingClosePopup = False
        End Try
    End Sub
End Class
