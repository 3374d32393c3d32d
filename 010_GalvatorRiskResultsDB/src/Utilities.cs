using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;

using Galvator.DT.Core;
using Galvator.DT.Simulation.Excel;
using Galvator.DT.XLUtil;

namespace Galvator.Risk.ResultsDB
{
    /// <summary>
    /// This class is used internally to implement methods required for the ResultsDB utility.
    /// </summary>
    internal static class Utilities
    {
        /// <summary>
        /// Method to get main Results DB Model for exports
        /// </summary>
        /// <param name="p_ExportResultsSettings">Input Settings for the call</param>
        /// <param name="p_Context">Risk context</param>
        /// <param name="p_Reporter">Progress reporter.</param>
        /// <returns>Entire Data Set of inputs and outputs by workbook.</returns>
        public static IEnumerable<DBModel> FillUpDBData(Main.ResultsDBModel.ExportResultsSettings p_ExportResultsSettings,
            Main.RiskContext p_Context, ProgressUpdateHandler p_Reporter)
        {
            // Calculate total steps for progress reporting
            int lv_TotalSteps = (p_ExportResultsSettings.SelectedInputs != null ? Math.Min(p_ExportResultsSettings.SelectedInputs.Count(), Library.INT_MAX_INPUTS) : 0) +
                                (p_ExportResultsSettings.SelectedOutputs != null ? Math.Min(p_ExportResultsSettings.SelectedOutputs.Count(), Library.INT_MAX_OUTPUTS) : 0) +
                                (p_ExportResultsSettings.SelectedStats != null ? p_ExportResultsSettings.SelectedStats.Count() : 0);

            // Each selected item gets an equal share of 100 percent. For example, 3 inputs, 1
            // output and 4 stats make 8 steps of 12.5 each. With no steps, the increment is the
            // full 100.
            double lv_StepIncrement = lv_TotalSteps > 0 ? 100.0f / lv_TotalSteps : 100.0f;
            double lv_CurrentStep = 0;

            // Progress starts at 0. Each item reports the value from before its own increment, so
            // the last report is below 100.
            p_Reporter?.Invoke(GetMessage(p_Context, "FillingUpData"), 0);

            List<DBModel> lv_MainModels = new List<DBModel>();
            if (p_ExportResultsSettings.SelectedInputs != null)
            {
                foreach (var lv_Input in p_ExportResultsSettings.SelectedInputs.Take(Library.INT_MAX_INPUTS))
                {
                    // WorkbookIndex is zero-based, while the Excel Workbooks collection is
                    // one-based, hence the +1.
                    var lv_InputWorkbook = p_Context.ExcelApplication.Workbooks[((DT.Simulation.Excel.Input)lv_Input.NativeInput).WorkbookIndex + 1];
                    // The workbook groups the data: one DBModel per workbook, shared by its
                    // inputs, outputs and statistics.
                    var lv_Model = lv_MainModels.FirstOrDefault(m => m.Workbook == lv_InputWorkbook);
                    if (lv_Model == null)
                    {
                        // The model takes its simulation name from the first item found in that
                        // workbook. Later items from the same workbook do not change it.
                        lv_Model = new DBModel(p_Context, lv_InputWorkbook, lv_Input.SimulationName);
                        lv_MainModels.Add(lv_Model);
                    }

                    var lv_NewInput = new DBInput(lv_Input, lv_Model);
                    lv_Model.Inputs.Add(lv_NewInput);

                    // Update progress
                    p_Reporter?.Invoke(GetMessage(p_Context, "FillingUpInputsData"), (int)lv_CurrentStep);
                    lv_CurrentStep += lv_StepIncrement;
                }
            }

            if (p_ExportResultsSettings.SelectedOutputs != null)
            {
                // The output cap matches the Take in ExportToDB, so the models and the exported
                // indexes cover the same outputs.
                foreach (var lv_Output in p_ExportResultsSettings.SelectedOutputs.Take(Library.INT_MAX_OUTPUTS))
                {
                    var lv_OutputWorkbook = p_Context.ExcelApplication.Workbooks[((DT.Simulation.Excel.Output)lv_Output.NativeOutput).WorkbookIndex + 1];
                    var lv_Model = lv_MainModels.FirstOrDefault(m => m.Workbook == lv_OutputWorkbook);
                    if (lv_Model == null)
                    {
                        lv_Model = new DBModel(p_Context, lv_OutputWorkbook, lv_Output.SimulationName);
                        lv_MainModels.Add(lv_Model);
                    }

                    var lv_NewOutput = new DBOutput(lv_Output, lv_Model);
                    lv_Model.Outputs.Add(lv_NewOutput);

                    // Update progress
                    p_Reporter?.Invoke(GetMessage(p_Context, "FillingUpOutputsData"), (int)lv_CurrentStep);
                    lv_CurrentStep += lv_StepIncrement;
                }
            }

            if (p_ExportResultsSettings.SelectedStats != null)
            {
                // Statistics have no cap, which matches their uncapped share of the step count
                // above.
                foreach (var lv_Stat in p_ExportResultsSettings.SelectedStats)
                {
                    // Statistics are located by the workbook of their cell, not by a workbook
                    // index.
                    var lv_StatFunctionWorkbook = XLRange.ParentWorkbook(lv_Stat.ExcelCell);
                    var lv_Model = lv_MainModels.FirstOrDefault(m => m.Workbook == lv_StatFunctionWorkbook);
                    if (lv_Model == null)
                    {
                        lv_Model = new DBModel(p_Context, lv_StatFunctionWorkbook, lv_Stat.SimulationName);
                        lv_MainModels.Add(lv_Model);
                    }

                    var lv_NewStat = new DBStatFunction(lv_Stat, lv_Model);
                    lv_Model.StatFunctions.Add(lv_NewStat);

                    // Update progress
                    p_Reporter?.Invoke(GetMessage(p_Context, "FillingUpStatisticsData"), (int)lv_CurrentStep);
                    lv_CurrentStep += lv_StepIncrement;
                }
            }

            return lv_MainModels;
        }


