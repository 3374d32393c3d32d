''' <summary>
''' Popup dialog for choosing how numbers are shown: a three-item radio group (general, fixed,
''' currency), a checkbox that narrows currency to a conditional mode, and a decimal-places field
''' limited to 0–9. The Graph-taking constructor localizes the captions and sets up the integer
''' field, while the parameterless one only builds the controls. Callers set the properties, show
''' the dialog, call ValidatePopup, and then read NumFormatStyle or GetFormattingString back.
''' Changing the radio selection enables or disables the dependent controls.
''' </summary>
Friend Class NumFormatDialog

    Private m_Graph As Graph
    Private m_AllowCurrencyWhenApplicable As Boolean?

    Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    Public Sub New(ByVal p_Graph As Graph)
        Me.New()

        ' Captions and the integer field are set up only outside design mode; in design mode
        ' m_Graph stays Nothing.
        If Me.DesignMode = False Then
            m_Graph = p_Graph

            ' Item order 0, 1, 2 must match the index mapping in NumFormatStyle and in the
            ' SelectedIndexChanged handler.
            Dim RG As DevExpress.XtraEditors.RadioGroup = DXRadioGroupNumFormatStyle
            RG.Properties.Items(0).Description = m_Graph.GetString("NumFormatDialog_ControlCaption_OptionGeneral")
            RG.Properties.Items(1).Description = m_Graph.GetString("NumFormatDialog_ControlCaption_OptionFixed")
            RG.Properties.Items(2).Description = m_Graph.GetString("NumFormatDialog_ControlCaption_OptionCurrency")
            DXCheckOnlyWhenExcelCellHasCurrencyFormat.Text = m_Graph.GetString("NumFormatDialog_ControlCaption_CheckBoxOnlyWhenExcelCellHasCurrencyFormat")

            PalTLPLabelNumDecimalPlaces.Text = m_Graph.GetString("NumFormatDialog_ControlCaption_LabelNumDecimalPlaces")
            ' The label's Text is passed in here, so the caption must be assigned first. The
            ' bounds are 0 and 9 decimal places.
            PalTextDecimalPlaces.Manager().ConfigureIntegerField(p_Graph.WinFormsProductContext, PalTLPLabelNumDecimalPlaces.Text, 0, 9)

        End If
    End Sub

    Public Property NumFormatStyle As NumberFormatStyle
        Get
            ' With no item selected, none of the cases match, and the getter returns the enum's
            ' zero value.
            Select Case DXRadioGroupNumFormatStyle.SelectedIndex
                Case 0
                    Return NumberFormatStyle.General
                Case 1
                    Return NumberFormatStyle.Fixed
                Case 2
                    If DXCheckOnlyWhenExcelCellHasCurrencyFormat.Checked Then
                        Return NumberFormatStyle.CurrencyWhenApplicable
                    Else
                        Return NumberFormatStyle.CurrencyAlways
                    End If
            End Select
        End Get
        Set(value As NumberFormatStyle)
            Select Case value
                Case NumberFormatStyle.General
                    DXRadioGroupNumFormatStyle.SelectedIndex = 0
                Case NumberFormatStyle.Fixed
                    DXRadioGroupNumFormatStyle.SelectedIndex = 1
                ' Both currency styles share radio item 2, and the checkbox tells them apart. For
                ' example, CurrencyAlways selects item 2 and clears the checkbox.
                Case NumberFormatStyle.CurrencyWhenApplicable, NumberFormatStyle.CurrencyAlways
                    DXRadioGroupNumFormatStyle.SelectedIndex = 2
                    DXCheckOnlyWhenExcelCellHasCurrencyFormat.Checked = (value = NumberFormatStyle.CurrencyWhenApplicable)
                Case Else
                    ' Any style outside the four handled ones is rejected.
                    Throw New ArgumentOutOfRangeException("FormatStyle")
            End Select
        End Set
    End Property

    Public Property AllowCurrencyWhenApplicable As Boolean
        Get
            ' An explicitly assigned value wins. Until one is set, the answer falls back to
            ' whether the checkbox is visible.
            If m_AllowCurrencyWhenApplicable.HasValue Then
                Return m_AllowCurrencyWhenApplicable.Value
            End If
            Return DXCheckOnlyWhenExcelCellHasCurrencyFormat.Visible
        End Get
        Set(ByVal value As Boolean)
            m_AllowCurrencyWhenApplicable = value
            DXCheckOnlyWhenExcelCellHasCurrencyFormat.Visible = value
        End Set
    End Property

    Public Property NumDecimalPlaces As Integer
        Get
            Return PalTextDecimalPlaces.Manager().ReadIntegerFromControl(Integer.MinValue)
        End Get
        Set(value As Integer)
            PalTextDecimalPlaces.Manager().WriteIntegerToControl(value)
        End Set
    End Property

    Public Property CurrencyFormatAllowed As Boolean
        Get
            ' Disabling item 2 greys out the currency option but does not move an existing
            ' selection away from it.
            Return DXRadioGroupNumFormatStyle.Properties.Items(2).Enabled
        End Get
        Set(value As Boolean)
            DXRadioGroupNumFormatStyle.Properties.Items(2).Enabled = value
        End Set
    End Property

    Private Sub DXRadioGroupNumFormatStyle_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles DXRadioGroupNumFormatStyle.SelectedIndexChanged

        Dim RG As DT.CoreUI.PalRadioGroup = sender
        ' Decimal places apply only to fixed (1) and currency (2), and the checkbox applies only
        ' to currency.
        Dim Enabled As Boolean = (RG.SelectedIndex = 1) Or (RG.SelectedIndex = 2)
        PalTLPLabelNumDecimalPlaces.Enabled = Enabled
        PalTextDecimalPlaces.Enabled = Enabled

        DXCheckOnlyWhenExcelCellHasCurrencyFormat.Enabled = (RG.SelectedIndex = 2)

    End Sub

    Public Function ValidatePopup() As Boolean
        ' Only the decimal-places field is checked, and the result of the interactive check is
        ' returned unchanged.
        If PalTextDecimalPlaces.Manager().ValidateInteractive("", Nothing, Galvator.DT.CoreUI.TextManagerComparisonCriteria.None, Nothing, Nothing, False) Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Builds a format string from the current selection. For example, fixed with 2 places gives
    ''' "N2", currency-always with 3 gives "c3", and conditional currency gives "C3" when allowed
    ''' and otherwise falls back to "c3". Upper-case C marks the conditional mode, and lower-case c
    ''' marks the unconditional one.
    ''' </summary>
    Public Function GetFormattingString() As String
        Dim numFormatString As String = Nothing
        Select Case Me.NumFormatStyle
            Case NumberFormatStyle.General
                numFormatString = ""
            Case NumberFormatStyle.Fixed
                numFormatString = "N"
            Case NumberFormatStyle.CurrencyAlways
                numFormatString = "c"
            Case NumberFormatStyle.CurrencyWhenApplicable
                numFormatString = If(Me.AllowCurrencyWhenApplicable, "C", "c")
        End Select

        ' General is left as is, so only the three numeric styles get a decimal count appended.
        If numFormatString = "N" Or numFormatString = "C" Or numFormatString = "c" Then
            numFormatString = numFormatString & Me.PalTextDecimalPlaces.Manager().ReadIntegerFromControl(Integer.MinValue)
        End If
        Return numFormatString
    End Function

End Class
