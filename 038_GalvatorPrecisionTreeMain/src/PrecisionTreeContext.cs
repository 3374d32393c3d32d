/*
 * Supplies the product-specific parts of an AddinContext. The constructor passes the workbook,
 * callbacks, product identity, version and log to the base and then records the registry
 * persistence path. MakeTelemetryObject gives the base a PrecisionTreeTelemetry, and Dispose
 * guards the base disposal with a flag. Library.Initialize creates the instance kept in Globals,
 * and Library.Free disposes it.
 */
using System;
using System.Diagnostics.CodeAnalysis;
using System.Runtime.InteropServices;
using Excel = Microsoft.Office.Interop.Excel;
using Galvator.DT.Core;
using Galvator.DT.XLUtil;

namespace Galvator.PrecisionTree.Main
{
    /// <summary>
    /// Single point of access to Product Level contexts.
    /// </summary>
    [ClassInterface(ClassInterfaceType.None)]
    public class PrecisionTreeContext : AddinContext
    {
        //****************************
        //* Construction / Destruction
        //****************************

        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="p_AddinWorkbook"></param>
        /// <param name="p_AddinCallbacks"></param>
        /// <param name="p_DebugLog"></param>
        /// <param name="p_Version"></param>
        /// <param name="p_RegistryPersistencePath"></param>
        [SuppressMessage("Microsoft.Usage", "CA2214")]
        [SuppressMessage("Microsoft.Design", "CA1062")]
        public PrecisionTreeContext(Excel.Workbook p_AddinWorkbook, object p_AddinCallbacks, DebugLog p_DebugLog, ProductVersion p_Version, string p_RegistryPersistencePath) :
                        base(p_AddinWorkbook, p_AddinCallbacks, Galvator.DT.Core.Product.PrecisionTree, p_Version, p_DebugLog)
        {
            m_Disposed = false;

            // This assignment runs after the base constructor, so any base code run during
            // construction that reads RegistryPersistencePath sees null.
            this.RegistryPersistencePath = p_RegistryPersistencePath;
        }

        //********************
        //* Protected Functions
        //********************



        protected override PrisalinTelemetry MakeTelemetryObject()
        {
            // The base class gets this product's telemetry subclass.
            return new PrecisionTreeTelemetry(this);
        }

        
        protected override void Dispose(bool disposing)
        {
            // Only the first call reaches base.Dispose. Later calls just set the flag again and
            // repeat SuppressFinalize, which stops the runtime from running a finalizer for this
            // object.
            if (m_Disposed == false)
            {
                base.Dispose(disposing);
            }
            m_Disposed = true;
            GC.SuppressFinalize(this);
        }

        //********************
        //* Public Properties
        //********************

        public string RegistryPersistencePath { get; private set; }

        //********************
        //* Private Members
        //********************

        private bool m_Disposed = false;

    }

}
