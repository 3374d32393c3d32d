' Defines the options for exporting simulation results. These are the selectable file types, which
' hold one SQLite database entry with localized text, and a settings object with the target file,
' selected inputs, outputs, statistics and percentiles. The settings object also holds a string
' dictionary describing the finished simulation run, filled by SetSimulationInfo.
Imports Galvator.DT.Core
Imports Galvator.DT.CoreUI
Imports Galvator.DT.Native
Imports System.ComponentModel
Imports System.Globalization
Imports System.Threading

Public Class ResultsDBModel
    ''' <summary>
    ''' Builds a new list on each call. Each item's ToString returns the localized description, so
    ''' list controls show that text.
    ''' </summary>
    Public Shared Function GetFileTypes(p_localizer As FormLocalizer) As List(Of FileTypeItem)
        Dim l_FileTypes As List(Of FileTypeItem) = New List(Of FileTypeItem)() From {
                        New ResultsDBModel.FileTypeItem() With {.Value = ResultsDBModel.ExportFileType.Database, .Description = p_localizer.MiscText("DBExportFormat_SQLite")}
            }
        Return l_FileTypes
    End Function

    Public Class ExportResultsSettings
        Public Property FileType As ExportFileType = ExportFileType.Database
        Public Property FileLocation As String = String.Empty
        Public Property SelectedInputs As IEnumerable(Of SimulatedResult)
        Public Property SelectedOutputs As IEnumerable(Of SimulatedResult)
        Public Property SelectedStats As IEnumerable(Of SimulatedStatFunction)
        Public Property SelectedCustomStats As IEnumerable(Of CustomStatisticModel)
        Public Property SelectedPercentiles As IEnumerable(Of Double)
        ''' <summary>
        ''' Nothing until SetSimulationInfo runs. Each call then replaces the whole dictionary.
        ''' </summary>
        Public ReadOnly Property SimulationInfo As Dictionary(Of String, String)
            Get
                Return m_SimulationInfo
            End Get
        End Property
        Private m_SimulationInfo As Dictionary(Of String, String)
        ''' <summary>
        ''' Values are stored as culture-formatted strings, so the culture name is recorded with
        ''' them. DateTime turns the run's UTC file-time end into a short date and time. RunTime
        ''' uses hours:minutes:seconds.milliseconds, so 1 h 2 min 3.4 s gives "01:02:03.400".
        ''' </summary>
        Public Sub SetSimulationInfo(p_SimResults As SimulationResults)
            m_SimulationInfo = New Dictionary(Of String, String)
            With m_SimulationInfo
                .Add("DateTime", Date.FromFileTimeUtc(p_SimResults.NativeResults.RunEndTime).ToString("g"))
                .Add("RunTime", p_SimResults.RunTime.ToString("hh\:mm\:ss\.fff"))
                .Add("Simulations", p_SimResults.NumCompletedSimulations.ToString())
                .Add("Iterations", p_SimResults.NumCompletedIterations.ToString())
                .Add("Seed", p_SimResults.NativeResults.RunParameters.Seed.ToString())
                .Add("RNG", p_SimResults.RandomGenerator.ToString())
                .Add("UseSameSeedForEachSim", p_SimResults.NativeResults.RunParameters.UseSameRandomNumberStreamForEachSim.ToString())
                .Add("SamplingType", p_SimResults.NativeResults.RunParameters.SamplingType.ToString())

                Dim l_sensi As SensitivitySettings = New SensitivitySettings(p_SimResults.Context, False)
                ' A percentile statistic also gets its percentile appended. For example, 0.9
                ' formatted with P0 under en-US gives "Percentile / 90%".
                .Add("SensitivityChangeInOutputStatistic", $"{l_sensi.Statistic}{If(l_sensi.Statistic = DistributionStatistic.Percentile, " / " & l_sensi.Percentile.ToString("P0"), "")}")
                .Add("SensitivityChangeInOutputNumDivisions", l_sensi.NumDivisions.ToString())
                .Add("CultureInfo", Thread.CurrentThread.CurrentCulture.Name)
            End With
        End Sub
    End Class

    Public Class FileTypeItem
        Public Property Value() As ExportFileType
        Public Property Description() As String
        Public Overrides Function ToString() As String
            Return Description
        End Function
    End Class

    Public Enum ExportFileType
        ''' <summary>
        ''' The attribute text is fixed English, while GetFileTypes supplies the localized text
        ''' shown to users.
        ''' </summary>
        <Description("Database File Format (.db)")>
        Database = 1
    End Enum

End Class
