using System;
using System.Collections.Generic;
using System.Data.SQLite;
using System.IO;
using System.Linq;
using Galvator.DT.Core;
using Galvator.Risk.Main;
using Galvator.Risk.ResultsDB;
using Galvator.Risk.ResultsDB.Exporter;
using Microsoft.Win32;
using Xunit;
using Excel = Microsoft.Office.Interop.Excel;
using static Galvator.Risk.Main.ResultsDBModel;

/// <summary>The results database export into a new SQLite file, read back with the same provider.</summary>
public class ExportTests
{
    static RiskContext s_Context;

    /// <summary>The Risk context over an add-in workbook in the Excel stand-in, as the Risk manager builds it.</summary>
    static RiskContext Context()
    {
        if (s_Context != null) return s_Context;
        Registry.SetValue(@"HKEY_LOCAL_MACHINE\Software\Wow6432Node\Galvator", "System Directory", AppDomain.CurrentDomain.BaseDirectory);
        Excel.Workbook wb = new Excel.ApplicationClass().Workbooks.Add();
        Excel.Worksheet ws = (Excel.Worksheet)wb.Worksheets[1];
        string[] strings = { "=1", "=#N/A", "=#NULL!", "=#DIV/0!", "=#NUM!", "=#REF!", "=#VALUE!", "=TRUE", "=FALSE" };
        for (int i = 0; i < strings.Length; i++) ws.Range["B" + (i + 1)].Formula = strings[i];
        ws.Range["C1"].Formula = "=DATE(2000,1,1)";
        ws.Range["C2"].Formula = "=TIME(0,0,0)";
        ws.Range["C3"].Formula = "=DATEVALUE(\"1/1/2000\")";
        wb.Names.Add("Dtools5ExcelStrings", "=Sheet1!$B$1:$B$9");
        wb.Names.Add("DateAndTimeExcelStrings", "=Sheet1!$C$1:$C$3");
        wb.Names.Add("Formula2TestCell", "=Sheet1!$A$1");
        return s_Context = new RiskContext(wb, null, new DebugLog(Path.Combine(Path.GetTempPath(), "resultsdb-tests.log"), LogEnabledState.Disabled), new ProductVersion("8.0.0"));
    }

    /// <summary>Settings as the export dialog leaves them, with the run information of a finished simulation.</summary>
    static ExportResultsSettings Settings(string p_File, params double[] p_Percentiles)
    {
        var settings = new ExportResultsSettings { FileLocation = p_File, SelectedInputs = new SimulatedResult[0], SelectedOutputs = new SimulatedResult[0],
            SelectedCustomStats = new CustomStatisticModel[0], SelectedPercentiles = p_Percentiles };
        typeof(ExportResultsSettings).GetField("m_SimulationInfo", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance)
            .SetValue(settings, new Dictionary<string, string> { { "Iterations", "1000" }, { "Simulations", "1" } });
        return settings;
    }

    static List<object[]> Rows(string p_File, string p_Sql)
    {
        var rows = new List<object[]>();
        using (var conn = new SQLiteConnection("Data Source=" + p_File + ";Version=3;"))
        {
            conn.Open();
            using (var cmd = new SQLiteCommand(p_Sql, conn))
            using (var reader = cmd.ExecuteReader())
                while (reader.Read())
                {
                    var row = new object[reader.FieldCount];
                    reader.GetValues(row);
                    rows.Add(row);
                }
        }
        return rows;
    }

    [Fact]
    public void ExportWritesANewDatabaseThatAReaderOpens()
    {
        string file = Path.Combine(Path.GetTempPath(), "resultsdb-export.db");
        File.WriteAllText(file, "an earlier export");
        var progress = new List<int>();
        new SqliteExporter(Context(), Settings(file, 0.05, 0.95), new DBModel[0], (m, p) => progress.Add(p))
            .ExportData(new Dictionary<int, string> { { 0, "Sim 1" } });

        var tables = Rows(file, "SELECT name FROM sqlite_master WHERE type = 'table' ORDER BY name").Select(r => (string)r[0]);
        Assert.Equal(new[] { "InputData", "InputStatistics", "Inputs", "OutputData", "OutputSensitivities", "OutputStatistics", "Outputs",
            "SimulationInfo", "Simulations", "Statistics" }, tables);
        Assert.Equal(new object[] { 0L, "Sim 1" }, Rows(file, "SELECT SimID, SimName FROM Simulations").Single());
        Assert.Equal(new object[] { "Iterations", "1000" }, Rows(file, "SELECT Key, Value FROM SimulationInfo ORDER BY Key").First());
        Assert.Equal(new object[] { 102L, "Mean", "Standard Statistics" }, Rows(file, "SELECT * FROM Statistics WHERE StatID = 102").Single());
        Assert.Equal(new[] { 0, 5, 10, 12, 99, 100 }, progress);
    }

    [Fact]
    public void StatisticsListTheSelectedPercentilesButNoTheoreticalOrCombinedStatistics()
    {
        string file = Path.Combine(Path.GetTempPath(), "resultsdb-stats.db");
        new SqliteExporter(Context(), Settings(file, 0.05, 0.95), new DBModel[0], null).ExportData(new Dictionary<int, string> { { 0, "Sim 1" } });

        var percentiles = Rows(file, "SELECT StatID, StatName, StatGroup FROM Statistics WHERE StatID >= 111 AND StatID < 200 ORDER BY StatID");
        Assert.Equal(new[] { new object[] { 111L, "5%", "Percentiles" }, new object[] { 112L, "95%", "Percentiles" } }, percentiles);
        Assert.Empty(Rows(file, "SELECT StatID FROM Statistics WHERE StatID >= 200 OR StatID < 0 OR StatID = 44"));
        Assert.Equal("Sensitivities", Rows(file, "SELECT StatGroup FROM Statistics WHERE StatID = 40").Single()[0]);
    }

    [Fact]
    public void CancellingOrSelectingNothingLeavesNoFile()
    {
        string file = Path.Combine(Path.GetTempPath(), "resultsdb-cancel.db");
        var exporter = new SqliteExporter(Context(), Settings(file), new DBModel[0],
            (m, p) => { if (p == 99) throw new OperationCanceledException(); });
        Assert.Throws<OperationCanceledException>(() => exporter.ExportData(new Dictionary<int, string> { { 0, "Sim 1" } }));
        Assert.False(File.Exists(file));

        // Empty selections pass the first check but leave no simulation to export; an earlier file is still removed.
        File.WriteAllText(file, "an earlier export");
        Assert.Throws<ArgumentException>(() => Library.ExportToDB(Settings(file), Context(), null, new[] { 0 }));
        Assert.False(File.Exists(file));
        Assert.Throws<ArgumentException>(() => Library.ExportToDB(new ExportResultsSettings { FileLocation = file }, Context(), null, new[] { 0 }));
    }
}
