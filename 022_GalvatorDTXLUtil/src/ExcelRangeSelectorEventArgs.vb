' Holds what is needed to ask the user to pick an Excel range and to deliver the answer. The
' constructor used fixes one of three modes: a callback that receives the Range, an advanced
' callback that receives the full RangeQueryResult, or an ExcelDisplayTextManager. In manager
' mode, the manager's control supplies the starting text and receives the picked value. Invoke
' runs the query; when the result is Nothing (the user cancelled), it calls the optional cancel
' callback instead. In manager mode, ValidateWithTextManager chains the manager's named validation
' with an optional custom check.
Imports Microsoft.Office.Interop

''' <summary>
''' Returns False to reject a candidate range during the query.
''' </summary>
Public Delegate Function ExcelRangeSelectorValidationCallback(ByVal r As Excel.Range) As Boolean
Public Delegate Sub ExcelRangeSelectorCancelCallback()
Public Delegate Sub ExcelRangeSelectorCallback(ByVal r As Excel.Range)
Public Delegate Sub ExcelRangeSelectorAdvancedCallback(ByVal r As RangeQueryResult)


Public Class ExcelRangeSelectorEventArgs
    Inherits System.EventArgs

    Dim m_Context As AddinContext
    Dim m_DefaultText As String
    Dim m_Callback As ExcelRangeSelectorCallback
    Dim m_AdvancedCallback As ExcelRangeSelectorAdvancedCallback
    Dim m_ValidationCallback As ExcelRangeSelectorValidationCallback
    Dim m_CancelCallback As ExcelRangeSelectorCancelCallback
    Dim m_Prompt As String
    Dim m_DisplayTextManager As ExcelDisplayTextManager
    ''' <summary>
    ''' Read only in manager mode; the first two constructors leave it False.
    ''' </summary>
    Dim m_PerformManagerValidation As Boolean
    ''' <summary>
    ''' Initialised to "" so the first two constructors, which never set it, leave an empty name.
    ''' </summary>
    Dim m_ValidationName As String = ""

    Public Sub New(ByVal p_Context As AddinContext,
                   ByVal p_Callback As ExcelRangeSelectorCallback,
                   Optional ByVal p_DefaultText As String = "",
                   Optional ByVal p_Prompt As String = "",
                   Optional ByVal p_ValidationCallback As ExcelRangeSelectorValidationCallback = Nothing,
                   Optional ByVal p_CancelCallback As ExcelRangeSelectorCancelCallback = Nothing)
        MyBase.New()
        m_Context = p_Context
        m_Callback = p_Callback
        ' An empty prompt falls back to the localised select-range message; all three constructors
        ' use the same fallback.
        If p_Prompt = "" Then
            m_Prompt = p_Context.ResourceString(Core.LocalizedStringCategory.Excel_XL, "Message_SelectExcelRange")
        Else
            m_Prompt = p_Prompt
        End If
        m_DefaultText = p_DefaultText
        m_ValidationCallback = p_ValidationCallback
        m_CancelCallback = p_CancelCallback
    End Sub

    Public Sub New(ByVal p_Context As AddinContext,
                   ByVal p_AdvancedCallback As ExcelRangeSelectorAdvancedCallback,
                   Optional ByVal p_DefaultText As String = "",
                   Optional ByVal p_Prompt As String = "",
                   Optional ByVal p_ValidationCallback As ExcelRangeSelectorValidationCallback = Nothing,
                   Optional ByVal p_CancelCallback As ExcelRangeSelectorCancelCallback = Nothing)
        MyBase.New()
        m_Context = p_Context
        m_AdvancedCallback = p_AdvancedCallback
        If p_Prompt = "" Then
            m_Prompt = p_Context.ResourceString(Core.LocalizedStringCategory.Excel_XL, "Message_SelectExcelRange")
        Else
            m_Prompt = p_Prompt
        End If
        m_DefaultText = p_DefaultText
        m_ValidationCallback = p_ValidationCallback
        m_CancelCallback = p_CancelCallback
    End Sub

    ''' <summary>
    ''' Manager mode stores no default text, because Invoke takes the starting text from the
    ''' manager's control.
    ''' </summary>
    Public Sub New(ByVal p_Context As AddinContext,
                   ByVal p_DisplayTextManager As ExcelDisplayTextManager,
                   Optional ByVal p_Prompt As String = "",
                   Optional ByVal p_PerformManagerValidation As Boolean = True,
                   Optional ByVal p_ValidationName As String = "",
                   Optional ByVal p_CustomValidationCallback As ExcelRangeSelectorValidationCallback = Nothing,
                   Optional ByVal p_CancelCallback As ExcelRangeSelectorCancelCallback = Nothing)
        MyBase.New()
        m_Context = p_Context
        m_DisplayTextManager = p_DisplayTextManager
        If p_Prompt = "" Then
            m_Prompt = p_Context.ResourceString(Core.LocalizedStringCategory.Excel_XL, "Message_SelectExcelRange")
        Else
            m_Prompt = p_Prompt
        End If
        m_PerformManagerValidation = p_PerformManagerValidation
        m_ValidationName = p_ValidationName
        m_ValidationCallback = p_CustomValidationCallback
        m_CancelCallback = p_CancelCallback
    End Sub

    ''' <summary>
    ''' Modes are checked in priority order: manager, then advanced callback, then plain callback.
    ''' The Return stops manager mode from falling through to the other two.
    ''' </summary>
    Public Sub Invoke()

        If Not m_DisplayTextManager Is Nothing Then
            Dim CurrentText As String
            ' When no range is read from the control, the dialog starts empty. Otherwise the
            ' trimmed displayed text is passed through AddLeadingString with "=".
            If m_DisplayTextManager.ReadRangeFromControl Is Nothing Then
                CurrentText = ""
            Else
                CurrentText = Core.StringUtil.AddLeadingString(Trim(m_DisplayTextManager.DisplayedText), "=")
            End If

            Dim PerformValidation As ExcelRangeSelectorValidationCallback = Nothing
            ' The wrapper is passed only if there is something to check. With manager validation
            ' off and no custom callback, Nothing is passed instead.
            If m_PerformManagerValidation OrElse Not m_ValidationCallback Is Nothing Then
                PerformValidation = AddressOf ValidateWithTextManager
            End If

            Dim r As RangeQueryResult = XLRange.QueryUserEx(m_Context.ExcelApplication, m_Prompt, m_Context.ProductName, CurrentText, True, PerformValidation)
            If r Is Nothing Then
                If Not m_CancelCallback Is Nothing Then
                    m_CancelCallback()
                End If
            Else
                ' The range's Parent is passed along with the result to build the value written
                ' back to the control.
                m_DisplayTextManager.WriteFlexibleValueToControl(r.ToFlexibleValue(m_Context, r.Range.Parent))
            End If


            Return
        End If


        If Not m_AdvancedCallback Is Nothing Then
            Dim r As RangeQueryResult = XLRange.QueryUserEx(m_Context.ExcelApplication, m_Prompt, m_Context.ProductName, m_DefaultText, True, m_ValidationCallback)
            If r Is Nothing Then
                If Not m_CancelCallback Is Nothing Then
                    m_CancelCallback()
                End If
            Else
                m_AdvancedCallback(r)
            End If
        Else
            ' Plain mode relies on m_Callback, which only the first constructor sets.
            Dim r As Excel.Range = XLRange.QueryUser(m_Context.ExcelApplication, m_Prompt, m_Context.ProductName, m_DefaultText, True, m_ValidationCallback)
            If r Is Nothing Then
                If Not m_CancelCallback Is Nothing Then
                    m_CancelCallback()
                End If
            Else
                m_Callback(r)
            End If
        End If


    End Sub

    ''' <summary>
    ''' Both checks must pass. The manager check runs first, if enabled, using m_ValidationName, and
    ''' a False result returns at once without calling the custom callback. For example, manager
    ''' accepts and custom rejects gives False, and with neither check configured the result is
    ''' True.
    ''' </summary>
    Friend Function ValidateWithTextManager(ByVal r As Excel.Range) As Boolean

        If m_PerformManagerValidation Then
            Dim OK As Boolean
            OK = m_DisplayTextManager.GetExcelRangeSelectorValidationCallback(m_ValidationName)(r)
            If OK = False Then
                Return False
            End If
        End If

        If Not m_ValidationCallback Is Nothing Then
            Dim OK As Boolean
            OK = m_ValidationCallback(r)
            If OK = False Then
                Return False
            End If
        End If

        Return True

    End Function

End Class
