' Binds validation and conversion rules to one text-entry field, which can be a DevExpress
' repository item, a user control, or no control at all when text is passed in explicitly. A
' Configure method chooses text, numeric, integer or date behaviour and optional bounds; a bound
' can be a fixed value or another DisplayTextManager whose current value acts as the limit.
' Validate and its interactive variants send the text through a blank check and then a
' type-specific checker, which sets a localized error message. The Read, Write and conversion
' methods translate between display text and Double, OA date serial, Date and Boolean values, and
' dates at or beyond the serials 61 and 2958465 are shown as localized infinity words. Every
' message comes from a StringServer built from ProductContext, so a Configure call must supply one
' before anything that can produce a message runs.
Option Strict On
Option Explicit On

Imports System.Globalization
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors.Mask
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports Galvator.DT.Core


''' <summary>
''' Three construction paths decide how the text is reached. Over a repository item, the text comes
''' from its owner editor. Over a user control, the control is used only for ParentForm and error
''' display. With the parameterless constructor, every Validate call needs explicit text.
''' AttachedMode reflects the first two cases.
''' </summary>
Public Class DisplayTextManager

#Region " Basic members and property procedures "

  ''' <summary>
  ''' Selects the checker in ValidatePassedText_CheckValue. Text accepts any non-blank text, Double
  ''' and Date run range checks, and Boolean requires True or False text. Any other value makes
  ''' validation throw.
  ''' </summary>
  Public Property BasicValueType As BasicValueType
  Public Property PercentSupport As TextManagerPercentSupport
  Public Property PermitBlankFieldsDuringValidation As Boolean
  Public Property RequireIntegers As Boolean
  ''' <summary>
  ''' NaN means there is no fixed lower bound, and ValidateNumeric then falls back to MinimumField.
  ''' Configure methods never store a NaN passed by the caller, so the NaN set by the reset stays in
  ''' place.
  ''' </summary>
  Public Property MinimumNumericValue As Double
  Public Property MinimumDate As Date?
  ''' <summary>
  ''' Another manager whose current text supplies a lower bound when no fixed bound is set. Its
  ''' BasicValueType must match this one's, Double or Date, or validation throws
  ''' InvalidOperationException.
  ''' </summary>
  Public Property MinimumField As DisplayTextManager
  ''' <summary>
  ''' When True, an entry equal to the lower bound is rejected; when False, only smaller entries
  ''' are. Validate changes it temporarily during comparison passes and restores it before
  ''' returning.
  ''' </summary>
  Public Property MinimumExcluded As Boolean
  Public Property MaximumNumericValue As Double
  Public Property MaximumDate As Date?
  Public Property MaximumField As DisplayTextManager
  Public Property MaximumExcluded As Boolean
  Public Property AllowPositiveInfinity As Boolean
  Public Property AllowNegativeInfinity As Boolean
  Public Property DefaultValidationName As String = ""
  Public Property ControlWithValidationName As System.Windows.Forms.Control
  ''' <summary>
  ''' Together with GreaterOfDisallowedNumericPair, names a pair of numbers that may not appear as
  ''' (lower field value, this value) or as (this value, upper field value). The check runs only
  ''' when both members are non-NaN and the bound comes from a field.
  ''' </summary>
  Public Property SmallerOfDisallowedNumericPair As Double
  Public Property GreaterOfDisallowedNumericPair As Double
  ''' <summary>
  ''' Date counterpart of the numeric pair, but matched by range rather than equality: the pair
  ''' checks in ValidateDate compare with &lt;= and &gt;=.
  ''' </summary>
  Public Property SmallerOfDisallowedDatePair As Date?
  Public Property GreaterOfDisallowedDatePair As Date?
  ''' <summary>
  ''' Set only by ValidateInteractive and left in place afterwards, so a direct Validate call sees
  ''' the value from the last interactive call. In ValidateNumeric it makes the minimum field text
  ''' be parsed directly and lifts the excluded-maximum check.
  ''' </summary>
  Private Property AbsoluteValueSelectedInWhatIf As Boolean

  ''' <summary>
  ''' Its events drive the date display and infinity mapping handlers below. It is Nothing in the
  ''' user-control and unattached modes, which makes DisplayedText throw.
  ''' </summary>
  Private WithEvents m_RepositoryItem As RepositoryItem

  Protected m_UserControl As System.Windows.Forms.UserControl
  ''' <summary>
  ''' The editor whose Text is read and written by DisplayedText. It starts as the repository item's
  ''' OwnerEdit and is replaced by the sender of each EditValueChanged event.
  ''' </summary>
  Protected m_BaseEdit As BaseEdit

  ''' <summary>
  ''' The same object as m_RepositoryItem when that is a text edit, kept typed so masks can be
  ''' applied and cleared; Nothing otherwise.
  ''' </summary>
  Private WithEvents m_RepositoryItemTextEdit As RepositoryItemTextEdit

  Protected m_ValidationName As String = Nothing

  ''' <summary>
  ''' Set on a bound field while this manager reads that field, so the field checks only its own
  ''' format and ignores its own bounds. Without it, two fields that bound each other would validate
  ''' each other endlessly. ValidateDate also uses it to force the absolute date floor and ceiling
  ''' checks.
  ''' </summary>
  Friend Property SkipMagnitudeComparisons As Boolean = False

#End Region

#Region " Constructors "

  ' This is the CoreUI constructor.
  Public Sub New()
    ' The base ResetBasicSettings sets BasicValueType to Text, but this line overrides it to
    ' Unknown. ValidatePassedText_CheckValue therefore throws until a Configure method runs.
    Me.InitializeSettings()
    Me.BasicValueType = BasicValueType.Unknown
  End Sub

  ''' <summary>
  ''' This constructor skips InitializeSettings. Until a Configure method calls ResetBasicSettings,
  ''' the numeric bounds and the disallowed pair hold 0 rather than NaN, and ProductContext is
  ''' Nothing.
  ''' </summary>
  Public Sub New(p_RepositoryItem As RepositoryItem)
    Me.m_RepositoryItem = p_RepositoryItem
    ' AttachedMode re-reads OwnerEdit each time it is asked. m_BaseEdit keeps the value captured
    ' here until an EditValueChanged event replaces it.
    Me.m_BaseEdit = p_RepositoryItem.OwnerEdit
    If TypeOf p_RepositoryItem Is RepositoryItemTextEdit Then
      Me.m_RepositoryItemTextEdit = CType(p_RepositoryItem, RepositoryItemTextEdit)
    End If
  End Sub

  Public Sub New(p_UserControl As System.Windows.Forms.UserControl)
    Me.New()
    Me.m_UserControl = p_UserControl
  End Sub

  ''' <summary>
  ''' Called from the parameterless constructor, and therefore also by the user-control constructor.
  ''' Overriding classes can add their own defaults.
  ''' </summary>
  Protected Overridable Sub InitializeSettings()
    Me.ResetBasicSettings()
  End Sub

#End Region

#Region " Configure methods "

  ''' <summary>
  ''' Returns every setting to its unconfigured state, so each Configure call starts fresh instead
  ''' of building on the previous configuration. NaN and Nothing mark unset bounds and pairs.
  ''' Clearing the mask removes any percent or date mask that an earlier Configure call applied.
  ''' </summary>
  Protected Sub ResetBasicSettings()
    Me.ProductContext = Nothing
    Me.DefaultValidationName = ""
    Me.ControlWithValidationName = Nothing
    Me.BasicValueType = BasicValueType.Text
    Me.PercentSupport = TextManagerPercentSupport.DisallowPercent
    Me.PermitBlankFieldsDuringValidation = False
    Me.RequireIntegers = False
    Me.MinimumNumericValue = Double.NaN
    Me.MinimumDate = Nothing
    Me.MinimumField = Nothing
    Me.MinimumExcluded = False
    Me.MaximumNumericValue = Double.NaN
    Me.MaximumDate = Nothing
    Me.MaximumField = Nothing
    Me.MaximumExcluded = False
    Me.AllowPositiveInfinity = False
    Me.AllowNegativeInfinity = False
    Me.SmallerOfDisallowedNumericPair = Double.NaN
    Me.GreaterOfDisallowedNumericPair = Double.NaN
    Me.SmallerOfDisallowedDatePair = Nothing
    Me.GreaterOfDisallowedDatePair = Nothing
    If Me.m_RepositoryItemTextEdit IsNot Nothing Then
      Me.m_RepositoryItemTextEdit.Mask.MaskType = MaskType.None
    End If
  End Sub

  ''' <summary>
  ''' True when text can be taken from a control: either a repository item that currently has an
  ''' owner editor, or a user control. Validate without explicit text and ValidateInteractive both
  ''' require it.
  ''' </summary>
  Public ReadOnly Property AttachedMode As Boolean
    Get
      Return (Me.m_RepositoryItem IsNot Nothing AndAlso Me.m_RepositoryItem.OwnerEdit IsNot Nothing) _
             OrElse (Me.m_UserControl IsNot Nothing)
    End Get
  End Property

  ''' <summary>
  ''' Both accessors throw unless the manager was built over a repository item. The check is made on
  ''' m_RepositoryItem, while the text itself lives on m_BaseEdit.
  ''' </summary>
  Public Overridable Property DisplayedText As String
    Get
      If Me.m_RepositoryItem Is Nothing Then
        Throw New PalException("m_RepositoryItem Is Nothing")
      End If
      Return Me.m_BaseEdit.Text
    End Get
    Set(p_DisplayedText As String)
      If Me.m_RepositoryItem Is Nothing Then
        Throw New PalException("m_RepositoryItem Is Nothing")
      End If
      Me.m_BaseEdit.Text = p_DisplayedText
    End Set
  End Property

  Private Sub ThrowExceptionIfDisplayTextBlank()
    If DisplayedText.Length = 0 Then
      Throw New Exception("The editable text is blank.")
    End If
  End Sub

  ''' <summary>
  ''' The repository path calls FindForm on the current editor, and the user-control path uses the
  ''' control's ParentForm. In unattached mode there is no form, and this property throws.
  ''' </summary>
  Protected ReadOnly Property ParentForm As System.Windows.Forms.Form
    Get
      If Me.m_RepositoryItem IsNot Nothing Then
        Return Me.m_BaseEdit.FindForm
      ElseIf Me.m_UserControl IsNot Nothing Then
        Return Me.m_UserControl.ParentForm
      Else
        Throw New Exception("Cannot determine ParentForm.")
      End If
    End Get
  End Property

  ''' <summary>
  ''' The trimmed text of ControlWithValidationName wins, so a label's current caption names the
  ''' field in messages. Next comes the fixed DefaultValidationName, and then an empty string, which
  ''' selects the message variants without a name.
  ''' </summary>
  Public ReadOnly Property ResolvedDefaultValidationName As String
    Get
      If Me.ControlWithValidationName IsNot Nothing _
         AndAlso Me.ControlWithValidationName.Text.Trim.Length > 0 Then
        Return Me.ControlWithValidationName.Text.Trim
      ElseIf Not String.IsNullOrEmpty(Me.DefaultValidationName) Then
        Return Me.DefaultValidationName
      Else
        Return ""
      End If
    End Get
  End Property

#End Region

