/*
 * Writes simulation results for a set of workbook models into a SQLite file. The file holds lookup
 * tables for simulations, statistics, inputs and outputs, plus per-iteration samples, per-item
 * statistics and output sensitivities. ExportData opens one connection and one transaction and
 * creates the schema. FillUpData then seeds the lookup tables and walks each model's inputs and
 * then its outputs, and the transaction commits at the end. A single SQLiteCommand is shared by
 * every fill step: each step overwrites its CommandText and clears its parameters, so a helper
 * that runs its own query must finish before the caller sets up its statement.
 */
using System;
using System.Collections.Generic;
using System.Data.Common;
using System.Data.SQLite;
using System.Linq;
using Galvator.DT.Core;
using Galvator.DT.Simulation;
using Galvator.DT.XLUtil;
using Galvator.Risk.Main;
using static Galvator.Risk.Main.ResultsDBModel;

namespace Galvator.Risk.ResultsDB.Exporter
{
	/// <summary>
	/// SQLite flavour of DBExporter; FilePath, ExportSettings, m_Models, m_Context and
	/// ProgressReporter are all inherited from the base class.
	/// </summary>
	internal class SqliteExporter : DBExporter
	{
		/// <summary>
		/// Adds no state of its own; every argument is handed to DBExporter.
		/// </summary>
		public SqliteExporter(RiskContext p_Context, ExportResultsSettings p_ExportSettings, IEnumerable<DBModel> p_Models, ProgressUpdateHandler p_Reporter) : base(p_Context, p_ExportSettings, p_Models, p_Reporter)
		{
		}

		/// <summary>
		/// Runs the base export first, before the file is opened. If SQLite reports the disk or
		/// database as full, the file is deleted and a localized InvalidOperationException replaces
		/// the SQLite error. On cancellation the file is deleted and the cancellation is rethrown.
		/// Any other SQLite error is rethrown and the file is kept.
		/// </summary>
		public override void ExportData(Dictionary<int, string> p_SimIndexes)
		{
			try
			{
				base.ExportData(p_SimIndexes);
				// Version=3 selects the SQLite 3 format; opening creates the file if it does not
				// exist yet.
				using (SQLiteConnection sqliteConnection = new SQLiteConnection("Data Source=" + this.FilePath + ";Version=3;"))
				{
					this.ProgressReporter?.Invoke(Utilities.GetMessage(this.m_Context, "OpeningDBConnection", null, null, null, null), 0);
					sqliteConnection.Open();
					// Disposing the transaction without reaching Commit rolls back every table and
					// row written below, which is what happens when any step throws.
					using (SQLiteTransaction sqliteTransaction = sqliteConnection.BeginTransaction())
					{
						this.ProgressReporter?.Invoke(Utilities.GetMessage(this.m_Context, "CreatingDBTables", null, null, null, null), 5);
						// Tables must exist before FillUpData runs; IF NOT EXISTS lets an existing
						// file be reused without error, though rows already in it stay.
						this.CreateDBTables(sqliteConnection, p_SimIndexes);
						this.ProgressReporter?.Invoke(Utilities.GetMessage(this.m_Context, "FillingUpData", null, null, null, null), 10);
						this.FillUpData(sqliteConnection, p_SimIndexes);
						this.ProgressReporter?.Invoke(Utilities.GetMessage(this.m_Context, "Finalizing", null, null, null, null), 99);
						// Commit is the only point where this run's writes become durable; the 99
						// report before it marks the end of the fill work.
						sqliteTransaction.Commit();
						this.ProgressReporter?.Invoke(Utilities.GetMessage(this.m_Context, "ExportCompleted", null, null, null, null), 100);
					}
				}
			}
			catch (SQLiteException ex)
			{
				// Only the Full result code gets special handling; other codes, such as constraint
				// violations, fall through to the bare rethrow.
				if (ex.ResultCode == SQLiteErrorCode.Full)
				{
					Utilities.CleanUpDBFile(this.FilePath);
					throw new InvalidOperationException(Utilities.GetMessage(this.m_Context, "DBorDiskIsFull", null, null, null, null));
				}
				throw;
			}
			catch (OperationCanceledException)
			{
				Utilities.CleanUpDBFile(this.FilePath);
				throw;
			}
		}

