' Shows a readable description of a number-format string and opens NumFormatDialog when clicked or
' when space is pressed, instead of showing a list. The FormattingString setter trims and stores
' the string, then UpdateText parses it into a style and a precision and builds the text: fixed
' English when no Graph has been given, and strings from Graph.GetString once SetGraphContext has
' supplied one. The text is rebuilt only in that setter and after the dialog returns True. So
' SetGraphContext and CurrentExcelCellHasExcelNumberFormat must be set before FormattingString to
' affect the first text shown.
Imports System.ComponentModel

Namespace Dialog
Friend Class NumFormatCombo
    Inherits System.Windows.Forms.ComboBox

#Region " Construction & Initialization "
    'Construction & Initialization

    Private Sub InitializeComponent()
        Me.SuspendLayout()
        Me.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ResumeLayout(False)
    End Sub
    Public Sub New()
        MyBase.New()

        If LicenseManager.UsageMode <> LicenseUsageMode.Designtime And Not Me.DesignMode Then
            ' A one-pixel drop-down keeps the list from showing, so a click leads to the dialog.
            Me.DropDownHeight = 1
        End If
    End Sub

    Public Sub SetGraphContext(ByVal p_Graph As Graph)
        Me.m_Graph = p_Graph
    End Sub

#End Region

#Region " Initialization variables "
    Private m_FormattingString As String
    Private m_CurrencyFormatAllowed As Boolean
    Private m_OnlyUseCurrencyWhenCompatibleWithExcelNumberFormatAllowed As Boolean
    Private m_CurrentExcelCellHasExcelNumberFormat As Boolean
    Private m_Graph As Graph
#End Region

    Public Property FormattingString() As String
        Get
            Return m_FormattingString
        End Get
        Set(ByVal value As String)
            ' VB's Trim returns an empty string for Nothing, so the stored value is never Nothing
            ' after this setter.
            Me.m_FormattingString = Trim(value)
            Me.UpdateText()
        End Set
    End Property

    Public Property OnlyUseCurrencyWhenCompatibleWithExcelNumberFormatAllowed() As Boolean
        Get
            Return m_OnlyUseCurrencyWhenCompatibleWithExcelNumberFormatAllowed
        End Get
        Set(ByVal value As Boolean)
            Me.m_OnlyUseCurrencyWhenCompatibleWithExcelNumberFormatAllowed = value
        End Set
    End Property

    Public Property CurrentExcelCellHasExcelNumberFormat() As Boolean
        Get
            Return m_CurrentExcelCellHasExcelNumberFormat
        End Get
        Set(ByVal value As Boolean)
            Me.m_CurrentExcelCellHasExcelNumberFormat = value
        End Set
    End Property

    Public Property CurrencyFormatAllowed() As Boolean
        Get
            Return m_CurrencyFormatAllowed
        End Get
        Set(ByVal value As Boolean)
            Me.m_CurrencyFormatAllowed = value
        End Set
    End Property

#Region " Private Helper Methods "
    ' Private Helper Methods

    Private Sub UpdateText()
        Dim theFormatting As NumberFormatStyle
        Dim thePrecision As Integer
        NumberFormat.ParseNumberFormat(Me.m_FormattingString, theFormatting, thePrecision)

        Dim DisplayText As String

        If m_Graph Is Nothing Then
            Select Case theFormatting
                Case NumberFormatStyle.General : DisplayText = "General"
                ' Fixed with precision 2 shows "Fixed (2 Decimal Places)".
                Case NumberFormatStyle.Fixed : DisplayText = "Fixed (" & CStr(thePrecision) & " Decimal Places)"
                Case NumberFormatStyle.CurrencyWhenApplicable : DisplayText = "Currency (" & CStr(thePrecision) & " Decimal Places)"
                ' Without a graph both currency styles show the same text, and the Excel-format
                ' flag is ignored.
                Case NumberFormatStyle.CurrencyAlways : DisplayText = "Currency (" & CStr(thePrecision) & " Decimal Places)"
                Case Else : DisplayText = "?"
            End Select
        Else
            Select Case theFormatting
                Case NumberFormatStyle.General : DisplayText = m_Graph.GetString("NumFormatCombo_DisplayText_General")
                Case NumberFormatStyle.Fixed : DisplayText = m_Graph.GetString("NumFormatCombo_DisplayText_Fixed", thePrecision)
                Case NumberFormatStyle.CurrencyWhenApplicable
                    ' CurrencyWhenApplicable is described as currency only when the current cell
                    ' has an Excel number format, and as fixed otherwise.
                    If m_CurrentExcelCellHasExcelNumberFormat = True Then
                        DisplayText = m_Graph.GetString("NumFormatCombo_DisplayText_Currency", thePrecision)
                    Else
                        DisplayText = m_Graph.GetString("NumFormatCombo_DisplayText_Fixed", thePrecision)
                    End If
                Case NumberFormatStyle.CurrencyAlways : DisplayText = m_Graph.GetString("NumFormatCombo_DisplayText_Currency", thePrecision)
                Case Else : DisplayText = "?"
            End Select
        End If


        Me.Text = DisplayText
    End Sub

    Protected Overrides Sub OnClick(ByVal e As EventArgs)
        Dim NFDialog As New NumFormatDialog()

        Me.DroppedDown = False

        ' Refresh paints the highlight at once, so it shows as active while the modal dialog is
        ' open; Window is restored afterwards.
        Me.BackColor = SystemColors.Highlight
        Me.Refresh()

        ' The text is rebuilt from m_FormattingString only when DisplayDialog returns True; the
        ' currency flags set through the properties are passed to the dialog here.
        If NFDialog.DisplayDialog(m_Graph, m_CurrencyFormatAllowed, m_OnlyUseCurrencyWhenCompatibleWithExcelNumberFormatAllowed, m_FormattingString) Then
            Me.UpdateText()
        End If
        Me.BackColor = SystemColors.Window

    End Sub

    Private Sub ColorCombo_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
        If e.KeyChar = " " Then
            ' Space behaves like a mouse click and opens the dialog.
            Me.OnClick(e)
        End If
    End Sub
#End Region

End Class
End Namespace
