/*
 * Keeps the Gantt chart options for one SRAMain in four groups: colors, critical path, statistics
 * and display. Each group has an "automatic" flag. While the flag is set, the group mirrors
 * Context.Preferences.Graphing. Assigning any single value in a group clears that group's flag.
 * Turning the flag back on copies the preferences in again. UpdatePreferences refreshes the
 * automatic groups and reports whether the statistics differ from the preferences. SaveToWorkbook
 * and ReadFromWorkbook store each flag on the "ro_SRA_Main" sheet, plus the group's values only
 * when that group is not automatic.
 */
using System;
using System.Collections.Generic;

using Microsoft.Office.Interop.Excel;

using Galvator.DT.Core;
using Galvator.DT.CoreUI;
using Galvator.DT.XLUtil;
using Galvator.Risk.Main;

namespace Galvator.Risk.SRA
{
    #region GanttOptions

    /// <summary>
    /// Each group's flag and its values are kept in step only through the property setters and the
    /// Update* methods. Code that writes the fields directly must keep that pairing itself.
    /// </summary>
    class GanttOptions
    {
        /// <summary>
        /// GetColor, the two critical path color getters and ColorOpacity ignore the alpha stored
        /// with a color and substitute one of these two values. For example, 195 of 255 gives
        /// roughly 76% opacity when SemiTransparentColors is true.
        /// </summary>
        internal const int SEMI_TRANSPARENT_ALPHA = 195; // hard coded alpha for these colors, don't want user to adjust
        internal const int OPAQUE_ALPHA = 255;

        /// <summary>
        /// Fixes the keys that UpdateAutomaticColors copies from preferences and that
        /// ReadProperties looks up. A key outside this list has no entry in m_Colors unless
        /// SetColor adds one, so GetColor on it throws KeyNotFoundException from the dictionary
        /// indexer.
        /// </summary>
        static readonly AutomaticGraphColor[] s_AllColors = {
            AutomaticGraphColor.GanttSummaryTaskStandardOriginal, AutomaticGraphColor.GanttSummaryTaskProbabilisticOriginal, AutomaticGraphColor.GanttSummaryTaskStandardIteration,
            AutomaticGraphColor.GanttSummaryTaskProbabilisticIteration, AutomaticGraphColor.GanttTaskStandardOriginal, AutomaticGraphColor.GanttTaskProbabilisticOriginal,
            AutomaticGraphColor.GanttTaskStandardIteration, AutomaticGraphColor.GanttTaskProbabilisticIteration, AutomaticGraphColor.GanttTaskBaselineOriginal,
            AutomaticGraphColor.GanttTaskProbabilisticBar, AutomaticGraphColor.GanttTaskProbabilisticTails, AutomaticGraphColor.GanttTaskProbabilisticMarkers,
            AutomaticGraphColor.GanttDependencyLineOriginal, AutomaticGraphColor.GanttDependencyLineIteration
        };

        /// <summary>
        /// Gives access to Context.Preferences.Graphing, the source every Update* method copies
        /// from.
        /// </summary>
        SRAMain m_SRAMain;

        #region Other option data

        bool m_ColorsAreAutomatic;
        /// <summary>
        /// The dictionary reference never changes; only its entries are overwritten, either from
        /// preferences or by SetColor and ReadProperties.
        /// </summary>
        readonly Dictionary<AutomaticGraphColor, System.Drawing.Color> m_Colors;

        bool m_CriticalPathOptionsAreAutomatic;
        FillPattern m_CriticalPathOriginalTasksPattern, m_CriticalPathIterationTasksPattern;
        System.Drawing.Color m_CriticalPathOriginalTasksColor, m_CriticalPathIterationTasksColor;

        bool m_StatisticsAreAutomatic;
        DistributionStatistic m_MiddlePointMarker;
        /// <summary>
        /// Copied from GanttLowerPTail and GanttUpperPTail while statistics are automatic.
        /// UpdatePreferences compares them with those preferences to detect a change.
        /// </summary>
        double m_LowerPTail, m_UpperPTail;

        bool m_DisplayOptionsAreAutomatic;
        bool m_SemiTransparentColors, m_DisplayTaskNames, m_DisplayCriticalPath;

        #endregion

        // properties