		/// <summary>
		/// Creates the lookup tables and the fact tables whose composite primary keys refer to
		/// them. SimulationInfo holds plain key/value pairs; Simulations, Inputs, Outputs and
		/// Statistics are keyed by integer IDs. SQLite does not generate these IDs: the fill
		/// methods supply them from simulation indexes, item indexes and statistic enum values.
		/// </summary>
		private void CreateDBTables(SQLiteConnection p_Connection, Dictionary<int, string> p_SimInfo)
		{
			DbCommand command = p_Connection.CreateCommand();
			command.CommandText = "CREATE TABLE IF NOT EXISTS SimulationInfo (\r\n\t\t\t\t\t\tKey TEXT NOT NULL,\r\n\t\t\t\t\t\tValue TEXT NOT NULL\r\n\t\t\t\t\t);";
			command.ExecuteNonQuery();
			command.CommandText = "CREATE TABLE IF NOT EXISTS Simulations (\r\n\t\t\t\t\t\tSimID INTEGER PRIMARY KEY,\r\n\t\t\t\t\t\tSimName TEXT NOT NULL\r\n\t\t\t\t\t);";
			command.ExecuteNonQuery();
			command.CommandText = "CREATE TABLE IF NOT EXISTS Inputs (\r\n\t\t\t\t\t\tInputID INTEGER PRIMARY KEY,\r\n\t\t\t\t\t\tInputName TEXT NOT NULL,\r\n\t\t\t\t\t\tInputCell TEXT NOT NULL,\r\n\t\t\t\t\t\tInputWorkbook TEXT,\r\n\t\t\t\t\t\tInputWorksheet TEXT,\r\n\t\t\t\t\t\tInputIsDate INTEGER,\r\n\t\t\t\t\t\tInputCategory TEXT,\r\n\t\t\t\t\t\tInputUnits TEXT,\r\n\t\t\t\t\t\tInputFunction TEXT\r\n\t\t\t\t\t);";
			command.ExecuteNonQuery();
			command.CommandText = "CREATE TABLE IF NOT EXISTS Outputs (\r\n\t\t\t\t\t\tOutputID INTEGER PRIMARY KEY,\r\n\t\t\t\t\t\tOutputName TEXT NOT NULL,\r\n\t\t\t\t\t\tOutputCell TEXT NOT NULL,\r\n\t\t\t\t\t\tOutputWorkbook TEXT,\r\n\t\t\t\t\t\tOutputWorksheet TEXT,\r\n\t\t\t\t\t\tOutputIsDate INTEGER,\r\n\t\t\t\t\t\tOutputRange TEXT,\r\n\t\t\t\t\t\tOutputUnits TEXT\r\n\t\t\t\t\t);";
			command.ExecuteNonQuery();
			command.CommandText = "CREATE TABLE IF NOT EXISTS Statistics (\r\n\t\t\t\t\t\tStatID INTEGER PRIMARY KEY,\r\n\t\t\t\t\t\tStatName TEXT NOT NULL,\r\n\t\t\t\t\t\tStatGroup TEXT NOT NULL\t\r\n\t\t\t\t\t);";
			command.ExecuteNonQuery();
			// A data row is unique per iteration, item and simulation, so inserting the same item
			// twice for one simulation violates the key.
			command.CommandText = "CREATE TABLE IF NOT EXISTS OutputData (\r\n\t\t\t\t\t\tSimID INTEGER NOT NULL,\r\n\t\t\t\t\t\tOutputID INTEGER NOT NULL,\r\n\t\t\t\t\t\tOutputDataIteration INTEGER,\r\n\t\t\t\t\t\tOutputDataValue REAL,\r\n\t\t\t\t\t\tPRIMARY KEY (OutputDataIteration, OutputID, SimID),\r\n\t\t\t\t\t\tFOREIGN KEY(OutputID) REFERENCES Outputs(OutputID),\r\n\t\t\t\t\t\tFOREIGN KEY(SimID) REFERENCES Simulations(SimID)\r\n\t\t\t\t\t);";
			command.ExecuteNonQuery();
			command.CommandText = "CREATE TABLE IF NOT EXISTS InputData (\r\n\t\t\t\t\t\tSimID INTEGER NOT NULL,\r\n\t\t\t\t\t\tInputID INTEGER NOT NULL,\r\n\t\t\t\t\t\tInputDataIteration INTEGER,\r\n\t\t\t\t\t\tInputDataValue REAL,\r\n\t\t\t\t\t\tPRIMARY KEY (InputDataIteration, InputID, SimID),\r\n\t\t\t\t\t\tFOREIGN KEY(InputID) REFERENCES Inputs(InputID),\r\n\t\t\t\t\t\tFOREIGN KEY(SimID) REFERENCES Simulations(SimID)\r\n\t\t\t\t\t);";
			command.ExecuteNonQuery();
			command.CommandText = "CREATE TABLE IF NOT EXISTS InputStatistics (\r\n\t\t\t\t\t\tSimID INTEGER NOT NULL,\t\t\r\n\t\t\t\t\t\tInputID INTEGER NOT NULL,\r\n\t\t\t\t\t\tStatID INTEGER NOT NULL,\r\n\t\t\t\t\t\tInputStatValue REAL,\r\n\t\t\t\t\t\tPRIMARY KEY (SimID, InputID, StatID),\r\n\t\t\t\t\t\tFOREIGN KEY(SimID) REFERENCES Simulations(SimID),\r\n\t\t\t\t\t\tFOREIGN KEY(InputID) REFERENCES Inputs(InputID),\r\n\t\t\t\t\t\tFOREIGN KEY(StatID) REFERENCES Statistics(StatID)\r\n\t\t\t\t\t);";
			command.ExecuteNonQuery();
			command.CommandText = "CREATE TABLE IF NOT EXISTS OutputStatistics (\r\n\t\t\t\t\t\tSimID INTEGER NOT NULL,\t\t\r\n\t\t\t\t\t\tOutputID INTEGER NOT NULL,\r\n\t\t\t\t\t\tStatID INTEGER NOT NULL,\r\n\t\t\t\t\t\tOutputStatValue REAL,\r\n\t\t\t\t\t\tPRIMARY KEY (SimID, OutputID, StatID),\r\n\t\t\t\t\t\tFOREIGN KEY(SimID) REFERENCES Simulations(SimID),\r\n\t\t\t\t\t\tFOREIGN KEY(OutputID) REFERENCES Outputs(OutputID),\r\n\t\t\t\t\t\tFOREIGN KEY(StatID) REFERENCES Statistics(StatID)\r\n\t\t\t\t\t);";
			command.ExecuteNonQuery();
			// One row per simulation, output, input and statistic type; Min and Max hold either a
			// swing around the baseline or a signed coefficient split by sign.
			command.CommandText = "CREATE TABLE IF NOT EXISTS OutputSensitivities (\r\n\t\t\t\t\t\tSimID INTEGER NOT NULL,\t\t\r\n\t\t\t\t\t\tOutputID INTEGER NOT NULL,\r\n\t\t\t\t\t\tInputID INTEGER NOT NULL,\r\n\t\t\t\t\t\tStatID INTEGER NOT NULL,\r\n\t\t\t\t\t\tOutputSensitivityBaseline REAL,\r\n\t\t\t\t\t\tOutputSensitivityMin REAL,\r\n\t\t\t\t\t\tOutputSensitivityMax REAL,\r\n\t\t\t\t\t\tOutputSensitivityRank INTEGER,\r\n\t\t\t\t\t\tPRIMARY KEY (SimID, OutputID, InputID, StatID),\r\n\t\t\t\t\t\tFOREIGN KEY(SimID) REFERENCES Simulations(SimID),\r\n\t\t\t\t\t\tFOREIGN KEY(OutputID) REFERENCES Outputs(OutputID),\r\n\t\t\t\t\t\tFOREIGN KEY(InputID) REFERENCES Inputs(InputID),\r\n\t\t\t\t\t\tFOREIGN KEY(StatID) REFERENCES Statistics(StatID)\r\n\t\t\t\t\t);";
			command.ExecuteNonQuery();
		}

