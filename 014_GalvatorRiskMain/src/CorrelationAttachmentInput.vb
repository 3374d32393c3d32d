Option Explicit On
Option Strict On

Imports Galvator.DT.Core
Imports Galvator.DT.XLUtil
Imports Galvator.DT.ParseExcelFormula

Imports Xl = Microsoft.Office.Interop.Excel

''' <summary>
''' An instance of the input of an Excel formula marked up as being correlated for a given correlation model
''' </summary>
Public Class CorrelationAttachmentInput
	Implements ICloneable

#Region "Creation and cloning"

	''' <summary>
	''' Creates a new CorrelationAttachmentInput
	''' </summary>
	''' <param name="p_CellLocation">Excel-assignable Range address e.g. "RC[-2]", "R2C6", "R2C2:R5C3", "[Book1]Sheet1!R2C1"</param>
	''' <param name="p_InputIndex">The index of the InputOrOutput within the variable</param>
	''' <param name="p_CorrelationPosition">The position of the input in the correlation model (e.g. in a 2D correlation matrix)</param>
	''' <param name="p_ResolvedFunction">The input function with references to other cells resolved (style A1, English)</param>
	''' <param name="p_TypeOfCorrelatedFunction">The type of function (regular random generating function or a time series)</param>
	''' <param name="p_Instance">The instance of the correlation model</param>
	Sub New(ByVal p_CellLocation As String, ByVal p_InputIndex As Integer, ByVal p_CorrelationPosition As Integer,
	  ByVal p_ResolvedFunction As String, ByVal p_Instance As CorrelationAttachmentInstance,
	  ByVal p_TypeOfCorrelatedFunction As TypeOfCorrelatedFunctions)

		' This constructor leaves GlobalInputIndex at 0 and the formula range reference unset.
		' The token types default to Position and Text.
		m_ExcelRangeLocation = p_CellLocation
		m_CellInputIndex = p_InputIndex
		m_CorrelationPosition = p_CorrelationPosition
		m_ResolvedFunction = p_ResolvedFunction
		m_TypeOfCorrelatedFunction = p_TypeOfCorrelatedFunction
		m_TokenTypeOfPositionParameter = ParsedExcelFormula.Token.TokenTypes.Number
		m_TokenTypeOfInstanceParameter = ParsedExcelFormula.Token.TokenTypes.String
		m_Instance = p_Instance

	End Sub

	''' <summary>
	''' Creates a new CorrelationAttachmentInput from an underlying native object
	''' </summary>
	''' <param name="p_NativeItem">The native items retrieved from the scan results</param>
	''' <param name="p_Instance">The instance for this input attachment</param>
	Public Sub New(ByVal p_Instance As CorrelationAttachmentInstance,
		 ByVal p_NativeItem As Galvator.DT.Simulation.Excel.ScanResults.CorrelatedInput)

		' Finds the cell-local index of the input whose Index equals the global sorted
		' position. If none matches, m_CellInputIndex stays 0.
		For index As Integer = 0 To p_NativeItem.Cell.Inputs.Length - 1
			If p_NativeItem.Cell.Inputs(index).Index = p_NativeItem.SortedPositionInList Then
				m_CellInputIndex = index
				Exit For
			End If
		Next
		m_ExcelRangeLocation = p_NativeItem.FullyQualifiedCellAddress
		m_ExcelRangeReferenceFromFormula = p_NativeItem.CorrId
		' Col gives the position of this input in the correlation model.
		m_CorrelationPosition = CInt(p_NativeItem.Col)
		m_ResolvedFunction = p_NativeItem.ResolvedFormula
		m_GlobalInputIndex = p_NativeItem.SortedPositionInList
		m_TypeOfCorrelatedFunction = If(p_NativeItem.IsTimeSeries,
			TypeOfCorrelatedFunctions.TimeSeries,
			TypeOfCorrelatedFunctions.RegularDistribution)
		m_TokenTypeOfPositionParameter = CType(p_NativeItem.CorrColumnTokenTypes, ParsedExcelFormula.Token.TokenTypes)
		m_TokenTypeOfInstanceParameter = CType(p_NativeItem.CorrInstanceTokenTypes, ParsedExcelFormula.Token.TokenTypes)
		m_Instance = p_Instance

	End Sub

	Public Function Clone(ByVal p_Instance As CorrelationAttachmentInstance) As CorrelationAttachmentInput

		' MemberwiseClone is shallow, so the clone shares the cached Range, name and display
		' text with this item. Only the owning instance is replaced.
		Dim l_TargetItem As CorrelationAttachmentInput = CType(MemberwiseClone(), CorrelationAttachmentInput)
		l_TargetItem.Instance = p_Instance
		Return l_TargetItem

	End Function

	Private Function Clone() As Object Implements ICloneable.Clone

		' The ICloneable copy keeps the same owning instance.
		Return Clone(m_Instance)

	End Function

#End Region

#Region "Fields"

	''' <summary>
	''' Excel-assigned range address e.g. "RC[-2]", "R2C6", "R2C2:R5C3", "[Book1]Sheet1!R2C1"
	''' </summary>
	Private m_ExcelRangeLocation As String
	''' <summary>
	''' Excel-assigned range address e.g. "RC[-2]", "R2C6", "R2C2:R5C3", "[Book1]Sheet1!R2C1"
	''' </summary>
	Public ReadOnly Property ExcelRangeLocation() As String
		Get
			Return m_ExcelRangeLocation
		End Get
	End Property

	''' <summary>
	''' Whether the correlation definition range is missing
	''' </summary>
	''' <param name="p_ExcelApplication">The Excel application</param>
	<Global.System.Runtime.CompilerServices.IndexerName("CopulaDefinitionRangeIsMissing")>
	Public ReadOnly Property CopulaDefinitionRangeIsMissing(Optional ByVal p_ExcelApplication As Xl.Application = Nothing) As Boolean
		Get
			Try
				' Any failure while walking the parent chain reports the range as not missing.
				Return m_Instance.Parent.Parent.ExcelRange Is Nothing
			Catch e As Exception
				Return False
			End Try
		End Get
	End Property

	''' <summary>
	''' Cached to save repeated lookups.
	''' </summary>
	Private m_CachedCell As Xl.Range = Nothing

	''' <summary>
	''' For a range from the location e.g. "R2C2:R3C2", "[Book1]Sheet1!R2C1" etc.
	''' </summary>
	Public Function ExcelRangeFromRangeLocation(Optional ByVal p_ExcelApplication As Xl.Application = Nothing, Optional ByVal p_UseCaching As Boolean = True) As Xl.Range

		Dim l_WorkSheet As Xl.Worksheet = Nothing
		Dim l_Cell As Xl.Range = Nothing

		' The cached cell is returned no matter which application is passed. With caching off,
		' the cache is neither read nor written.
		If p_UseCaching AndAlso m_CachedCell IsNot Nothing Then
			Return m_CachedCell

		Else
			If (p_ExcelApplication Is Nothing) Then
				' Without an application, the address is resolved against the sheet of the
				' correlation definition range. With one, it is resolved against the active
				' sheet, so unqualified addresses may resolve differently.
				l_WorkSheet = CType(m_Instance.Parent.Parent.ExcelRange.Parent, Xl.Worksheet)
			Else
				l_WorkSheet = CType(p_ExcelApplication.ActiveSheet, Xl.Worksheet)
			End If

			l_Cell = XLRange.FromUSEnglishString(m_ExcelRangeLocation, l_WorkSheet)
			' A failed lookup is not cached, so the next call tries again.
			If p_UseCaching AndAlso l_Cell IsNot Nothing Then
				m_CachedCell = l_Cell
			End If
			Return l_Cell

		End If

	End Function

	''' <summary>
	''' Cache if we can
	''' </summary>
	Private m_CachedIsOnProtectedSheet As Boolean = False

	Private m_SheetProtectionStateCached As Boolean = False

	Public Function CheckIfParentSheetProtected(Optional ByVal p_ExcelApplication As Xl.Application = Nothing,
		 Optional ByVal p_UseCaching As Boolean = True) As Boolean

		Dim l_IsOnProtectedSheet As Boolean = False
		Try
			If p_UseCaching AndAlso m_SheetProtectionStateCached Then
				Return m_CachedIsOnProtectedSheet
			End If

			Dim l_ExcelApplication As Xl.Application = Nothing
			If (p_ExcelApplication Is Nothing) Then
				l_ExcelApplication = m_Instance.Parent.Parent.ExcelRange.Application
			Else
				l_ExcelApplication = p_ExcelApplication
			End If

			' The range lookup here always allows caching, whatever p_UseCaching says.
			l_IsOnProtectedSheet = XLWorksheet.IsProtectedFromChangesViaCode(CType(ExcelRangeFromRangeLocation(l_ExcelApplication, True).Parent, Xl.Worksheet))
			If p_UseCaching AndAlso Not m_SheetProtectionStateCached Then
				m_CachedIsOnProtectedSheet = l_IsOnProtectedSheet
			End If
		Catch ex As Exception
			' On any failure the sheet is reported as not protected.
			If p_UseCaching Then
				m_CachedIsOnProtectedSheet = False
			End If
		End Try
		Return l_IsOnProtectedSheet

	End Function

	''' <summary>
	''' Cached to save repeated lookups.
	''' </summary>
	Private m_CachedDisplayableLocation As String = Nothing

	''' <summary>
	''' Returns a displayable range location from the range location (e.g. "B2:B3")
	''' </summary>
	''' <param name="p_ExcelApplication">The application if needed to get the visible address</param>
	Public Function DisplayableRangeLocationFromRangeLocation(ByVal p_ExcelApplication As Xl.Application, Optional ByVal p_UseCaching As Boolean = True) As String

		Dim l_DisplayLocation As String = Nothing
		If p_UseCaching AndAlso m_CachedDisplayableLocation IsNot Nothing Then
			Return m_CachedDisplayableLocation

		Else
			Dim l_Cell As Xl.Range = ExcelRangeFromRangeLocation(p_ExcelApplication, p_UseCaching)
			If l_Cell Is Nothing Then
				' If the range cannot be resolved, the raw stored address is shown, and that
				' fallback is cached as well.
				l_DisplayLocation = ExcelRangeLocation
			Else
				l_DisplayLocation = XLRange.ToDialogDisplayString(l_Cell)
			End If

			If p_UseCaching Then m_CachedDisplayableLocation = l_DisplayLocation
			Return l_DisplayLocation

		End If

	End Function


	Public Function DisplayText(ByVal p_ExcelApplication As Xl.Application, Optional ByVal p_UseCaching As Boolean = True, Optional ByVal p_MultilineOK As Boolean = True) As String

		Dim l_DisplayText As String = DisplayableRangeLocationFromRangeLocation(p_ExcelApplication, p_UseCaching)
		' The input index is shown 1-based and only for the second and later inputs in a cell.
		' For example, index 1 on B2 gives "B2 (2)", or "B2 (2) - Name" when multiline is off.
		If CellInputIndex > 0 Then
			l_DisplayText = String.Concat(l_DisplayText, " (", CStr(CellInputIndex + 1), ")")
		End If

		If Name(p_ExcelApplication) <> "" Then
			If p_MultilineOK Then
				l_DisplayText = String.Concat(l_DisplayText, vbCrLf, Name(p_ExcelApplication))
			Else
				l_DisplayText = String.Concat(l_DisplayText, " - ", Name(p_ExcelApplication))
			End If
		End If

		Return l_DisplayText

	End Function

	''' <summary>
	''' (Excel)The index in the cell of the input (not used for time series or array)
	''' </summary>
	Private m_CellInputIndex As Integer
	''' <summary>
	''' (Excel)The index in the cell of the input (not used for time series or array)
	''' </summary>
	Public ReadOnly Property CellInputIndex() As Integer
		Get
			Return m_CellInputIndex
		End Get
	End Property

	''' <summary>
	''' (NativeOnly)The index in the correlation dialog of the input (not used for time series or array)
	''' </summary>
	Private m_GlobalInputIndex As Integer
	''' <summary>
	''' (NativeOnly)The index in the correlation dialog of the input (not used for time series or array)
	''' </summary>
	Public ReadOnly Property GlobalInputIndex() As Integer
		Get
			Return m_GlobalInputIndex
		End Get
	End Property

	''' <summary>
	''' The position of this attachment in a matrix, copula or rank-order correlation list
	''' </summary>
	Private m_CorrelationPosition As Integer
	''' <summary>
	''' The position of this attachment in a matrix, copula or rank-order correlation list
	''' </summary>
	Public Property CorrelationPosition() As Integer
		Get
			Return m_CorrelationPosition
		End Get
		Set(ByVal value As Integer)
			m_CorrelationPosition = value
		End Set
	End Property

	''' <summary>
	''' The function in the cell, resolved to A1, English with all references absolutized
	''' </summary>
	Private m_ResolvedFunction As String
	''' <summary>
	''' The function in the cell, resolved to A1, English with all references absolutized
	''' </summary>
	Public ReadOnly Property ResolvedFunction() As String
		Get
			Return m_ResolvedFunction
		End Get
	End Property


	''' <summary>
	''' The type of the function correlated and participating in the correlation model
	''' </summary>
	Private m_TypeOfCorrelatedFunction As TypeOfCorrelatedFunctions
	''' <summary>
	''' The type of the function correlated and participating in the correlation model
	''' </summary>
	Public ReadOnly Property TypeOfCorrelatedFunction() As TypeOfCorrelatedFunctions
		Get
			Return m_TypeOfCorrelatedFunction
		End Get
	End Property

#End Region

#Region "Properties and methods"

	''' <summary>
	''' The name of the distribution or time series in the cell
	''' </summary>
	Private m_Name As String = Nothing
	''' <summary>
	''' The name of the distribution or time series in the cell
	''' </summary>
	Public ReadOnly Property Name(Optional ByVal p_ExcelApplication As Xl.Application = Nothing) As String
		Get

			' The name is computed once and then kept, even when it is "". Later calls ignore
			' the application argument.
			If m_Name Is Nothing Then
				If m_TypeOfCorrelatedFunction = TypeOfCorrelatedFunctions.RegularDistribution Then
					m_Name = Dtools.GetInputNameFromCellAddrAndIndex(m_ExcelRangeLocation, m_CellInputIndex)
				Else
					m_Name = ""
					Try
						' For time series, the top-left cell's absolute A1 external address is
						' used. Any failure leaves the name as "".
						m_Name = Dtools.GetInputNameFromCellAddrAndIndex(
						  CType(ExcelRangeFromRangeLocation(p_ExcelApplication, True).Cells(1, 1), Xl.Range).Address(, , Xl.XlReferenceStyle.xlA1, True),
						  m_CellInputIndex)
					Catch ex As Exception
					End Try
				End If

			End If
			Return m_Name
		End Get
	End Property

	''' <summary>
	''' The token type that is needed (copulas sometimes work with positions, sometimes with names)
	''' </summary>
	Private m_TokenTypeOfPositionParameter As ParsedExcelFormula.Token.TokenTypes
	Public ReadOnly Property TokenTypeOfPositionParameter() As ParsedExcelFormula.Token.TokenTypes
		Get
			Return m_TokenTypeOfPositionParameter
		End Get
	End Property

	''' <summary>
	''' The token type that is needed (copulas sometimes work with positions, sometimes with names)
	''' </summary>
	Private m_TokenTypeOfInstanceParameter As ParsedExcelFormula.Token.TokenTypes
	Public ReadOnly Property TokenTypeOfInstanceParameter() As ParsedExcelFormula.Token.TokenTypes
		Get
			Return m_TokenTypeOfInstanceParameter
		End Get
	End Property

#End Region

	''' <summary>
	''' The Range Reference 
	''' </summary>
	Private m_ExcelRangeReferenceFromFormula As String

	''' <summary>
	''' The instance of the correlation model to which this attachment belongs
	''' </summary>
	Private m_Instance As CorrelationAttachmentInstance
	''' <summary>
	''' The instance of the correlation model to which this attachment belongs
	''' </summary>
	Public Property Instance() As CorrelationAttachmentInstance
		Get
			Return m_Instance
		End Get
		Set(value As CorrelationAttachmentInstance)
			m_Instance = value
		End Set
	End Property

	Public Function RemoveCorrelationPropertyFunctionsFromSpreadsheetFormula(ByVal p_Context As RiskContext,
	  ByVal p_CorrelationDefinition As CorrelationDefinition) As Boolean
		Dim Us As StringServer = New StringServer(LocalizedStringCategory.Correlation, "Correlation_CorrelationAttachmentInput", p_Context.Language)
		Try
			Dim l_Worksheet As Xl.Worksheet = Nothing
			Dim l_Workbook As Xl.Workbook
			' When the definition range is missing, removal falls back to the active sheet to
			' resolve the cell address. Adding has no such fallback and needs the definition
			' range.
			If p_CorrelationDefinition.ExcelRange Is Nothing Then
				l_Worksheet = CType(p_Context.ExcelApplication.ActiveSheet, Xl.Worksheet)
			Else
				l_Worksheet = CType(p_CorrelationDefinition.ExcelRange.Parent, Xl.Worksheet)
			End If
			l_Workbook = CType(l_Worksheet.Parent, Xl.Workbook)
			Dim l_Cell As Xl.Range = XLRange.FromUSEnglishString(m_ExcelRangeLocation, l_Worksheet)
			' Regular distributions are read and written as normal formulas. Time series are
			' read from FormulaArray and written back as an array formula, so the read and the
			' write must stay paired by type.
			Dim l_Formula As String = If((m_TypeOfCorrelatedFunction = TypeOfCorrelatedFunctions.RegularDistribution),
																XLRange.GetFormulaX(p_Context, l_Cell, False), l_Cell.FormulaArray.ToString)

			XLRange.CheckFormulaIsProtected(p_Context, l_Cell)

			Dim l_ParsedFormula As ParsedExcelFormula = New ParsedExcelFormula(CType(m_Instance.Context.NativeContext, Galvator.DT.Native.LibContext), False, l_Formula)
			Dim l_RiskFunction As ParsedExcelFormula.RiskFunction = Nothing
			If m_TypeOfCorrelatedFunction = TypeOfCorrelatedFunctions.RegularDistribution Then
				'Get the risk function to which this input coresponds
				If m_CellInputIndex > l_ParsedFormula.RiskDistributionFunctions.Length - 1 Then
					Throw New InvalidOperationException(Us.ResourceString("CouldNotFindInputFunctionInCell", m_ExcelRangeLocation, Nothing, Nothing))
				End If
				l_RiskFunction = l_ParsedFormula.RiskDistributionFunctions(m_CellInputIndex)
			Else
				'Get the risk function to which this input coresponds
				If m_CellInputIndex > l_ParsedFormula.RiskTimeSeriesFunctions.Length - 1 Then
					Throw New InvalidOperationException(Us.ResourceString("CouldNotFindInputFunctionInCell", m_ExcelRangeLocation, Nothing, Nothing))
				End If
				l_RiskFunction = l_ParsedFormula.RiskTimeSeriesFunctions(m_CellInputIndex)
			End If


			'What is the existing correlation? 
			Dim l_PropertyFunctions As ParsedExcelFormula.RiskPropertyFunction() = l_RiskFunction.PropertyFunctions
			' Walk the property functions from last to first. Each removal shortens the
			' formula only at and after its own position, so the parsed start positions of the
			' earlier functions stay valid.
			For index As Integer = l_PropertyFunctions.Length - 1 To 0 Step -1
				Dim l_PropertyFunction As ParsedExcelFormula.RiskPropertyFunction = l_PropertyFunctions(index)

				If l_PropertyFunction.Type = ParsedExcelFormula.RiskPropertyFunction.PropertyFunctionType.Copula Or
				  l_PropertyFunction.Type = ParsedExcelFormula.RiskPropertyFunction.PropertyFunctionType.Corrmat Then

					' The span is widened to take in every space and comma before the function
					' and every space after it, so the separating comma goes too. For example,
					' "RiskNormal(0,1, RiskCorrmat(C,3))" becomes "RiskNormal(0,1)". This
					' relies on at least one character before the function.
					Dim pos As Integer = CType(l_PropertyFunction, ParsedExcelFormula.[Function]).Token.Position.Start
					Dim length As Integer = CType(l_PropertyFunction, ParsedExcelFormula.[Function]).Token.Position.Length

					'Remove extra spaces before the existing function
					While CChar(l_Formula.Substring(pos - 1, 1)) = " " Or CChar(l_Formula.Substring(pos - 1, 1)) = ","
						pos -= 1
						length += 1
					End While

					'Remove extra spaces after the existing function
					While CChar(l_Formula.Substring(pos + length, 1)) = " "
						length += 1
					End While

					l_Formula = l_Formula.Remove(pos, length)

				End If
			Next

			If m_TypeOfCorrelatedFunction = TypeOfCorrelatedFunctions.RegularDistribution Then
				XLRange.SetFormulaX(p_Context, l_Cell, l_Formula)
			Else
				Dtools.SetArrayFormulaEnglish(l_Cell, l_Formula)
			End If


			'Seems to have worked
			Return True

		Catch ex As Exception
			p_Context.DisplayAppException(ex, Us.ResourceString("UnableToRemoveCorrelationFunction", Nothing, Nothing, Nothing), False)
			'Attempt failed
			Return False
		End Try

	End Function

	Public Sub AddCorrelationPropertyFunctionToSpreadsheetFormula(ByVal p_Context As RiskContext,
	 ByVal p_CorrelationDefinition As CorrelationDefinition, ByVal p_InstanceName As String)

		Dim l_NewCorrelationFunction As String
		Dim l_InsertLocation As Integer
		Dim l_SheetName As String

		Dim Us As StringServer = New StringServer(LocalizedStringCategory.Correlation, "Correlation_CorrelationAttachmentInput", p_Context.Language)
		Try
			Dim l_Worksheet As Xl.Worksheet = CType(p_CorrelationDefinition.ExcelRange.Parent, Xl.Worksheet)
			Dim l_Workbook As Xl.Workbook = CType(l_Worksheet.Parent, Xl.Workbook)
			Dim l_Cell As Xl.Range = XLRange.FromUSEnglishString(m_ExcelRangeLocation, l_Worksheet)

			Dim l_Formula As String = If((m_TypeOfCorrelatedFunction = TypeOfCorrelatedFunctions.RegularDistribution),
																XLRange.GetFormulaX(p_Context, l_Cell, False), l_Cell.FormulaArray.ToString)

			XLRange.CheckFormulaIsProtected(p_Context, l_Cell)

			Dim l_ParsedFormula As New ParsedExcelFormula(CType(m_Instance.Context.NativeContext, Galvator.DT.Native.LibContext), False, l_Formula)
			Dim l_RiskFunction As ParsedExcelFormula.RiskFunction
			If m_TypeOfCorrelatedFunction = TypeOfCorrelatedFunctions.RegularDistribution Then
				'Get the risk function to which this input coresponds
				If m_CellInputIndex > l_ParsedFormula.RiskDistributionFunctions.Length - 1 Then
					Throw New InvalidOperationException(Us.ResourceString("CouldNotFindInputFunctionInCell", m_ExcelRangeLocation, Nothing, Nothing))
				End If
				l_RiskFunction = l_ParsedFormula.RiskDistributionFunctions(m_CellInputIndex)
			Else
				'Get the risk function to which this input coresponds
				If m_CellInputIndex > l_ParsedFormula.RiskTimeSeriesFunctions.Length - 1 Then
					Throw New InvalidOperationException(Us.ResourceString("CouldNotFindInputFunctionInCell", m_ExcelRangeLocation, Nothing, Nothing))
				End If
				l_RiskFunction = l_ParsedFormula.RiskTimeSeriesFunctions(m_CellInputIndex)
			End If


			'What is the existing correlation? 
			Dim l_PropertyFunctions As ParsedExcelFormula.RiskPropertyFunction() = l_RiskFunction.PropertyFunctions
			l_InsertLocation = -1
			' Same backwards walk as in the removal method. After the loop, l_InsertLocation
			' holds the earliest removed position, because that one is handled last.
			For index As Integer = l_PropertyFunctions.Length - 1 To 0 Step -1

				Dim l_PropertyFunction As ParsedExcelFormula.RiskPropertyFunction = l_PropertyFunctions(index)

				If l_PropertyFunction.Type = ParsedExcelFormula.RiskPropertyFunction.PropertyFunctionType.Copula Or
				  l_PropertyFunction.Type = ParsedExcelFormula.RiskPropertyFunction.PropertyFunctionType.Corrmat Then

					Dim pos As Integer = CType(l_PropertyFunction, ParsedExcelFormula.[Function]).Token.Position.Start
					Dim length As Integer = CType(l_PropertyFunction, ParsedExcelFormula.[Function]).Token.Position.Length

					'Remove extra spaces before the existing function
					While CChar(l_Formula.Substring(pos - 1, 1)) = " " Or CChar(l_Formula.Substring(pos - 1, 1)) = ","
						pos -= 1
						length += 1
					End While

					'Remove extra spaces after the existing function
					While CChar(l_Formula.Substring(pos + length, 1)) = " "
						length += 1
					End While

					' After removal, pos is where the old function and its leading comma
					' began. The new function goes back in at that place, which keeps its
					' place among the other property functions.
					l_Formula = l_Formula.Remove(pos, length)

					'Add new function where old, looked-to-be-deleted function was
					l_InsertLocation = pos

				End If
			Next

			'Use distribution function location if no old function
			If l_InsertLocation = -1 Then
				' Start + Length - 1 is the last character of the distribution token, its
				' closing parenthesis. Inserting there makes the new function the last
				' argument. For example, in "=RiskNormal(0,1)" Start is 1 and Length is 15, so
				' the insert goes at 15, just before ")".
				l_InsertLocation = CType(l_RiskFunction, ParsedExcelFormula.[Function]).Token.Position.Start + CType(l_RiskFunction, ParsedExcelFormula.[Function]).Token.Position.Length - 1
			End If

			'Get and fixup sheet name for cell reference
			l_SheetName = p_CorrelationDefinition.Name
			' A worksheet-scoped name is sheet-qualified only when the cell is on another
			' sheet. A workbook-scoped name gets the quoted workbook name only when the cell
			' is in another workbook, e.g. "'Book2.xlsx'!Corr1".
			If p_CorrelationDefinition.WorksheetScopeOfDefinedName Then
				If Not XLWorksheet.Equivalent(l_Cell.Worksheet, l_Worksheet) Then
					l_SheetName = String.Concat(XLWorksheet.QualificationPrefix(l_Worksheet), l_SheetName)
				End If
			Else
				If l_Cell.Worksheet.Parent IsNot l_Workbook Then
					l_SheetName = String.Concat("'", l_Workbook.Name, "'!", l_SheetName)
				End If
			End If

			l_NewCorrelationFunction = ""

			' Only Matrix and Copula have a function template. Any other method throws, the
			' exception is displayed below, and the cell is left as it was.
			Select Case p_CorrelationDefinition.CorrelationMethod
				Case CorrelationMethod.Matrix
					l_NewCorrelationFunction = "RiskCorrmat(<CorrelationNameRef>,<CorrelationIndex>,<InstanceName>)"
				Case CorrelationMethod.Copula
					l_NewCorrelationFunction = "RiskCopula(<CorrelationNameRef>,<CorrelationIndex>,<InstanceName>)"
				Case Else
					Throw New ArgumentOutOfRangeException("CorrelationMethod")
			End Select

			l_NewCorrelationFunction = Replace(l_NewCorrelationFunction, "<CorrelationNameRef>", l_SheetName)
			l_NewCorrelationFunction = Replace(l_NewCorrelationFunction, "<CorrelationIndex>", CStr(m_CorrelationPosition))
			If p_InstanceName = "" Then
				' With no instance name, the argument is dropped together with its comma,
				' giving for example "RiskCorrmat(Corr1,3)".
				l_NewCorrelationFunction = Replace(l_NewCorrelationFunction, ",<InstanceName>", "")
			Else
				l_NewCorrelationFunction = Replace(l_NewCorrelationFunction, "<InstanceName>", p_InstanceName)
			End If

			' A comma is always prepended. The removal above took away the old leading comma,
			' and the fallback location sits right after the last argument.
			l_Formula = l_Formula.Insert(l_InsertLocation, "," & l_NewCorrelationFunction)

			' The formula is written back only at the very end. Any exception earlier leaves
			' the cell unchanged, since all edits were made on the local string.
			If m_TypeOfCorrelatedFunction = TypeOfCorrelatedFunctions.RegularDistribution Then
				XLRange.SetFormulaX(p_Context, l_Cell, l_Formula)
			Else
				Dtools.SetArrayFormulaEnglish(l_Cell, l_Formula)
			End If

		Catch ex As Exception
			p_Context.DisplayAppException(ex, Us.ResourceString("UnableToAddCorrelationFunction", Nothing, Nothing, Nothing), False)
		End Try


	End Sub

End Class
