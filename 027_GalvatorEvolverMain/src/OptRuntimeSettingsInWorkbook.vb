' Run stopping conditions (trial count, elapsed time, progress and formula) and the stop-on-errors
' flag, stored in the workbook's hidden sheet through the model's default HiddenSheet property
' with True. Every access therefore first makes sure the sheet exists, creating it with user
' defaults when it is missing. Numeric setters run the validators before writing. The stop formula
' is kept in a single stored form: setters check it and convert it to a fully qualified US English
' formula relative to the active sheet. Getters convert that stored text back for display, as
' either US or local text.
Option Strict On
Option Explicit On

Imports Galvator.DT.XLUtil

Public Class OptRuntimeSettingsInWorkbook
  Inherits OptRuntimeSettings

  ''' <summary>
  ''' Keeps the typed model so the accessors can reach its default HiddenSheet property.
  ''' </summary>
  Public Sub New(ByVal p_Model As OptModelInWorkbook)
    MyBase.New(p_Model)
    m_ModelInWorkbook = p_Model
  End Sub

  ''' <summary>
  ''' Each stopping condition flag is stored apart from its parameters, so turning a condition off
  ''' keeps its count, span, threshold or formula.
  ''' </summary>
  Overrides Property TrialCountStoppingCondition() As Boolean
    Get
      Return m_ModelInWorkbook(True).RuntimeSettings_TrialCountStoppingCondition
    End Get
    Set(ByVal Value As Boolean)
      m_ModelInWorkbook(True).RuntimeSettings_TrialCountStoppingCondition = Value
    End Set
  End Property

  Overrides Property TrialCount() As Double
    Get
      Return m_ModelInWorkbook(True).RuntimeSettings_TrialCount
    End Get
    Set(ByVal Value As Double)
      ' Validation comes before the write, so a rejected count leaves the stored value as it was.
      TrialCount_Validate(Value)
      m_ModelInWorkbook(True).RuntimeSettings_TrialCount = Value
    End Set
  End Property

  Overrides Property TimeSpanStoppingCondition() As Boolean
    Get
      Return m_ModelInWorkbook(True).RuntimeSettings_TimeSpanStoppingCondition
    End Get
    Set(ByVal Value As Boolean)
      m_ModelInWorkbook(True).RuntimeSettings_TimeSpanStoppingCondition = Value
    End Set
  End Property

  Overrides Property TimeSpan() As Double
    Get
      Return m_ModelInWorkbook(True).RuntimeSettings_TimeSpan
    End Get
    Set(ByVal Value As Double)
      TimeSpan_Validate(Value)
      m_ModelInWorkbook(True).RuntimeSettings_TimeSpan = Value
    End Set
  End Property

  ''' <summary>
  ''' The unit is written without validation, unlike the numeric span.
  ''' </summary>
  Overrides Property TimeSpanUnit() As OptimizerTimeSpanUnit
    Get
      Return m_ModelInWorkbook(True).RuntimeSettings_TimeSpanUnit
    End Get
    Set(ByVal Value As OptimizerTimeSpanUnit)
      m_ModelInWorkbook(True).RuntimeSettings_TimeSpanUnit = Value
    End Set
  End Property

  Overrides Property ProgressStoppingCondition() As Boolean
    Get
      Return m_ModelInWorkbook(True).RuntimeSettings_ProgressStoppingCondition
    End Get
    Set(ByVal Value As Boolean)
      m_ModelInWorkbook(True).RuntimeSettings_ProgressStoppingCondition = Value
    End Set
  End Property

  Overrides Property ProgressMaxChange() As Double
    Get
      Return m_ModelInWorkbook(True).RuntimeSettings_ProgressMaxChange
    End Get
    Set(ByVal Value As Double)
      ProgressMaxChange_Validate(Value)
      m_ModelInWorkbook(True).RuntimeSettings_ProgressMaxChange = Value
    End Set
  End Property

  ''' <summary>
  ''' ProgressMaxChange_Validate receives only the value, not this flag. A change to the flag is
  ''' therefore not checked against the stored maximum change.
  ''' </summary>
  Overrides Property ProgressMaxChangeIsPercent() As Boolean
    Get
      Return m_ModelInWorkbook(True).RuntimeSettings_ProgressMaxChangeIsPercent
    End Get
    Set(ByVal Value As Boolean)
      m_ModelInWorkbook(True).RuntimeSettings_ProgressMaxChangeIsPercent = Value
    End Set
  End Property

  Overrides Property ProgressTrialCount() As Double
    Get
      Return m_ModelInWorkbook(True).RuntimeSettings_ProgressTrialCount
    End Get
    Set(ByVal Value As Double)
      ProgressTrialCount_Validate(Value)
      m_ModelInWorkbook(True).RuntimeSettings_ProgressTrialCount = Value
    End Set
  End Property

  Overrides Property FormulaStoppingCondition() As Boolean
    Get
      Return m_ModelInWorkbook(True).RuntimeSettings_FormulaStoppingCondition
    End Get
    Set(ByVal Value As Boolean)
      m_ModelInWorkbook(True).RuntimeSettings_FormulaStoppingCondition = Value
    End Set
  End Property

  ''' <summary>Gets or sets the stop formula.</summary>
  ''' <value>A string that must start with the formula equals sign ('='). The formula must be expressed in Excel's "R1C1" formulas and must be stated in the US Internationalization format.</value>
  ''' <remarks>See property FormulaLocal for a version of this property that is stated in the user's native internationalization format.</remarks>
  Overrides Property Formula() As String
    Get
      ' Differs from FormulaLocal only in the third argument, False here and True there, which
      ' selects US or local text. The active sheet is passed as the reference sheet, so the
      ' returned text can depend on which sheet is active when the property is read.
      Return FormulaUtil.PrepareStoredFormulaForDisplay(m_ModelInWorkbook.Context, _
                                                        m_ModelInWorkbook(True).RuntimeSettings_Formula, _
                                                        False, _
                                                        CType(m_ModelInWorkbook.ExcelWorkbook.ActiveSheet, Microsoft.Office.Interop.Excel.Worksheet), _
                                                        False)
    End Get
    Set(ByVal Value As String)
      ' A Nothing value is rejected before validation. An invalid formula raises
      ' ArgumentException, and nothing is stored.
      If Value Is Nothing Then Throw New ArgumentNullException("value")
      If FormulaUtil.FormulaIsValid(m_ModelInWorkbook.Context, Value, False) = False Then Throw New ArgumentException("Invalid formula.")

      ' Both Formula and FormulaLocal store the output of
      ' GetFullyQualifiedFormulaInUSEnglishFormat, so they read and write one shared stored value.
      ' The active sheet is the context used to qualify the references.
      m_ModelInWorkbook(True).RuntimeSettings_Formula = FormulaUtil.GetFullyQualifiedFormulaInUSEnglishFormat(m_ModelInWorkbook.Context, _
                                                                                                              Value, _
                                                                                                              False, _
                                                                                                              CType(m_ModelInWorkbook.ExcelWorkbook.ActiveSheet, Microsoft.Office.Interop.Excel.Worksheet), _
                                                                                                              Nothing)
    End Set
  End Property

  Overrides Property FormulaLocal() As String
    Get
      Return FormulaUtil.PrepareStoredFormulaForDisplay(m_ModelInWorkbook.Context, _
                                                        m_ModelInWorkbook(True).RuntimeSettings_Formula, _
                                                        True, _
                                                        CType(m_ModelInWorkbook.ExcelWorkbook.ActiveSheet, Microsoft.Office.Interop.Excel.Worksheet), _
                                                        False)
    End Get
    Set(ByVal Value As String)
      ' Same checks as Formula, except that True makes the text be validated and converted as
      ' local formula syntax.
      If Value Is Nothing Then Throw New ArgumentNullException("value")
      If FormulaUtil.FormulaIsValid(m_ModelInWorkbook.Context, Value, True) = False Then Throw New ArgumentException("Invalid formula.")

      m_ModelInWorkbook(True).RuntimeSettings_Formula = FormulaUtil.GetFullyQualifiedFormulaInUSEnglishFormat(m_ModelInWorkbook.Context, _
                                                                                                              Value, _
                                                                                                              True, _
                                                                                                              CType(m_ModelInWorkbook.ExcelWorkbook.ActiveSheet, Microsoft.Office.Interop.Excel.Worksheet), _
                                                                                                              Nothing)
    End Set
  End Property

  Overrides Property StopOnErrors() As Boolean
    Get
      Return m_ModelInWorkbook(True).RuntimeSettings_StopOnErrors
    End Get
    Set(ByVal Value As Boolean)
      m_ModelInWorkbook(True).RuntimeSettings_StopOnErrors = Value
    End Set
  End Property
End Class