		/// <summary>
		/// Order matters. Statistics is filled first because InsertStatistic resolves
		/// non-percentile IDs by reading that table back by name. The lookup tables are written
		/// before the per-item rows that refer to them.
		/// </summary>
		private void FillUpData(SQLiteConnection p_Connection, Dictionary<int, string> p_SimIndexes)
		{
			SQLiteCommand command = p_Connection.CreateCommand();
			this.FillupStatisticsMainTable(command);
			this.FillupSimulationInfoTable(command);
			SqliteExporter.FillupSimulationsTable(p_SimIndexes, command);
			this.ProgressReporter?.Invoke(Utilities.GetMessage(this.m_Context, "ExportingData", null, null, null, null), 12);
			this.FillupModelComponents(p_SimIndexes, command);
		}

		/// <summary>
		/// Splits the remaining 90 points of progress evenly across models and then across
		/// simulations. Within a model, the inputs together advance by half of simulationShare and
		/// the outputs by the other half. For example, 3 models and 2 simulations give modelShare
		/// 30 and simulationShare 15. With 5 inputs each input step is 15 / 10 = 1.5, and with 3
		/// outputs each output step is 15 / 6 = 2.5, so each group adds 7.5. Reported values are
		/// truncated to int, and progress restarts at 0 for each model.
		/// </summary>
		private void FillupModelComponents(Dictionary<int, string> p_SimInfo, SQLiteCommand p_Command)
		{
			// With no models the loop body never runs, so the 90 fallback only avoids a division
			// by zero.
			double modelShare = (this.m_Models.Count<DBModel>() > 0) ? (90f / this.m_Models.Count<DBModel>()) : 90f;
			foreach (DBModel dbmodel in this.m_Models)
			{
				string name = dbmodel.Workbook.Name;
				double simulationShare = modelShare / p_SimInfo.Count;
				double inputStep = (dbmodel.Inputs.Count > 0) ? (simulationShare / (2.0 * dbmodel.Inputs.Count)) : 0.0;
				double outputStep = (dbmodel.Outputs.Count > 0) ? (simulationShare / (2.0 * dbmodel.Outputs.Count)) : 0.0;
				double statFunctionStep = (dbmodel.StatFunctions.Count > 0) ? (simulationShare / (2.0 * dbmodel.StatFunctions.Count)) : 0.0;
				double progress = 0.0;
				// Inputs are written before outputs, so an output's sensitivity rows usually find
				// their inputs already in the Inputs table; CheckInputItemInDB adds any that are
				// still missing.
				foreach (DBInput dbinput in dbmodel.Inputs)
				{
					// Each item first gets its lookup row (skipped if the ID exists), then its
					// samples, then its statistics.
					SqliteExporter.DefineModelInputQueryParameters(p_Command, dbinput);
					SqliteExporter.FillupItemSimData(p_Command, dbinput);
					this.FillupItemSimStats(p_Command, dbinput);
					progress += inputStep;
					this.ProgressReporter?.Invoke(Utilities.GetMessage(this.m_Context, "FillingUpInputsData", null, null, null, null), (int)progress);
				}
				foreach (DBOutput dboutput in dbmodel.Outputs)
				{
					SqliteExporter.DefineModelOutputQueryParameters(p_Command, dboutput);
					SqliteExporter.FillupItemSimData(p_Command, dboutput);
					this.FillupItemSimStats(p_Command, dboutput);
					this.FillupItemSimSensitivities(p_Command, dboutput);
					progress += outputStep;
					this.ProgressReporter?.Invoke(Utilities.GetMessage(this.m_Context, "FillingUpOutputsData", null, null, null, null), (int)progress);
				}
			}
		}

		/// <summary>
		/// Copies each key/value pair of the settings' SimulationInfo into the table. The table has
		/// no key or unique constraint, so repeated keys each add a row. OR IGNORE only matters for
		/// constraint failures: a null value that hits NOT NULL skips that row instead of aborting
		/// the export.
		/// </summary>
		private void FillupSimulationInfoTable(SQLiteCommand p_Command)
		{
			using (IEnumerator<KeyValuePair<string, string>> enumerator = base.ExportSettings.SimulationInfo.GetEnumerator())
			{
				while (enumerator.MoveNext())
				{
					KeyValuePair<string, string> meta = enumerator.Current;
					p_Command.CommandText = "INSERT OR IGNORE INTO SimulationInfo (Key, Value) VALUES (@Key, @Value);";
					p_Command.Parameters.Clear();
					p_Command.Parameters.AddWithValue("@Key", meta.Key);
					p_Command.Parameters.AddWithValue("@Value", meta.Value);
					p_Command.ExecuteNonQuery();
				}
			}
		}

