#region USING DIRECTIVES

using DevExpress.Data;
using DevExpress.Utils;
using DevExpress.Utils.Menu;
using DevExpress.XtraEditors;
using DevExpress.XtraEditors.Controls;
using DevExpress.XtraGrid.Columns;
using DevExpress.XtraGrid.Menu;
using DevExpress.XtraGrid.Views.Base;
using DevExpress.XtraGrid.Views.Grid;
using Galvator.DT.CoreUI;
using Galvator.DT.Reporting;
using Galvator.Risk.Main;
using Galvator.Risk.Schedule;
using Galvator.Risk.SRA.Engine;
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;

#endregion

namespace Galvator.Risk.SRA.Forms
{
    /// <summary>
    /// Dialog used to display potential issues with a loaded schedule which could impact risk analysis results.
    /// </summary>
    public partial class SRAScheduleAuditDialog : SRABaseDialog, ISRAScheduleAuditDialog
    {
        // Updates the UI state to match the given data source.
        public void SetDialogState( List<ScheduleAuditNode> p_DataSource )
        {
            // Initialize the dialog with the new data...
            this.DXGridControl.DataSource = p_DataSource;
            // Refresh explicitly, since the same list instance may be passed again after its
            // contents have changed.
            this.DXGridControl.RefreshDataSource();

            // Columns are created on first use and refreshed on later calls, so this must run
            // after the data source is set.
            this.UpdateDialogState();
        }

        // Updates the state of the dialog to match the most recent configuration...
        public void UpdateDialogState()
        {
            // Re-apply all the customizations if none have been applied before...
            if ( this.DXGridViewMain.Columns.Count == 0 )
            {
                // Columns are built from the field configuration only once. An empty column
                // collection means the view has not been set up yet, so later calls only refresh
                // the existing columns.
                this.ApplyCustomizationsToGridView( ref this.DXGridViewMain, this.DialogConfiguration.Fields );
            }

            // Update the currently displayed columns...
            this.DXGridViewMain.BeginUpdate();
            {
                // Batch the column changes between BeginUpdate and EndUpdate so the view redraws
                // once rather than once per field.
                foreach ( var lField in this.DialogConfiguration.Fields )
                {
                    var lColumn = this.DXGridViewMain.Columns.ColumnByFieldName( lField.Name );
                    if ( lColumn != null )
                    {
                        // Push the current field settings (visibility, grouping and so on) onto
                        // the matching column. Fields with no matching column are skipped.
                        DXGridUtil.UpdateUnboundGridColumnProperties( ref lColumn, lField );
                    }
                }
            }
            this.DXGridViewMain.EndUpdate();

            // Update column widths...
            var lLastGroupField = this.DialogConfiguration.Fields.GroupFields.FirstOrDefault( x => !x.GroupEnabled );
            DXGridUtil.ApplyBestFit( this.DXGridViewMain, GridBestFitMode.Full, -1, lLastGroupField?.Name, 0, 300 );
        }

        // Asks the parent control to generate a report based on the current state of the dialog...
        public void GenerateReport( Report p_Report )
        {
            var lErrorDescriptionColumn = this.DialogConfiguration.Fields[ "ErrorDescription" ];
            try
            {
                // Ensure that the error description is visible in the grid before generating the report...
                lErrorDescriptionColumn.Visible = true;
                // Re-run the column update so the grid, and the report built from it, picks up the
                // now-visible description column before generation.
                this.UpdateDialogState();

                // Generate a report from the grid...
                p_Report.GenerateGridReport( this.Context, this, this.DXGridViewMain );
            }
            catch ( Exception )
            {
                throw;
            }
            finally
            {
                // Hide the description column again and rebuild, even if report generation threw.
                // The dialog shows this text in the label below the grid, so the column is only
                // visible while a report is being built.
                lErrorDescriptionColumn.Visible = false;
                this.UpdateDialogState();
            }
        }

        #region CONTROL EVENT HANDLERS

        private void DXGridViewMain_CustomUnboundColumnData( object sender, CustomColumnDataEventArgs e )
        {
            // If it isn't a "getter" action, then return...
            // Or if the row handle is invalid, return...
            if ( !e.IsGetData || e.Row == null )
            {
                // Only value requests for real rows are handled. Set requests and null rows leave
                // the value untouched.
                return;
            }

            // Handle getting the error description in the grid...
            if ( e.Column.FieldName == "ErrorDescription" )
            {
                // The description is not stored on the node. It is computed from the issue type
                // each time the grid asks for the cell value.
                e.Value = Utility.LocalizeAuditIssueType_GeneralDescription( this.Context, ( (ScheduleAuditNode)e.Row ).IssueType );
            }
        }