#Region " Configure methods "

  ''' <summary>
  ''' A text field fails validation only when it is blank and blanks are not permitted. The second
  ''' parameter may be a string name or a control whose text names the field.
  ''' </summary>
  Public Sub ConfigureTextField(p_ProductContext As WinFormsProductContext,
                                Optional p_DefaultValidationNameOrControl As Object = Nothing,
                                Optional p_PermitBlankFieldsDuringValidation As Boolean = False)
    Me.ResetBasicSettings()
    Me.ProductContext = p_ProductContext
    Me.ProcessDefaultValidationNameOrControlParam(p_DefaultValidationNameOrControl)
    Me.PermitBlankFieldsDuringValidation = p_PermitBlankFieldsDuringValidation
  End Sub

  ''' <summary>
  ''' Minimum and maximum accept either a number or another DisplayTextManager. A number is anything
  ''' IsNumeric accepts, such as 5 or the string "5". A NaN number leaves the bound unset, and any
  ''' other object throws ArgumentException. Example: p_MinimumValueOrField = 0 with
  ''' p_MinimumExcluded = True makes 0 fail and 0.001 pass.
  ''' </summary>
  Public Sub ConfigureDoubleField(p_ProductContext As WinFormsProductContext,
                                  Optional p_DefaultValidationNameOrControl As Object = Nothing,
                                  Optional p_PercentSupport As TextManagerPercentSupport = TextManagerPercentSupport.DisallowPercent,
                                  Optional p_MinimumValueOrField As Object = Nothing,
                                  Optional p_MaximumValueOrField As Object = Nothing,
                                  Optional p_MinimumExcluded As Boolean = False,
                                  Optional p_MaximumExcluded As Boolean = False,
                                  Optional p_SmallerOfDisallowedNumericPair As Double = Double.NaN,
                                  Optional p_GreaterOfDisallowedNumericPair As Double = Double.NaN)
    Me.ResetBasicSettings()
    Me.ProductContext = p_ProductContext
    Me.ProcessDefaultValidationNameOrControlParam(p_DefaultValidationNameOrControl)

    Me.BasicValueType = BasicValueType.Double

    If p_MinimumValueOrField IsNot Nothing Then
      If IsNumeric(p_MinimumValueOrField) Then
        If Not Double.IsNaN(CDbl(p_MinimumValueOrField)) Then
          Me.MinimumNumericValue = CDbl(p_MinimumValueOrField)
        End If
      ElseIf GetType(DisplayTextManager).IsInstanceOfType(p_MinimumValueOrField) Then
        Me.MinimumField = CType(p_MinimumValueOrField, DisplayTextManager)
      Else
        Throw New ArgumentException("p_MinimumValueOrField must be a number or a DisplayTextManager object.")
      End If
    End If

    Me.MinimumExcluded = p_MinimumExcluded

    If p_MaximumValueOrField IsNot Nothing Then
      If IsNumeric(p_MaximumValueOrField) Then
        If Not Double.IsNaN(CDbl(p_MaximumValueOrField)) Then
          Me.MaximumNumericValue = CDbl(p_MaximumValueOrField)
        End If
      ElseIf GetType(DisplayTextManager).IsInstanceOfType(p_MaximumValueOrField) Then
        Me.MaximumField = CType(p_MaximumValueOrField, DisplayTextManager)
      Else
        Throw New ArgumentException("p_MaximumValueOrField must be a number or a DisplayTextManager object.")
      End If
    End If

    Me.MaximumExcluded = p_MaximumExcluded

    Me.PercentSupport = p_PercentSupport
    ' Only RequirePercent applies the percentage mask. The other percent modes change only how
    ' text is parsed and written.
    If Me.m_RepositoryItemTextEdit IsNot Nothing Then
      If p_PercentSupport = TextManagerPercentSupport.RequirePercent Then
        DXRepositoryItemUtil.ApplyPercentageMask(Me.m_RepositoryItemTextEdit)
      End If
    End If

    ' The NaN defaults leave the pair check off; both values must be numbers for ValidateNumeric
    ' to apply it.
    Me.SmallerOfDisallowedNumericPair = p_SmallerOfDisallowedNumericPair
    Me.GreaterOfDisallowedNumericPair = p_GreaterOfDisallowedNumericPair
  End Sub

  ''' <summary>
  ''' Integer fields reuse the Double value type and add RequireIntegers, so 3.0 passes and 3.5
  ''' fails. The bounds are inclusive, and percent text is disallowed because ResetBasicSettings
  ''' left DisallowPercent in place.
  ''' </summary>
  Public Sub ConfigureIntegerField(p_ProductContext As WinFormsProductContext,
                                   Optional p_DefaultValidationNameOrControl As Object = Nothing,
                                   Optional p_MinimumValueOrField As Object = Nothing,
                                   Optional p_MaximumValueOrField As Object = Nothing)
    Me.ResetBasicSettings()
    Me.ProductContext = p_ProductContext
    Me.ProcessDefaultValidationNameOrControlParam(p_DefaultValidationNameOrControl)

    Me.BasicValueType = BasicValueType.Double
    Me.RequireIntegers = True

    If p_MinimumValueOrField IsNot Nothing Then
      If IsNumeric(p_MinimumValueOrField) Then
        If Not Double.IsNaN(CDbl(p_MinimumValueOrField)) Then
          Me.MinimumNumericValue = CDbl(p_MinimumValueOrField)
        End If
      ElseIf GetType(DisplayTextManager).IsInstanceOfType(p_MinimumValueOrField) Then
        Me.MinimumField = CType(p_MinimumValueOrField, DisplayTextManager)
      Else
        Throw New ArgumentException("p_MinimumValueOrField must be a number or a DisplayTextManager object.")
      End If
    End If

    Me.MinimumExcluded = False

    If p_MaximumValueOrField IsNot Nothing Then
      If IsNumeric(p_MaximumValueOrField) Then
        If Not Double.IsNaN(CDbl(p_MaximumValueOrField)) Then
          Me.MaximumNumericValue = CDbl(p_MaximumValueOrField)
        End If
      ElseIf GetType(DisplayTextManager).IsInstanceOfType(p_MaximumValueOrField) Then
        Me.MaximumField = CType(p_MaximumValueOrField, DisplayTextManager)
      Else
        Throw New ArgumentException("p_MaximumValueOrField must be a number or a DisplayTextManager object.")
      End If
    End If

    Me.MaximumExcluded = False
  End Sub

  ''' <summary>
  ''' Date bounds accept a Date, a string that IsDate recognizes, or another DisplayTextManager.
  ''' Minimums and the smaller disallowed date are raised to the serial-61 floor. Maximums and the
  ''' greater disallowed date are lowered to the serial-2958465 ceiling, the same limits that
  ''' ValueToDisplayString_Date turns into infinity text.
  ''' </summary>
  Public Sub ConfigureDateField(p_ProductContext As WinFormsProductContext,
                                Optional p_DefaultValidationNameOrControl As Object = Nothing,
                                Optional p_MinimumDateOrField As Object = Nothing,
                                Optional p_MinimumExcluded As Boolean = False,
                                Optional p_MaximumDateOrField As Object = Nothing,
                                Optional p_MaximumExcluded As Boolean = False,
                                Optional p_SmallerOfDisallowedDatePair As Date? = Nothing,
                                Optional p_GreaterOfDisallowedDatePair As Date? = Nothing)
    Me.ResetBasicSettings()
    Me.ProductContext = p_ProductContext
    Me.ProcessDefaultValidationNameOrControlParam(p_DefaultValidationNameOrControl)

    Me.BasicValueType = BasicValueType.Date

    ' Fixed floor and ceiling shared with the display, conversion and event handler code below.
    ' Dates at or beyond them are shown as infinity words.
    Dim k_MinimumAllowedDateValue As Date = Date.FromOADate(61.0)
    Dim k_MaximumAllowedDateValue As Date = Date.FromOADate(2958465.0)

    If p_MinimumDateOrField IsNot Nothing Then
      If IsDate(p_MinimumDateOrField) Then
        Me.MinimumDate = CDate(p_MinimumDateOrField)
        If Me.MinimumDate < k_MinimumAllowedDateValue Then
          Me.MinimumDate = k_MinimumAllowedDateValue
        End If
      ElseIf GetType(DisplayTextManager).IsInstanceOfType(p_MinimumDateOrField) Then
        Me.MinimumField = CType(p_MinimumDateOrField, DisplayTextManager)
      Else
        Throw New ArgumentException("p_MinimumDateOrField must be a date or a DisplayTextManager object.")
      End If
    End If

    Me.MinimumExcluded = p_MinimumExcluded

    If p_MaximumDateOrField IsNot Nothing Then
      If IsDate(p_MaximumDateOrField) Then
        Me.MaximumDate = CDate(p_MaximumDateOrField)

        ' We cap it like this in case a Date value is retrieved from a control that is a Double control.
        If Me.MaximumDate > k_MaximumAllowedDateValue Then
          Me.MaximumDate = k_MaximumAllowedDateValue
        End If
      ElseIf GetType(DisplayTextManager).IsInstanceOfType(p_MaximumDateOrField) Then
        Me.MaximumField = CType(p_MaximumDateOrField, DisplayTextManager)
      Else
        Throw New ArgumentException("p_MaximumDateOrField must be a date or a DisplayTextManager object.")
      End If
    End If

    Me.MaximumExcluded = p_MaximumExcluded

    If p_SmallerOfDisallowedDatePair.HasValue Then
      Me.SmallerOfDisallowedDatePair =
          If(p_SmallerOfDisallowedDatePair.Value < k_MinimumAllowedDateValue,
             k_MinimumAllowedDateValue,
             p_SmallerOfDisallowedDatePair.Value)
    End If
    If p_GreaterOfDisallowedDatePair.HasValue Then
      Me.GreaterOfDisallowedDatePair =
          If(p_GreaterOfDisallowedDatePair.Value > k_MaximumAllowedDateValue,
             k_MaximumAllowedDateValue,
             p_GreaterOfDisallowedDatePair.Value)
    End If

    ' The date mask is applied whenever the item is a text edit, unlike the percent mask, which
    ' depends on the percent mode.
    If Me.m_RepositoryItemTextEdit IsNot Nothing Then
      DXRepositoryItemUtil.ApplyDateTimeMask(Me.m_RepositoryItemTextEdit, False)
    End If
  End Sub

#End Region

#Region " Methods for adding values to a ComboBox list. "

  ''' <summary>
  ''' Fills the drop-down of an attached combo box with formatted numbers, and throws PalException
  ''' for any other repository item or for none. Auto-complete is turned off and items are
  ''' right-aligned. Infinite values become the localized infinity words. Other values use
  ''' fixed-point format with the given digits, scaled by 100 and given the culture's percent symbol
  ''' when requested. Example: (True, 2, 0.125) adds "12.50%" under a culture whose percent symbol
  ''' is %.
  ''' </summary>
  Public Sub AddNumbersToList(p_FormatAsPercent As Boolean, p_NumberOfDecimalDigits As Integer, ByVal ParamArray p_Values() As Double)
    If (Me.m_RepositoryItem IsNot Nothing) AndAlso GetType(RepositoryItemComboBox).IsInstanceOfType(Me.m_RepositoryItem) Then
      Dim repository_CB As RepositoryItemComboBox = CType(Me.m_RepositoryItem, RepositoryItemComboBox)
      repository_CB.AutoComplete = False
      repository_CB.TextEditStyle = TextEditStyles.Standard
      repository_CB.AppearanceDropDown.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far

      ' LBound and UBound also cover an empty ParamArray, in which case the loop adds nothing.
      For index As Integer = LBound(p_Values) To UBound(p_Values)
        Dim value As Double = p_Values(index)
        Dim displayStringForValue As String
        If Double.IsInfinity(value) Then
          displayStringForValue = Me.ValueToDisplayString_Double(value)
        Else
          If p_FormatAsPercent Then
            value *= 100
          End If

          displayStringForValue = value.ToString("F" & p_NumberOfDecimalDigits.ToString)
          If p_FormatAsPercent Then
            displayStringForValue &= CultureInfo.CurrentCulture.NumberFormat.PercentSymbol
          End If
        End If

        repository_CB.Items.Add(displayStringForValue)
      Next index
    Else
      Throw New PalException("Method should be applied on an attached ComboBox object.")
    End If

  End Sub

  ''' <summary>
  ''' Dates go through DateToDisplayText. In a Double-typed manager they therefore appear as OA
  ''' serial numbers, and dates at the floor or ceiling appear as infinity words.
  ''' </summary>
  Public Sub AddDatesToList(ByVal ParamArray p_Dates() As Date)
    If (Me.m_RepositoryItem IsNot Nothing) AndAlso GetType(RepositoryItemComboBox).IsInstanceOfType(Me.m_RepositoryItem) Then
      Dim repository_CB As RepositoryItemComboBox = CType(Me.m_RepositoryItem, RepositoryItemComboBox)
      repository_CB.AutoComplete = False
      repository_CB.TextEditStyle = TextEditStyles.Standard
      repository_CB.AppearanceDropDown.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far

      For index As Integer = LBound(p_Dates) To UBound(p_Dates)
        Dim value As Date = p_Dates(index)
        Dim displayStringForValue As String = DateToDisplayText(value)
        repository_CB.Items.Add(displayStringForValue)
      Next index
    Else
      Throw New PalException("Method should be applied on an attached ComboBox object.")
    End If

  End Sub

#End Region

#Region " Methods to write one object to a control. "

  ''' <summary>
  ''' In a Date-typed manager the number is treated as an OA date serial and formatted as a date.
  ''' Infinities bypass FromOADate and become the infinity words. Otherwise the value is formatted
  ''' as a number, with percent scaling when PercentSupport calls for it.
  ''' </summary>
  Public Function DoubleToDisplayText(p_Value As Double) As String
    If (Me.BasicValueType = BasicValueType.Date) AndAlso Not Double.IsInfinity(p_Value) Then
      Return Me.ValueToDisplayString_Date(Date.FromOADate(p_Value))
    Else
      Return Me.ValueToDisplayString_Double(p_Value)
    End If
  End Function

  ''' <summary>
  ''' The mirror of DoubleToDisplayText: a Double-typed manager shows the date's OA serial, and
  ''' every other type shows the date text.
  ''' </summary>
  Public Function DateToDisplayText(p_Value As Date) As String
    If Me.BasicValueType = BasicValueType.Double Then
      Return Me.ValueToDisplayString_Double(p_Value.ToOADate)
    Else
      Return Me.ValueToDisplayString_Date(p_Value)
    End If
  End Function

  ''' <summary>
  ''' Serials at or below 61, or at or above 2958465, become infinity words here only when the
  ''' matching Allow flag is set. Otherwise they fall through to the validity check. If
  ''' DateUtil.IsValidDateSerial accepts them, DateToDisplayText in a Date-typed manager still turns
  ''' them into infinity words. Serials it rejects give Nothing.
  ''' </summary>
  Public Function OADateToDisplayText(p_Value As Double) As String
    If (p_Value <= 61.0) And Me.AllowNegativeInfinity Then
      Return Me.ValueToDisplayString_Double(Double.NegativeInfinity)
    ElseIf (p_Value >= 2958465.0) And Me.AllowPositiveInfinity Then
      Return Me.ValueToDisplayString_Double(Double.PositiveInfinity)
    ElseIf DateUtil.IsValidDateSerial(p_Value) Then
      Return Me.DateToDisplayText(Date.FromOADate(p_Value))
    Else
      Return Nothing
    End If
  End Function

  ''' <summary>
  ''' CStr gives "True" or "False", which Boolean.TryParse in DisplayString_CheckIfBoolean reads
  ''' back.
  ''' </summary>
  Public Function BooleanToDisplayText(p_Value As Boolean) As String
    Return CStr(p_Value)
  End Function

  ''' <summary>
  ''' Infinities become localized words in the ProductContext language, or English when no context
  ''' is set. Finite values are written with CStr in the current culture. The value is multiplied by
  ''' 100 and given a percent sign when forced, or when PercentSupport is RequirePercent or
  ''' AllowPercentDefaultPercent. Example: 0.125 gives "12.5%" with RequirePercent and "0.125" with
  ''' DisallowPercent. Forcing percent wins over forcing non-percent.
  ''' </summary>
  Protected Friend Function ValueToDisplayString_Double(p_Double As Double,
                                                        Optional p_ForcePercentFormat As Boolean = False,
                                                        Optional p_ForceNonPercentFormat As Boolean = False) As String
    Dim result As String = Nothing
    Dim bIncludePercentSign As Boolean = False
    Dim langToUse As Language = Language.English
    If Me.ProductContext IsNot Nothing Then langToUse = Me.ProductContext.Language

    If Double.IsNegativeInfinity(p_Double) Then
      Return Localization.CommonString(CommonString.Text_NegativeInfinity, langToUse)
    ElseIf Double.IsPositiveInfinity(p_Double) Then
      Return Localization.CommonString(CommonString.Text_PositiveInfinity, langToUse)
    Else
      If p_ForcePercentFormat Then
        bIncludePercentSign = True
      ElseIf p_ForceNonPercentFormat Then
        bIncludePercentSign = False
      Else
        bIncludePercentSign = (Me.PercentSupport = TextManagerPercentSupport.RequirePercent OrElse
                               Me.PercentSupport = TextManagerPercentSupport.AllowPercentDefaultPercent)
      End If

      If bIncludePercentSign Then
        result = CStr(p_Double * 100) & CultureInfo.CurrentCulture.NumberFormat.PercentSymbol
      Else
        result = CStr(p_Double)
      End If
      Return result
    End If
  End Function

  ''' <summary>
  ''' Dates at or below the floor, or at or above the ceiling, are shown as the infinity words
  ''' whatever the Allow flags say. All other dates use the current culture's general "G" pattern,
  ''' which includes the time.
  ''' </summary>
  Private Function ValueToDisplayString_Date(p_Date As Date) As String
    If p_Date <= Date.FromOADate(61.0) Then
      Return Me.ValueToDisplayString_Double(Double.NegativeInfinity)
    ElseIf p_Date >= Date.FromOADate(2958465.0) Then
      Return Me.ValueToDisplayString_Double(Double.PositiveInfinity)
    Else
      Return p_Date.ToString("G")
    End If
  End Function