        public bool ColorsAreAutomatic
        {
            get
            {
                return m_ColorsAreAutomatic;
            }
            set
            {
                // Preferences are copied only on a false-to-true change, before the flag is
                // stored. Setting true when the flag is already true does not refresh anything;
                // UpdatePreferences covers that case.
                if (value && !m_ColorsAreAutomatic)
                    UpdateAutomaticColors();

                m_ColorsAreAutomatic = value;
            }
        }

        public System.Drawing.Color GetColor(AutomaticGraphColor p_WhichColor)
        {
            // Returns the stored RGB with the opacity rule applied. For example, a stored opaque
            // red becomes alpha 195 red when SemiTransparentColors is true, and alpha 255
            // otherwise.
            return System.Drawing.Color.FromArgb(SemiTransparentColors ? SEMI_TRANSPARENT_ALPHA : OPAQUE_ALPHA, m_Colors[p_WhichColor]);
        }
        public void SetColor(AutomaticGraphColor p_WhichColor, System.Drawing.Color p_Color)
        {
            // The field is written directly rather than through ColorsAreAutomatic, so this call
            // never triggers a copy from preferences.
            m_ColorsAreAutomatic = false; // if someone calls this function, we're assuming they don't want it set to automatic anymore
            m_Colors[p_WhichColor] = p_Color;
        }

        public bool CriticalPathOptionsAreAutomatic
        {
            get
            {
                return m_CriticalPathOptionsAreAutomatic;
            }
            set
            {
                if (value && !m_CriticalPathOptionsAreAutomatic)
                    UpdateAutomaticCriticalPathOptions();

                m_CriticalPathOptionsAreAutomatic = value;
            }
        }
        public System.Drawing.Color CriticalPathOriginalTasksColor
        {
            get
            {
                // Uses the same alpha substitution as GetColor, so the stored color's own alpha
                // never reaches the caller.
                return System.Drawing.Color.FromArgb(m_SemiTransparentColors ? SEMI_TRANSPARENT_ALPHA : OPAQUE_ALPHA, m_CriticalPathOriginalTasksColor);
            }
            set
            {
                m_CriticalPathOptionsAreAutomatic = false; // if someone calls this function, we're assuming they don't want it set to automatic anymore
                m_CriticalPathOriginalTasksColor = value;
            }
        }
        public System.Drawing.Color CriticalPathIterationTasksColor
        {
            get
            {
                return System.Drawing.Color.FromArgb(m_SemiTransparentColors ? SEMI_TRANSPARENT_ALPHA : OPAQUE_ALPHA, m_CriticalPathIterationTasksColor);
            }
            set
            {
                m_CriticalPathOptionsAreAutomatic = false; // if someone calls this function, we're assuming they don't want it set to automatic anymore
                m_CriticalPathIterationTasksColor = value;
            }
        }
        public FillPattern CriticalPathOriginalTasksPattern
        {
            get
            {
                return m_CriticalPathOriginalTasksPattern;
            }
            set
            {
                m_CriticalPathOptionsAreAutomatic = false; // if someone calls this function, we're assuming they don't want it set to automatic anymore
                m_CriticalPathOriginalTasksPattern = value;
            }
        }
        public FillPattern CriticalPathIterationTasksPattern
        {
            get
            {
                return m_CriticalPathIterationTasksPattern;
            }
            set
            {
                m_CriticalPathOptionsAreAutomatic = false; // if someone calls this function, we're assuming they don't want it set to automatic anymore
                m_CriticalPathIterationTasksPattern = value;
            }
        }

        public bool StatisticsAreAutomatic
        {
            get
            {
                return m_StatisticsAreAutomatic;
            }
            set
            {
                // Same false-to-true rule as ColorsAreAutomatic: MiddlePointMarker and both tails
                // are re-read from preferences only when automatic mode is being switched on.
                if (value && !m_StatisticsAreAutomatic)
                    UpdateAutomaticStatistics();

                m_StatisticsAreAutomatic = value;
            }
        }
        public DistributionStatistic MiddlePointMarker
        {
            get
            {
                return m_MiddlePointMarker;
            }
            set
            {
                m_StatisticsAreAutomatic = false; // if someone calls this function, we're assuming they don't want it set to automatic anymore
                m_MiddlePointMarker = value;
            }
        }
        public double LowerPTail
        {
            get
            {
                return m_LowerPTail;
            }
            set
            {
                m_StatisticsAreAutomatic = false; // if someone calls this function, we're assuming they don't want it set to automatic anymore
                m_LowerPTail = value;
            }
        }
        public double UpperPTail
        {
            get
            {
                return m_UpperPTail;
            }
            set
            {
                m_StatisticsAreAutomatic = false; // if someone calls this function, we're assuming they don't want it set to automatic anymore
                m_UpperPTail = value;
            }
        }