        private void DXGridViewMain_CustomColumnDisplayText( object sender, CustomColumnDisplayTextEventArgs e )
        {
            // If the value is null, then return...
            if ( e.Value == null )
            {
                return;
            }

            // Handle localizing the audit issue type enum values...
            if ( e.Column.FieldName == "IssueType" )
            {
                // The cell holds the raw AuditIssueType value, and only the text shown to the user
                // is localized. This keeps sorting and grouping based on the enum value.
                e.DisplayText = Utility.LocalizeEnumType<AuditIssueType>( this.Context, (AuditIssueType)e.Value );
            }
        }

        private void DXGridViewMain_FocusedRowObjectChanged( object sender, FocusedRowObjectChangedEventArgs e )
        {
            // Configure the description of the error label to match the currently selected issue...
            var lGridView = (GridView)sender;
            if ( lGridView.IsDataRow( e.RowHandle ) )
            {
                var lAuditNode = (ScheduleAuditNode)e.Row;
                var lSpecificDescription = Utility.LocalizeAuditIssueType_SpecificDescription(
                    this.Context,
                    lAuditNode.IssueType,
                    lAuditNode.Value,
                    lAuditNode.RelatedTaskID.HasValue ? lAuditNode.RelatedTaskID.Value.ToString( "N0" ) : "?",
                    lAuditNode.RelatedTaskName );
                var lGeneralDescription = Utility.LocalizeAuditIssueType_GeneralDescription( this.Context, lAuditNode.IssueType );

                // If the specific description is non-empty, then append a newline to it...
                if ( !string.IsNullOrEmpty( lSpecificDescription ) )
                {
                    // Two newlines leave a blank line between the specific text and the general
                    // text. For example, "Task 5 has no successor" is followed by an empty line
                    // and then the general explanation. When the specific text is empty, only the
                    // general text is shown.
                    lSpecificDescription = lSpecificDescription + Environment.NewLine + Environment.NewLine;
                }

                // Update the label text...
                this.DXLabelErrorDescription.Text = lSpecificDescription + lGeneralDescription;
            }
            else if ( lGridView.IsGroupRow( e.RowHandle ) )
            {
                // A group row gets only the general description for its issue type. No single task
                // applies to a group row, so there is no specific text.
                var lAuditNode = (ScheduleAuditNode)e.Row;
                var lGeneralDescription = Utility.LocalizeAuditIssueType_GeneralDescription( this.Context, lAuditNode.IssueType );
                this.DXLabelErrorDescription.Text = lGeneralDescription;
            }
            // Otherwise, update the label text to its default state...
            else
            {
                // Neither a data row nor a group row is focused (for example, nothing is focused),
                // so the label is cleared.
                this.DXLabelErrorDescription.ResetText();
            }
        }

        private void DXGridViewMain_CustomDrawEmptyForeground( object sender, CustomDrawEventArgs e )
        {
            // Mimic what the framework does when empty, but only if the datasource is empty...
            var lGridView = (GridView)sender;
            // Custom text is drawn only when there are no data rows. Otherwise the grid's normal
            // empty-area drawing is left alone.
            if ( lGridView.DataRowCount > 0 )
            {
                return;
            }
            // Draw the default background first so that the message is painted on top of it.
            e.DefaultDraw();

            // Configure the string (which is centered as well)...
            var lText = Localizer.MiscText( "NoIssuesFound", null, null );
            var lStringSize = e.Appearance.CalcTextSize( e.Cache, lText, e.Bounds.Width ).ToSize();
            // Centre the text in the empty area. For example, a 600-pixel-wide area with
            // 200-pixel-wide text gives x = (600 - 200) / 2 = 200.
            var lTextX = ( e.Bounds.Width - lStringSize.Width ) / 2;
            var lTextY = ( e.Bounds.Height - lStringSize.Height ) / 2;
            var lStringBounds = new Rectangle( new Point( lTextX, lTextY ), lStringSize );
            e.Appearance.DrawString( e.Cache, lText, lStringBounds );

            // Set the event as handled...
            e.Handled = true;
        }