#End Region

#Region " Methods to convert the display text value to a numeric value. "

  ''' <summary>
  ''' Returns NaN rather than throwing when the text is not a number or is a disallowed infinity,
  ''' and the error message is discarded. Percent text such as "12.5%" gives 0.125 when percents are
  ''' accepted. ProductContext is needed because the conversion builds a StringServer.
  ''' </summary>
  Public Function DisplayTextToDouble(p_DisplayText As String) As Double
    If String.IsNullOrEmpty(p_DisplayText) Then Throw New ArgumentException("Argument cannot be null or empty.", "p_DisplayText")
    Dim errorMessage As String = Nothing
    Return Me.DisplayText_TryConversionToDouble(p_DisplayText, "the field", errorMessage)
  End Function

  ''' <summary>
  ''' Parses a date or an infinity word and returns its OA serial. Allowed infinity words give
  ''' ±Infinity. Unparseable text, disallowed infinities and dates that DateUtil cannot convert all
  ''' give NaN.
  ''' </summary>
  Public Function DisplayTextToOADate(p_DisplayText As String) As Double
    If String.IsNullOrEmpty(p_DisplayText) Then Throw New ArgumentException("Argument cannot be null or empty.", "p_DisplayText")

    Dim errorMessage As String = Nothing
    Dim dateValue As Date
    Dim oadateValue As Double
    If Me.DisplayText_TryConversionToDate(p_DisplayText, "the field", errorMessage, dateValue, oadateValue) Then
      Return oadateValue
    Else
      Return Double.NaN
    End If
  End Function

  ''' <summary>
  ''' Picks the reading by type: a Date-typed manager returns a serial and any other type a plain
  ''' number. Empty text throws in both cases.
  ''' </summary>
  Public Function DisplayTextToDoubleOrOADate(p_DisplayText As String) As Double
    If Me.BasicValueType = BasicValueType.Date Then
      Return Me.DisplayTextToOADate(p_DisplayText)
    Else
      Return Me.DisplayTextToDouble(p_DisplayText)
    End If
  End Function

  ''' <summary>
  ''' Allowed infinity words come back as the floor or ceiling date, not Nothing. Only unparseable
  ''' text and disallowed infinities give Nothing.
  ''' </summary>
  Public Function DisplayTextToDate(p_DisplayText As String) As Date?
    If String.IsNullOrEmpty(p_DisplayText) Then Throw New ArgumentException("Argument cannot be null or empty.", "p_DisplayText")
    Dim errorMessage As String = Nothing
    Dim dateValue As Date
    If Me.DisplayText_TryConversionToDate(p_DisplayText, "the field", errorMessage, dateValue) Then
      Return dateValue
    Else
      Return Nothing
    End If
  End Function

#End Region

#Region " Methods to write one object to a control and set another control's contents. "

  ''' <summary>
  ''' Each Write method sets DisplayedText, so it throws unless the manager was built over a
  ''' repository item. Formatting follows the To-DisplayText methods above, while integers are
  ''' written with plain CStr.
  ''' </summary>
  Public Sub WriteBooleanToControl(p_Value As Boolean)
    Me.DisplayedText = Me.BooleanToDisplayText(p_Value)
  End Sub

  Public Sub WriteDateToControl(p_Value As Date)
    Me.DisplayedText = Me.DateToDisplayText(p_Value)
  End Sub

  Public Sub WriteDoubleToControl(p_Value As Double)
    Me.DisplayedText = Me.DoubleToDisplayText(p_Value)
  End Sub

  Public Sub WriteIntegerToControl(p_Value As Integer)
    Me.DisplayedText = CStr(p_Value)
  End Sub

#End Region

#Region " Methods to read one object from a control. "


  ''' <summary>
  ''' Blank or whitespace-only text gives NaN without building a message. Other text gets the same
  ''' conversion as DisplayTextToDouble: percent text is divided by 100, and disallowed infinities
  ''' also give NaN. NaN is the only failure signal.
  ''' </summary>
  Public Function ReadDoubleFromControl() As Double
    Dim errorMessage As String = Nothing
    Dim doubleValue As Double
    Dim proposedValue As String = Me.DisplayedText.Trim
    If proposedValue.Length = 0 Then
      doubleValue = Double.NaN
    Else
      doubleValue = Me.DisplayText_TryConversionToDouble(proposedValue, "the field", errorMessage)
    End If
    Return doubleValue
  End Function

  ''' <summary>
  ''' Example: text "42" gives 42, while "42.5" or blank text gives p_ValueToReturnOnError.
  ''' RequireIntegers is not consulted; integrality is tested by DoubleUtil.IsIntegerDoubleValue on
  ''' the Double read.
  ''' </summary>
  Public Function ReadIntegerFromControl(
                       Optional p_ValueToReturnOnError As Integer = Integer.MinValue) As Integer
    Dim doubleValue As Double = Double.NaN
    doubleValue = Me.ReadDoubleFromControl
    If Double.IsNaN(doubleValue) Then
      Return p_ValueToReturnOnError

    ElseIf DoubleUtil.IsIntegerDoubleValue(doubleValue) Then
      Return CInt(doubleValue)

    Else
      Return p_ValueToReturnOnError
    End If
  End Function

  ''' <summary>
  ''' Counterpart of DisplayTextToDoubleOrOADate for the control's own text. Here blank text gives
  ''' NaN instead of throwing.
  ''' </summary>
  Public Function ReadDoubleOrOADateFromControl() As Double
    If Me.BasicValueType = BasicValueType.Date Then
      Return Me.ReadOADateFromControl
    Else
      Return Me.ReadDoubleFromControl
    End If
  End Function

  ''' <summary>
  ''' Blank text gives NaN, and an allowed infinity word gives ±Infinity. Callers must therefore
  ''' test for infinities as well as NaN before treating the result as a serial.
  ''' </summary>
  Public Function ReadOADateFromControl() As Double
    Dim errorMessage As String = Nothing
    Dim dateValue As Date
    Dim oadateValue As Double

    Dim proposedValue As String = Me.DisplayedText.Trim
    If proposedValue.Length = 0 Then
      Return Double.NaN
    ElseIf Me.DisplayText_TryConversionToDate(proposedValue, "the field", errorMessage, dateValue, oadateValue) Then
      Return oadateValue
    Else
      Return Double.NaN
    End If
  End Function

  ''' <summary>
  ''' Blank or unparseable text gives Nothing, and allowed infinity words give the floor or ceiling
  ''' date.
  ''' </summary>
  Public Function ReadDateFromControl() As Date?
    Dim errorMessage As String = Nothing
    Dim dateValue As Date
    Dim proposedValue As String = Me.DisplayedText.Trim
    If proposedValue.Length = 0 Then
      Return Nothing
    ElseIf Me.DisplayText_TryConversionToDate(proposedValue, "the field", errorMessage, dateValue) Then
      Return dateValue
    Else
      Return Nothing
    End If
  End Function

  ''' <summary>
  ''' Blank or non-Boolean text returns False, the same result as text reading False; callers that
  ''' must tell these apart validate first. The check builds a StringServer before parsing, so
  ''' ProductContext is needed even for valid text.
  ''' </summary>
  Public Function ReadBooleanFromControl() As Boolean
    Dim proposedValue As String = ""
    Dim errorMessage As String = Nothing
    proposedValue = Me.DisplayedText.Trim
    If Me.DisplayString_CheckIfBoolean(proposedValue, "the field", errorMessage) Then
      Return CBool(proposedValue)
    Else
      Return False
    End If
  End Function