        public bool DisplayOptionsAreAutomatic
        {
            get
            {
                return m_DisplayOptionsAreAutomatic;
            }
            set
            {
                if (value && !m_DisplayOptionsAreAutomatic)
                    UpdateAutomaticDisplayOptions();

                m_DisplayOptionsAreAutomatic = value;
            }
        }
        /// <summary>
        /// Besides its display role, this value selects the alpha for every color getter and for
        /// ColorOpacity.
        /// </summary>
        public bool SemiTransparentColors
        {
            get
            {
                return m_SemiTransparentColors;
            }
            set
            {
                m_DisplayOptionsAreAutomatic = false; // if someone calls this function, we're assuming they don't want it set to automatic anymore
                m_SemiTransparentColors = value;
            }
        }
        public bool DisplayTaskNames
        {
            get
            {
                return m_DisplayTaskNames;
            }
            set
            {
                m_DisplayOptionsAreAutomatic = false; // if someone calls this function, we're assuming they don't want it set to automatic anymore
                m_DisplayTaskNames = value;
            }
        }
        public bool DisplayCriticalPath
        {
            get
            {
                return m_DisplayCriticalPath;
            }
            set
            {
                m_DisplayOptionsAreAutomatic = false; // if someone calls this function, we're assuming they don't want it set to automatic anymore
                m_DisplayCriticalPath = value;
            }
        }

        /// <summary>
        /// Exposes the same alpha choice the color getters use, as a plain number (195 or 255).
        /// </summary>
        public int ColorOpacity
        {
            get
            {
                return m_SemiTransparentColors ? SEMI_TRANSPARENT_ALPHA : OPAQUE_ALPHA;
            }
        }

        // constructor

        internal GanttOptions(SRAMain p_SRAMain)
        {
            // The constructor fills every group from preferences, so all values and all
            // s_AllColors keys in m_Colors are set before any getter runs.
            m_SRAMain = p_SRAMain;

            m_Colors = new Dictionary<AutomaticGraphColor, System.Drawing.Color>();
            // The flags are set through the fields, not the setters. This starts every group
            // automatic without triggering the setters' copy; UpdatePreferences then performs the
            // copy once per group.
            m_ColorsAreAutomatic = true;
            m_CriticalPathOptionsAreAutomatic = true;
            m_StatisticsAreAutomatic = true;
            m_DisplayOptionsAreAutomatic = true;

            bool changeConsequential;
            // The change flag is discarded because nothing has yet been calculated from the
            // statistics that could go stale.
            UpdatePreferences(out changeConsequential);
        }

        /// <summary>
        /// Re-copies preferences into each group whose flag is set and leaves groups with custom
        /// values untouched. The out flag is true only when statistics are automatic and the marker
        /// or either tail differs from the current preferences.
        /// </summary>
        internal void UpdatePreferences(out bool p_CalculationParametersChanged)
        {
            p_CalculationParametersChanged = false;

            if (ColorsAreAutomatic)
                UpdateAutomaticColors();

            if (CriticalPathOptionsAreAutomatic)
                UpdateAutomaticCriticalPathOptions();

            if (StatisticsAreAutomatic)
            {
                // The comparison must run before UpdateAutomaticStatistics, because after the copy
                // the values would always match. For example, if the preference LowerPTail moves
                // from 0.1 to 0.05 while the stored value is still 0.1, the flag becomes true.
                if (m_SRAMain.Context.Preferences.Graphing.GanttMiddlePointMarker != MiddlePointMarker || m_SRAMain.Context.Preferences.Graphing.GanttLowerPTail != LowerPTail ||
                    m_SRAMain.Context.Preferences.Graphing.GanttUpperPTail != UpperPTail)
                    p_CalculationParametersChanged = true;  // GetPercentile calls need to be redone in MiddleOut to calc new critical path and px/py values

                // Called directly rather than through the StatisticsAreAutomatic setter, which
                // would skip the copy because the flag is already true.
                UpdateAutomaticStatistics();
            }

            if (DisplayOptionsAreAutomatic)
                UpdateAutomaticDisplayOptions();
        }