        /// <summary>
        /// Get the statistics group name for a given StatID
        /// </summary>
        /// <param name="p_RiskStatisticType">Risk statistic type</param>
        /// <returns>String representing the statistic group.</returns>
        private static string GetStatGroup(Main.RiskStatisticType p_RiskStatisticType)
        {
            // Dividing the stat functions into different categories.
            switch (p_RiskStatisticType)
            {
                // The returned group names are resource key suffixes for GetStaGroupName, so
                // renaming one breaks its lookup.
                case Main.RiskStatisticType.Percentiles:
                    return "Percentiles";
                case Main.RiskStatisticType.CorrelationsCoefficients:
                case Main.RiskStatisticType.RegressionCoefficients:
                case Main.RiskStatisticType.RegressionMappedValues:
                case Main.RiskStatisticType.ChangeInOutStat:
                case Main.RiskStatisticType.ContributionToVariance:
                    return "Sensitivities";
                case Main.RiskStatisticType.Mean:
                case Main.RiskStatisticType.Median:
                case Main.RiskStatisticType.Mode:
                case Main.RiskStatisticType.Range:
                case Main.RiskStatisticType.StdDev:
                case Main.RiskStatisticType.Variance:
                case Main.RiskStatisticType.Skewness:
                case Main.RiskStatisticType.Kurtosis:
                case Main.RiskStatisticType.CountBlanks:
                    return "StandardStatistics";
                case Main.RiskStatisticType.TheoMean:
                case Main.RiskStatisticType.TheoMedian:
                case Main.RiskStatisticType.TheoMode:
                case Main.RiskStatisticType.TheoRange:
                case Main.RiskStatisticType.TheoStdDev:
                case Main.RiskStatisticType.TheoVariance:
                case Main.RiskStatisticType.TheoSkewness:
                case Main.RiskStatisticType.TheoKurtosis:
                case Main.RiskStatisticType.TheoPercentiles:
                    return "TheoreticalStatistics";
                // Any statistic type not listed here falls into Other.
                default:
                    return "Other";
            }
        }

        /// <summary>
        /// Cleans up the created DB files if errors are encountered.
        /// </summary>
        internal static void CleanUpDBFile(string p_FilePath)
        {
            // A missing file is not an error, so this can be called whether or not the export
            // created the file.
            if (!File.Exists(p_FilePath)) return;

            // release the file lock for deletion
            GCUtil.CollectAndRunFinalizers();

            // delete the file
            FileUtil.TryToDeleteFile(p_FilePath);
        }

        /// <summary>
        /// Get the Results Database string resource as per the resource loader
        /// </summary>
        /// <param name="p_Context">Risk context</param>
        /// <param name="p_PartialResourceKey">Partial resource key.</param>
        /// <returns>Results Database string resource associated with the partial resource key.</returns>
        internal static string GetMessage(Main.RiskContext p_Context, string p_PartialResourceKey,
            string p_SubstitutionArg0 = null, string p_SubstitutionArg1 = null,
            string p_SubstitutionArg2 = null, string p_SubstitutionArg3 = null)
               => p_Context.ResourceString(LocalizedStringCategory.ResultsDatabase, "ResultsDB_Message_" + p_PartialResourceKey,
                   p_SubstitutionArg0, p_SubstitutionArg1, p_SubstitutionArg2, p_SubstitutionArg3);

        /// <summary>
        /// Get the Statistic name for the localisation as per the resource loader
        /// </summary>
        /// <param name="p_Context">Risk context</param>
        /// <param name="p_StatID">Statistic ID</param>
        /// <returns>Statistic name for export</returns>
        internal static string GetStatName(Main.RiskContext p_Context, Main.RiskStatisticType p_StatID)
        {
            // The enum member name becomes part of the resource key, so renaming a
            // RiskStatisticType member needs a matching resource. An undefined value gives a null
            // name and an incomplete key.
            var lv_StatName = Enum.GetName(typeof(Main.RiskStatisticType), p_StatID);
            return p_Context.ResourceString(LocalizedStringCategory.ResultsDatabase, "ResultsDB_StatName_" + lv_StatName);
        }

        /// <summary>
        /// Get the Statistic's group name for the localisation as per the resource loader
        /// </summary>
        /// <param name="p_Context">Risk context</param>
        /// <param name="p_StatID">Statistic ID</param>
        /// <returns>Statistic group name for export</returns>
        internal static string GetStaGroupName(Main.RiskContext p_Context, Main.RiskStatisticType p_StatID)
        {
            // This maps the statistic to its group name first and then localizes that group, not
            // the statistic itself.
            var lv_StatGroup = GetStatGroup(p_StatID);
            return p_Context.ResourceString(LocalizedStringCategory.ResultsDatabase, "ResultsDB_StatGroup_" + lv_StatGroup);
        }
    }
}