#End Region

#Region " Methods to validate a control without Display Error. "

  ''' <summary>
  ''' An explicit name wins over the default. Every ampersand is removed, so a control caption such
  ''' as "&amp;Mean" becomes "Mean" in messages. An empty result selects the message variants
  ''' without a name.
  ''' </summary>
  Protected Function ResolvedValidationName(p_ValidationName As String) As String
    If Not String.IsNullOrEmpty(p_ValidationName) Then
      Return p_ValidationName.Replace("&", "")
    ElseIf Not String.IsNullOrEmpty(Me.ResolvedDefaultValidationName) Then
      Return Me.ResolvedDefaultValidationName.Replace("&", "")
    Else
      Return ""
    End If
  End Function

  ''' <summary>
  ''' Validates explicit text, or in attached mode the control's text, and returns the result with a
  ''' localized message in p_ErrorMessage. A non-blank p_DisplayTextToCompare adds a second pass, in
  ''' which the compared value temporarily replaces the fixed lower or upper bound according to
  ''' p_ComparisonCriteria; that pass's result replaces the first. p_MinimumFieldText and
  ''' p_MaximumFieldText stand in for the bound fields' control text on the first pass only.
  ''' </summary>
  Public Function Validate(Optional ByVal p_ValidationName As String = "",
                           Optional ByRef p_ErrorMessage As String = "",
                           Optional p_DisplayText As String = Nothing,
                           Optional p_DisplayTextToCompare As String = Nothing,
                           Optional p_ComparisonCriteria As TextManagerComparisonCriteria = TextManagerComparisonCriteria.None,
                           Optional p_MinimumFieldText As String = Nothing,
                           Optional p_MaximumFieldText As String = Nothing) As Boolean
    ' An unattached manager has no text source, so the text must be passed in; in attached mode
    ' the current control text is used.
    If IsNothing(p_DisplayText) Then
      If Not Me.AttachedMode Then
        Throw New PalException("p_DisplayText needs to be passed in Unattached Mode.")
      End If
      p_DisplayText = Me.DisplayedText
    End If

    ' A what-if absolute-value minimum clears MinimumExcluded for this call only.
    Dim configuredMinimumExcluded As Boolean = Me.MinimumExcluded

    Dim status As Boolean =
             Me.ValidatePassedText(p_DisplayText, p_ValidationName, p_MinimumFieldText, p_MaximumFieldText,
                                   p_ErrorMessage)

    ' Whitespace-only compare text is ignored, and compare text that does not parse leaves the
    ' first pass's result standing. Text-typed and Boolean managers ignore the comparison.
    If Not String.IsNullOrWhiteSpace(p_DisplayTextToCompare) Then

      Select Case Me.BasicValueType
        Case BasicValueType.Double
          ' Example: with GreaterExcludingBounds and compare text "10", the fixed minimum becomes
          ' 10 and is excluded, so "10" fails and "10.5" passes; with Greater, "10" passes. A
          ' fixed value set here takes priority over MinimumField in ValidateNumeric. Less and
          ' LessExcludingBounds do the same with the maximum.
          Dim doubleToCompare As Double = Me.DisplayTextToDouble(p_DisplayTextToCompare)
          If Not Double.IsNaN(doubleToCompare) Then
            Dim previousMinimumExcluded As Boolean = Me.MinimumExcluded
            Dim previousMaximumExcluded As Boolean = Me.MaximumExcluded
            Dim previousMinimumNumericValue As Double = Me.MinimumNumericValue
            Dim previousMaximumNumericValue As Double = Me.MaximumNumericValue
            Me.MinimumExcluded = (p_ComparisonCriteria = TextManagerComparisonCriteria.GreaterExcludingBounds) OrElse Me.MinimumExcluded
            Me.MaximumExcluded = (p_ComparisonCriteria = TextManagerComparisonCriteria.LessExcludingBounds) OrElse Me.MaximumExcluded
            Me.MinimumNumericValue = If(p_ComparisonCriteria = TextManagerComparisonCriteria.Greater Or p_ComparisonCriteria = TextManagerComparisonCriteria.GreaterExcludingBounds, doubleToCompare, Me.MinimumNumericValue)
            Me.MaximumNumericValue = If(p_ComparisonCriteria = TextManagerComparisonCriteria.Less Or p_ComparisonCriteria = TextManagerComparisonCriteria.LessExcludingBounds, doubleToCompare, Me.MaximumNumericValue)
            ' The field texts are dropped on this pass, so any bound still taken from a field is
            ' read from that field's control. The saved settings are put back right afterwards, so
            ' the configuration is the same between calls.
            status = Me.ValidatePassedText(p_DisplayText, p_ValidationName, Nothing, Nothing, p_ErrorMessage)
            Me.MinimumExcluded = previousMinimumExcluded
            Me.MaximumExcluded = previousMaximumExcluded
            Me.MinimumNumericValue = previousMinimumNumericValue
            Me.MaximumNumericValue = previousMaximumNumericValue
          End If

        Case BasicValueType.Date
          ' Same scheme for dates: a fixed MinimumDate or MaximumDate set here takes priority over
          ' the bound fields in ValidateDate.
          Dim dateToCompare As Date? = Me.DisplayTextToDate(p_DisplayTextToCompare)
          If dateToCompare.HasValue Then
            Dim previousMinimumExcluded As Boolean = Me.MinimumExcluded
            Dim previousMaximumExcluded As Boolean = Me.MaximumExcluded
            Dim previousMinimumDateValue As Date? = Me.MinimumDate
            Dim previousMaximumDateValue As Date? = Me.MaximumDate
            Me.MinimumExcluded = (p_ComparisonCriteria = TextManagerComparisonCriteria.GreaterExcludingBounds) OrElse Me.MinimumExcluded
            Me.MaximumExcluded = (p_ComparisonCriteria = TextManagerComparisonCriteria.LessExcludingBounds) OrElse Me.MaximumExcluded
            Me.MinimumDate = If(p_ComparisonCriteria = TextManagerComparisonCriteria.Greater Or p_ComparisonCriteria = TextManagerComparisonCriteria.GreaterExcludingBounds, dateToCompare, Me.MinimumDate)
            Me.MaximumDate = If(p_ComparisonCriteria = TextManagerComparisonCriteria.Less Or p_ComparisonCriteria = TextManagerComparisonCriteria.LessExcludingBounds, dateToCompare, Me.MaximumDate)
            status = Me.ValidatePassedText(p_DisplayText, p_ValidationName, Nothing, Nothing, p_ErrorMessage)
            Me.MinimumExcluded = previousMinimumExcluded
            Me.MaximumExcluded = previousMaximumExcluded
            Me.MinimumDate = previousMinimumDateValue
            Me.MaximumDate = previousMaximumDateValue
          End If

      End Select
    End If

    ' Restoring this last matters. The comparison pass saves and restores MinimumExcluded as it
    ' stood after the first pass, and the what-if branch of ValidateNumeric may already have
    ' cleared it by then.
    Me.MinimumExcluded = configuredMinimumExcluded
    Return status
  End Function

#End Region

