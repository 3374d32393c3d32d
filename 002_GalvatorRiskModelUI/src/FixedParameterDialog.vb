Imports Galvator.Risk.Main
Imports Galvator.DT.CoreUI
Imports Galvator.DT.Core
Imports Galvator.DT.Core.FitLib
Imports Galvator.DT.XLUtil
Imports Galvator.Risk.ResultsUI
Imports Galvator.Risk.MainUI
Imports Galvator.DT.Native.FFX

Partial Friend Class FixedParameterDialog
  Inherits GalvatorDialog

  ' This class manages the Fixed Parameter Dialog. Users can use this dialog to specify
  ' parameters to keep fixed during fitting.

  Private m_Context As Main.RiskContext
  ''' <summary>
  ''' One entry per listed parameter, in row order.
  ''' </summary>
  Private m_ControlList As List(Of FixedParamControlSet)
  Private m_PreventEvents As Boolean = False
  Private m_TLPanelRowHeight As Single

  ''' <summary>
  ''' One row of the dialog: the parameter, its checkbox and its value box.
  ''' </summary>
  Private Class FixedParamControlSet
    Public Property Info As FixedParameterInfo
    Public Property DXCheckParameter As DevExpress.XtraEditors.CheckEdit 'Checkbox which is labeled with parameter name
    Public Property PalTextEditValue As PalTextEdit
  End Class

  Public Shared Function Display(ByVal p_Context As Main.RiskContext, ByVal p_ParentForm As Form,
                                 ByVal p_FixedParameters As Double(), ByVal p_DiscreteMode As Boolean) As Boolean
    Using dialog As New FixedParameterDialog(p_Context)
      Return dialog.DisplayDialog(p_ParentForm, p_FixedParameters, p_DiscreteMode)
    End Using
  End Function

  Private Sub New(ByVal p_Context As Main.RiskContext)
    MyBase.New(p_Context)
    m_Context = p_Context
    InitializeComponent()
    Localizer.SetWindowCaption()
    Localizer.SetControlText(DXGroupParameters)

    ' The designer's row height (26) is read before the dummy controls are cleared. Every
    ' generated row reuses it.
    Me.m_TLPanelRowHeight = Me.TLPanelParameters.RowStyles.Item(0).Height
    ' Remove dummy row and column created by designer.
    Me.TLPanelParameters.Controls.Clear()
  End Sub

  Private Function DisplayDialog(p_ParentForm As Form, p_FixedParameters As Double(),
                                 ByVal p_DiscreteMode As Boolean) As Boolean
    'Method will not return until the window is closed

    ' populate the control list
    CreateDynamicControls(p_DiscreteMode)
    ' set initial values and UI states
    WriteValuesToDialog(p_FixedParameters)

    ' On cancel, the caller's array is left as passed in.
    If m_Context.DisplayModalDialog(Me, p_ParentForm) <> DialogResult.OK Then
      Return False
    End If

    ReadValuesFromDialog(p_FixedParameters)
    Return True
  End Function

  Private Sub CreateDynamicControls(ByVal p_DiscreteMode As Boolean)
    ' Initializes m_ControlList and fills additional rows with the appropriate controls
    m_ControlList = New List(Of FixedParamControlSet)

    ' Walks every FixedFitParameter value 0 to 7 and keeps only those whose distribution matches
    ' p_DiscreteMode. Array entries for the other mode are never read or written.
    For fp = 0 To 7
      Dim info As New FixedParameterInfo(CType(fp, FixedFitParameter))

      If PDFDistIsDiscrete(info.DistType) <> p_DiscreteMode Then
        Continue For
      End If

      Dim controlSet As New FixedParamControlSet
      ' This is the count before the Add below, so it equals this set's position in m_ControlList.
      ' ItemCheckedChanged relies on the Tag matching that index.
      Dim i As Int32 = m_ControlList.Count ' Index for the control set
      With controlSet
        .Info = info

        ' Create the DXCheck box for the parameter
        .DXCheckParameter = New DevExpress.XtraEditors.CheckEdit
        .DXCheckParameter.Properties.AutoWidth = True
        .DXCheckParameter.Text = FixedParameterDescription(.Info.FixedParameter)
        .DXCheckParameter.Dock = DockStyle.Top
        .DXCheckParameter.Tag = i ' Record index of the controlset
        AddHandler .DXCheckParameter.CheckedChanged, AddressOf ItemCheckedChanged

        ' Create the PalTextEdit box to hold the text
        .PalTextEditValue = New PalTextEdit
        .PalTextEditValue.Dock = DockStyle.Top
        .PalTextEditValue.Tag = i

        Dim RangeMin As DomainLimit
        Dim RangeMax As DomainLimit
        PDFGetArgDomain(.Info.DistType, .Info.ArgIndex, RangeMin, RangeMax)

        If PDFGetArgIsInteger(.Info.DistType, .Info.ArgIndex) Then
          ' Infinite bounds become the Int32 extremes, because CInt of an infinite Double would
          ' throw OverflowException.
          Dim minInt32 As Int32 = If(DoubleUtil.IsFinite(RangeMin.Value), CInt(RangeMin.Value), Int32.MinValue)
          Dim maxInt32 As Int32 = If(DoubleUtil.IsFinite(RangeMax.Value), CInt(RangeMax.Value), Int32.MaxValue)

          .PalTextEditValue.Manager.ConfigureIntegerField(m_Context, "Value", minInt32, maxInt32)
        Else
          ' The field takes exclusivity flags, so each Inclusive value is negated.
          .PalTextEditValue.Manager.ConfigureDoubleField(m_Context, "Value", TextManagerPercentSupport.DisallowPercent,
                                                         RangeMin.Value, RangeMax.Value, Not RangeMin.Inclusive, Not RangeMax.Inclusive)
        End If

      End With
      m_ControlList.Add(controlSet)
    Next


    ' Adjust the table layout based on nControls
    Me.TLPanelParameters.RowCount = m_ControlList.Count
    Me.TLPanelParameters.RowStyles.Clear()

    For i=0 To m_ControlList.Count-1
      Me.TLPanelParameters.RowStyles.Add(New RowStyle(SizeType.Absolute, Me.m_TLPanelRowHeight))

      With m_ControlList(i)
        Me.TLPanelParameters.Controls.Add(.DXCheckParameter, 0, i)
        Me.TLPanelParameters.Controls.Add(.PalTextEditValue, 1, i)
        WinFormUtil.ScaleControlsForHighDPI(.DXCheckParameter, Me.DPIScaleFactor)
        WinFormUtil.ScaleControlsForHighDPI(.PalTextEditValue, Me.DPIScaleFactor)
      End With
    Next


    ' Grows the form by however much the panel wants beyond its current height. For example, a
    ' preferred height of 187 against 135 adds 52.
    Dim hDelta As Int32 = Me.DXPanelMain.PreferredSize.Height - Me.DXPanelMain.Height
    Me.Height += hDelta

  End Sub

  Private Sub WriteValuesToDialog(ByVal p_FixedParameters As Double())
    ' Take the specified p_FixedParameters array and push its values into the dialog
    ' controls.
    ' The p_FixedParameters values are in internal units.
    m_PreventEvents = True ' Avoid cascading ItemCheckedChanged events

    For Each controlset In m_ControlList
      Dim parameter As FixedFitParameter = controlset.Info.FixedParameter

      ' The caller's array is indexed by the FixedFitParameter value, so it needs at least 8
      ' entries. NaN means the parameter is not fixed.
      Dim parameterValue_Internal As Double = p_FixedParameters(CInt(parameter))
      If Double.IsNaN(parameterValue_Internal) Then
        ' Not fixed
        controlset.DXCheckParameter.Checked = False
        controlset.PalTextEditValue.Text = ""
      Else
        ' Fixed
        controlset.DXCheckParameter.Checked = True
        controlset.PalTextEditValue.Manager.WriteDoubleToControl(parameterValue_Internal)
      End If

    Next

    m_PreventEvents = False ' Allow ItemCheckedChanged events

    UpdateDialog()
  End Sub

  ''' <summary>
  ''' Overwrites the caller's array in place, but only for the listed parameters. An unchecked row
  ''' stores NaN, and its text is ignored.
  ''' </summary>
  Private Sub ReadValuesFromDialog(ByVal p_FixedParameters As Double())
    For Each controlset In m_ControlList
      Dim parameter As FixedFitParameter = controlset.Info.FixedParameter
      If controlset.DXCheckParameter.Checked Then
        p_FixedParameters(CInt(parameter)) = controlset.PalTextEditValue.Manager.ReadDoubleFromControl()
      Else
        ' Not fixed
        p_FixedParameters(CInt(parameter)) = Double.NaN
      End If
    Next
  End Sub


  Public Sub UpdateDialog()
    ' Called whenever the checkbox changes state and whenever the dialog validates
    ' (to ensure nothing changes while the edit control has the focus)

    m_PreventEvents = True

    For Each controlset In m_ControlList
      'Enable or disable textboxes based on associated checkbox
      controlset.PalTextEditValue.Enabled = controlset.DXCheckParameter.Checked
    Next

    m_PreventEvents = False
  End Sub

  Public Function ValidateDialog() As Boolean
    For Each controlset In m_ControlList
      ' Only checked rows are validated, matching what ReadValuesFromDialog reads.
      If controlset.DXCheckParameter.Checked AndAlso
       Not controlset.PalTextEditValue.Manager.ValidateInteractive("",) Then
        Return False
      End If
    Next
    Return True
  End Function

  Protected Overrides Sub OnHelpClick(sender As Object, e As EventArgs)
    MyBase.OnHelpClick(sender, e)
    m_Context.DisplayHelp(HelpContext.FitExpClassic_Parameters)
  End Sub

  Protected Overrides Sub OnOKClick(ByVal sender As Object, ByVal e As EventArgs)
    MyBase.OnOKClick(sender, e)
    ' DialogResult.None keeps the modal dialog open when a value fails validation.
    DialogResult = If(ValidateDialog(), DialogResult.OK, DialogResult.None)
  End Sub

  Public Sub ItemCheckedChanged(sender As Object, e As EventArgs)
    If m_PreventEvents Then
      Return
    End If

    ' Enable or disable the corresponding textbox
    UpdateDialog()
    Dim i As Int32 = CInt(CType(sender, DevExpress.XtraEditors.CheckEdit).Tag)
    Me.ActiveControl = m_ControlList(i).PalTextEditValue
  End Sub

  Private ReadOnly Property FixedParameterDescription(p_FixedParameter As Galvator.Risk.Main.FixedFitParameter) As String
    Get
      ' The localization key is the enum member's name.
      Return Me.Localizer.ControlText(p_FixedParameter.ToString())
    End Get
  End Property

End Class
