' Implements an options dialog for a distribution artist, where the user picks a curve format, a
' name, a minimum and maximum entered either as numbers or as dates, and a point count.
' UpdateDialogState sets up the minimum and maximum editors for the chosen mode, and
' GetDialogState copies the edited values back into a DistributionArtistDialogConfiguration.
' Ticking or clearing the date checkbox raises ChangeDateFormat. Pressing OK runs ValidateDialog
' and then raises HandleDialogOK, whose handlers can still stop the dialog from closing. The
' shared m_PreventEvents flag silences the checkbox event while the editors are being set up.
Imports DevExpress.XtraEditors
Imports Galvator.DT.Core
Imports Galvator.DT.CoreUI
Imports PDCXtra = DevExpress.XtraEditors
Imports Galvator.Risk.Main
Imports Galvator.DT.ParseExcelFormula
Imports Galvator.DT.Native
Imports Galvator.Risk.MainUI

Public Class DistributionArtistOptionsDialog
    Inherits GalvatorDialog
    Implements IDistributionArtistOptionsDialog

    ''' <summary>
    ''' This constructor only builds the designer controls; _Context is never assigned, so Context
    ''' returns Nothing.
    ''' </summary>
    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub


    Sub New(ByVal p_Context As RiskContext)
        ' The same context goes to the base dialog and is stored in _Context, which Context
        ' returns to the property, help and validation code.
        MyBase.New(p_Context)
        Dim Context As RiskContext = p_Context
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        _Context = Context
        ' The format list configured below offers just five ArtistCurveFormat values, each
        ' labelled through EnumText with this context.
        Me.Text = Localizer.WindowCaption()
        Me.SizeGripStyle = Windows.Forms.SizeGripStyle.Hide

        ' Distribution format
        PalEnumDistributionFormat.ConfigureEnumItems(Function(p_Value As Integer) EnumText.ArtistCurveFormat(Context, CType(p_Value, ArtistCurveFormat), False), New Integer() {CType(ArtistCurveFormat.General, Integer), CType(ArtistCurveFormat.Histogram, Integer), CType(ArtistCurveFormat.Cumul, Integer), CType(ArtistCurveFormat.Discrete, Integer), CType(ArtistCurveFormat.CumulD, Integer)})

        ' Localized control text
        Localizer.SetControlText(PalTLPCheckDateFormatting)
        Localizer.SetControlText(PalTLPLabelDistributionFormat)
        Localizer.SetControlText(PalTLPLabelDistributionName)
        Localizer.SetControlText(PalTLPLabelMaximum)
        Localizer.SetControlText(PalTLPLabelMinimum)
        Localizer.SetControlText(PalTLPLabelNumberOfPoints)
    End Sub

    ' <summary>
    ' Update all the dialogs state from the config
    ' </summary>
    Public Sub UpdateDialogState(ByVal settings As DistributionArtistDialogConfiguration) Implements IDistributionArtistOptionsDialog.UpdateDialogState
        ' While this flag is True, CheckedChanged on the date checkbox returns early and
        ' ChangeDateFormat is not raised.
        m_PreventEvents = True


        ' DateMode is the only setting read here; it decides whether the minimum and maximum
        ' editors parse dates or doubles.
        If (settings.DateMode = True) Then
            PalTextMinimum.Manager().ConfigureDateField(Context, PalTLPLabelMinimum)
            ' The maximum field is handed the minimum field's manager, linking the two editors for
            ' validation.
            PalTextMaximum.Manager().ConfigureDateField(Context, PalTLPLabelMaximum, PalTextMinimum.Manager, True)
        Else
            PalTextMinimum.Manager().ConfigureDoubleField(Context, PalTLPLabelMinimum)
            ' In number mode, percent input is refused for the maximum.
            PalTextMaximum.Manager().ConfigureDoubleField(Context, PalTLPLabelMaximum, TextManagerPercentSupport.DisallowPercent, PalTextMinimum.Manager, Nothing, True)
        End If
        ' The point count is an integer limited to 1 through 100 in either mode.
        PalTextNumberOfPoints.Manager().ConfigureIntegerField(Context, PalTLPLabelNumberOfPoints, 1, 100)

        m_PreventEvents = False

    End Sub


    Public Sub GetDialogState(ByVal settings As DistributionArtistDialogConfiguration) Implements IDistributionArtistOptionsDialog.GetDialogState
        With settings
            ' An empty name editor yields Nothing rather than an empty string.
            .DistributionName = If(PalTextDistributionName.EditValue IsNot Nothing, PalTextDistributionName.EditValue.ToString(), Nothing)
            .DateMode = DirectCast(PalTLPCheckDateFormatting.EditValue, Boolean)
            .DistributionFormat = CType(PalEnumDistributionFormat.SelectedEnum, ArtistCurveFormat)
            ' In date mode both bounds are stored as OLE Automation doubles via ToOADate, so
            ' Minimum and Maximum are doubles in both modes.
            If (.DateMode) Then
                .Minimum = PalTextMinimum.Manager.ReadDateFromControl().Value.ToOADate()
                .Maximum = PalTextMaximum.Manager.ReadDateFromControl().Value.ToOADate()
            Else
                .Minimum = PalTextMinimum.Manager.ReadDoubleFromControl()
                .Maximum = PalTextMaximum.Manager.ReadDoubleFromControl()
            End If
            .NumberOfPoints = PalTextNumberOfPoints.Manager().ReadIntegerFromControl(Integer.MinValue)

        End With
    End Sub

    ' Event to inform the view that the distribution must be updated (ok got pressed and everthing validated)
    Public Event HandleDialogOK(ByRef p_Valid As Boolean) Implements IDistributionArtistOptionsDialog.HandleDialogOK

    Public Event ChangeDateFormat(ByVal p_Value As Boolean) Implements IDistributionArtistOptionsDialog.ChangeDateFormat

    Dim _Context As RiskContext
    Public ReadOnly Property Context() As RiskContext Implements IDistributionArtistOptionsDialog.Context
        Get
            Return _Context
        End Get
    End Property

    ' Attribute properties

    ' Distribution name
    Public Property DistributionName() As String Implements IDistributionArtistOptionsDialog.DistributionName
        Get
            Return PalTextDistributionName.Text
        End Get
        Set(ByVal value As String)
            PalTextDistributionName.Text = value
        End Set
    End Property

    ' Format: Probability Density function etc
    Public Property DistributionFormat() As ArtistCurveFormat Implements IDistributionArtistOptionsDialog.DistributionFormat
        Get
            Return CType(PalEnumDistributionFormat.SelectedEnum, ArtistCurveFormat)
        End Get
        Set(ByVal value As ArtistCurveFormat)
            PalEnumDistributionFormat.SelectedEnum = CType(value, Integer)
        End Set
    End Property

    ' Date Format / Number 
    Public Property DateFormatting() As Boolean Implements IDistributionArtistOptionsDialog.DateFormatting
        Get
            Return DirectCast(PalTLPCheckDateFormatting.EditValue, Boolean)
        End Get
        Set(ByVal value As Boolean)
            PalTLPCheckDateFormatting.EditValue = value
        End Set
    End Property

    ' Minimum
    Public Property Minimum() As String Implements IDistributionArtistOptionsDialog.Minimum
        Get
            ' Returns the raw editor value cast to String, without the date or number parsing that
            ' GetDialogState applies.
            Return CType(PalTextMinimum.EditValue, String)
        End Get
        Set(ByVal value As String)
            PalTextMinimum.EditValue = value
        End Set
    End Property

    ' Maximum
    Public Property Maximum() As String Implements IDistributionArtistOptionsDialog.Maximum
        Get
            Return CType(PalTextMaximum.EditValue, String)
        End Get
        Set(ByVal value As String)
            PalTextMaximum.EditValue = value
        End Set
    End Property

    ' Number of points
    Public Property NumberOfPoints() As Single Implements IDistributionArtistOptionsDialog.NumberOfPoints
        Get
            Return CType(PalTextNumberOfPoints.EditValue, Integer)
        End Get
        Set(ByVal value As Single)
            PalTextNumberOfPoints.EditValue = value
        End Set
    End Property

    ' Hook OK click for validation - raise the HandleOK event
    Protected Overrides Sub OnOKClick(ByVal sender As Object, ByVal e As EventArgs)
        ' The base OK handling runs first; validation and the OK event follow.
        MyBase.OnOKClick(sender, e)

        Dim isValid As Boolean
        isValid = ValidateDialog()

        ' Set DialogResult only if valid - otherwise dialog will close automatically!
        If (isValid = True) Then
            ' isValid is passed ByRef, so a handler can set it to False; DialogResult then becomes
            ' None and the dialog stays open.
            RaiseEvent HandleDialogOK(isValid)
            DialogResult = If(isValid, System.Windows.Forms.DialogResult.OK, System.Windows.Forms.DialogResult.None)
        End If
    End Sub

    ' Display context help for this dialog
    Protected Overrides Sub OnHelpClick(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Opens the help topic for this dialog through the context.
        Context.DisplayHelp(HelpContext.DistributionArtistOptions)
    End Sub


    ''' <summary>
    ''' Guard flag set by UpdateDialogState and read by the checkbox handler.
    ''' </summary>
    Private m_PreventEvents As Boolean

    Private Sub PalTLPCheckDateFormatting_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PalTLPCheckDateFormatting.CheckedChanged
        If m_PreventEvents = True Then
            Return
        End If

        Dim check As PalTLPCheckEdit = DirectCast(sender, PalTLPCheckEdit)

        ' Sends the checkbox's new state to listeners, so the view can respond to a change of
        ' mode.
        RaiseEvent ChangeDateFormat(CBool(check.EditValue))
    End Sub

    ''' <summary>
    ''' Runs the minimum, maximum and point-count checks in that order and stops at the first
    ''' failure, so at most one interactive message is shown per OK press.
    ''' </summary>
    Private Function ValidateDialog() As Boolean
        ' Run validation on all validatable controls
        If (PalTextMinimum.Manager().ValidateInteractive(":ValidateMin") = False) Then Return False
        If (PalTextMaximum.Manager().ValidateInteractive(":ValidateMax") = False) Then Return False
        If (PalTextNumberOfPoints.Manager().ValidateInteractive(":ValidateNumberOfPoints") = False) Then Return False

        'Check if the two dates are equal, NMP 1000 days between Max and Min
        If CBool(PalTLPCheckDateFormatting.EditValue) Then
            ' Both bounds are read as OLE Automation doubles so that the gap between them can be
            ' measured numerically.
            Dim minDate As Double = PalTextMinimum.Manager.ReadOADateFromControl()
            Dim maxDate As Double = PalTextMaximum.Manager.ReadOADateFromControl()
            Dim NMP As Integer = 1000 'Nearest minimum positive

            ' The bounds count as equal when stepping back from minDate by a thousandth of the gap
            ' leaves its string form unchanged. For example, min = max = 45000 gives a step of 0,
            ' so both strings match and the dialog reports an error. With max = 45001, the step is
            ' 0.001, so 44999.999 differs from 45000 and validation passes.
            If CStr(minDate).CompareTo(CStr(minDate - ((maxDate - minDate) / NMP))) = 0 Then '=0 means equal, -1 means smaller - cannot be bigger because it was validated in the Manager
                Dim s As StringServer = Context.CreateStringServer(LocalizedStringCategory.ValidateDate, "ValidateDate")
                ' Ampersands are removed from the label captions before they go into the message,
                ' because WinForms uses them as mnemonic markers.
                Context.DisplayFormMessage(Me, s.ResourceString("ShouldBeGreaterThanField_WithValidationNames", PalTLPLabelMaximum.Text.Replace("&", ""), PalTLPLabelMinimum.Text.Replace("&", "")))
                Return False
            End If
        End If

        ' Reaching this point means every field check passed; in number mode, no check compares
        ' the two values beyond what the managers do.
        Return True
    End Function


End Class
