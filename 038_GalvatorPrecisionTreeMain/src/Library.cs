/*
 * Exposes the add-in to COM callers through Library. Its Initialize builds a PrecisionTreeContext
 * into Globals.g_Context while Excel's events, alerts and multi-threaded calculation are held off,
 * and its Free tears that context down in reverse order. Every other public member forwards to
 * that shared context or to its license and telemetry objects, so Initialize must run before them
 * and Free after them. PrecisionTreeTelemetry is the telemetry subclass the context creates, and
 * it sets process-wide network settings before its base bootup runs.
 */
using System;
using System.Security;
using System.Diagnostics.CodeAnalysis;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Net;
using System.Windows.Forms;
using Microsoft.Office.Interop.Excel;
using Excel = Microsoft.Office.Interop.Excel;
using Galvator.DT.Core;
using Galvator.DT.XLUtil;
namespace Galvator.PrecisionTree.Main
{
    /// <summary>
    /// AutoDual makes the public methods and the License property callable from COM clients.
    /// Members other than Initialize and Free dereference Globals.g_Context without a null check,
    /// so calling them before Initialize or after Free throws NullReferenceException.
    /// </summary>
    [ClassInterface(ClassInterfaceType.AutoDual)]
    [ComVisible(true)]
    public class Library
    {
        private Excel.Workbook m_TemporaryWorkbookCreatedAtStartup;

        //****************************
        //* Construction / Destruction
        //****************************

        public Library()
        {
        }

        [SuppressMessage("Microsoft.Maintainability", "CA1506")]
        public void Initialize(Excel.Workbook p_AddinWorkbook, object p_AddinCallbacks, string p_DebugLogFileName, bool p_DebugLogFileEnabled, int p_VersionMajor, int p_VersionMinor, int p_VersionRevision, string p_RegistryPersistencePath)
        {
            //
            //  General purpose initializations
            //
            Galvator.DT.Native.Library.Initialize();
            // The native library is initialized before the UI library, and Free releases them in
            // the opposite order.
            Galvator.DT.CoreUI.Library.Initialize();

            //
            //  To be consistent with previous versions, we get the Excel.Application object
            //  rather than passing it in.
            //
            Globals.g_ExcelApplication = p_AddinWorkbook.Application;

            //
            //  Protect against silly crash when the Excel.Application object is in design mode
            //
            Galvator.DT.XLUtil.XLApplication.CloseDesignMode(Globals.g_ExcelApplication);

            //
            //  Excel may post events into the VBA infrastructure during our initialization.
            //  Since such events can have serious consequences, we save the current setting
            //  of EnableEvents, turn events off for the duration of our initialization, and
            //  restore the original value before returning control to Excel.
            //
            bool SaveExcelEnableEventsState = Globals.g_ExcelApplication.EnableEvents;
            Globals.g_ExcelApplication.EnableEvents = false;
            //
            //  Similarly, we save the current setting of MultiThreadedCalculation.Enabled,
            //  disable multi-threaded calculation for the duration of our initialization,
            //  and restore the original value before returning control to Excel.
            //
            bool SaveExcelMultiThreadedCalculationState = Globals.g_ExcelApplication.MultiThreadedCalculation.Enabled;
            Globals.g_ExcelApplication.MultiThreadedCalculation.Enabled = false;
            //
            //  For V.8.0, added protection against silly crash when the Excel.Application
            //  object is in design mode
            //
            Galvator.DT.XLUtil.XLApplication.CloseDesignMode(Globals.g_ExcelApplication);
            //
            //  Some initializations can pop alerts that interfere with Excel's internal
            //  initialization(s).  Squelch the alerts and restore when done...
            //
            var SaveExcelDisplayAlertsState = Globals.g_ExcelApplication.DisplayAlerts;
            // Alerts, events and multi-threaded calculation are restored in the finally block
            // below, even if a step throws.
            Globals.g_ExcelApplication.DisplayAlerts = false;
            // Every startup step that can throw sits inside this try, so an exception still
            // restores Excel's saved settings before it reaches the caller.
            try
            {

            DebugLog DebugLog = new DebugLog(p_DebugLogFileName, p_DebugLogFileEnabled ? LogEnabledState.Enabled : LogEnabledState.Disabled);
            // The build number is read from the development-branch registry key for this major
            // version, with 0 passed as the fallback. It becomes the fourth part of the
            // ProductVersion built below.
            int        temp_ProductBuildNumber = RegistryUtil.ReadValue(ProductInfo.get_RootRegistryKey(Galvator.DT.Core.Product.PrecisionTree, p_VersionMajor, RegistryBranch.DEVELOPMENT), "Product Build", 0);
            DebugLog.WriteText("Creating the PrecisionTreeContext", false);


            // The forwarding members and Free rely on the context stored here. If the constructor
            // throws, g_Context keeps its previous value; if the startup checks throw, g_Context
            // already holds the new context.
            Globals.g_Context = new PrecisionTreeContext(p_AddinWorkbook, p_AddinCallbacks, DebugLog, new ProductVersion(p_VersionMajor, p_VersionMinor, p_VersionRevision, temp_ProductBuildNumber, ""), p_RegistryPersistencePath);
            Globals.g_Context.PerformStandardProductChecksAndStartupTasks();
            DebugLog.WriteText("Restoring Excel state", false);
            }
            finally
            {
            Globals.g_ExcelApplication.EnableEvents = SaveExcelEnableEventsState;
            // Enabled is written back only when it differs from the saved value, so an unchanged
            // setting is not assigned again.
            if (Globals.g_ExcelApplication.MultiThreadedCalculation.Enabled != SaveExcelMultiThreadedCalculationState)
            {
                Globals.g_ExcelApplication.MultiThreadedCalculation.Enabled = SaveExcelMultiThreadedCalculationState;
            }
            Globals.g_ExcelApplication.DisplayAlerts = SaveExcelDisplayAlertsState;
            }
            // This sits after the finally block, so the status bar is not cleared when
            // initialization throws.
            XLApplication.ClearStatusBar(Globals.g_ExcelApplication);
        }

