' Shows the estimated parameters of a fit result in a grid, with their fit value, confidence
' limits and interval width, and reports which parameter the user focuses. InitializeControl must
' run first: until a context exists, FitResult assignments are ignored and UpdateControl does
' nothing. Assigning a new FitResult rebuilds the row list, selects the first row and refreshes
' the control. UpdateControl localizes the captions and refocuses the selected parameter's row.
' When the focused row changes, the selected parameter is updated and SelectedParameterChanged is
' raised.
Imports Galvator.DT.Core
Imports Galvator.DT.CoreUI
Imports Galvator.Risk.Main

Public Class PalFitParameterConfidenceTable
  Inherits DevExpress.XtraEditors.XtraUserControl
  Implements IFitParameterConfidenceTable


#Region "Members"

  Private m_Context As RiskContext

  Private m_FitResult As FitResult
  Private m_SelectedParameter As FitParameter

  Private m_DisplayItems As List(Of FitParameterConfidenceTableDisplayItem)
  Private m_PreventEvents As Boolean
  Private m_Localizer As FormLocalizer

#End Region

#Region "Events"

  Public Event SelectedParameterChanged(p_FitParameter As FitParameter) Implements IFitParameterConfidenceTable.SelectedParameterChanged

#End Region

#Region "IFitParameterConfidenceTable"

  Public Sub InitializeControl(p_Context As RiskContext) Implements IFitParameterConfidenceTable.InitializeControl

    m_Context = p_Context
    m_Localizer = New FormLocalizer(p_Context, Me, Nothing)
    UpdateControl()

  End Sub


  <ComponentModel.Browsable(False)>
  Public Property FitResult As FitResult Implements IFitParameterConfidenceTable.FitResult
    Get
      Return m_FitResult
    End Get
    Set(value As FitResult)
      ' A result assigned before InitializeControl is dropped, not stored. Assigning the same
      ' instance again does not rebuild the rows, because the check compares references.
      If (Me.m_Context Is Nothing) = False Then
        If m_FitResult IsNot value Then
          m_FitResult = value
          ConfigureDisplayItems()
        End If
      End If
    End Set
  End Property

  <ComponentModel.Browsable(False)>
  Public Property SelectedParameter As FitParameter Implements IFitParameterConfidenceTable.SelectedParameter
    Get
      Return m_SelectedParameter
    End Get
    Set(value As FitParameter)

      m_SelectedParameter = value

      UpdateControl()

    End Set
  End Property

  Private Sub ConfigureDisplayItems()

    DXGridMain.DataSource = Nothing

    m_DisplayItems = New List(Of FitParameterConfidenceTableDisplayItem)
    m_SelectedParameter = Nothing

    If m_FitResult IsNot Nothing Then

      For Each parameter In m_FitResult.Parameters
        ' Parameters that were not estimated get no row, so grid row indexes follow
        ' m_DisplayItems, not m_FitResult.Parameters.
        If parameter.FitValueIsEstimated = True Then
          m_DisplayItems.Add(New FitParameterConfidenceTableDisplayItem(parameter))
        End If
      Next

      ' The default selection is the first estimated parameter. With no estimated parameters,
      ' nothing is selected.
      m_SelectedParameter = If(m_DisplayItems.Count > 0, m_DisplayItems.First.Parameter, Nothing)

    End If

    DXGridMain.DataSource = m_DisplayItems

    UpdateControl()

  End Sub

  Public Sub UpdateControl()

    If m_Context IsNot Nothing Then

      m_PreventEvents = True

      GridColumnParameter.Caption = m_Localizer.GridColumnHeader(DXGridMain, "Parameter")
      GridColumnFitValue.Caption = m_Localizer.GridColumnHeader(DXGridMain, "FitValue")
      GridColumnConfidenceIntervalWidth.Caption = m_Localizer.GridColumnHeader(DXGridMain, "ConfidenceIntervalWidth")

      Dim lowerLimit = m_Localizer.MiscText("DefaultLowerLimitCaption")
      Dim upperLimit = m_Localizer.MiscText("DefaultUpperLimitCaption")
      ' When a bootstrap level is set, its percentage goes into the caption text. For example,
      ' 0.95 passes "95". A NaN level keeps the default captions.
      If (m_FitResult IsNot Nothing) AndAlso (Double.IsNaN(m_FitResult.BootstrapConfidenceLevel) = False) Then
        lowerLimit = m_Localizer.MiscText("ConfidenceLowerLimit", CStr(m_FitResult.BootstrapConfidenceLevel * 100))
        upperLimit = m_Localizer.MiscText("ConfidenceUpperLimit", CStr(m_FitResult.BootstrapConfidenceLevel * 100))
      End If

      GridColumnLowerLimit.Caption = lowerLimit
      GridColumnUpperLimit.Caption = upperLimit

      DXGridMain.RefreshDataSource()

      If (m_SelectedParameter IsNot Nothing) AndAlso (m_DisplayItems IsNot Nothing) Then
        ' The match is by reference. If the selected parameter has no row, for example because it
        ' was not estimated, the focus stays where it is.
        Dim displayIndex = m_DisplayItems.FindIndex(Function(item) item.Parameter Is m_SelectedParameter)
        If displayIndex >= 0 Then
          DXGridViewMain.FocusedRowHandle = DXGridViewMain.GetRowHandle(displayIndex)
        End If
      End If

      m_PreventEvents = False

    End If

  End Sub

