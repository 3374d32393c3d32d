Imports System.Drawing
Imports Galvator.Risk.Schedule

''' <summary>The SRA probabilistic Gantt report: one row per task, written into the model workbook.</summary>
Public Class GanttReportTests

    ''' <summary>A schedule task as the SRA layer hands it over after a simulation.</summary>
    Private Class Task
        Implements IGanttTask
        ''' <summary>
        ''' Builds a task whose dates are all offsets from p_Start. For 10 days, the original finish
        ''' is 10 days on, the alternative dates run from day 1 to day 12, and the P dates run from
        ''' day 2 to day 14, so each alternative span is wider than the original one.
        ''' </summary>
        Public Sub New(p_Id As Integer, p_Name As String, p_Start As Date, p_Days As Integer, p_CriticalIndex As Double)
            Id = p_Id : Name = p_Name : CriticalIndex = p_CriticalIndex
            OriginalStartDate = p_Start : OriginalFinishDate = p_Start.AddDays(p_Days)
            AltStartDate = p_Start.AddDays(1) : AltFinishDate = p_Start.AddDays(p_Days + 2)
            AltPStartDate = p_Start.AddDays(2) : AltPFinishDate = p_Start.AddDays(p_Days + 4)
        End Sub
        ''' <summary>
        ''' Only Id, Name, CriticalIndex and the six dates set in the constructor hold values. Every
        ''' other member keeps its type's default (Nothing, 0, False or the default date), except
        ''' IsActive and PredecessorsIds.
        ''' </summary>
        Public ReadOnly Property IdName As String Implements IGanttTask.IdName
        Public ReadOnly Property Id As Integer Implements IGanttTask.Id
        Public ReadOnly Property Sequence As Integer Implements IGanttTask.Sequence
        Public ReadOnly Property Name As String Implements IGanttTask.Name
        Public ReadOnly Property ParentId As Integer Implements IGanttTask.ParentId
        Public ReadOnly Property OriginalStartDate As Date Implements IGanttTask.OriginalStartDate
        Public ReadOnly Property IterationStartDate As Date Implements IGanttTask.IterationStartDate
        Public ReadOnly Property OriginalFinishDate As Date Implements IGanttTask.OriginalFinishDate
        Public ReadOnly Property IterationFinishDate As Date Implements IGanttTask.IterationFinishDate
        Public ReadOnly Property OriginalDisplayDuration As String Implements IGanttTask.OriginalDisplayDuration
        Public ReadOnly Property IterationDisplayDuration As String Implements IGanttTask.IterationDisplayDuration
        Public ReadOnly Property AltStartDate As Date Implements IGanttTask.AltStartDate
        Public ReadOnly Property AltFinishDate As Date Implements IGanttTask.AltFinishDate
        Public ReadOnly Property AltStartMid As Date? Implements IGanttTask.AltStartMid
        Public ReadOnly Property AltFinishMid As Date? Implements IGanttTask.AltFinishMid
        Public ReadOnly Property AltPStartDate As Date? Implements IGanttTask.AltPStartDate
        Public ReadOnly Property AltPFinishDate As Date? Implements IGanttTask.AltPFinishDate
        Public ReadOnly Property AltDisplayDuration As String Implements IGanttTask.AltDisplayDuration
        Public ReadOnly Property PredecessorDisplay As String Implements IGanttTask.PredecessorDisplay
        ''' <summary>
        ''' An empty list, so the tasks have no links between them.
        ''' </summary>
        Public ReadOnly Property PredecessorsIds As New System.ComponentModel.BindingList(Of Integer) Implements IGanttTask.PredecessorsIds
        Public ReadOnly Property OriginalCriticalYN As Boolean Implements IGanttTask.OriginalCriticalYN
        Public ReadOnly Property IterationCriticalYN As Boolean Implements IGanttTask.IterationCriticalYN
        Public ReadOnly Property CriticalIndex As Double Implements IGanttTask.CriticalIndex
        Public ReadOnly Property IsSummary As Boolean Implements IGanttTask.IsSummary
        Public ReadOnly Property OutlineLevel As Integer Implements IGanttTask.OutlineLevel
        ''' <summary>
        ''' True by default, so both tasks are active.
        ''' </summary>
        Public ReadOnly Property IsActive As Boolean = True Implements IGanttTask.IsActive
    End Class

    ' The report as ReportServer exports it before copying the sheet into the model (that copy then reads the
    ' simulation's iteration count from the Risk context, which needs a simulation run).
    <Fact>
    Public Sub GanttReportExportsOneRowPerTaskToExcel()
        ' Build begins on the day Design's original finish falls on, 10 days after Design's start.
        ' Their critical indexes are 0.4 and 0.97.
        Dim l_Tasks As New List(Of IGanttTask) From {New Task(1, "Design", #3/2/2026#, 10, 0.4), New Task(2, "Build", #3/12/2026#, 20, 0.97)}
        Dim l_Report As New DXSRAReport(NewRiskContext(), l_Tasks, "Model", "Project")
        ' The returned page is checked only for its SRA flag; the task rows are checked in the
        ' exported workbook below.
        Dim l_Page = l_Report.GenerateProbabilisticReport(True, 0.9, DistributionStatistic.Mean, 0.9, DistributionStatistic.Mean, True, 0.95)
        Assert.True(l_Page.IsSRAReport)

        ' A fixed name in the temp folder, overwritten by each run.
        Dim l_Xlsx = Path.Combine(Path.GetTempPath(), "risk-reporting-gantt.xlsx")
        Call New Report(l_Report).ExportReportToExcel(l_Report, l_Xlsx, False)
        Using l_Zip = IO.Compression.ZipFile.OpenRead(l_Xlsx)
            ' An .xlsx file is a zip archive, so the text of every part under xl/ is joined and
            ' searched, which finds the task names whether they sit in a sheet or in the shared
            ' strings.
            Dim l_Text = String.Join("", l_Zip.Entries.Where(Function(e) e.FullName.StartsWith("xl/")).Select(Function(e) New StreamReader(e.Open()).ReadToEnd()))
            Assert.Contains("Design", l_Text)
            Assert.Contains("Build", l_Text)
        End Using
    End Sub

    <Fact>
    Public Sub TasksAtOrOverTheCriticalLimitAreHighlighted()
        ' Build's index of 0.95 equals the last argument below, so this checks that a task exactly
        ' at the limit is highlighted, while Design at 0.4 is not.
        Dim l_Tasks As New List(Of IGanttTask) From {New Task(1, "Design", #3/2/2026#, 10, 0.4), New Task(2, "Build", #3/12/2026#, 20, 0.95)}
        Dim l_Report As New DXSRAReport(NewRiskContext(), l_Tasks, "Model", "Project")
        l_Report.GenerateProbabilisticReport(True, 0.9, DistributionStatistic.Mean, 0.9, DistributionStatistic.Mean, True, 0.95)
        ' Builds the pages, so Pages holds the rendered cells searched below.
        l_Report.CreateDocument()
        Dim l_Cells = l_Report.Pages.SelectMany(Function(p) p.Cells).ToList()
        ' Colours are compared by ARGB value, so a named colour matches an equal unnamed one.
        Assert.Equal(Color.Bisque.ToArgb(), l_Cells.Single(Function(c) c.Text = "Build").BackColor.ToArgb())
        Assert.NotEqual(Color.Bisque.ToArgb(), l_Cells.Single(Function(c) c.Text = "Design").BackColor.ToArgb())
    End Sub

End Class