        //******************
        //* Public Interface
        //******************

        public void CheckOutLicense()
        {
            Globals.g_Context.CheckOutLicense();
        }

        public AddinLicense License
        {
            get { return Globals.g_Context.License; }
        }

        public LicenseDialogReturnStatus DisplayLicenseManager()
        {
            return Globals.g_Context.DisplayLicenseManager();
        }


        public void LegacyTelemetry_IncrementUsageCount(string p_FeatureName, int p_Increment)
        {
            Globals.g_Context.License.LegacyTelemetry_IncrementUsageCount(p_FeatureName, p_Increment);
        }

        /// <summary>
        /// The legacy getter and setter forward to the methods below, so their value mapping is the
        /// same.
        /// </summary>
        public int LegacyTelemetry_GetSendUsageInfoState()
        {
            return this.GetSendUsageInfoState();
        }

        public void LegacyTelemetry_SetSendUsageInfoState(int p_State)
        {
            this.SetSendUsageInfoState(p_State);
        }

        /// <summary>
        /// Maps the telemetry permission to an integer for COM callers. Granted gives 1, Refused
        /// gives 0, NotYetAsked gives -1, and any other value falls back to 0, the same as Refused.
        /// </summary>
        public int GetSendUsageInfoState()
        {
            PrisalinTelemetry temp_Telemetry = Globals.g_Context.Telemetry;

            switch (temp_Telemetry.Permission)
            {
                case PrisalinTelemetryPermission.Granted:
                    return 1;
                case PrisalinTelemetryPermission.Refused:
                    return 0;
                case PrisalinTelemetryPermission.NotYetAsked:
                    return -1;
                default:
                    return 0;
            }
        }

        /// <summary>
        /// Only 0 and 1 are recognized. Any other input, such as -1, leaves the permission at
        /// Refused, so a caller cannot set NotYetAsked through this method.
        /// </summary>
        public void SetSendUsageInfoState(int p_State)
        {
            PrisalinTelemetry temp_Telemetry = Globals.g_Context.Telemetry;
            PrisalinTelemetryPermission temp_Permission = PrisalinTelemetryPermission.Refused;
            switch (p_State)
            {
                case 0:
                    temp_Permission = PrisalinTelemetryPermission.Refused;
                    break;
                case 1:
                    temp_Permission = PrisalinTelemetryPermission.Granted;
                    break;
            }

            // Only act if something has changed.
            if ((int?)temp_Telemetry?.Permission != (int)temp_Permission)
            {
                temp_Telemetry?.ChangePermission(temp_Permission);
                temp_Telemetry?.UpdateTelemetryStatus();
            }
        }