#End Region

#Region "Event Handlers"

  Private Sub DXGridViewMain_CustomColumnDisplayText(sender As Object, e As DevExpress.XtraGrid.Views.Base.CustomColumnDisplayTextEventArgs) Handles DXGridViewMain.CustomColumnDisplayText

    Try

      ' Only the numeric columns are formatted here. The Parameter column keeps the grid's own
      ' text.
      If e.Column IsNot GridColumnFitValue AndAlso
         e.Column IsNot GridColumnLowerLimit AndAlso
         e.Column IsNot GridColumnUpperLimit AndAlso
         e.Column IsNot GridColumnConfidenceIntervalWidth Then
        Exit Sub
      End If

      ' Turns the list index into a row handle and back into a data source index, so the right
      ' parameter's format settings are used.
      Dim rowHandle = DXGridViewMain.GetRowHandle(e.ListSourceRowIndex)
      Dim dataSourceRow = DXGridViewMain.GetDataSourceRowIndex(rowHandle)

      Dim parameter As FitParameter = m_DisplayItems(dataSourceRow).Parameter

      Dim isDate As Boolean = parameter.IsDate
      Dim formatString As String = parameter.RecommendedFormatString

      ' The width of a date interval is a span, not a date, so it is shown as a plain number with
      ' four decimals.
      If e.Column Is GridColumnConfidenceIntervalWidth Then
        If isDate = True Then
          isDate = False
          formatString = "N4"
        End If
      End If

      ' A failure, such as a value that cannot be converted to Double, is swallowed, and the cell
      ' keeps the grid's default text.
      e.DisplayText = FormatUtil.FormatSimpleValue(CDbl(e.Value), isDate, m_Context.Language, formatString, False, False)

    Catch ex As Exception

    End Try

  End Sub

  Private Sub DXGridViewMain_FocusedRowChanged(sender As Object, e As DevExpress.XtraGrid.Views.Base.FocusedRowChangedEventArgs) Handles DXGridViewMain.FocusedRowChanged

    Try
      Dim rowHandle = e.FocusedRowHandle
      Dim dataSourceRow = DXGridViewMain.GetDataSourceRowIndex(rowHandle)
      ' A row handle without a data row, such as in an empty grid, makes this lookup throw. The
      ' exception is caught, so no selection change and no event happen.
      m_SelectedParameter = m_DisplayItems(dataSourceRow).Parameter
      RaiseEvent SelectedParameterChanged(m_SelectedParameter)
    Catch
    End Try

  End Sub

#End Region

End Class

''' <summary>
''' The row object bound to the grid. Each property reads through to the wrapped parameter, so
''' refreshing the data source shows that parameter's current values.
''' </summary>
Friend Class FitParameterConfidenceTableDisplayItem

  Public Sub New(p_Parameter As FitParameter)
    m_Parameter = p_Parameter
  End Sub

  Private m_Parameter As FitParameter
  Public ReadOnly Property Parameter As FitParameter
    Get
      Return m_Parameter
    End Get
  End Property

  Public ReadOnly Property Name As String
    Get
      Return m_Parameter.Name
    End Get
  End Property

  Public ReadOnly Property FitValue As Double
    Get
      Return m_Parameter.FitValue
    End Get
  End Property

  Public ReadOnly Property LowerLimit As Double
    Get
      Return m_Parameter.ConfidenceLowerLimit
    End Get
  End Property

  Public ReadOnly Property UpperLimit As Double
    Get
      Return m_Parameter.ConfidenceUpperLimit
    End Get
  End Property

  Public ReadOnly Property IntervalWidth As Double
    Get
      Return m_Parameter.ConfidenceIntervalWidth
    End Get
  End Property

End Class
