Imports Galvator.DT.Core
Imports DevExpress.XtraEditors.Controls

''' <summary>
''' Editor texts: some come from common strings, some from the product's store, and the rest use the
''' suite's defaults.
''' </summary>
Public Class DXLocalizer
    Inherits Localizer

    Private m_StringServer As StringServer

    Public Sub New(ByVal p_Language As Language)

        m_StringServer = New StringServer(LocalizedStringCategory.Forms, "Localizer", p_Language)

    End Sub

    Public ReadOnly Property PalLanguage As Language
        Get
            Return (m_StringServer.Language)
        End Get
    End Property

    Public Overrides Function GetLocalizedString(ByVal p_StringId As StringId) As String

        Select Case p_StringId
            Case StringId.CheckedListBoxSelectAll
                ' The select-all and none captions for list and combo editors share one common
                ' string each, looked up in the string server's language.
                Return (Localization.CommonString(CommonString.All, m_StringServer.Language))

            Case StringId.CheckedListBoxNone
                Return (Localization.CommonString(CommonString.None, m_StringServer.Language))

            Case StringId.ComboBoxSelectAllItemsMessage
                Return (Localization.CommonString(CommonString.All, m_StringServer.Language))

            Case StringId.ComboBoxNoneCheckedItemsMessage
                Return (Localization.CommonString(CommonString.None, m_StringServer.Language))

            Case StringId.PopupMenuExportTo
                Return (Localization.CommonString(CommonString.Export, m_StringServer.Language))

            Case StringId.PopupMenuCopy
                Return (Localization.CommonString(CommonString.Copy, m_StringServer.Language))

            Case StringId.FF_ExceptionHandlingForm_Fix, _
                StringId.ProcessErrorRowsCaption, _
                StringId.ConfirmImportFromXlsCaption, _
                StringId.ConfirmImportFromTxtCaption, _
                StringId.ConfirmImportFromXmlCaption, _
                StringId.WarningImportDataFormatCaption

                ' The key is the enum member name, so renaming a listed member in the suite
                ' changes which entry is read.
                Return (m_StringServer.ResourceString(p_StringId.ToString))

            Case Else
                Return (MyBase.GetLocalizedString(p_StringId))

        End Select

    End Function

    'some of the datetime-related captions for the dateedit are localized using localizer
    'these translations are taken from the .restext resources provided by devexpress
    '(search for the the .restext files and you will find them)

    Private Sub CopyToMemoryDXStringResources(ByVal p_CultureInfoName As String, ByVal p_StartId As StringId, ByVal p_EndId As StringId)

        ' The active localizer and the thread's UI culture are both changed below, so they are
        ' saved here for the Finally block to restore.
        Dim v_DefaultLocalizer As Localizer = Localizer.Active
        Dim v_BackupCulture As Globalization.CultureInfo = System.Threading.Thread.CurrentThread.CurrentUICulture

        Try

            ' set current ui culture to eg German (Germany) as MyBase.GetLocalizedString changes translations according to the current ui culture
            Dim v_CreateCultureDE As New Globalization.CultureInfo(p_CultureInfoName)
            ' The default localizer picks texts by the current UI culture, so this must be set
            ' before it is created and queried.
            System.Threading.Thread.CurrentThread.CurrentUICulture = v_CreateCultureDE

            ' get an instance of the default localizer ...
            Dim v_TestLocalizer As Localizer = Localizer.CreateDefaultLocalizer()

            ' ... and set it as the active localizer to use the same mechanism as is used by the controls
            Localizer.Active = v_TestLocalizer

            Dim sb As New System.Text.StringBuilder()

            ' Ids are walked by numeric value. A value with no enum member gets its number as the
            ' key suffix, and a start after the end gives no rows.
            For i As StringId = p_StartId To p_EndId

                ' uses "Key<TAB>Value" pattern, this is compatible with Excel
                sb.Append(m_StringServer.ResourceKeyPrefix & "_" & i.ToString())
                sb.Append(ControlChars.Tab)
                sb.Append(v_TestLocalizer.GetLocalizedString(i))
                sb.Append(ControlChars.CrLf)

            Next

            Clipboard.SetText(sb.ToString())

            sb = Nothing

        Catch ex As Exception

            ' A failure leaves the exception message on the clipboard instead of propagating.
            Clipboard.SetText(ex.Message)

        Finally

            ' This runs even on failure, so the controls are never left with the test culture or
            ' localizer.
            System.Threading.Thread.CurrentThread.CurrentUICulture = v_BackupCulture

            Localizer.Active = v_DefaultLocalizer

        End Try

    End Sub

End Class