		/// <summary>
		/// One row per entry of p_SimIndexes: the dictionary key becomes SimID and the value
		/// SimName. An ID already in the table is left unchanged.
		/// </summary>
		private static void FillupSimulationsTable(Dictionary<int, string> p_SimIndexes, SQLiteCommand p_Command)
		{
			foreach (KeyValuePair<int, string> keyValuePair in p_SimIndexes)
			{
				p_Command.CommandText = "INSERT OR IGNORE INTO Simulations (SimID, SimName) VALUES (@SimID, @SimName);";
				p_Command.Parameters.Clear();
				p_Command.Parameters.AddWithValue("@SimID", keyValuePair.Key);
				p_Command.Parameters.AddWithValue("@SimName", keyValuePair.Value);
				p_Command.ExecuteNonQuery();
			}
		}

		/// <summary>
		/// Seeds Statistics with one row per exportable RiskStatisticType, using the enum value as
		/// StatID together with its localized name and group. It then adds one row per selected
		/// percentile.
		/// </summary>
		private void FillupStatisticsMainTable(SQLiteCommand p_Command)
		{
			foreach (RiskStatisticType riskStatisticType in Enum.GetValues(typeof(RiskStatisticType)))
			{
				// Skipped here: None; the Percentiles placeholder, whose value becomes the first
				// individual percentile's ID below; DeltaAdjustedSensitivity; every value from
				// SkewnessVsNormal through WorkbookRecalcs; and any value whose name starts with
				// Theo.
				if (riskStatisticType != RiskStatisticType.None && riskStatisticType != RiskStatisticType.Percentiles && riskStatisticType != RiskStatisticType.DeltaAdjustedSensitivity && (riskStatisticType < RiskStatisticType.SkewnessVsNormal || riskStatisticType > RiskStatisticType.WorkbookRecalcs) && !riskStatisticType.ToString().StartsWith("Theo"))
				{
					string statName = Utilities.GetStatName(this.m_Context, riskStatisticType);
					p_Command.CommandText = "INSERT OR IGNORE INTO Statistics (StatID, StatName, StatGroup) VALUES (@ID, @StatName, @StatGroup);";
					p_Command.Parameters.Clear();
					p_Command.Parameters.AddWithValue("@ID", riskStatisticType);
					p_Command.Parameters.AddWithValue("@StatName", statName);
					p_Command.Parameters.AddWithValue("@StatGroup", Utilities.GetStaGroupName(this.m_Context, riskStatisticType));
					p_Command.ExecuteNonQuery();
				}
			}
			// Percentiles take consecutive IDs from GetPercentileID and are named from their
			// fraction, so 0.5 becomes "50%". The counter is checked after each insert, so with a
			// limit of 2 the loop stops after positions 1 and 2 and never writes more than
			// Preferences.MAX_NUM_PERCENTILES rows.
			int percentilePosition = 1;
			foreach (double percentile in base.ExportSettings.SelectedPercentiles)
			{
				p_Command.CommandText = "INSERT OR IGNORE INTO Statistics (StatID, StatName, StatGroup) VALUES (@ID, @StatName, @StatGroup);";
				p_Command.Parameters.Clear();
				p_Command.Parameters.AddWithValue("@ID", this.GetPercentileID(percentilePosition));
				p_Command.Parameters.AddWithValue("@StatName", string.Format("{0}%", percentile * 100.0));
				p_Command.Parameters.AddWithValue("@StatGroup", Utilities.GetStaGroupName(this.m_Context, RiskStatisticType.Percentiles));
				p_Command.ExecuteNonQuery();
				percentilePosition++;
				if (percentilePosition > Preferences.MAX_NUM_PERCENTILES)
				{
					break;
				}
			}
		}

		/// <summary>
		/// Maps a 1-based percentile position to its StatID: position 1 gets the Percentiles enum
		/// value itself, and position n gets that value plus n - 1.
		/// </summary>
		private int GetPercentileID(int p_PercentileIndex)
		{
			return p_PercentileIndex + (int)RiskStatisticType.Percentiles - 1;
		}

		/// <summary>
		/// Writes one row per sample into InputData or OutputData, chosen by the item's exact
		/// runtime type. Any other type, a subclass included, throws ArgumentException. Iterations
		/// are numbered from 1 in sample order, so 3 samples give iterations 1, 2 and 3. SimID
		/// comes from the native result's SimulationIndex.
		/// </summary>
		private static void FillupItemSimData(SQLiteCommand p_Command, DBVariable p_ModelItem)
		{
			double[] samples = null;
			string variableKind = string.Empty;
			int simulationIndex = ((SimulatedResult)p_ModelItem.m_NativeResults).SimulationIndex;
			if (p_ModelItem.GetType() == typeof(DBInput))
			{
				samples = (p_ModelItem as DBInput).GetSamples();
				variableKind = "Input";
			}
			else
			{
				if (!(p_ModelItem.GetType() == typeof(DBOutput)))
				{
					throw new ArgumentException("This method supports only inputs and outputs");
				}
				samples = (p_ModelItem as DBOutput).GetSamples();
				variableKind = "Output";
			}
			// Table and column names are built from the kind prefix, so "Input" gives InputData
			// with InputID, InputDataIteration and InputDataValue, matching the schema's shared
			// naming.
			p_Command.CommandText = string.Concat(new string[]
			{
				"INSERT INTO ",
				variableKind,
				"Data (SimID, ",
				variableKind,
				"ID, ",
				variableKind,
				"DataIteration, ",
				variableKind,
				"DataValue)\r\n\t\t\t\t\t\t\t\t\t\t\tVALUES (\r\n\t\t\t\t\t\t\t\t\t\t\t\t@SimID,\r\n\t\t\t\t\t\t\t\t\t\t\t\t@IdVariable,\r\n\t\t\t\t\t\t\t\t\t\t\t\t@Iteration,\r\n\t\t\t\t\t\t\t\t\t\t\t\t@Value\r\n\t\t\t\t\t\t\t\t\t\t\t);"
			});
			p_Command.Parameters.Clear();
			// Parameters are created once and only their values change per sample, so the same
			// statement runs with new bindings. A plain INSERT means a repeated iteration for the
			// same item and simulation raises a constraint error.
			p_Command.Parameters.Add(new SQLiteParameter("@SimID", simulationIndex));
			p_Command.Parameters.Add(new SQLiteParameter("@IdVariable", p_ModelItem.Index));
			p_Command.Parameters.Add(new SQLiteParameter("@Iteration"));
			p_Command.Parameters.Add(new SQLiteParameter("@Value"));
			int iteration = 1;
			foreach (double value in samples)
			{
				p_Command.Parameters["@Iteration"].Value = iteration;
				p_Command.Parameters["@Value"].Value = value;
				p_Command.ExecuteNonQuery();
				iteration++;
			}
		}

