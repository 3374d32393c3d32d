' Serves tree list captions in one language: six ids for the expand and collapse menu items,
' column drag text and auto-filter are looked up in a StringServer created in the constructor.
' Every other id is left to the base tree list localizer.
Imports DevExpress.XtraTreeList.Localization
Imports Galvator.DT.Core

Public Class DXTreeListLocalizer
    Inherits TreeListLocalizer

    Private m_StringServer As StringServer

    Public Sub New(ByVal p_Language As Language)

        m_StringServer = New StringServer(LocalizedStringCategory.Forms, "TreeListLocalizer", p_Language)

    End Sub

    Public ReadOnly Property PalLanguage As Language
        Get
            Return (m_StringServer.Language)
        End Get
    End Property

    Public Overrides Function GetLocalizedString(ByVal id As TreeListStringId) As String

        Select Case id

            Case TreeListStringId.PopupMenuExpandAll, _
                TreeListStringId.PopupMenuCollapseAll, _
                TreeListStringId.TreeListDragColumnText, _
                TreeListStringId.AutoFilterWindowText, _
                TreeListStringId.AutoFilterBlankComboboxItem, _
                TreeListStringId.AutoFilterNonBlankComboboxItem

                ' The enum member name, e.g. "AutoFilterBlankComboboxItem", is the key looked up
                ' by ResourceString.
                Return (m_StringServer.ResourceString(id.ToString))

            Case Else
                ' Ids not listed above keep the base class's text.
                Return (MyBase.GetLocalizedString(id))

        End Select

    End Function

End Class