        public void LegacyUpdate_ReadUpdateInfo(bool p_ExplicitCallingMode, ref int p_Product, ref int p_InstalledProduct, ref int p_ProductType, ref int p_IsNetworkVersion, ref string p_CurrentVersion, ref int p_CurrentBuildNumber,
                                           ref int p_Result, ref string p_UpdateVersion, ref int p_InternalUpdate, ref int p_UpdateBuildNUmber, ref System.DateTime p_ReleaseDate, ref int p_MaintenanceStatus, ref string p_UpdateURL, ref int p_UpdateUsesFullUI)
        {
            Globals.g_Context.License.LegacyUpdate_ReadUpdateInfo(p_ExplicitCallingMode, ref p_Product, ref p_InstalledProduct, ref p_ProductType, ref p_IsNetworkVersion, ref p_CurrentVersion,
                                                ref p_CurrentBuildNumber, ref p_Result, ref p_UpdateVersion, ref p_InternalUpdate, ref p_UpdateBuildNUmber, ref p_ReleaseDate, ref p_MaintenanceStatus, ref p_UpdateURL, ref p_UpdateUsesFullUI);
        }

        /// <summary>
        /// This runs from InitializationCallback, not from Initialize. The initializing message is
        /// shown only when permission is not Refused, but the status bar is cleared in either case.
        /// If the base bootup throws, the clear is skipped.
        /// </summary>
        private void StartTelemetryAtProductBootup()
        {
            if (Globals.g_Context.Telemetry.Permission != PrisalinTelemetryPermission.Refused)
            {
                XLApplication.SetStatusBar(Globals.g_ExcelApplication, Globals.g_Context.CommonString(CommonString.INITIALIZING_PROD, Globals.g_Context.ProductName));
            }
            Globals.g_Context.Telemetry.StartTelemetryAtProductBootup();
            XLApplication.ClearStatusBar(Globals.g_ExcelApplication);
        }

        public void DisplayTelemetryDialog()
        {
            Globals.g_Context.Telemetry.DisplayTelemetryDialog();
        }

        [SuppressMessage("Microsoft.Usage", "CA1806")]
        public void InitializationCallback()
        {
            StartTelemetryAtProductBootup();
        }

        /// <summary>
        /// Shutdown runs in reverse of Initialize. Telemetry is stopped, the context is disposed
        /// and both globals are cleared before the first collection pass. The UI and native
        /// libraries are freed after that, followed by a second pass. The null-conditionals let
        /// Free run even when Initialize never stored a context.
        /// </summary>
        public void Free()
        {
            Globals.g_Context?.Telemetry?.StopTelemetryAtProductShutdown();
            Globals.g_Context?.Dispose();
            Globals.g_Context = null;
            Globals.g_ExcelApplication = null;
            Galvator.DT.Core.GCUtil.CollectAndRunFinalizers();
            Galvator.DT.CoreUI.Library.Free();
            Galvator.DT.Native.Library.Free();
            Galvator.DT.Core.GCUtil.CollectAndRunFinalizers();
        }
    }



    /// <summary>
    /// PrecisionTreeContext.MakeTelemetryObject creates this class. Its RecordProductProperties
    /// override only calls the base.
    /// </summary>
    public class PrecisionTreeTelemetry : Galvator.DT.XLUtil.AddinTelemetry
    {
        public PrecisionTreeTelemetry(PrecisionTreeContext p_Context) : base(p_Context)
        {
        }

        //****************************
        //* Protected, yet public Functions
        //****************************

        protected override void RecordProductProperties()
        {
            base.RecordProductProperties();
        }
        /// <summary>
        /// The cast holds because the only constructor takes a PrecisionTreeContext and passes it
        /// to the base.
        /// </summary>
        public PrecisionTreeContext Context { get { return (PrecisionTreeContext)base.Context; } }

        public override void StartTelemetryAtProductBootup()
        {
            // Both ServicePointManager settings are process-wide, so they affect every connection
            // made through it in the Excel process, not only telemetry. Assigning Tls12 replaces
            // the whole protocol set rather than adding to it. Both are set before the base bootup
            // so that its connections use them.
            System.Net.ServicePointManager.Expect100Continue = true;
            System.Net.ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12;

            base.StartTelemetryAtProductBootup();
        }
    }
}