		/// <summary>
		/// Writes each selected distribution statistic for one item. Stats with no
		/// DistributionStatistic mapping, such as the sensitivity types, are skipped because
		/// GetParsedDistributionStat returns -1 for them. Percentiles are written only when
		/// Percentiles is among the selected stats and a percentile list exists. Each percentile
		/// passes its 1-based position, which lines up with the IDs seeded in
		/// FillupStatisticsMainTable.
		/// </summary>
		private void FillupItemSimStats(SQLiteCommand p_Command, DBVariable p_Item)
		{
			foreach (CustomStatisticModel customStatisticModel in base.ExportSettings.SelectedCustomStats)
			{
				if (customStatisticModel.Id != RiskStatisticType.Percentiles)
				{
					int parsedDistributionStat = this.GetParsedDistributionStat(customStatisticModel.Id);
					if (parsedDistributionStat != -1)
					{
						this.InsertStatistic(p_Command, p_Item, (DistributionStatistic)parsedDistributionStat, customStatisticModel.Id, -1.0, -1);
					}
				}
			}
			if (base.ExportSettings.SelectedPercentiles != null && base.ExportSettings.SelectedCustomStats.Select((CustomStatisticModel x) => x.Id).Contains(RiskStatisticType.Percentiles))
			{
				int percentilePosition = 1;
				foreach (double percentile in base.ExportSettings.SelectedPercentiles)
				{
					this.InsertStatistic(p_Command, p_Item, DistributionStatistic.Percentile, RiskStatisticType.Percentiles, percentile, percentilePosition);
					percentilePosition++;
				}
			}
		}

		/// <summary>
		/// Returns an int rather than the enum so that -1 can mean "no matching distribution
		/// statistic"; only the nine listed types map.
		/// </summary>
		private int GetParsedDistributionStat(RiskStatisticType p_RiskStatisticType)
		{
			switch (p_RiskStatisticType)
			{
			case RiskStatisticType.Mean:
				return (int)DistributionStatistic.Mean;
			case RiskStatisticType.StdDev:
				return (int)DistributionStatistic.StdDeviation;
			case RiskStatisticType.Variance:
				return (int)DistributionStatistic.Variance;
			case RiskStatisticType.Skewness:
				return (int)DistributionStatistic.Skewness;
			case RiskStatisticType.Min:
				return (int)DistributionStatistic.Minimum;
			case RiskStatisticType.Max:
				return (int)DistributionStatistic.Maximum;
			case RiskStatisticType.Kurtosis:
				return (int)DistributionStatistic.Kurtosis;
			case RiskStatisticType.Median:
				return (int)DistributionStatistic.Median;
			case RiskStatisticType.Mode:
				return (int)DistributionStatistic.Mode;
			default:
				return -1;
			}
		}

		/// <summary>
		/// Computes one statistic from the item's native SimulatedResult and upserts it into
		/// InputStatistics or OutputStatistics; the table is chosen by whether the runtime type is
		/// exactly DBInput. A percentile with a positive fraction takes its ID from its position.
		/// Anything else, a percentile of 0 included, looks up its localized name in Statistics,
		/// which throws if that name was never seeded. INSERT OR REPLACE lets a later value for the
		/// same simulation, item and stat overwrite an earlier one.
		/// </summary>
		private void InsertStatistic(SQLiteCommand p_Command, DBVariable p_Item, DistributionStatistic p_CalculationStat, RiskStatisticType p_DBStat, double p_Percentile = -1.0, int p_PercentileID = -1)
		{
			string statName;
			int statId;
			if (p_CalculationStat == DistributionStatistic.Percentile && p_Percentile > 0.0)
			{
				statName = string.Format("P{0}", p_PercentileID);
				statId = this.GetPercentileID(p_PercentileID);
			}
			else
			{
				statName = Utilities.GetStatName(this.m_Context, p_DBStat);
				statId = SqliteExporter.GetStatId(p_Command, statName);
			}
			// For non-percentile stats p_Percentile keeps its default of -1.
			double statValue = (p_Item.m_NativeResults as SimulatedResult).get_Statistic(p_CalculationStat, p_Percentile);
			string variableKind = (p_Item.GetType() == typeof(DBInput)) ? "Input" : "Output";
			p_Command.CommandText = string.Concat(new string[]
			{
				"INSERT OR REPLACE INTO ",
				variableKind,
				"Statistics (SimID, ",
				variableKind,
				"ID, StatID,  ",
				variableKind,
				"StatValue)\r\n\t\t\t\t\t\t\t\t\t\t\tVALUES (\r\n\t\t\t\t\t\t\t\t\t\t\t\t@SimID,\r\n\t\t\t\t\t\t\t\t\t\t\t\t@IdVariable,\r\n\t\t\t\t\t\t\t\t\t\t\t\t@StatID,\r\n\t\t\t\t\t\t\t\t\t\t\t\t@Value\r\n\t\t\t\t\t\t\t\t\t\t\t);"
			});
			p_Command.Parameters.Clear();
			// SimID here comes from the item's SimIndex, while FillupItemSimData reads
			// SimulationIndex from the native result.
			p_Command.Parameters.AddWithValue("@SimID", p_Item.SimIndex);
			p_Command.Parameters.AddWithValue("@IdVariable", p_Item.Index);
			p_Command.Parameters.AddWithValue("@StatID", statId);
			p_Command.Parameters.AddWithValue("@Value", statValue);
			p_Command.ExecuteNonQuery();
		}