#Region " Methods to validate a control and display the error if necessary. "

  ''' <summary>
  ''' Validates the attached control's text and, on failure, shows the message through DisplayError,
  ''' which focuses the control. The what-if flag is stored before the attached-mode check and stays
  ''' set after the call returns.
  ''' </summary>
  Public Function ValidateInteractive(Optional p_ValidationName As String = "",
                                      Optional p_DisplayTextToCompare As String = Nothing,
                                      Optional p_ComparisonCriteria As TextManagerComparisonCriteria = TextManagerComparisonCriteria.None,
                                      Optional p_MinimumFieldText As String = Nothing,
                                      Optional p_MaximumFieldText As String = Nothing,
                                      Optional p_AbsoluteValueSelectedInWhatIf As Boolean = False) As Boolean
    Dim errorMessage As String = Nothing
    Me.AbsoluteValueSelectedInWhatIf = p_AbsoluteValueSelectedInWhatIf
    If Not Me.AttachedMode Then
      Throw New PalException("ValidateInteractive should not be called in Unattached Mode.")
    End If
    Dim status As Boolean =
             Me.Validate(p_ValidationName, errorMessage,
                         p_DisplayTextToCompare:=p_DisplayTextToCompare, p_ComparisonCriteria:=p_ComparisonCriteria,
                         p_MinimumFieldText:=p_MinimumFieldText, p_MaximumFieldText:=p_MaximumFieldText)
    If Not status Then Me.DisplayError(errorMessage)
    Return status
  End Function

  Public Sub DisplayError_GridItem(p_ErrorMessage As String, p_GridView As GridView, p_GridColumnName As String, p_GridRowHandle As Integer)
    Me.DisplayError_Internal(p_ErrorMessage, p_GridView, p_GridColumnName, p_GridRowHandle)
  End Sub

  ''' <summary>
  ''' Validates the display text of one grid cell rather than the attached control. When duplicates
  ''' are disallowed, it then compares that text with the same column in every other row. A value
  ''' failure and a duplicate are both reported through DisplayError_Internal, with the grid as the
  ''' focus target.
  ''' </summary>
  Public Function ValidateInteractive_GridItem(p_ValidationName As String,
                                               p_GridView As GridView,
                                               p_GridColumnName As String,
                                               p_GridRowHandle As Integer,
                                            Optional p_DisplayTextToCompare As String = Nothing,
                                            Optional p_ComparisonCriteria As TextManagerComparisonCriteria = TextManagerComparisonCriteria.None,
                                            Optional p_AllowDuplicatesInColumn As Boolean = True,
                                            Optional p_MinimumFieldText As String = Nothing,
                                            Optional p_MaximumFieldText As String = Nothing) As Boolean

    Dim errorMessage As String = Nothing
    Dim displayTextToCheck As String = p_GridView.GetRowCellDisplayText(p_GridRowHandle, p_GridColumnName)
    Dim status As Boolean =
        Me.Validate(p_ValidationName, errorMessage, displayTextToCheck, p_DisplayTextToCompare,
        p_ComparisonCriteria, p_MinimumFieldText, p_MaximumFieldText)
    ' Built before it is known whether a duplicate exists, so ProductContext is required even when
    ' p_AllowDuplicatesInColumn is True.
    Dim resourceServer As StringServer = Me.MakeStringServer("ValidateGridItem")

    If status And Not p_AllowDuplicatesInColumn Then
      ' Runs only when the value itself passed. Rows are scanned from the last one down, using an
      ' exact, case-sensitive String.Equals on the display text, so "1.0" and "1" are not
      ' duplicates. Example: with five rows, checked row 1 and matching text in rows 0 and 3, row
      ' 3 is found first and becomes the row the error points at.
      For gridRowHandle_N As Integer = p_GridView.RowCount - 1 To 0 Step -1
        If gridRowHandle_N <> p_GridRowHandle Then
          Dim displayText_N As String = p_GridView.GetRowCellDisplayText(gridRowHandle_N, p_GridColumnName)

          If displayTextToCheck.Equals(displayText_N) Then
            If String.IsNullOrEmpty(Me.ResolvedValidationName(p_ValidationName)) Then
              errorMessage = resourceServer.ResourceString("WithoutValidationName")
            Else
              errorMessage = resourceServer.ResourceString("WithValidationName", Me.ResolvedValidationName(p_ValidationName))
            End If
            status = False
            p_GridRowHandle = gridRowHandle_N
            Exit For
          End If
        End If

      Next gridRowHandle_N
    End If

    If Not status Then Me.DisplayError_Internal(errorMessage, p_GridView, p_GridColumnName, p_GridRowHandle)
    Return status
  End Function

  ''' <summary>
  ''' Shows a message for the attached control; an unattached manager has no control to focus, so it
  ''' throws.
  ''' </summary>
  Public Sub DisplayError(ByVal p_ErrorMessage As String)
    If Not Me.AttachedMode Then
      Throw New Core.PalException("DisplayError should only be called in Attached Mode.")
    End If
    DisplayError_Internal(p_ErrorMessage)
  End Sub

  ''' <summary>
  ''' The focus target is chosen in this order: the grid control when a grid view is given, then the
  ''' repository editor, then the user control. Display itself is delegated to
  ''' ProductContext.DisplayFormError, which relies on ProductContext being set. The grid column and
  ''' row handle are passed through unchanged, with the handle at -1 when the item is not a grid
  ''' cell.
  ''' </summary>
  Private Sub DisplayError_Internal(p_ErrorMessage As String, Optional p_GridView As GridView = Nothing,
                                    Optional p_GridColumnName As String = Nothing,
                                    Optional p_HandleOfBadGridRow As Integer = -1)
    Dim controlToFocus As Windows.Forms.Control = Nothing
    Dim formToDisplayError As Windows.Forms.Form = Nothing
    If p_GridView IsNot Nothing Then
      controlToFocus = p_GridView.GridControl
      formToDisplayError = p_GridView.GridControl.FindForm
    ElseIf Me.m_RepositoryItem IsNot Nothing Then
      controlToFocus = Me.m_BaseEdit
      formToDisplayError = Me.ParentForm
    ElseIf Me.m_UserControl IsNot Nothing Then
      controlToFocus = Me.m_UserControl
      formToDisplayError = Me.ParentForm
    End If

    Me.ProductContext.DisplayFormError(formToDisplayError, p_ErrorMessage, controlToFocus,,
                                       p_GridColumnName, p_HandleOfBadGridRow)
  End Sub

#End Region

#Region " Protected methods which may be overridden. "

  ''' <summary>
  ''' Blank text is handled first, so a permitted blank passes without any type check and a
  ''' forbidden blank fails with the blank message. Overriding classes can replace the whole
  ''' sequence.
  ''' </summary>
  Protected Overridable Function ValidatePassedText(p_DisplayText As String,
                                                p_ValidationName As String,
                                                p_MinimumFieldText As String,
                                                p_MaximumFieldText As String,
                                                ByRef p_ErrorMessage As String) As Boolean
    If Not Me.ValidatePassedText_CheckForNullOrEmpty(p_DisplayText, p_ValidationName, p_ErrorMessage) Then Return False

    Return Me.ValidatePassedText_CheckValue(p_DisplayText, p_ValidationName, p_MinimumFieldText, p_MaximumFieldText, p_ErrorMessage)
  End Function

  ''' <summary>
  ''' Only empty or whitespace-only text counts as blank, and Nothing is a caller error that throws.
  ''' Trimming affects the local copy only. The StringServer is built before the check, so
  ''' ProductContext is needed even for non-blank text.
  ''' </summary>
  Protected Function ValidatePassedText_CheckForNullOrEmpty(p_DisplayText As String,
                                                                        p_ValidationName As String,
                                                                        ByRef p_ErrorMessage As String) As Boolean
    If p_DisplayText Is Nothing Then Throw New ArgumentNullException("p_DisplayText")

    Dim resourceServer As StringServer = Me.MakeStringServer("CheckForNullOrEmpty")

    p_DisplayText = p_DisplayText.Trim
    If p_DisplayText.Length = 0 Then
      If Me.PermitBlankFieldsDuringValidation Then
        Return True

      Else
        If String.IsNullOrEmpty(Me.ResolvedValidationName(p_ValidationName)) Then
          p_ErrorMessage = resourceServer.ResourceString("WithoutValidationName")
        Else
          p_ErrorMessage = resourceServer.ResourceString("WithValidationName", Me.ResolvedValidationName(p_ValidationName))
        End If
        Return False
      End If
    End If
    Return True
  End Function

  ''' <summary>
  ''' Dispatches on BasicValueType. Text accepts anything that passed the blank check, and an
  ''' Unknown type, as left by the parameterless constructor, throws.
  ''' </summary>
  Protected Function ValidatePassedText_CheckValue(p_DisplayText As String,
                                                p_ValidationName As String,
                                                p_MinimumFieldText As String,
                                                p_MaximumFieldText As String,
                                                ByRef p_ErrorMessage As String) As Boolean

    Select Case Me.BasicValueType
      Case BasicValueType.Text
        Return True

      Case BasicValueType.Double
        Return Me.ValidateNumeric(p_DisplayText, p_ValidationName,
                                  p_MinimumFieldText, p_MaximumFieldText, p_ErrorMessage)

      Case BasicValueType.Date
        Return Me.ValidateDate(p_DisplayText, p_ValidationName,
                               p_MinimumFieldText, p_MaximumFieldText, p_ErrorMessage)

      Case BasicValueType.Boolean
        Return Me.DisplayString_CheckIfBoolean(p_DisplayText, p_ValidationName, p_ErrorMessage)

      Case Else
        Throw New Exception("BasicValueType not supported by ValidatePassedText in base class.")

    End Select
  End Function

#End Region

