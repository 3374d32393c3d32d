' Wraps a DevExpress combo box (DXComboMain) and a select button (DXButtonSelect) in one user
' control that works with Excel display text. The constructor creates an ExcelDisplayTextManager
' tied to this control, and Manager() returns that same instance. Text, font, width, tooltips and
' selection pass straight through to the inner combo. Button clicks and combo text changes are
' raised again as this control's own events. Numbers are turned into display strings before they
' are added as list items.
Imports System.ComponentModel
Imports System.Windows.Forms
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraEditors.Controls
Imports Galvator.DT.CoreUI

Public Class ExcelComboEdit
    Inherits UserControl

    ''' <summary>
    ''' Starts True to match the combo's default enabled state; the setter changes the field and the
    ''' combo's Enabled flag together.
    ''' </summary>
    Private m_TextEditingAllowed As Boolean = True
    Private m_Manager As ExcelDisplayTextManager

    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Turning AutoComplete off keeps typed text from being completed or replaced by a matching
        ' list item.
        DXComboMain.Properties.AutoComplete = False

        ' One manager is created per control and lives as long as it, so every caller of Manager()
        ' shares its settings, including ExcelRangesSupported.
        m_Manager = New ExcelDisplayTextManager(Me)
        m_Manager.ExcelRangesSupported = True

        Galvator.DT.CoreUI.SVGImages.ApplySVGButtonImage(DXButtonSelect.ImageOptions, DT.CoreUI.SVGButtonImage.BINoteEdit, 16)
    End Sub


    Public Function Manager() As ExcelDisplayTextManager
        Return m_Manager
    End Function


    Public Property TextEditingAllowed As Boolean
        Get
            Return m_TextEditingAllowed
        End Get
        Set(p_value As Boolean)
            m_TextEditingAllowed = p_value

            ' Disabling the combo blocks list selection as well as typing, while DXButtonSelect
            ' stays usable.
            DXComboMain.Enabled = p_value
        End Set
    End Property

    Public Overrides Property Text As String
        Get
            Return DXComboMain.Text
        End Get
        Set(p_value As String)
            DXComboMain.Text = p_value
        End Set
    End Property

    Public Overrides Property Font() As Drawing.Font
        Get
            Return DXComboMain.Font
        End Get
        Set(ByVal value As Drawing.Font)
            DXComboMain.Font = value
        End Set
    End Property

    Public ReadOnly Property TextEditWidth As Integer
        Get
            Return DXComboMain.Width
        End Get
    End Property

    Public Property TextEditToolTip As String
        Get
            Return DXComboMain.ToolTip
        End Get
        Set(p_value As String)
            DXComboMain.ToolTip = p_value
        End Set
    End Property

    Public Property ButtonToolTip As String
        Get
            Return DXButtonSelect.ToolTip
        End Get
        Set(p_value As String)
            DXButtonSelect.ToolTip = p_value
        End Set
    End Property

    Public Property SelectedIndex As Integer
        Get
            Return DXComboMain.SelectedIndex
        End Get
        Set(p_value As Integer)
            DXComboMain.SelectedIndex = p_value
        End Set
    End Property


    Public Event Click(sender As Object, e As EventArgs)

    Private Sub DXButtonSelect_Click(sender As Object, e As EventArgs) Handles DXButtonSelect.Click
        ' Raised with Me as sender, so handlers see this control instead of the inner button.
        RaiseEvent Click(Me, e)
    End Sub

    Public Sub AddNumberToList(p_Value As Double, p_FormatAsPercent As Boolean, p_NumberOfDecimalDigits As Integer)
        ' Percent values are scaled before formatting, so the digit count applies to the percent
        ' figure: 0.125 with one digit becomes 12.5, then "12.5" plus the current culture's
        ' percent symbol.
        If p_FormatAsPercent Then
            p_Value *= 100
        End If

        ' The "F" format uses the current culture's decimal separator and rounds to
        ' p_NumberOfDecimalDigits places, so 3.14159 with 2 digits gives "3.14".
        Dim s As String = p_Value.ToString("F" + p_NumberOfDecimalDigits.ToString())
        If p_FormatAsPercent Then
            s += System.Globalization.CultureInfo.CurrentCulture.NumberFormat.PercentSymbol
        End If

        DXComboMain.Properties.Items.Add(CObj(s))
    End Sub

    Public Sub AddNumbersToList(p_Values() As Double, p_FormatAsPercent As Boolean, p_NumberOfDecimalDigits As Integer)
        ' LBound and UBound give the range of the array, so an empty array (UBound of -1) adds
        ' nothing.
        For i As Integer = LBound(p_Values) To UBound(p_Values)
            AddNumberToList(p_Values(i), p_FormatAsPercent, p_NumberOfDecimalDigits)
        Next
    End Sub

    Public Sub AddTextToList(ParamArray p_Items() As String)
        ' Items are appended after the existing ones, and duplicates are not checked for; call
        ' ClearList first to replace the list.
        DXComboMain.Properties.Items.AddRange(p_Items)
    End Sub

    Public Event TextChanged(sender As Object, e As EventArgs)
    Private Sub DXComboMain_TextChanged(sender As Object, e As EventArgs) Handles DXComboMain.TextChanged
        RaiseEvent TextChanged(Me, e)
    End Sub

    Public Sub ClearList()
        DXComboMain.Properties.Items.Clear()
    End Sub

End Class