		/// <summary>
		/// Reads StatID back by its stored name; if several rows share the name, ExecuteScalar
		/// returns the first row's value. A missing row throws InvalidOperationException, which
		/// aborts the export and rolls back the transaction.
		/// </summary>
		private static int GetStatId(SQLiteCommand p_Command, string statName)
		{
			p_Command.CommandText = "SELECT StatID FROM Statistics WHERE StatName = @StatName;";
			p_Command.Parameters.Clear();
			p_Command.Parameters.AddWithValue("@StatName", statName);
			object statId = p_Command.ExecuteScalar();
			if (statId != null && statId != DBNull.Value)
			{
				return Convert.ToInt32(statId);
			}
			throw new InvalidOperationException("Statistic '" + statName + "' not found in the Statistics table.");
		}

		/// <summary>
		/// Maps the four coefficient-style sensitivity types to tornado formats; any other value
		/// falls back to RegressionCoefficients.
		/// </summary>
		private SensitivityTornadoFormat GetParsedSensitivity(RiskStatisticType p_RiskStatisticType)
		{
			switch (p_RiskStatisticType)
			{
			case RiskStatisticType.RegressionCoefficients:
				return SensitivityTornadoFormat.RegressionCoefficients;
			case RiskStatisticType.RegressionMappedValues:
				return SensitivityTornadoFormat.RegressionMappedValues;
			default:
				return SensitivityTornadoFormat.RegressionCoefficients;
			case RiskStatisticType.ContributionToVariance:
				return SensitivityTornadoFormat.ContributionToVariance;
			case RiskStatisticType.CorrelationsCoefficients:
				return SensitivityTornadoFormat.CorrelationCoefficients;
			}
		}

		/// <summary>
		/// Writes sensitivity rows for one output, once per selected sensitivity type. HasFlag
		/// keeps a stat only when every bit of its Id lies within the OR of the five sensitivity
		/// types, and the switch acts only on those five. One SensitivitySettings object is reused,
		/// and only CalculationMethod changes before each call; divisions, statistic, percentile
		/// and bar count stay as the constructor set them.
		/// </summary>
		private void FillupItemSimSensitivities(SQLiteCommand p_Command, DBOutput p_ModelOutput)
		{
			RiskStatisticType allowedSensitivityData = RiskStatisticType.RegressionCoefficients | RiskStatisticType.RegressionMappedValues | RiskStatisticType.ContributionToVariance | RiskStatisticType.CorrelationsCoefficients | RiskStatisticType.ChangeInOutStat;
			IEnumerable<CustomStatisticModel> selectedSensitivityStats = from stat in base.ExportSettings.SelectedCustomStats
			where allowedSensitivityData.HasFlag(stat.Id)
			select stat;
			SensitivitySettings sensitivitySettings = new SensitivitySettings(this.m_Context, false);
			foreach (CustomStatisticModel selectedStat in selectedSensitivityStats)
			{
				switch (selectedStat.Id)
				{
				case RiskStatisticType.ChangeInOutStat:
					sensitivitySettings.CalculationMethod = SensitivityTornadoFormat.ChangeInOutputStatistic;
					this.FillupdSimSensitivity_ChangeInOutputStat(p_Command, p_ModelOutput, sensitivitySettings);
					break;
				case RiskStatisticType.RegressionCoefficients:
				case RiskStatisticType.RegressionMappedValues:
				case RiskStatisticType.ContributionToVariance:
				case RiskStatisticType.CorrelationsCoefficients:
					sensitivitySettings.CalculationMethod = this.GetParsedSensitivity(selectedStat.Id);
					this.FillupdSimSensitivity_StandardCoefficients(p_Command, p_ModelOutput, sensitivitySettings, selectedStat.Id);
					break;
				}
			}
		}