        private void DXDropDownButtonSettings_ShowDropDownControl( object sender, ShowDropDownControlEventArgs e )
        {
            // Clear the menu items...
            var lMenu = (DXPopupMenu)this.DXDropDownButtonSettings.DropDownControl;
            // The menu is rebuilt every time it opens, so the check states always reflect the
            // current grouping and find-panel visibility.
            lMenu.Items.Clear();

            // Create the groups menu item...
            var lGroupsMenuItem = DXPopupMenuUtil.AddSubMenu( lMenu, RiskTable.SettingsMenu( this.Context, RiskTableSettingsMenu.GroupRowsBy ), true, true );
            var lGroupFields = this.DialogConfiguration.Fields.GroupFields;             // Used to ensure only one field can be active at a time...
            foreach ( var lField in lGroupFields )
            {
                // Build a delegate to update the grid when a parent-field menu item is selected...
                var lGroupByMenuChanged = new EventHandler( delegate ( object s, EventArgs ea )
                {
                    // Update all of the Visible grid fields...
                    foreach ( var groupPalField in lGroupFields ) { groupPalField.GroupEnabled = false; }

                    // Update the fields that are visible in the settings grid...
                    var lSender = (DXMenuCheckItem)s;
                    // Every group field was cleared above, so at most one grouping is active.
                    // Unchecking the current item leaves the grid with no grouping at all.
                    lField.GroupEnabled = lSender.Checked;
                    this.UpdateDialogState();
                } );

                // Add the new menu item to the parent...
                DXPopupMenuUtil.AddCheckMenuItem(
                    lGroupsMenuItem,
                    lField.Caption,
                    lGroupByMenuChanged,
                    lField.GroupEnabled,
                    lField.Visible,
                    false );
            }

            // Collapse All Menu Item...
            DXPopupMenuUtil.AddMenuItem(
                lMenu,
                RiskTable.SettingsMenu( this.Context, RiskTableSettingsMenu.Collapse ),
                delegate ( object s, EventArgs ea ) 
                { this.DXGridViewMain.CollapseAllGroups(); } );

            // Expand All Menu Item...
            DXPopupMenuUtil.AddMenuItem(
                lMenu,
                RiskTable.SettingsMenu( this.Context, RiskTableSettingsMenu.Expand ),
                delegate ( object s, EventArgs ea )
                { this.DXGridViewMain.ExpandAllGroups(); },
                true,
                false );
            
            // Show Hide Search Menu Item...
            DXPopupMenuUtil.AddCheckMenuItem(
                lMenu,
                RiskTable.SettingsMenu( this.Context, RiskTableSettingsMenu.Find ),
                delegate ( object s, EventArgs ea )
                {
                    if ( this.DXGridViewMain.IsFindPanelVisible )
                    {
                        this.DXGridViewMain.HideFindPanel();
                    }
                    else
                    {
                        // Focus the view before showing the find panel so it opens on the visible
                        // grid.
                        this.DXGridViewMain.Focus();
                        this.DXGridViewMain.ShowFindPanel();
                    }
                },
                this.DXGridViewMain.IsFindPanelVisible,
                this.DXGridViewMain.OptionsFind.AllowFindPanel,
                true );
        }

        private void DXDropDownButtonExport_ShowDropDownControl( object sender, ShowDropDownControlEventArgs e )
        {
            // Clear the menu items...
            var lMenu = (DXPopupMenu)this.DXDropDownButtonExport.DropDownControl;
            // Rebuilt on every open, matching the settings menu.
            lMenu.Items.Clear();

            // Copy All Menu Item...
            lMenu.Items.Add( new DXMenuItem(
                RiskTable.ExportMenu( this.Context, RiskTableExportMenu.CopyData ),
                delegate ( object s, EventArgs ea ) { DXGridUtil.CopyGridView( ref this.DXGridViewMain, false ); } ) );
            
            // Copy Selection Menu Item.
            lMenu.Items.Add( new DXMenuItem(
                RiskTable.ExportMenu( this.Context, RiskTableExportMenu.CopySelection ),
                delegate ( object s, EventArgs ea ) { DXGridUtil.CopyGridView( ref this.DXGridViewMain, true ); } ) );
            
            // Export to Report Menu Item...
            lMenu.Items.Add( new DXMenuItem(
                RiskTable.ExportMenu( this.Context, RiskTableExportMenu.GenerateReport ),
                delegate ( object s, EventArgs ea )
                {
                    // Request the control to generate a report...
                    this.GenerateReportRequested?.Invoke( ReportDestinationType.ExcelNative );
                } ) { BeginGroup = true } );
        }

