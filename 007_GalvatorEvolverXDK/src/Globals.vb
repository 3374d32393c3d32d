Imports Galvator.DT.Core
Imports Galvator.Evolver.Main
Imports Galvator.Evolver.Manager

Friend Module Globals

    'The one and only XDK root object, made by Library.Initialize
    Public g_XDKRoot As EvolverRoot

    '0 or 1 - base index of arrays and collections we pass to the user
    Public g_BaseIndex As Integer

    'The running Evolver and its context
    Public WithEvents g_Application As EvolverApplication
    Public g_Context As EvolverContext

    ' One wrapper per workbook model, so a client asking twice gets the same object.
    Public g_OptModelWorkbooks As New List(Of OptModelWorkbook)

    ''' <summary>
    ''' Workbooks the application no longer knows drop their wrappers.
    ''' </summary>
    Private Sub g_Application_UpdatingKnownWorkbooks() Handles g_Application.UpdatingKnownWorkbooks
        g_OptModelWorkbooks.RemoveAll(Function(w) Not g_Context.KnownWorkbooks.Contains(w.ExcelWorkbook))
    End Sub

    ''' <summary>
    ''' Values leave the API in the add-in's own double representation (its NaN and infinity sentinels).
    ''' </summary>
    Public Function ProcessOutgoingDoubleValue(ByVal p_Value As Double) As Double
        Return FitLib.TranslateToFitLibDouble(p_Value)
    End Function

    ''' <summary>
    ''' The wrapper of a workbook's model. With ApplyUserDefaults, a workbook without a model gets one
    ''' made from the user's default settings.
    ''' </summary>
    Friend Function GetModelWorkbook(ByVal p_Workbook As Microsoft.Office.Interop.Excel.Workbook, ByVal p_ApplyUserDefaults As Boolean) As OptModelWorkbook
        If p_Workbook Is Nothing Then
            p_Workbook = g_Context.ExcelApplication.ActiveWorkbook
            If p_Workbook Is Nothing Then Throw New InvalidOperationException("Excel has no active workbook.")
        End If
        If Not g_Context.KnownWorkbooks.Contains(p_Workbook) Then g_Context.KnownWorkbooks.Update()
        Dim l_Inner As OptModelInWorkbook = g_Context.KnownWorkbooks(p_Workbook).OptimizerModel
        If p_ApplyUserDefaults Then l_Inner.MakeHiddenSheetIfNotThere(OptimizerDefaultsType.User)
        Dim l_Wrapper As OptModelWorkbook = g_OptModelWorkbooks.Find(Function(w) w.InnerObject Is l_Inner)
        If l_Wrapper Is Nothing Then
            l_Wrapper = New OptModelWorkbook(l_Inner)
            g_OptModelWorkbooks.Add(l_Wrapper)
        End If
        Return l_Wrapper
    End Function

End Module