#Region " Private methods to check if the user-entered text is a valid date/double/boolean. "

  ''' <summary>
  ''' Numeric validation runs in a fixed order: conversion (format and infinities), then the integer
  ''' requirement. Unless SkipMagnitudeComparisons is set, it continues with the lower bound and its
  ''' disallowed pair, the upper bound and its pair, the what-if minimum override, and finally the
  ''' range comparisons. The first failure sets p_ErrorMessage and returns False.
  ''' </summary>
  Private Function ValidateNumeric(p_DisplayText As String,
                                   p_ValidationName As String,
                                   p_MinimumFieldText As String,
                                   p_MaximumFieldText As String,
                                   ByRef p_ErrorMessage As String) As Boolean
    Dim resourceServer As StringServer = Me.MakeStringServer("ValidateNumeric")

    Dim descriptiveName As String = Me.ResolvedValidationName(p_ValidationName)
    ' NaN signals a conversion failure, and DisplayText_TryConversionToDouble has already set the
    ' message.
    Dim doubleValue As Double = Me.DisplayText_TryConversionToDouble(p_DisplayText, p_ValidationName,
                                                                     p_ErrorMessage)
    If Double.IsNaN(doubleValue) Then
      Return False
    ElseIf Me.RequireIntegers AndAlso (Not Core.DoubleUtil.IsIntegerDoubleValue(doubleValue)) Then
      If String.IsNullOrEmpty(descriptiveName) Then
        p_ErrorMessage = resourceServer.ResourceString("Integer_WithoutValidationName")
      Else
        p_ErrorMessage = resourceServer.ResourceString("Integer_WithValidationName", descriptiveName)
      End If
      Return False
    Else
      If Not Me.SkipMagnitudeComparisons Then
        Dim minimumDescriptiveName As String = ""
        Dim maximumDescriptiveName As String = ""
        If Me.MinimumField IsNot Nothing Then minimumDescriptiveName = Me.MinimumField.ResolvedValidationName("")
        If Me.MaximumField IsNot Nothing Then maximumDescriptiveName = Me.MaximumField.ResolvedValidationName("")

        Dim minimumExists As Boolean = False
        Dim minNumericValue As Double = Double.NaN
        ' A fixed value takes priority; the field is consulted only when MinimumNumericValue is
        ' NaN.
        If Not Double.IsNaN(Me.MinimumNumericValue) Then
          minimumExists = True
          minNumericValue = Me.MinimumNumericValue
        ElseIf Me.MinimumField IsNot Nothing Then
          If Me.MinimumField.BasicValueType <> BasicValueType.Double Then
            Throw New InvalidOperationException("MinimumField is not numeric.")
          Else
            ' Without supplied text, the bound field validates its own control with magnitude
            ' checks off, so only its format counts, and its value is read only if that passes.
            ' Any exception there, such as an unattached field with no text, is swallowed and
            ' leaves no minimum. The flag is cleared in Finally, so the field's own later
            ' validations still apply its bounds.
            If p_MinimumFieldText Is Nothing Then
              Try
                Me.MinimumField.SkipMagnitudeComparisons = True
                Dim errorMessage As String = ""
                If Me.MinimumField.Validate("", errorMessage) Then
                  minimumExists = True
                  minNumericValue = Me.MinimumField.ReadDoubleFromControl
                End If
              Catch
              Finally
                Me.MinimumField.SkipMagnitudeComparisons = False
              End Try
            Else
              ' Supplied text is converted with the bound field's own settings, so its percent
              ' mode and infinity flags apply. A failed conversion leaves minimumExists False.
              minNumericValue = Me.MinimumField.DisplayTextToDouble(p_MinimumFieldText)
              minimumExists = Not Double.IsNaN(minNumericValue)
            End If

            ' Lower side of the disallowed pair: the entry is rejected when the bound field's
            ' value equals SmallerOfDisallowedNumericPair and this value equals
            ' GreaterOfDisallowedNumericPair. Example: with pair (0, 1) and minimum field 0, entry
            ' 1 fails; entry 1 with minimum field 0.5 goes on to the normal checks. A fixed
            ' MinimumNumericValue never triggers this check.
            If minimumExists AndAlso
               (Not Double.IsNaN(Me.SmallerOfDisallowedNumericPair)) AndAlso
               (Not Double.IsNaN(Me.GreaterOfDisallowedNumericPair)) AndAlso
               (minNumericValue.CompareTo(Me.SmallerOfDisallowedNumericPair) = 0) AndAlso
               (doubleValue.CompareTo(Me.GreaterOfDisallowedNumericPair) = 0) Then

              If String.IsNullOrEmpty(minimumDescriptiveName) OrElse
                 String.IsNullOrEmpty(descriptiveName) Then
                p_ErrorMessage = resourceServer.ResourceString("InvalidPair_WithoutValidationNames", Me.ValueToDisplayString_Double(minNumericValue), Me.ValueToDisplayString_Double(doubleValue))
              Else
                p_ErrorMessage = resourceServer.ResourceString("InvalidPair_WithValidationNames1", minimumDescriptiveName, descriptiveName) & vbCrLf &
                                 resourceServer.ResourceString("InvalidPair_WithValidationNames2", Me.ValueToDisplayString_Double(minNumericValue), Me.ValueToDisplayString_Double(doubleValue))
              End If
              Return False
            End If
          End If
        End If

        Dim maximumExists As Boolean = False
        Dim maxNumericValue As Double = Double.NaN
        If Not Double.IsNaN(Me.MaximumNumericValue) Then
          maximumExists = True
          maxNumericValue = Me.MaximumNumericValue
        ElseIf Me.MaximumField IsNot Nothing Then
          If Me.MaximumField.BasicValueType <> BasicValueType.Double Then
            Throw New InvalidOperationException("MaximumField is not numeric.")
          Else
            If p_MaximumFieldText Is Nothing Then
              Try
                Me.MaximumField.SkipMagnitudeComparisons = True
                Dim errorMessage As String = ""
                If Me.MaximumField.Validate("", errorMessage) Then
                  maximumExists = True
                  maxNumericValue = Me.MaximumField.ReadDoubleFromControl
                End If
              Catch
              Finally
                Me.MaximumField.SkipMagnitudeComparisons = False
              End Try
            Else
              maxNumericValue = Me.MaximumField.DisplayTextToDouble(p_MaximumFieldText)
              maximumExists = Not Double.IsNaN(maxNumericValue)
            End If

            ' Upper side of the pair: this value must equal the smaller member and the bound
            ' field's value the greater one. Example: with pair (0, 1), entry 0 with maximum field
            ' 1 fails.
            If maximumExists AndAlso
               (Not Double.IsNaN(Me.SmallerOfDisallowedNumericPair)) AndAlso
               (Not Double.IsNaN(Me.GreaterOfDisallowedNumericPair)) AndAlso
               (doubleValue.CompareTo(Me.SmallerOfDisallowedNumericPair) = 0) AndAlso
               (maxNumericValue.CompareTo(Me.GreaterOfDisallowedNumericPair) = 0) Then

              If String.IsNullOrEmpty(descriptiveName) OrElse
                 String.IsNullOrEmpty(maximumDescriptiveName) Then
                p_ErrorMessage = resourceServer.ResourceString("InvalidPair_WithoutValidationNames", Me.ValueToDisplayString_Double(doubleValue), Me.ValueToDisplayString_Double(maxNumericValue))
              Else
                p_ErrorMessage = resourceServer.ResourceString("InvalidPair_WithValidationNames1", descriptiveName, maximumDescriptiveName) & vbCrLf &
                                 resourceServer.ResourceString("InvalidPair_WithValidationNames2", Me.ValueToDisplayString_Double(doubleValue), Me.ValueToDisplayString_Double(maxNumericValue))
              End If
              Return False
            End If
          End If
        End If

        ' One more special case to handle - if a range of possible values is entered
        ' in Evolver as an integer with a column of potential values, and that has been rounded to the nearest thousand.
        If Me.AbsoluteValueSelectedInWhatIf AndAlso Not p_MinimumFieldText Is Nothing Then
          ' Text that is not a number leaves no minimum, and the parse bypasses the percent handling
          ' of DisplayTextToDouble. The value replaces any minimum found above, and MinimumExcluded
          ' is cleared until Validate restores it at its end.
          If Not Double.TryParse(p_MinimumFieldText, NumberStyles.Any, CultureInfo.CurrentCulture, minNumericValue) Then minNumericValue = Double.NaN
          minimumExists = Not Double.IsNaN(minNumericValue)
          Me.MinimumExcluded = False
        End If
        ' Example: an inclusive minimum of 5 rejects 4.9 and accepts 5, and with MinimumExcluded
        ' it rejects 5 as well. The message names the value when the bound is fixed, and names the
        ' other field when the bound came from one.
        If minimumExists Then
          If Me.MinimumExcluded Then
            If doubleValue <= minNumericValue Then
              If Me.MinimumField Is Nothing Then
                If String.IsNullOrEmpty(descriptiveName) Then
                  p_ErrorMessage = resourceServer.ResourceString("ShouldBeGreaterThanValue_WithoutValidationName", Me.ValueToDisplayString_Double(minNumericValue))
                Else
                  p_ErrorMessage = resourceServer.ResourceString("ShouldBeGreaterThanValue_WithValidationName", descriptiveName, Me.ValueToDisplayString_Double(minNumericValue))
                End If
              Else
                If String.IsNullOrEmpty(descriptiveName) OrElse
                   String.IsNullOrEmpty(minimumDescriptiveName) Then
                  p_ErrorMessage = resourceServer.ResourceString("ShouldBeGreaterThanField_WithoutValidationNames")
                Else
                  p_ErrorMessage = resourceServer.ResourceString("ShouldBeGreaterThanField_WithValidationNames", descriptiveName, minimumDescriptiveName)
                End If
              End If
              Return False
            End If
          ElseIf doubleValue < minNumericValue Then
            If Me.MinimumField Is Nothing Then
              If String.IsNullOrEmpty(descriptiveName) Then
                p_ErrorMessage = resourceServer.ResourceString("ShouldNotBeLessThanValue_WithoutValidationName", Me.ValueToDisplayString_Double(minNumericValue), Nothing)
              Else
                p_ErrorMessage = resourceServer.ResourceString("ShouldNotBeLessThanValue_WithValidationName", descriptiveName, Me.ValueToDisplayString_Double(minNumericValue))
              End If
            Else
              If String.IsNullOrEmpty(descriptiveName) OrElse
                 String.IsNullOrEmpty(minimumDescriptiveName) Then
                p_ErrorMessage = resourceServer.ResourceString("ShouldNotBeLessThanField_WithoutValidationNames")
              Else
                p_ErrorMessage = resourceServer.ResourceString("ShouldNotBeLessThanField_WithValidationNames", descriptiveName, minimumDescriptiveName)
              End If
            End If
            Return False
          End If
        End If

        ' Same scheme for the upper bound, with one difference. While the what-if flag is set, an
        ' excluded maximum is not checked at all, whereas an inclusive maximum still rejects
        ' values above it.
        If maximumExists Then
          If Me.MaximumExcluded Then
            If doubleValue >= maxNumericValue AndAlso Not Me.AbsoluteValueSelectedInWhatIf Then
              If Me.MaximumField Is Nothing Then
                If String.IsNullOrEmpty(descriptiveName) Then
                  p_ErrorMessage = resourceServer.ResourceString("ShouldBeSmallerThanValue_WithoutValidationName", Me.ValueToDisplayString_Double(maxNumericValue))
                Else
                  p_ErrorMessage = resourceServer.ResourceString("ShouldBeSmallerThanValue_WithValidationName", descriptiveName, Me.ValueToDisplayString_Double(maxNumericValue))
                End If
              Else
                If String.IsNullOrEmpty(descriptiveName) OrElse
                   String.IsNullOrEmpty(maximumDescriptiveName) Then
                  p_ErrorMessage = resourceServer.ResourceString("ShouldBeSmallerThanField_WithoutValidationNames")
                Else
                  p_ErrorMessage = resourceServer.ResourceString("ShouldBeSmallerThanField_WithValidationNames", descriptiveName, maximumDescriptiveName)
                End If
              End If
              Return False
            End If
          ElseIf doubleValue > maxNumericValue Then
            If Me.MaximumField Is Nothing Then
              If String.IsNullOrEmpty(descriptiveName) Then
                p_ErrorMessage = resourceServer.ResourceString("ShouldNotBeGreaterThanValue_WithoutValidationName", Me.ValueToDisplayString_Double(maxNumericValue))
              Else
                p_ErrorMessage = resourceServer.ResourceString("ShouldNotBeGreaterThanValue_WithValidationName", descriptiveName, Me.ValueToDisplayString_Double(maxNumericValue))
              End If
            Else
              If String.IsNullOrEmpty(descriptiveName) OrElse
                 String.IsNullOrEmpty(maximumDescriptiveName) Then
                p_ErrorMessage = resourceServer.ResourceString("ShouldNotBeGreaterThanField_WithoutValidationNames")
              Else
                p_ErrorMessage = resourceServer.ResourceString("ShouldNotBeGreaterThanField_WithValidationNames", descriptiveName, maximumDescriptiveName)
              End If
            End If
            Return False
          End If
        End If
      End If
      Return True
    End If
  End Function

  ''' <summary>
  ''' Converts display text to a Double, setting p_ErrorMessage and returning NaN on failure. The
  ''' percent sign is detected before any stripping, but it is stripped only when PercentSupport is
  ''' not DisallowPercent. A parsed value that carried the sign is divided by 100. Example: with
  ''' AllowPercentDefaultPercent, "12.5%" gives 0.125 and "12.5" gives 12.5.
  ''' </summary>
  Private Function DisplayText_TryConversionToDouble(p_DisplayText As String,
                                                     p_ValidationName As String,
                                                     ByRef p_ErrorMessage As String) As Double
    Dim containsPercentSign As Boolean = p_DisplayText.Trim.EndsWith(CultureInfo.CurrentCulture.NumberFormat.PercentSymbol)
    ' A trailing pair of apostrophes is stripped whatever PercentSupport is, and it does not scale
    ' the value.
    Dim containsActualPercentSign As Boolean = p_DisplayText.Trim.EndsWith("''")

    Dim resourceServer As StringServer = Me.MakeStringServer("CheckIfNumeric")

    If Me.PercentSupport <> TextManagerPercentSupport.DisallowPercent Then
      p_DisplayText = Trim(Core.StringUtil.RemoveTrailingString(p_DisplayText, CultureInfo.CurrentCulture.NumberFormat.PercentSymbol))
    End If
    If containsActualPercentSign Then p_DisplayText = Trim(Core.StringUtil.RemoveTrailingString(p_DisplayText, "''"))

    Dim langToUse As Language = Language.English
    If Me.ProductContext IsNot Nothing Then langToUse = Me.ProductContext.Language

    Dim doubleValue As Double
    Dim descriptiveName As String = Me.ResolvedValidationName(p_ValidationName)
    ' DoubleUtil.TryParse receives the product language along with the current culture. A NaN
    ' result counts as a failure, and an infinite result is accepted only when the matching Allow
    ' flag is set.
    If DoubleUtil.TryParse(p_DisplayText, NumberStyles.Any, CultureInfo.CurrentCulture, langToUse, doubleValue) AndAlso
       (Not Double.IsNaN(doubleValue)) Then

      If Not Me.AllowNegativeInfinity And Double.IsNegativeInfinity(doubleValue) Then
        If String.IsNullOrEmpty(descriptiveName) Then
          p_ErrorMessage = resourceServer.ResourceString("CannotBeNegativeInfinity_WithoutValidationName")
        Else
          p_ErrorMessage = resourceServer.ResourceString("CannotBeNegativeInfinity_WithValidationName", descriptiveName)
        End If
        Return Double.NaN
      ElseIf Not Me.AllowPositiveInfinity And Double.IsPositiveInfinity(doubleValue) Then
        If String.IsNullOrEmpty(descriptiveName) Then
          p_ErrorMessage = resourceServer.ResourceString("CannotBePositiveInfinity_WithoutValidationName")
        Else
          p_ErrorMessage = resourceServer.ResourceString("CannotBePositiveInfinity_WithValidationName", descriptiveName)
        End If
        Return Double.NaN
      Else
        ' Scaling happens after the infinity checks; dividing an allowed infinity leaves it
        ' infinite.
        If containsPercentSign Then doubleValue = doubleValue / 100.0#
        Return doubleValue
      End If
    Else
      If String.IsNullOrEmpty(descriptiveName) Then
        p_ErrorMessage = resourceServer.ResourceString("ShouldBeANumber_WithoutValidationName")
      Else
        p_ErrorMessage = resourceServer.ResourceString("ShouldBeANumber_WithValidationName", descriptiveName)
      End If
      Return Double.NaN
    End If

  End Function

  ''' <summary>
  ''' Date validation runs in this order: conversion, the absolute floor and ceiling, and then,
  ''' unless SkipMagnitudeComparisons is set, the field-based bounds with their disallowed pairs and
  ''' the range checks. Infinity entries carry an infinite OA serial and skip the absolute limits.
  ''' </summary>
  Private Function ValidateDate(p_DisplayText As String,
                                p_ValidationName As String,
                                p_MinimumFieldText As String,
                                p_MaximumFieldText As String,
                                ByRef p_ErrorMessage As String) As Boolean
    Dim resourceServer As StringServer = Me.MakeStringServer("ValidateDate")

    Dim dateValue As Date
    Dim oadateValue As Double
    If Not Me.DisplayText_TryConversionToDate(p_DisplayText, p_ValidationName, p_ErrorMessage, dateValue, oadateValue) Then
      Return False
    End If

    Dim descriptiveName As String = Me.ResolvedValidationName(p_ValidationName)
    Dim minimumAllowedValue As Date = Date.FromOADate(61.0)
    Dim maximumAllowedValue As Date = Date.FromOADate(2958465.0)

    ' The absolute floor check runs when no fixed minimum is set, when the fixed minimum lies
    ' below the floor, or in skip mode. A fixed minimum at or above the floor makes this check
    ' redundant, because the later range check is stricter. Example: with MinimumDate Nothing, a
    ' parsed date before the serial-61 date fails here.
    If (Me.MinimumDate Is Nothing) OrElse (minimumAllowedValue > CDate(Me.MinimumDate)) OrElse Me.SkipMagnitudeComparisons Then
      If (Not Double.IsInfinity(oadateValue)) AndAlso
         (dateValue < minimumAllowedValue) Then
        If String.IsNullOrEmpty(descriptiveName) Then
          p_ErrorMessage = resourceServer.ResourceString("ShouldNotBeLessThanValue_WithoutValidationName", Me.ValueToDisplayString_Date(minimumAllowedValue))
        Else
          p_ErrorMessage = resourceServer.ResourceString("ShouldNotBeLessThanValue_WithValidationName", descriptiveName, Me.ValueToDisplayString_Date(minimumAllowedValue))
        End If
        Return False
      End If
    End If

    If (Me.MaximumDate Is Nothing) OrElse (maximumAllowedValue < CDate(Me.MaximumDate)) OrElse Me.SkipMagnitudeComparisons Then
      If (Not Double.IsInfinity(oadateValue)) AndAlso
         (dateValue > maximumAllowedValue) Then
        If String.IsNullOrEmpty(descriptiveName) Then
          p_ErrorMessage = resourceServer.ResourceString("ShouldNotBeGreaterThanValue_WithoutValidationName", Me.ValueToDisplayString_Date(maximumAllowedValue))
        Else
          p_ErrorMessage = resourceServer.ResourceString("ShouldNotBeGreaterThanValue_WithValidationName", descriptiveName, Me.ValueToDisplayString_Date(maximumAllowedValue))
        End If
        Return False
      End If
    End If

    If Not Me.SkipMagnitudeComparisons Then
      Dim minimumDescriptiveName As String = ""
      Dim maximumDescriptiveName As String = ""
      If Me.MinimumField IsNot Nothing Then minimumDescriptiveName = Me.MinimumField.ResolvedValidationName("")
      If Me.MaximumField IsNot Nothing Then maximumDescriptiveName = Me.MaximumField.ResolvedValidationName("")

      Dim minimumExists As Boolean = False
      Dim minimumDateValue As Date? = Nothing
      ' A fixed MinimumDate takes priority. The field is consulted only when MinimumDate is
      ' Nothing, and the field's type must be Date.
      If Me.MinimumDate IsNot Nothing Then
        minimumExists = True
        minimumDateValue = Me.MinimumDate
      ElseIf Me.MinimumField IsNot Nothing Then
        If Me.MinimumField.BasicValueType <> BasicValueType.Date Then
          Throw New InvalidOperationException("MinimumField is not of the date type.")
        Else
          If p_MinimumFieldText Is Nothing Then
            Try
              Me.MinimumField.SkipMagnitudeComparisons = True
              Dim errorMessage As String = ""
              If Me.MinimumField.Validate("", errorMessage) Then
                minimumExists = True
                minimumDateValue = Me.MinimumField.ReadDateFromControl
              End If
            Catch
            Finally
              Me.MinimumField.SkipMagnitudeComparisons = False
            End Try
          Else
            minimumDateValue = Me.MinimumField.DisplayTextToDate(p_MinimumFieldText)
            minimumExists = minimumDateValue.HasValue
          End If

          ' Lower side of the date pair: the entry is rejected when this date is on or after
          ' GreaterOfDisallowedDatePair and the minimum field's date is on or before
          ' SmallerOfDisallowedDatePair. The lifted comparisons against Date? values are tested
          ' against True, so they count only when both sides have values.
          If minimumExists AndAlso
             Me.SmallerOfDisallowedDatePair IsNot Nothing AndAlso
             Me.GreaterOfDisallowedDatePair IsNot Nothing AndAlso
             ((dateValue >= Me.GreaterOfDisallowedDatePair) = True) AndAlso
             ((minimumDateValue.Value <= Me.SmallerOfDisallowedDatePair) = True) Then
            If String.IsNullOrEmpty(descriptiveName) OrElse
                 String.IsNullOrEmpty(minimumDescriptiveName) Then
              p_ErrorMessage = resourceServer.ResourceString("InvalidPair_WithoutValidationNames", Me.ValueToDisplayString_Date(dateValue), Me.ValueToDisplayString_Date(minimumDateValue.Value))
            Else
              p_ErrorMessage = resourceServer.ResourceString("InvalidPair_WithValidationNames1", descriptiveName, minimumDescriptiveName, Nothing) & vbCrLf &
                               resourceServer.ResourceString("InvalidPair_WithValidationNames2", Me.ValueToDisplayString_Date(dateValue), Me.ValueToDisplayString_Date(minimumDateValue.Value))
            End If
            Return False
          End If
        End If
      End If

      Dim maximumExists As Boolean = False
      Dim maximumDateValue As Date? = Nothing
      If Me.MaximumDate IsNot Nothing Then
        maximumExists = True
        maximumDateValue = Me.MaximumDate
      ElseIf Me.MaximumField IsNot Nothing Then
        If Me.MaximumField.BasicValueType <> BasicValueType.Date Then
          Throw New InvalidOperationException("MaximumField is not of the date type.")
        Else
          If p_MaximumFieldText Is Nothing Then
            Try
              Me.MaximumField.SkipMagnitudeComparisons = True
              Dim errorMessage As String = ""
              If Me.MaximumField.Validate("", errorMessage) Then
                maximumExists = True
                maximumDateValue = Me.MaximumField.ReadDateFromControl
              End If
            Catch
            Finally
              Me.MaximumField.SkipMagnitudeComparisons = False
            End Try
          Else
            maximumDateValue = Me.MaximumField.DisplayTextToDate(p_MaximumFieldText)
            maximumExists = maximumDateValue.HasValue
          End If

          ' Maximum side: the entry is rejected when this date is on or before
          ' SmallerOfDisallowedDatePair and the maximum field's date is on or after
          ' GreaterOfDisallowedDatePair.
          If maximumExists AndAlso
             Me.SmallerOfDisallowedDatePair IsNot Nothing AndAlso
             Me.GreaterOfDisallowedDatePair IsNot Nothing AndAlso
             ((dateValue <= Me.SmallerOfDisallowedDatePair) = True) AndAlso
             ((maximumDateValue.Value >= Me.GreaterOfDisallowedDatePair) = True) Then
            If String.IsNullOrEmpty(descriptiveName) OrElse
                 String.IsNullOrEmpty(maximumDescriptiveName) Then
              p_ErrorMessage = resourceServer.ResourceString("InvalidPair_WithoutValidationNames", Me.ValueToDisplayString_Date(dateValue), Me.ValueToDisplayString_Date(maximumDateValue.Value))
            Else
              p_ErrorMessage = resourceServer.ResourceString("InvalidPair_WithValidationNames1", descriptiveName, maximumDescriptiveName, Nothing) & vbCrLf &
                               resourceServer.ResourceString("InvalidPair_WithValidationNames2", Me.ValueToDisplayString_Date(dateValue), Me.ValueToDisplayString_Date(maximumDateValue.Value))
            End If
            Return False
          End If
        End If
      End If

      ' HasValue is tested rather than minimumExists because a bound field with a permitted blank
      ' validates but reads back Nothing. Date.CompareTo receives the boxed nullable, which holds
      ' a Date at this point.
      If minimumDateValue.HasValue Then

        If Me.MinimumExcluded Then
          If dateValue.CompareTo(minimumDateValue) <= 0 Then
            If Me.MinimumField Is Nothing Then
              If String.IsNullOrEmpty(descriptiveName) Then
                p_ErrorMessage = resourceServer.ResourceString("ShouldBeGreaterThanValue_WithoutValidationName", Me.ValueToDisplayString_Date(minimumDateValue.Value))
              Else
                p_ErrorMessage = resourceServer.ResourceString("ShouldBeGreaterThanValue_WithValidationName", descriptiveName, Me.ValueToDisplayString_Date(minimumDateValue.Value))
              End If
            Else
              If String.IsNullOrEmpty(descriptiveName) OrElse
                 String.IsNullOrEmpty(minimumDescriptiveName) Then
                p_ErrorMessage = resourceServer.ResourceString("ShouldBeGreaterThanField_WithoutValidationNames")
              Else
                p_ErrorMessage = resourceServer.ResourceString("ShouldBeGreaterThanField_WithValidationNames", descriptiveName, minimumDescriptiveName)
              End If
            End If
            Return False
          End If
        ElseIf dateValue.CompareTo(minimumDateValue) < 0 Then
          If Me.MinimumField Is Nothing Then
            If String.IsNullOrEmpty(descriptiveName) Then
              p_ErrorMessage = resourceServer.ResourceString("ShouldNotBeLessThanValue_WithoutValidationName", Me.ValueToDisplayString_Date(minimumDateValue.Value))
            Else
              p_ErrorMessage = resourceServer.ResourceString("ShouldNotBeLessThanValue_WithValidationName", descriptiveName, Me.ValueToDisplayString_Date(minimumDateValue.Value))
            End If
          Else
            If String.IsNullOrEmpty(descriptiveName) OrElse
               String.IsNullOrEmpty(minimumDescriptiveName) Then
              p_ErrorMessage = resourceServer.ResourceString("ShouldNotBeLessThanField_WithoutValidationNames")
            Else
              p_ErrorMessage = resourceServer.ResourceString("ShouldNotBeLessThanField_WithValidationNames", descriptiveName, minimumDescriptiveName)
            End If
          End If
          Return False
        End If
      End If

      ' Mirror of the lower check: an excluded maximum also rejects the same date, while an
      ' inclusive one rejects only later dates. Unlike ValidateNumeric, the what-if flag plays no
      ' part here.
      If maximumDateValue.HasValue Then

        If Me.MaximumExcluded Then
          If dateValue.CompareTo(maximumDateValue) >= 0 Then
            If Me.MaximumField Is Nothing Then
              If String.IsNullOrEmpty(descriptiveName) Then
                p_ErrorMessage = resourceServer.ResourceString("ShouldBeSmallerThanValue_WithoutValidationName", Me.ValueToDisplayString_Date(maximumDateValue.Value))
              Else
                p_ErrorMessage = resourceServer.ResourceString("ShouldBeSmallerThanValue_WithValidationName", descriptiveName, Me.ValueToDisplayString_Date(maximumDateValue.Value))

              End If
            Else
              If String.IsNullOrEmpty(descriptiveName) OrElse
              String.IsNullOrEmpty(maximumDescriptiveName) Then
                p_ErrorMessage = resourceServer.ResourceString("ShouldBeSmallerThanField_WithoutValidationNames")
              Else
                p_ErrorMessage = resourceServer.ResourceString("ShouldBeSmallerThanField_WithValidationNames", descriptiveName, maximumDescriptiveName)
              End If
            End If
            Return False
          End If
        ElseIf dateValue.CompareTo(maximumDateValue) > 0 Then
          If Me.MaximumField Is Nothing Then
            If String.IsNullOrEmpty(descriptiveName) Then
              p_ErrorMessage = resourceServer.ResourceString("ShouldNotBeGreaterThanValue_WithoutValidationName", Me.ValueToDisplayString_Date(maximumDateValue.Value))
            Else
              p_ErrorMessage = resourceServer.ResourceString("ShouldNotBeGreaterThanValue_WithValidationName", descriptiveName, Me.ValueToDisplayString_Date(maximumDateValue.Value))
            End If
          Else
            If String.IsNullOrEmpty(descriptiveName) OrElse
               String.IsNullOrEmpty(maximumDescriptiveName) Then
              p_ErrorMessage = resourceServer.ResourceString("ShouldNotBeGreaterThanField_WithoutValidationNames")
            Else
              p_ErrorMessage = resourceServer.ResourceString("ShouldNotBeGreaterThanField_WithValidationNames", descriptiveName, maximumDescriptiveName)
            End If
          End If
          Return False
        End If
      End If
    End If

    Return True
  End Function

  ''' <summary>
  ''' Recognizes infinity words first, then ordinary dates, and fills p_DateValue and p_OADateValue.
  ''' Allowed infinity words give the floor or ceiling date with an infinite serial, while
  ''' disallowed ones fail. Unparseable text fails with the floor date and NaN. A parsed date whose
  ''' serial DateUtil cannot produce still succeeds, with NaN as the serial.
  ''' </summary>
  Private Function DisplayText_TryConversionToDate(p_DisplayText As String,
                                                   p_ValidationName As String,
                                                   ByRef p_ErrorMessage As String,
                                                   ByRef p_DateValue As Date,
                                                   Optional ByRef p_OADateValue As Double = Double.NaN) _
                                                                              As Boolean
    Dim locale As Language = Language.English
    If Me.ProductContext IsNot Nothing Then locale = Me.ProductContext.Language

    Dim resourceServer As StringServer = Me.MakeStringServer("CheckIfDate")
    ' Infinity errors use the messages of the numeric category, the same keys that
    ' DisplayText_TryConversionToDouble uses.
    Dim stringServerForNumerics As StringServer = Me.MakeStringServer("CheckIfNumeric")

    If DoubleUtil.StringRepresentsNegativeInfinity(p_DisplayText, locale) Then
      If Me.AllowNegativeInfinity Then
        p_DateValue = Date.FromOADate(61.0)
        p_OADateValue = Double.NegativeInfinity
        Return True
      Else
        If String.IsNullOrEmpty(Me.ResolvedValidationName(p_ValidationName)) Then
          p_ErrorMessage = stringServerForNumerics.ResourceString("CannotBeNegativeInfinity_WithoutValidationName")
        Else
          p_ErrorMessage = stringServerForNumerics.ResourceString("CannotBeNegativeInfinity_WithValidationName", Me.ResolvedValidationName(p_ValidationName))
        End If
        p_DateValue = Date.FromOADate(61.0)
        p_OADateValue = Double.NaN
        Return False
      End If
    ElseIf DoubleUtil.StringRepresentsPositiveInfinity(p_DisplayText, locale) Then
      If Me.AllowPositiveInfinity Then
        p_DateValue = Date.FromOADate(2958465.0)
        p_OADateValue = Double.PositiveInfinity
        Return True
      Else
        If String.IsNullOrEmpty(Me.ResolvedValidationName(p_ValidationName)) Then
          p_ErrorMessage = stringServerForNumerics.ResourceString("CannotBePositiveInfinity_WithoutValidationName")
        Else
          p_ErrorMessage = stringServerForNumerics.ResourceString("CannotBePositiveInfinity_WithValidationName", Me.ResolvedValidationName(p_ValidationName))
        End If
        p_DateValue = Date.FromOADate(2958465.0)
        p_OADateValue = Double.NaN
        Return False
      End If
    Else
      ' Date.TryParse uses the current culture, while the infinity words follow the product
      ' language.
      If Not Date.TryParse(p_DisplayText.Trim, p_DateValue) Then
        If String.IsNullOrEmpty(Me.ResolvedValidationName(p_ValidationName)) Then
          p_ErrorMessage = resourceServer.ResourceString("WithoutValidationName")
        Else
          p_ErrorMessage = resourceServer.ResourceString("WithValidationName", Me.ResolvedValidationName(p_ValidationName))
        End If
        p_DateValue = Date.FromOADate(61.0)
        p_OADateValue = Double.NaN
        Return False
      Else
        If Not DateUtil.TryConvertToOADate(p_DateValue, p_OADateValue) Then p_OADateValue = Double.NaN
        Return True
      End If
    End If
  End Function

  ''' <summary>
  ''' Accepts only text that Boolean.TryParse accepts, meaning True or False in any letter case. The
  ''' messages receive both words as arguments.
  ''' </summary>
  Private Function DisplayString_CheckIfBoolean(p_DisplayText As String,
                                                p_ValidationName As String,
                                                ByRef p_ErrorMessage As String) As Boolean
    Dim resourceServer As StringServer = Me.MakeStringServer("CheckIfBoolean")
    Dim dummy As Boolean
    If Boolean.TryParse(p_DisplayText, dummy) Then
      Return True
    Else
      If String.IsNullOrEmpty(Me.ResolvedValidationName(p_ValidationName)) Then
        p_ErrorMessage = resourceServer.ResourceString("WithoutValidationName", True.ToString, False.ToString)
      Else
        p_ErrorMessage = resourceServer.ResourceString("WithValidationName", Me.ResolvedValidationName(p_ValidationName), True.ToString, False.ToString)
      End If
      Return False
    End If
  End Function

#End Region

#Region " Event handlers. "

  ''' <summary>
  ''' The sender replaces the editor captured at construction, so DisplayedText and error display
  ''' follow the editor that last changed its value.
  ''' </summary>
  Private Sub m_RepositoryItem_EditValueChanged(sender As Object, e As EventArgs) Handles m_RepositoryItem.EditValueChanged
    Me.m_BaseEdit = CType(sender, BaseEdit)
  End Sub

  ''' <summary>
  ''' In a Date-typed manager, the raw value's text is parsed and reformatted, so floor and ceiling
  ''' dates display as infinity words and other dates in the "G" pattern. Text that does not parse
  ''' is shown unchanged. Other types keep the default display text.
  ''' </summary>
  Private Sub m_RepositoryItem_CustomDisplayText(sender As Object, e As CustomDisplayTextEventArgs) Handles m_RepositoryItem.CustomDisplayText
    If Me.BasicValueType = BasicValueType.Date Then
      Dim displayText As String = If(e.Value Is Nothing, Nothing, e.Value.ToString)
      If Not String.IsNullOrWhiteSpace(displayText) Then
        Dim dateValue As Date? = Me.DisplayTextToDate(displayText)
        If dateValue IsNot Nothing Then
          e.DisplayText = Me.DateToDisplayText(dateValue.Value)
        Else
          e.DisplayText = displayText
        End If
      End If
    End If

  End Sub

  ''' <summary>
  ''' In a Date-typed editor, infinity words are turned into the floor or ceiling Date before the
  ''' value is stored, and CustomDisplayText then shows them as the words again. Disallowed
  ''' infinities give NaN and ordinary dates a finite serial, and both leave the new value
  ''' untouched.
  ''' </summary>
  Private Sub m_RepositoryItem_EditValueChanging(sender As Object, e As ChangingEventArgs) Handles m_RepositoryItem.EditValueChanging
    If Me.BasicValueType = BasicValueType.Date Then
      Dim oadateValue As Double = If(e.NewValue Is Nothing, Double.NaN, Me.DisplayTextToOADate(e.NewValue.ToString))
      If Not Double.IsNaN(oadateValue) Then
        If Double.IsNegativeInfinity(oadateValue) Then
          e.NewValue = Date.FromOADate(61.0)
        ElseIf Double.IsPositiveInfinity(oadateValue) Then
          e.NewValue = Date.FromOADate(2958465.0)
        End If
      End If
    End If
  End Sub

  ''' <summary>
  ''' Re-entry guard for HandleTextChange.
  ''' </summary>
  Private m_PreventEvents As Boolean

  ''' <summary>
  ''' With RequirePercent, appends the culture's percent symbol to finite numeric text that lacks
  ''' it, so "12.5" becomes "12.5%". The guard is set while the text is rewritten, so a nested call
  ''' does nothing. It is cleared in Finally even when the conversion throws, for example when there
  ''' is no ProductContext.
  ''' </summary>
  Protected Sub HandleTextChange()
    Dim l_DisplayText As String = Nothing
    Dim l_ErrorMessage As String = Nothing
    If Not Me.m_PreventEvents AndAlso Me.PercentSupport = TextManagerPercentSupport.RequirePercent Then
      Try
        Me.m_PreventEvents = True
        l_DisplayText = Me.DisplayedText
        If Not l_DisplayText.Trim.EndsWith(CultureInfo.CurrentCulture.NumberFormat.PercentSymbol) Then
          Dim doubleValue As Double =
                     Me.DisplayText_TryConversionToDouble(l_DisplayText, "the field", l_ErrorMessage)
          If (Not Double.IsNaN(doubleValue)) AndAlso (Not Double.IsInfinity(doubleValue)) Then
            ' TrimEnd with an empty array removes trailing white space before the symbol is
            ' appended.
            Me.DisplayedText = l_DisplayText.TrimEnd(New Char() {}) & CultureInfo.CurrentCulture.NumberFormat.PercentSymbol
          End If
        End If
      Finally
        Me.m_PreventEvents = False
      End Try
    End If
  End Sub

#End Region

#Region " Support methods. "

  ''' <summary>
  ''' A Control is checked before a string, so a control's live text becomes the name source.
  ''' Nothing leaves both sources as ResetBasicSettings cleared them, and any other type throws
  ''' ArgumentException.
  ''' </summary>
  Protected Sub ProcessDefaultValidationNameOrControlParam(p_DefaultValidationNameOrControl As Object)
    If p_DefaultValidationNameOrControl IsNot Nothing Then
      If GetType(Windows.Forms.Control).IsInstanceOfType(p_DefaultValidationNameOrControl) Then
        Me.ControlWithValidationName = CType(p_DefaultValidationNameOrControl, Windows.Forms.Control)
      ElseIf GetType(String).IsInstanceOfType(p_DefaultValidationNameOrControl) Then
        Me.DefaultValidationName = CStr(p_DefaultValidationNameOrControl)
      Else
        Throw New ArgumentException("p_DefaultValidationNameOrControl must be a Control or a string.")
      End If
    End If
  End Sub

#End Region

#Region " ProductContext object. "

  Private Property m_ProductContext As WinFormsProductContext

  Public Property ProductContext As WinFormsProductContext
    Get
      Return Me.m_ProductContext
    End Get
    Set(p_ProductContext As WinFormsProductContext)
      Me.m_ProductContext = p_ProductContext
    End Set
  End Property

  ''' <summary>
  ''' Every path that can produce a message builds a StringServer here, usually before it knows one
  ''' is needed. A missing ProductContext therefore makes those paths throw PalException even for
  ''' valid input.
  ''' </summary>
  Protected Function MakeStringServer(p_Subcategory As String) As StringServer
    If Me.m_ProductContext Is Nothing Then
      Throw New PalException("DisplayTextManager cannot make a StringServer, because " & _
                                    "the ProductContext is missing.")
    End If
    Return Me.m_ProductContext.CreateStringServer(LocalizedStringCategory.WinForms, p_Subcategory)

  End Function

#End Region

End Class
