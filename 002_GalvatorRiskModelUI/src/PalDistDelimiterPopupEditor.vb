Imports DevExpress.XtraEditors
Imports DevExpress.XtraBars
Imports DevExpress.XtraEditors.Controls
Imports Galvator.Risk.Main
Imports Galvator.DT.CoreUI
Imports System.ComponentModel

''' <summary>
''' Drop-down editor whose popup (PalDistDelimiterPopupControl) sets the delimiter percentiles and the number
''' of delimited curves; it works as PalDistLegendStatisticsPopupEditor does.
''' </summary>
<ToolboxItem(True)>
Public Class PalDistDelimiterPopupEditor
    Inherits PopupContainerEdit

    Private m_Context As RiskContext
    Private m_BarManager As BarManager
    Private m_Info As PalDistDelimiterPopupInfo
    Private m_PopupContainer As PopupContainerControl
    Private m_PopupControl As PalDistDelimiterPopupControl

    Public Sub Initialize(p_Context As RiskContext, p_BarManager As BarManager)
        m_Context = p_Context
        m_BarManager = p_BarManager
        m_Info = New PalDistDelimiterPopupInfo()
    End Sub

    Public ReadOnly Property PopupInfo As PalDistDelimiterPopupInfo
        Get
            Return m_Info
        End Get
    End Property

    ' Shows the two percentiles, as "5% - 95%".
    Private Sub PalDistDelimiterPopupEditor_QueryDisplayText(sender As Object, e As QueryDisplayTextEventArgs) Handles Me.QueryDisplayText
        e.DisplayText = If(m_Info Is Nothing, "Uninitialized", Format(m_Info.LeftPercentile, "0.##%") & " - " & Format(m_Info.RightPercentile, "0.##%"))
    End Sub

    Public Overrides Sub ShowPopup()
        If m_Info Is Nothing Then Return
        m_PopupControl = New PalDistDelimiterPopupControl(m_Context)
        WinFormUtil.RemoveIconsFromTextEditContextMenu(m_PopupControl, m_BarManager)
        m_PopupContainer = New PopupContainerControl()
        m_PopupContainer.Controls.Add(m_PopupControl)
        Me.Parent.Controls.Add(m_PopupContainer)
        Me.Properties.PopupControl = m_PopupContainer
        Me.Properties.PopupSizeable = False
        Me.Properties.ShowPopupCloseButton = False
        Me.Properties.ShowPopupShadow = True
        Me.Properties.PopupFormSize = New System.Drawing.Size(m_PopupControl.Width, m_PopupControl.Height)
        Me.Properties.PopupFormMinSize = Me.Properties.PopupFormSize
        m_PopupControl.SetState(m_Info)
        Dim parentForm = TryCast(Me.FindForm(), GalvatorForm)
        If parentForm IsNot Nothing Then parentForm.DisplayPopupMask(Sub()
                                                                      End Sub)
        DoShowPopup()
    End Sub

    Protected Overrides Sub ClosePopup(closeMode As PopupCloseMode)
        Static m_DoingClosePopup As Boolean = False
        If m_DoingClosePopup Then Return
        m_DoingClosePopup = True
        Try
            If Not Me.IsPopupOpen Then Return
            If closeMode <> PopupCloseMode.Cancel Then
                If Not m_PopupControl.ValidatePopup() Then Return
                m_PopupControl.GetState(m_Info)
            End If
            Dim parentForm = TryCast(Me.FindForm(), GalvatorForm)
            If parentForm IsNot Nothing Then parentForm.HidePopupMask()
            DoClosePopup(closeMode)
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
