' Converts between Date values and Excel-style formula text of the form DATE(y,m,d), optionally
' followed by TIME(h,m,s). ParseLocalFunction reads such text using the localized function names
' from the add-in context, and returns Nothing for anything it does not recognise.
' FunctionFromDate and USFunctionFromDate go the other way, building the text in either the
' localized or the fixed US form. Both directions use the same function names and argument order.
Imports Galvator.DT.Core
Imports Galvator.DT.ParseExcelFormula

Public Class DateTimeFunction
	''' <summary>
	''' If the input function is DATE(2003, 9, 20)
	''' then this functions returns the resulting date of
	'''   20-Sep-2003 00:00:00.000
	''' </summary>
	''' <summary>Today's date (no time part), the date default distribution parameters are built around.</summary>
	Public Shared ReadOnly Property TodayInProgramCulture As Date
		Get
			Return Date.Today
		End Get
	End Property

	''' <summary>
	''' Returns Nothing instead of throwing in these cases: blank text, a formula with no functions
	''' or more than two, a wrong name or argument count, or any argument that StringUtil.IsInteger
	''' rejects for its range. The first function must have the localized DATE name. The optional
	''' second function must have the localized TIME name.
	''' </summary>
	Public Shared Function ParseLocalFunction(p_Context As AddinContext, p_FunctionText As String) As System.Nullable(Of DateTime)
		If String.IsNullOrWhiteSpace(p_FunctionText) Then
			Return Nothing
		End If

		Dim t_ParsedFormula As ParsedExcelFormula = Nothing
		Try
			' The formula is created inside Try so that the Finally block disposes it on every
			' exit, including the early Return Nothing paths.
			t_ParsedFormula = New ParsedExcelFormula(p_Context.NativeContext, True, p_FunctionText)
			Dim t_FunctionCount As Integer = t_ParsedFormula.Functions.Length
			If (t_FunctionCount <= 0) Or (t_FunctionCount > 2) Then
				Return Nothing
			End If

			Dim t_DateFunction As ParsedExcelFormula.Function = Nothing
			Dim t_TimeFunction As ParsedExcelFormula.Function = Nothing
			If t_FunctionCount >= 1 Then
				t_DateFunction = t_ParsedFormula.Functions(0)
			End If
			If t_FunctionCount >= 2 Then
				t_TimeFunction = t_ParsedFormula.Functions(1)
			End If

			' CompareMethod.Text makes the name comparison ignore case, so "date" and "Date" both
			' match the localized name.
			If StrComp(t_DateFunction.Name, p_Context.ExcelLocalization.DateFunctionName, CompareMethod.Text) <> 0 Then
				Return Nothing
			End If
			If t_DateFunction.Arguments.Length <> 3 Then
				Return Nothing
			End If

			Dim t_YearText As String = t_DateFunction.Arguments(0).Text
			Dim t_MonthText As String = t_DateFunction.Arguments(1).Text
			Dim t_DayText As String = t_DateFunction.Arguments(2).Text

			If Not StringUtil.IsInteger(t_YearText, 1600, 9999) Then
				Return Nothing
			End If
			If Not StringUtil.IsInteger(t_MonthText, 1, 12) Then
				Return Nothing
			End If
			' Only the range 1 to 31 is checked here. An impossible day, such as 31 with month 2,
			' passes this check, but then the DateTime constructor throws and the Catch turns that
			' into Nothing.
			If Not StringUtil.IsInteger(t_DayText, 1, 31) Then
				Return Nothing
			End If

			Dim t_Year As Integer = CInt(t_YearText)
			Dim t_Month As Integer = CInt(t_MonthText)
			Dim t_Day As Integer = CInt(t_DayText)

			Dim t_Result As DateTime = New DateTime(t_Year, t_Month, t_Day)

			If t_TimeFunction IsNot Nothing Then
				If StrComp(t_TimeFunction.Name, p_Context.ExcelLocalization.TimeFunctionName, CompareMethod.Text) <> 0 Then
					Return Nothing
				End If
				If t_TimeFunction.Arguments.Length <> 3 Then
					Return Nothing
				End If

				Dim t_HourText As String = t_TimeFunction.Arguments(0).Text
				Dim t_MinuteText As String = t_TimeFunction.Arguments(1).Text
				Dim t_SecondText As String = t_TimeFunction.Arguments(2).Text

				If Not StringUtil.IsInteger(t_HourText, 0, 23) Then
					Return Nothing
				End If
				If Not StringUtil.IsInteger(t_MinuteText, 0, 59) Then
					Return Nothing
				End If
				If Not StringUtil.IsInteger(t_SecondText, 0, 59) Then
					Return Nothing
				End If

				Dim t_Hour As Integer = CInt(t_HourText)
				Dim t_Minute As Integer = CInt(t_MinuteText)
				Dim t_Second As Integer = CInt(t_SecondText)

				' The time is added as offsets from midnight of the parsed date. For example,
				' DATE(2003,9,20) with TIME(14,5,30) gives 20-Sep-2003 14:05:30. The hour is
				' capped at 23 above, so the day never rolls over.
				t_Result = t_Result.AddHours(t_Hour)
				t_Result = t_Result.AddMinutes(t_Minute)
				t_Result = t_Result.AddSeconds(t_Second)
			End If

			'Set the result
			Return t_Result
		Catch ex As Exception
			Return Nothing
		Finally
			If t_ParsedFormula IsNot Nothing Then
				t_ParsedFormula.Dispose()
			End If
		End Try
	End Function

	''' <summary>
	''' Builds DATE(y,m,d) and appends " + TIME(h,m,s)" only when some time part is non-zero;
	''' milliseconds are dropped. With p_LocalFormat set, the localized names and list separator are
	''' used; otherwise DATE, TIME and a comma. For example, 20-Sep-2003 14:05:00 gives
	''' DATE(2003,9,20) + TIME(14,5,0).
	''' </summary>
	Public Shared Function FunctionFromDate(p_Context As AddinContext, p_Date As Date, p_LocalFormat As Boolean) As String
		Dim t_Separator As String = If(p_LocalFormat, p_Context.ExcelLocalization.ListSeparator, ",")
		Dim t_DateFunctionName As String = If(p_LocalFormat, p_Context.ExcelLocalization.DateFunctionName, "DATE")
		Dim t_Result As String = t_DateFunctionName & "(" &
			p_Date.Year & t_Separator &
			p_Date.Month & t_Separator &
			p_Date.Day & ")"

		Dim t_Hour As Integer = p_Date.Hour
		Dim t_Minute As Integer = p_Date.Minute
		Dim t_Second As Integer = p_Date.Second
		If (t_Hour <> 0) Or (t_Minute <> 0) Or (t_Second <> 0) Then
			Dim t_TimeFunctionName As String = If(p_LocalFormat, p_Context.ExcelLocalization.TimeFunctionName, "TIME")
			t_Result = t_Result & " + " & t_TimeFunctionName & "(" &
				t_Hour & t_Separator &
				t_Minute & t_Separator &
				t_Second & ")"
		End If
		Return t_Result
	End Function

	''' <summary>
	''' Gives the same output as FunctionFromDate with p_LocalFormat False, but needs no add-in
	''' context.
	''' </summary>
	Public Shared Function USFunctionFromDate(p_Date As Date) As String
		Dim t_Separator As String = ","
		Dim t_DateFunctionName As String = "DATE"
		Dim t_Result As String = t_DateFunctionName & "(" &
			p_Date.Year & t_Separator &
			p_Date.Month & t_Separator &
			p_Date.Day & ")"

		Dim t_Hour As Integer = p_Date.Hour
		Dim t_Minute As Integer = p_Date.Minute
		Dim t_Second As Integer = p_Date.Second
		If (t_Hour <> 0) Or (t_Minute <> 0) Or (t_Second <> 0) Then
			Dim t_TimeFunctionName As String = "TIME"
			t_Result = t_Result & " + " & t_TimeFunctionName & "(" &
				t_Hour & t_Separator &
				t_Minute & t_Separator &
				t_Second & ")"
		End If
		Return t_Result
	End Function
End Class