        void UpdateAutomaticColors()
        {
            // Every listed key is overwritten, including any color set earlier through SetColor.
            foreach (AutomaticGraphColor color in s_AllColors)
                m_Colors[color] = m_SRAMain.Context.Preferences.Graphing[color];
        }
        void UpdateAutomaticCriticalPathOptions()
        {
            m_CriticalPathOriginalTasksPattern = m_SRAMain.Context.Preferences.Graphing.GanttCriticalPathOriginalTasksPattern;
            m_CriticalPathIterationTasksPattern = m_SRAMain.Context.Preferences.Graphing.GanttCriticalPathIterationTasksPattern;
            // The critical path colors come from accessor methods, while the patterns come from
            // properties.
            m_CriticalPathOriginalTasksColor = m_SRAMain.Context.Preferences.Graphing.get_GanttCriticalPathOriginalTasksColor();
            m_CriticalPathIterationTasksColor = m_SRAMain.Context.Preferences.Graphing.get_GanttCriticalPathIterationTasksColor();
        }
        void UpdateAutomaticStatistics()
        {
            m_MiddlePointMarker = m_SRAMain.Context.Preferences.Graphing.GanttMiddlePointMarker;
            m_LowerPTail = m_SRAMain.Context.Preferences.Graphing.GanttLowerPTail;
            m_UpperPTail = m_SRAMain.Context.Preferences.Graphing.GanttUpperPTail;
        }
        void UpdateAutomaticDisplayOptions()
        {
            m_SemiTransparentColors = m_SRAMain.Context.Preferences.Graphing.GanttSemiTransparentColors;
            m_DisplayTaskNames = m_SRAMain.Context.Preferences.Graphing.GanttDisplayTaskNames;
            m_DisplayCriticalPath = m_SRAMain.Context.Preferences.Graphing.GanttDisplayCriticalPath;
        }

        #region Workbook persistence
        // read/write workbook data

        const string XLNAME_ROOT = "__SRA_GanttOptions";

        const string SETTINGID_COLORS_ARE_AUTOMATIC = "ColorsAreAutomatic", SETTINGID_COLOR = "Color_";
        const string SETTINGID_STATISTICS_ARE_AUTOMATIC = "StatisticsAreAutomatic", SETTINGID_MIDDLE_POINT_MARKER = "MiddlePointMarker", SETTINGID_LOWER_PTAIL = "LowerPTail", SETTINGID_UPPER_PTAIL = "UpperPTail";
        const string SETTINGID_DISPLAY_OPTIONS_ARE_AUTOMATIC = "DisplayOptionsAreAutomatic", SETTINGID_SEMITRANSPARENT_COLORS = "SemiTransparentColors", SETTINGID_DISPLAY_TASK_NAMES = "DisplayTaskNames", SETTINGID_DISPLAY_CRITICAL_PATH = "DisplayCriticalPath";

        const string SETTINGID_CRITICAL_PATH_ORIGINAL_PATTERN = "CriticalPathPattern_Original", SETTINGID_CRITICAL_PATH_ITERATION_PATTERN = "CriticalPathPattern_Iteration";
        const string SETTINGID_CRITICAL_PATH_OPTIONS_ARE_AUTOMATIC = "CriticalPathOptionsAreAutomatic";
        const string SETTINGID_CRITICAL_PATH_ORIGINAL_COLOR = "CriticalPathColor_Original", SETTINGID_CRITICAL_PATH_ITERATION_COLOR = "CriticalPathColor_Iteration";

        AddinPersistenceStore GetWorkbookPersistenceStore(Workbook p_Workbook)
        {
            // A workbook without this sheet cannot be saved to or read from. Both SaveToWorkbook
            // and ReadFromWorkbook surface the exception to the caller.
            Worksheet settingSheet = p_Workbook.GetSRASheetByName("ro_SRA_Main", false);
            if (settingSheet == null)
                throw new PalDisplayableException("Serialization worksheet was not found in the active workbook.");

            // A new store is built on each call, rooted at XLNAME_ROOT on the settings sheet, so
            // all keys below live under that root name.
            return new AddinPersistenceStore(m_SRAMain.Context, settingSheet, XLNAME_ROOT);
        }

