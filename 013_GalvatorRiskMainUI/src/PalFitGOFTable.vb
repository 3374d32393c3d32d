' A user control that lists a fit result's bootstrap-supported goodness-of-fit statistics in a
' grid, shows fit and p values to four decimals, and reports the row the user focuses as the
' selected statistic. InitializeControl must run first: it stores the context that the FitResult
' setter and UpdateControl check, and sets localized column captions. Assigning a new FitResult
' rebuilds the row list, binds it to the grid and picks the first listed statistic as the default
' selection. Changes of grid focus update the selection and raise SelectedStatisticChanged.
Imports Galvator.Risk.Main
Imports Galvator.DT.CoreUI

Public Class PalFitGOFTable
    Implements IFitGOFTable


#Region "Private Variables"
    Private m_Context As RiskContext
    Private m_Localizer As FormLocalizer

    Private m_FitResult As Main.FitResult
    Private m_SelectedStatistic As Main.FitStatistic
    Private m_DisplayItems As List(Of FitGOFTableDisplayItem)
    Private m_PreventEvents As Boolean
#End Region

#Region "Constructor/Initialization"
    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Public Sub InitializeControl(ByVal p_Context As Galvator.Risk.Main.RiskContext) Implements IFitGOFTable.InitializeControl
        m_Context = p_Context
        m_Localizer = New FormLocalizer(CType(p_Context, WinFormsProductContext), Me, Nothing)

        'Set fixed captions for the grid columns
        GridColumnStatistic.Caption = m_Localizer.GridColumnHeader(Me.DXGridMain, "Statistic", Nothing, Nothing, Nothing)
        GridColumnFitValue.Caption = m_Localizer.GridColumnHeader(Me.DXGridMain, "FitValue", Nothing, Nothing, Nothing)
        GridColumnPValue.Caption = m_Localizer.GridColumnHeader(Me.DXGridMain, "PValue", Nothing, Nothing, Nothing)

        UpdateControl()
    End Sub

#End Region

#Region "Properties"

    <System.ComponentModel.Browsable(False)> _
    Public Property FitResult() As FitResult Implements IFitGOFTable.FitResult
        Get
            Return m_FitResult
        End Get
        Set(ByVal value As FitResult)
            ' Assignments made before InitializeControl, or of the same instance again, are
            ' ignored and cause no rebuild.
            If Not m_Context Is Nothing Then
                If Not m_FitResult Is value Then
                    m_FitResult = value
                    ConfigureDisplayItems()
                End If
            End If
        End Set
    End Property

    <System.ComponentModel.Browsable(False)> _
    Public Property SelectedStatistic() As FitStatistic Implements IFitGOFTable.SelectedStatistic
        Get
            Return m_SelectedStatistic
        End Get
        Set(ByVal value As FitStatistic)
            ' No change event is raised here; only a focus change in the grid raises
            ' SelectedStatisticChanged.
            m_SelectedStatistic = value
            UpdateControl()
        End Set
    End Property

#End Region

#Region "Private Methods"
    Private Sub ConfigureDisplayItems()
        ' The old binding is cleared before the list is replaced, and the new list is bound once
        ' it is filled.
        DXGridMain.DataSource = Nothing
        m_DisplayItems = New List(Of FitGOFTableDisplayItem)

        ' -1 marks "none selected" and stays so when FitResult is Nothing or no statistic supports
        ' bootstrapping.
        m_SelectedStatistic = CType(-1, FitStatistic)

        If Not FitResult Is Nothing Then
            'First, add items for each available statistic
            For Each the_TestStat As FitTestStatistic In m_FitResult.TestStatisticList
                ' For example, with three statistics where only the second and third support
                ' bootstrapping, the grid shows two rows and the second statistic becomes the
                ' default.
                If the_TestStat.BootstrapSupported Then
                    'Only Display bootstrapped stats.
                    m_DisplayItems.Add(New FitGOFTableDisplayItem(the_TestStat))
                    'Set a default statistic (the first in the table)
                    If CInt(m_SelectedStatistic) = -1 Then m_SelectedStatistic = the_TestStat.FitStatistic
                End If
            Next the_TestStat
        End If

        DXGridMain.DataSource = m_DisplayItems

        UpdateControl()
    End Sub

    Public Sub UpdateControl()
        If Not m_Context Is Nothing Then
            m_PreventEvents = True

            DXGridMain.RefreshDataSource()

            m_PreventEvents = False
        End If
    End Sub
#End Region

    Private Sub DXGridViewMain_CustomColumnDisplayText(ByVal sender As Object, ByVal e As DevExpress.XtraGrid.Views.Base.CustomColumnDisplayTextEventArgs) Handles DXGridViewMain.CustomColumnDisplayText
        Try
            If e.Column Is GridColumnFitValue OrElse e.Column Is GridColumnPValue Then
                ' If the value cannot be converted to Double, the exception is caught below and
                ' the grid keeps its default text.
                e.DisplayText = Galvator.DT.Core.FormatUtil.FormatSimpleValue(CDbl(e.Value), False,
                    m_Context, "N4", False, False)
            End If
        Catch ex As Exception
            'Don't do anything really, ex handler required
        End Try
    End Sub

    Private Sub DXGridViewMain_FocusedRowChanged(ByVal sender As Object, ByVal e As DevExpress.XtraGrid.Views.Base.FocusedRowChangedEventArgs) Handles DXGridViewMain.FocusedRowChanged
        Try
            Dim i_ViewIndex As Integer = e.FocusedRowHandle
            ' Row handles are view positions, so they are mapped to the list index, which can
            ' differ once rows are sorted; an invalid handle throws and is swallowed, so no event
            ' is raised.
            Dim i_ModelIndex As Integer = DXGridViewMain.GetDataSourceRowIndex(i_ViewIndex)
            m_SelectedStatistic = m_DisplayItems(i_ModelIndex).TestStatistic.FitStatistic
            RaiseEvent SelectedStatisticChanged(m_SelectedStatistic)
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Handlers receive the newly focused statistic.
    ''' </summary>
    Public Event SelectedStatisticChanged As IFitGOFTable.SelectedStatisticChangedEventHandler Implements IFitGOFTable.SelectedStatisticChanged
End Class
