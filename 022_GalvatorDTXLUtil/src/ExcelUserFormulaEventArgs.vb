' Packages a request to ask the user for an Excel formula, together with the callback that
' receives the answer. The constructor stores the callbacks and the default formula, and fills in
' a localized prompt when none is given. Invoke picks and activates a worksheet, makes sure any
' default formula starts with "=", and runs XLApplication.QueryExcelFormula with the prompt, the
' product name and the optional validation callback. A result that is not Nothing is handed to the
' stored callback.
Option Explicit On
Option Strict On
Imports Microsoft.Office.Interop

Public Class ExcelUserFormulaEventArgs
    Inherits EventArgs
    ' delegate
    Public Delegate Sub ExcelUserFormulaCallback(p_UserDefinedFormula As String)
    ''' <summary>
    ''' Handed unchanged to QueryExcelFormula; it stays Nothing when the caller supplies none.
    ''' </summary>
    Public Delegate Function ExcelUserFormulaValidationCallback(p_UserDefinedFormula As String) As Boolean
    Dim m_UserFormulaCallback As ExcelUserFormulaCallback
    Dim m_UserFormulaValidationCallback As ExcelUserFormulaValidationCallback
    Dim m_DefaultFormula As String
    Dim m_Prompt As String
    Dim m_Context As AddinContext
    Public Sub New(p_AddinContext As AddinContext,
                   p_Callback As ExcelUserFormulaCallback,
                   Optional p_DefaultFormula As String = Nothing,
                   Optional p_Prompt As String = Nothing,
                   Optional p_ValidationCallBack As ExcelUserFormulaValidationCallback = Nothing)
        Me.m_Context = p_AddinContext
        Me.m_UserFormulaCallback = p_Callback
        Me.m_DefaultFormula = p_DefaultFormula
        ' In VB a Nothing string equals "", so both an omitted and an empty prompt fall back to
        ' the localized message.
        If p_Prompt = "" Then
            Me.m_Prompt = p_AddinContext.ResourceString(Core.LocalizedStringCategory.Message, "Message_DefineExcelFormula", Nothing, Nothing, Nothing, Nothing)
        Else
            Me.m_Prompt = p_Prompt
        End If
        Me.m_UserFormulaValidationCallback = p_ValidationCallBack
    End Sub
    Public Sub Invoke(Optional p_WorksheetContext As Excel.Worksheet = Nothing)
        If p_WorksheetContext Is Nothing Then
            ' TryCast yields Nothing when the active sheet is not a Worksheet, such as a chart
            ' sheet, which leads to the exception below.
            p_WorksheetContext = TryCast(Me.m_Context.ExcelApplication.ActiveSheet, Excel.Worksheet)
        End If
        If p_WorksheetContext Is Nothing Then
            Throw New Galvator.DT.Core.PalException("An active worksheet is required.")
        End If
        p_WorksheetContext.Activate() ' Ensure that the worksheet we are using for the dialog prompt is active
        Dim DefaultFormula As String = Nothing
        If Me.m_DefaultFormula IsNot Nothing Then
            ' A default formula that does not start with "=" is passed to
            ' StringUtil.AddLeadingString with "="; one that already starts with "=" is used as
            ' is, and a Nothing default stays Nothing.
            If Not Left(Me.m_DefaultFormula, 1) = "=" Then
                DefaultFormula = Core.StringUtil.AddLeadingString(Me.m_DefaultFormula, "=")
            Else
                DefaultFormula = Me.m_DefaultFormula
            End If
        End If
        Dim UserFormula As String =
            XLApplication.QueryExcelFormula(Me.m_Context, Me.m_Prompt, Me.m_Context.ProductName, DefaultFormula,
                                            True,
                                            Me.m_UserFormulaValidationCallback)
        ' When the query returns Nothing, the callback is not called.
        If UserFormula IsNot Nothing Then
            Me.m_UserFormulaCallback.Invoke(UserFormula)
        End If
    End Sub
End Class