        public void SaveToWorkbook(Workbook p_Workbook)
        {
            // OperationState is set to SettingsUpdate only while the store is written. The finally
            // block puts the previous value back even if writing throws.
            OperationState oldOperation = m_SRAMain.OperationState;
            m_SRAMain.OperationState = OperationState.SettingsUpdate;
            InterfaceState state = null;
            try
            {
                // If SetInterfaceState itself throws, state stays null, which is why the restore
                // uses the null-conditional call.
                state = XLApplication.SetInterfaceState(p_Workbook.Application);

                // save all the data

                AddinPersistenceStore store = GetWorkbookPersistenceStore(p_Workbook);
                WriteProperties(store);
            }
            catch (Exception) { throw; }
            finally
            {
                // The finally block restores the interface before OperationState, so the operation
                // is still marked SettingsUpdate while the interface is restored.
                state?.Restore(p_Workbook.Application, false);
                m_SRAMain.OperationState = oldOperation;
            }
        }
        public void ReadFromWorkbook(Workbook p_Workbook)
        {
            // load all the data

            AddinPersistenceStore store = GetWorkbookPersistenceStore(p_Workbook);
            // Unlike SaveToWorkbook, reading changes neither OperationState nor the Excel
            // interface state.
            ReadProperties(store);
        }