        #endregion

        #region INITIALIZATION

        // Creates a new instance of a SRAScheduleAuditDialog.
        internal SRAScheduleAuditDialog( RiskContext p_Context, bool p_IsNewModel )
            : base( p_Context )
        {
            // Initialize the dialog...
            this.InitializeComponent();

            // Create a configure the dialog configuration...
            this.DialogConfiguration = new SRAScheduleAuditDialogConfiguration();
            
            // The base dialog class will handle setting the window caption.
            this.Localizer.SetWindowCaption();
            this.Localizer.SetControlText( this.DXLabelHeader );
            // Clear the designer's placeholder text until a row is focused.
            this.DXLabelErrorDescription.ResetText();

            // Allow sizing but hide the grip...
            this.FormBorderStyle = FormBorderStyle.Sizable;
            // The form stays resizable, but the size grip is not drawn.
            this.SizeGripStyle = SizeGripStyle.Hide;

            // Handle making adjustments for a results session...
            if ( !p_IsNewModel )
            {
                // After results exist, the dialog can only be closed. The OK button is hidden and
                // Cancel is relabelled as Close.
                this.OKButtonVisible = false;
                this.CancelButtonText = this.Context.CommonString( DT.Core.CommonString.Close );
            }

            // Setup initialization for standard drop down buttons...
            this.InitializeStandardDropDownButton( this.DXDropDownButtonExport, StandardDropDownButton.Export );
            this.InitializeStandardDropDownButton( this.DXDropDownButtonSettings, StandardDropDownButton.Settings );
            
            // DevExpress requires icons in the find panel in order for the find panel to render in the grid.  Our icons are all blank, though, so...
            DXGridUtil.RemoveIconsFromFindPanelPopups( this.DXGridControl, this.BarManager );
        }

        #endregion INITIALIZATION

        #region PROPERTIES

        // Properties which stores the dialog configuration...
        public SRAScheduleAuditDialogConfiguration DialogConfiguration { get; }

        #endregion PROPERTIES

        #region DELEGATES

        // This event is fired when the user requests that a report of the data is generated...
        public event Action<ReportDestinationType> GenerateReportRequested;
        #endregion

        #region Base Dialog Overrides

        // Overriden help click event.
        protected override void OnHelpClick( object sender, EventArgs e )
        {
            this.Context.DisplayHelp( HelpContext.SRA_ScheduleAuditDialog );
        }

        // Overriden OK click event.
        protected override void OnOKClick( object sender, EventArgs e )
        {
			// Validate the dialog before closing...
			this.DialogResult = this.Validate()
                ? DialogResult.OK
                : DialogResult.None;
        }

        #endregion Base Dialog Overrides

        #region Validation

        // Validates the dialog returning false if display of errors to the user is required.
        bool Validate()
        {
            return true;
        }

        #endregion Validation

        #region METHODS

        // Utility method to apply all of the customizations for the associated grid...
        private void ApplyCustomizationsToGridView( ref GridView p_GridView, RiskFieldInfoCollection p_Fields )
        {
            // Apply some grid settings to the grid...
            DXGridUtil.ApplyGridViewDefaults( ref p_GridView );
            // Row selection lets "Copy Selection" copy whole rows.
            p_GridView.OptionsSelection.MultiSelectMode = GridMultiSelectMode.RowSelect;
            p_GridView.FocusRectStyle = DrawFocusRectStyle.CellFocus;
            // Force the grid to initialize before clearing, so that only the unbound columns added
            // from the field list below remain on the view.
            p_GridView.GridControl.ForceInitialize();
            p_GridView.Columns.Clear();

            // Add the initial set of columns...
            p_GridView.GridControl.BeginUpdate();
            {
                // Add the columns..
                foreach ( var lField in p_Fields )
                {
                    DXGridUtil.AddUnboundGridColumn( ref p_GridView, lField );
                }
            }
            p_GridView.GridControl.EndUpdate();
        }

        #endregion METHODS
    }
}