		/// <summary>
		/// Stores one row per input returned by GetConditionalSensitivityResults, with that
		/// result's MinStat and MaxStat. The baseline is the output's statistic computed with the
		/// same Statistic and Percentile settings, so it is the same for every row.
		/// </summary>
		private void FillupdSimSensitivity_ChangeInOutputStat(SQLiteCommand p_Command, DBOutput p_ModelOutput, SensitivitySettings p_SensitivitySettings)
		{
			OutputSimResults.ConditionalSensitivityResults[] conditionalSensitivityResults = ((SimulatedResult)p_ModelOutput.NativeResults).GetConditionalSensitivityResults(p_SensitivitySettings.NumDivisions, p_SensitivitySettings.Statistic, p_SensitivitySettings.Percentile, p_SensitivitySettings.GraphMaxTornadoBars);
			double baseline = (p_ModelOutput.m_NativeResults as SimulatedResult).get_Statistic(p_SensitivitySettings.Statistic, p_SensitivitySettings.Percentile);
			// Rank counts only rows actually written, in result order, so a rejected input leaves
			// no gap: results A, B (rejected) and C get ranks 1 and 2.
			int rank = 1;
			foreach (OutputSimResults.ConditionalSensitivityResults inputResult in conditionalSensitivityResults)
			{
				// CheckInputItemInDB overwrites CommandText and parameters, so it must run before
				// the INSERT below is set up.
				if (this.CheckInputItemInDB(p_Command, p_ModelOutput, inputResult.InputIndex))
				{
					p_Command.CommandText = "INSERT OR REPLACE INTO OutputSensitivities (SimID, OutputID, InputID, StatID, OutputSensitivityBaseline, OutputSensitivityMin, OutputSensitivityMax, OutputSensitivityRank)\r\n\t\t\t\t\t\t\t\t\t\t\tVALUES (\r\n\t\t\t\t\t\t\t\t\t\t\t\t@SimID,\r\n\t\t\t\t\t\t\t\t\t\t\t\t@OutputID,\r\n\t\t\t\t\t\t\t\t\t\t\t\t@InputID,\r\n\t\t\t\t\t\t\t\t\t\t\t\t@StatID,\r\n\t\t\t\t\t\t\t\t\t\t\t\t@Baseline,\r\n\t\t\t\t\t\t\t\t\t\t\t\t@Min,\r\n\t\t\t\t\t\t\t\t\t\t\t\t@Max,\r\n\t\t\t\t\t\t\t\t\t\t\t\t@Rank\r\n\t\t\t\t\t\t\t\t\t\t\t);";
					p_Command.Parameters.Clear();
					p_Command.Parameters.AddWithValue("@SimID", p_ModelOutput.SimIndex);
					p_Command.Parameters.AddWithValue("@OutputID", p_ModelOutput.Index);
					p_Command.Parameters.AddWithValue("@InputID", inputResult.InputIndex);
					p_Command.Parameters.AddWithValue("@StatID", RiskStatisticType.ChangeInOutStat);
					p_Command.Parameters.AddWithValue("@Baseline", baseline);
					p_Command.Parameters.AddWithValue("@Min", inputResult.MinStat);
					p_Command.Parameters.AddWithValue("@Max", inputResult.MaxStat);
					p_Command.Parameters.AddWithValue("@Rank", rank);
					p_Command.ExecuteNonQuery();
					rank++;
				}
			}
		}

		/// <summary>
		/// Makes sure an Inputs row exists for the index and reports whether the sensitivity row
		/// may be written. If the row is missing, the input's simulated result is fetched with
		/// second argument 0 and its parent workbook resolved; if either is null, it returns false.
		/// An input from a workbook other than the output's (compared by reference) gets a
		/// throwaway DBModel named DUMMY as parent. Otherwise the output's own model is reused. The
		/// new DBInput is inserted with the same statement used for model inputs.
		/// </summary>
		private bool CheckInputItemInDB(SQLiteCommand p_Command, DBOutput p_ModelOutput, int p_InputIndex)
		{
			p_Command.CommandText = "SELECT COUNT(1) FROM Inputs WHERE InputID = @InputID;";
			p_Command.Parameters.Clear();
			p_Command.Parameters.AddWithValue("@InputID", p_InputIndex);
			object inputCount = p_Command.ExecuteScalar();
			// A null or DBNull scalar is treated the same as a zero count.
			if (inputCount == null || inputCount == DBNull.Value || Convert.ToInt32(inputCount) == 0)
			{
				SimulatedInput simulatedInput = this.m_Context.SimulationResults?.get_SimulatedInputResult(p_InputIndex, 0);
				if (simulatedInput == null)
				{
					return false;
				}
				Microsoft.Office.Interop.Excel.Workbook workbook = XLRange.ParentWorkbook(simulatedInput.ExcelCell);
				if (workbook == null)
				{
					return false;
				}
				DBModel dbparent = null;
				if (workbook != p_ModelOutput.m_Parent.Workbook)
				{
					dbparent = new DBModel(this.m_Context, workbook, "DUMMY");
				}
				else
				{
					dbparent = p_ModelOutput.m_Parent;
				}
				DBInput modelInput = new DBInput(this.m_Context.SimulationResults?.get_SimulatedInputResult(p_InputIndex, 0), dbparent);
				SqliteExporter.DefineModelInputQueryParameters(p_Command, modelInput);
			}
			return true;
		}