        /// <summary>
        /// For each group, the flag is read first, with the current flag as the default, and
        /// assigned through its setter. A stored true on a group that was custom therefore
        /// re-copies preferences. The group's values are read only if the flag ends up false, each
        /// with its current value as the default, so missing keys leave that value as it was.
        /// </summary>
        void ReadProperties(PersistenceStore p_Store)
        {
            // boolean to indicate automatic colors
            ColorsAreAutomatic = p_Store.ReadValue(SETTINGID_COLORS_ARE_AUTOMATIC, null, ColorsAreAutomatic);

            // When the group was automatic before this read, m_Colors still holds the preference
            // colors. Those serve as defaults for any color key missing from the store.
            if (!ColorsAreAutomatic)
            {
                // all these colors are optional, if they're not there, default will remain

                foreach (AutomaticGraphColor color in s_AllColors)
                    m_Colors[color] = p_Store.ReadValue(SETTINGID_COLOR + color.ToString(), null, m_Colors[color]);
            }

            // boolean to indicate automatic critical path options
            CriticalPathOptionsAreAutomatic = p_Store.ReadValue(SETTINGID_CRITICAL_PATH_OPTIONS_ARE_AUTOMATIC, null, CriticalPathOptionsAreAutomatic);
            if (!CriticalPathOptionsAreAutomatic)
            {
                // critical path settings are optional, if they're not there, default will remain

                m_CriticalPathOriginalTasksPattern = p_Store.ReadEnum(SETTINGID_CRITICAL_PATH_ORIGINAL_PATTERN, null, m_CriticalPathOriginalTasksPattern);
                m_CriticalPathIterationTasksPattern = p_Store.ReadEnum(SETTINGID_CRITICAL_PATH_ITERATION_PATTERN, null, m_CriticalPathIterationTasksPattern);
                m_CriticalPathOriginalTasksColor = p_Store.ReadValue(SETTINGID_CRITICAL_PATH_ORIGINAL_COLOR, null, m_CriticalPathOriginalTasksColor);
                m_CriticalPathIterationTasksColor = p_Store.ReadValue(SETTINGID_CRITICAL_PATH_ITERATION_COLOR, null, m_CriticalPathIterationTasksColor);
            }

            // boolean to indicate automatic statistics calculations
            StatisticsAreAutomatic = p_Store.ReadValue(SETTINGID_STATISTICS_ARE_AUTOMATIC, null, StatisticsAreAutomatic);

            if (!StatisticsAreAutomatic)
            {
                // all these statistics options are optional, if they're not there, default will remain

                m_MiddlePointMarker = p_Store.ReadEnum(SETTINGID_MIDDLE_POINT_MARKER, null, m_MiddlePointMarker);
                // The tails are read as stored, with no range check against each other.
                m_LowerPTail = p_Store.ReadValue(SETTINGID_LOWER_PTAIL, null, m_LowerPTail);
                m_UpperPTail = p_Store.ReadValue(SETTINGID_UPPER_PTAIL, null, m_UpperPTail);
            }

            // boolean to indicate automatic display options
            DisplayOptionsAreAutomatic = p_Store.ReadValue(SETTINGID_DISPLAY_OPTIONS_ARE_AUTOMATIC, null, DisplayOptionsAreAutomatic);
            if (!DisplayOptionsAreAutomatic)
            {
                // these display options are optional, if they're not there, default will remain

                m_SemiTransparentColors = p_Store.ReadValue(SETTINGID_SEMITRANSPARENT_COLORS, null, m_SemiTransparentColors);
                m_DisplayTaskNames = p_Store.ReadValue(SETTINGID_DISPLAY_TASK_NAMES, null, m_DisplayTaskNames);
                m_DisplayCriticalPath = p_Store.ReadValue(SETTINGID_DISPLAY_CRITICAL_PATH, null, m_DisplayCriticalPath);
            }
        }
        /// <summary>
        /// Writes the same keys in the same group order that ReadProperties reads. Values are
        /// written only for groups that are not automatic. A group saved as automatic takes its
        /// values from preferences on the next read rather than from the workbook.
        /// </summary>
        void WriteProperties(PersistenceStore p_Store)
        {
            // boolean to indicate automatic colors
            p_Store.WriteValue(SETTINGID_COLORS_ARE_AUTOMATIC, null, ColorsAreAutomatic);

            if (!ColorsAreAutomatic)
            {
                // Iterates m_Colors rather than s_AllColors, so every dictionary entry is written,
                // including any key that only SetColor added. ReadProperties reads back only the
                // s_AllColors keys.
                foreach (KeyValuePair<AutomaticGraphColor, System.Drawing.Color> kvp in m_Colors)
                    p_Store.WriteValue(SETTINGID_COLOR + kvp.Key.ToString(), null, kvp.Value);
            }

            // boolean to indicate automatic critical path options
            p_Store.WriteValue(SETTINGID_CRITICAL_PATH_OPTIONS_ARE_AUTOMATIC, null, m_CriticalPathOptionsAreAutomatic);

            if (!m_CriticalPathOptionsAreAutomatic)
            {
                p_Store.WriteEnum(SETTINGID_CRITICAL_PATH_ORIGINAL_PATTERN, null, m_CriticalPathOriginalTasksPattern);
                p_Store.WriteEnum(SETTINGID_CRITICAL_PATH_ITERATION_PATTERN, null, m_CriticalPathIterationTasksPattern);
                p_Store.WriteValue(SETTINGID_CRITICAL_PATH_ORIGINAL_COLOR, null, m_CriticalPathOriginalTasksColor);
                p_Store.WriteValue(SETTINGID_CRITICAL_PATH_ITERATION_COLOR, null, m_CriticalPathIterationTasksColor);
            }

            // boolean to indicate automatic statistics options
            p_Store.WriteValue(SETTINGID_STATISTICS_ARE_AUTOMATIC, null, StatisticsAreAutomatic);

            if (!StatisticsAreAutomatic)
            {
                // all these statistics options are optional, if they're not there, default will remain

                p_Store.WriteEnum(SETTINGID_MIDDLE_POINT_MARKER, null, m_MiddlePointMarker);
                p_Store.WriteValue(SETTINGID_LOWER_PTAIL, null, m_LowerPTail);
                p_Store.WriteValue(SETTINGID_UPPER_PTAIL, null, m_UpperPTail);
            }

            // boolean to indicate automatic display options
            p_Store.WriteValue(SETTINGID_DISPLAY_OPTIONS_ARE_AUTOMATIC, null, DisplayOptionsAreAutomatic);
            if (!DisplayOptionsAreAutomatic)
            {
                // these display options are optional, if they're not there, default will remain

                p_Store.WriteValue(SETTINGID_SEMITRANSPARENT_COLORS, null, m_SemiTransparentColors);
                p_Store.WriteValue(SETTINGID_DISPLAY_TASK_NAMES, null, m_DisplayTaskNames);
                p_Store.WriteValue(SETTINGID_DISPLAY_CRITICAL_PATH, null, m_DisplayCriticalPath);
            }
        }

        #endregion
    }

    #endregion
}
