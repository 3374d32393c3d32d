/*
 * Describes schedule columns. Each TaskColumn derives its defined name, reference name and
 * user-interface flags from its ColumnNames value and calculation type through Utility lookups,
 * and the public constructor adds a localized header and description. SetXLRange and GetXLRange
 * tie a column to cells through its defined name. CustomTaskColumn takes those flags from the
 * Custom entry and replaces the header and defined name with ones derived from its own custom
 * name.
 */
using System.ComponentModel;

using Galvator.DT.CoreUI;
using Galvator.DT.XLUtil;
using Galvator.Risk.Schedule;
using Settings = Galvator.Risk.SRA.SRASettings;

namespace Galvator.Risk.SRA
{
    #region TaskColumn Class
    internal class TaskColumn : ColumnAttribute, System.ICloneable
    {
        #region Original Schedule Columns
        #region Constructors
        /// <summary>
        /// Only the public constructor calls this, and it chains here before localizing. Source is
        /// always Input. IsMainColumn is set here and has no setter, so a column's main status
        /// cannot change after construction.
        /// </summary>
        private TaskColumn(ColumnNames p_ColumnName, CalculationType p_CalculationType = CalculationType.ImportExceptOutput)
        {
            base.Source = ScheduleSource.Input;

            base.CalculationType = p_CalculationType;
            base.ColumnName = p_ColumnName;  
            // The calculation type is part of this lookup as well as the column name.
            base.NamedRange = Utility.GetXLName(p_ColumnName, p_CalculationType);
            base.ReferenceName = Utility.GetReferenceName(p_ColumnName, false);

            this.IsMainColumn = Utility.IsMainColumn(p_ColumnName);
            this.IsEditableInUI = Utility.IsTaskColumnEditableInUI(p_ColumnName);
            this.IsFixed = Utility.IsAlwaysFixedColumn(p_ColumnName);
            this.Visible = IsMainColumn; // Columns are always visible if IsMainColumn. 
                                         // By default only main columns are visible.
        }

        /// <summary>
        /// The chained private constructor runs first, so the localized header and description set
        /// here are the last values the TaskColumn constructors write.
        /// </summary>
        internal TaskColumn(WinFormsProductContext p_Context, ColumnNames p_ColumnName, CalculationType p_CalculationType = CalculationType.ImportExceptOutput) : this(p_ColumnName, p_CalculationType)
        {
            base.HeaderName = Utility.LocalizeEnumType(p_Context, p_ColumnName);
            this.Description = Utility.LocalizeColumnNameDescription(p_Context, p_ColumnName);
        }
        #endregion

        #region Public Methods
        /// <summary>
        /// The name is defined on the range's own worksheet, so callers need not pass the sheet
        /// separately.
        /// </summary>
        internal void SetXLRange(Microsoft.Office.Interop.Excel.Range p_Range)
        {
            XLWorksheet.DefinedNameSetRange(p_Range.Worksheet, this.NamedRange, p_Range);
        }
        /// <summary>
        /// Looks up the column's defined name on the given sheet; for a custom column, that is the
        /// name derived from its custom name.
        /// </summary>
        internal Microsoft.Office.Interop.Excel.Range GetXLRange(Microsoft.Office.Interop.Excel.Worksheet p_ParentWS)
        {
            return XLWorksheet.DefinedNameGetRange(p_ParentWS, this.NamedRange);
        }
        /// <summary>
        /// Reference members such as Tag are shared by the clone and the original, while value
        /// fields such as Visible and GroupLevel are copied.
        /// </summary>
        public virtual object Clone()
        {
            return this.MemberwiseClone(); //shallow copy
        }
        #endregion

        #region Public Properties
        //Static Properties
        [Category("TaskColumn"), DisplayName("Is Main Column")]
        [Description("Flag indicates the TaskColumn role in the user interface. If true, then the column is a primary column that must always be ON. If false, then the user can activate the column as a filtered view, and generally this defines an optional range.")]
        internal bool IsMainColumn { get; }

        /// <summary>
        /// Set in the constructor from a Utility lookup but, unlike IsMainColumn, it can be changed
        /// later.
        /// </summary>
        [Category("TaskColumn"), DisplayName("Is Editable")]
        [Description("Editable columns can have their values changed by the user from accepted->active or warned->stale. Slider and modified columns are never editable.")]
        internal bool IsEditableInUI { get; set; }
        [Category("TaskColumn"), DisplayName("Description")]
        [Description("Tasks can be annotated with descriptive text.")]
        internal string Description { get; set; }

        private bool m_IsFixed;
        /// <summary>
        /// If true, the column is fixed, always on and sticky. If false, the column is optional.
        /// </summary>
        [Category("Settings"), DisplayName("Is Fixed")]
        [Description("Flag whether this is a \"sticky\" column always displayed on the grid.")]
        internal bool IsFixed
        {
            get { return m_IsFixed; }
            set { m_IsFixed = value; }
        }

        /// <summary>
        /// Starts equal to IsMainColumn; the setter lets callers show optional columns.
        /// </summary>
        private bool m_Visible;
        internal bool Visible
        {
            get { return m_Visible; }
            set { m_Visible = value; }
        }
        //Dynamic Properties
        internal int GroupLevel { get; set; }
        /// <summary>
        /// Nothing in these classes sets it; it is left for callers to attach data.
        /// </summary>
        internal object Tag { get; set; }
        #endregion

        #endregion Original Schedule Columns
    }
    #endregion

    #region CustomTaskColumn Class
    /// <summary>
    /// Passes ColumnNames.Custom to the base, so every custom column gets the main, editable and
    /// fixed flags and the reference name of the Custom entry. Only the header and defined name
    /// differ between custom columns.
    /// </summary>
    internal class CustomTaskColumn : TaskColumn
    {
        #region Constructors
        internal CustomTaskColumnNames CustomTaskColumnName;
        internal CustomTaskColumn(WinFormsProductContext p_Context, CustomTaskColumnNames p_CustomTaskColumnName) : base(p_Context, ColumnNames.Custom)
        {
            this.CustomTaskColumnName = p_CustomTaskColumnName;
            base.HeaderName = Utility.LocalizeEnumType(p_Context, p_CustomTaskColumnName);
            base.NamedRange = Utility.GetXLName(p_CustomTaskColumnName);
        }
        #endregion

        #region Public Methods
        /// <summary>
        /// Reports the custom column name rather than one from the base column.
        /// </summary>
        public override string Name()
        {
            return this.CustomTaskColumnName.ToString();
        }
        #endregion
    }
    #endregion CustomTaskColumn Class
}