		/// <summary>
		/// Writes one row per ranked input returned by GetSensitivityValues. The 16-element array
		/// is only the initial buffer passed by ref; the loop runs over whatever array comes back
		/// and reads sensitivityValues at the same positions. Rank is the position plus 1, so
		/// skipped positions leave gaps in the ranks.
		/// </summary>
		private void FillupdSimSensitivity_StandardCoefficients(SQLiteCommand p_Command, DBOutput p_ModelOutput, SensitivitySettings p_SensitivitySettings, RiskStatisticType p_StatisticTypeID)
		{
			int[] inputIndexes = new int[16];
			double[] sensitivityValues = ((SimulatedResult)p_ModelOutput.NativeResults).GetSensitivityValues(p_SensitivitySettings, ref inputIndexes);
			for (int i = 0; i < inputIndexes.Length; i++)
			{
				// The checks short-circuit left to right: NaN values and positions at or beyond
				// Library.INT_MAX_INPUTS are dropped first. CheckInputItemInDB, which may insert
				// an Inputs row, runs only for values that pass both.
				if (!double.IsNaN(sensitivityValues[i]) && i < Library.INT_MAX_INPUTS && this.CheckInputItemInDB(p_Command, p_ModelOutput, inputIndexes[i]))
				{
					p_Command.CommandText = "INSERT OR REPLACE INTO OutputSensitivities (SimID, OutputID, InputID, StatID, OutputSensitivityBaseline, OutputSensitivityMin, OutputSensitivityMax, OutputSensitivityRank)\r\n\t\t\t\t\t\t\t\t\t\t\tVALUES (\r\n\t\t\t\t\t\t\t\t\t\t\t\t@SimID,\r\n\t\t\t\t\t\t\t\t\t\t\t\t@OutputID,\r\n\t\t\t\t\t\t\t\t\t\t\t\t@InputID,\r\n\t\t\t\t\t\t\t\t\t\t\t\t@StatID,\r\n\t\t\t\t\t\t\t\t\t\t\t\t@Baseline,\r\n\t\t\t\t\t\t\t\t\t\t\t\t@Min,\r\n\t\t\t\t\t\t\t\t\t\t\t\t@Max,\r\n\t\t\t\t\t\t\t\t\t\t\t\t@Rank\r\n\t\t\t\t\t\t\t\t\t\t\t);";
					p_Command.Parameters.Clear();
					p_Command.Parameters.AddWithValue("@SimID", p_ModelOutput.SimIndex);
					p_Command.Parameters.AddWithValue("@OutputID", p_ModelOutput.Index);
					p_Command.Parameters.AddWithValue("@InputID", inputIndexes[i]);
					p_Command.Parameters.AddWithValue("@StatID", p_StatisticTypeID);
					p_Command.Parameters.AddWithValue("@Baseline", 0);
					p_Command.Parameters.AddWithValue("@Rank", i + 1);
					// A coefficient is stored as a bar from 0 with a baseline of 0. For example,
					// -0.4 becomes Min -0.4 and Max 0, and 0.3 becomes Min 0 and Max 0.3; exactly
					// 0 takes the else branch and becomes Min 0, Max 0.
					if (sensitivityValues[i] < 0.0)
					{
						p_Command.Parameters.AddWithValue("@Min", sensitivityValues[i]);
						p_Command.Parameters.AddWithValue("@Max", 0);
					}
					else
					{
						p_Command.Parameters.AddWithValue("@Min", 0);
						p_Command.Parameters.AddWithValue("@Max", sensitivityValues[i]);
					}
					p_Command.ExecuteNonQuery();
				}
			}
		}

		/// <summary>
		/// Inserts an Inputs row unless the InputID already exists, in which case the first stored
		/// description wins. Null category, units and function are stored as empty strings and
		/// IsDate as 1 or 0; the other fields are bound as they are.
		/// </summary>
		private static void DefineModelInputQueryParameters(SQLiteCommand p_Command, DBVariable p_ModelVariable)
		{
			p_Command.CommandText = "INSERT OR IGNORE INTO Inputs (InputID, InputName, InputCell, InputWorkbook, InputWorksheet, InputIsDate, InputCategory, InputUnits, InputFunction) \r\n\t\t\t\t\t\t\t\t\t\t\tVALUES (@IdVariable ,@VariableName, @Cell, @Workbook, @Worksheet, @IsDate, @CategoryRange, @Units, @LocalFunction);";
			p_Command.Parameters.Clear();
			p_Command.Parameters.AddWithValue("@IdVariable", p_ModelVariable.Index);
			p_Command.Parameters.AddWithValue("@VariableName", p_ModelVariable.Name);
			p_Command.Parameters.AddWithValue("@Cell", p_ModelVariable.Cell);
			p_Command.Parameters.AddWithValue("@Workbook", p_ModelVariable.Workbook);
			p_Command.Parameters.AddWithValue("@Worksheet", p_ModelVariable.Worksheet);
			p_Command.Parameters.AddWithValue("@IsDate", p_ModelVariable.IsDate ? 1 : 0);
			p_Command.Parameters.AddWithValue("@CategoryRange", p_ModelVariable.CategoryRange ?? string.Empty);
			p_Command.Parameters.AddWithValue("@Units", p_ModelVariable.Units ?? string.Empty);
			p_Command.Parameters.AddWithValue("@LocalFunction", p_ModelVariable.LocalFunction ?? string.Empty);
			p_Command.ExecuteNonQuery();
		}

		/// <summary>
		/// Same pattern for Outputs: the variable's CategoryRange goes into OutputRange, and there
		/// is no function column.
		/// </summary>
		private static void DefineModelOutputQueryParameters(SQLiteCommand p_Command, DBOutput p_ModelVariable)
		{
			p_Command.CommandText = "INSERT OR IGNORE INTO Outputs (OutputID, OutputName, OutputCell, OutputWorkbook, OutputWorksheet, OutputIsDate, OutputRange, OutputUnits) \r\n\t\t\t\t\t\t\t\t\t\t\tVALUES (@IdVariable ,@VariableName, @Cell, @Workbook, @Worksheet, @IsDate, @CategoryRange, @Units);";
			p_Command.Parameters.Clear();
			p_Command.Parameters.AddWithValue("@IdVariable", p_ModelVariable.Index);
			p_Command.Parameters.AddWithValue("@VariableName", p_ModelVariable.Name);
			p_Command.Parameters.AddWithValue("@Cell", p_ModelVariable.Cell);
			p_Command.Parameters.AddWithValue("@Workbook", p_ModelVariable.Workbook);
			p_Command.Parameters.AddWithValue("@Worksheet", p_ModelVariable.Worksheet);
			p_Command.Parameters.AddWithValue("@IsDate", p_ModelVariable.IsDate ? 1 : 0);
			p_Command.Parameters.AddWithValue("@CategoryRange", p_ModelVariable.CategoryRange ?? string.Empty);
			p_Command.Parameters.AddWithValue("@Units", p_ModelVariable.Units ?? string.Empty);
			p_Command.ExecuteNonQuery();
		}
	}
}
