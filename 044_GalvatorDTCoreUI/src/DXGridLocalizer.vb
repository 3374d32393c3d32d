' Serves grid captions in one language: three ids are looked up in a StringServer created in the
' constructor, and all other ids fall back to the base localizer's text.
Imports DevExpress.XtraGrid.Localization
Imports Galvator.DT.Core

Public Class DXGridLocalizer
    Inherits GridLocalizer

    Private m_StringServer As StringServer

    Public Sub New(ByVal p_Language As Language)

        m_StringServer = New StringServer(LocalizedStringCategory.Forms, "GridLocalizer", p_Language)

    End Sub

    Public ReadOnly Property PalLanguage As Language
        Get
            Return (m_StringServer.Language)
        End Get
    End Property

    Public Overrides Function GetLocalizedString(ByVal id As GridStringId) As String

        Select Case id
            Case GridStringId.GridGroupPanelText, _
                GridStringId.MenuColumnBestFit, _
                GridStringId.GridNewRowText

                ' The enum member name, e.g. "GridNewRowText", is the key passed to
                ' ResourceString.
                Return (m_StringServer.ResourceString(id.ToString))

            Case Else
                Return (MyBase.GetLocalizedString(id))

        End Select

    End Function

End Class
