/*
 * Describes one simulated result for a results database by wrapping a dynamically typed native
 * result object, its parent DBModel and a DBDataType. All three are set in the protected
 * constructor. Most properties forward to members of the native object, which are looked up at run
 * time through dynamic. Several properties branch on whether that object is a SimulatedInput,
 * SimulatedOutput or SimulatedStatFunction. Workbook, worksheet and Excel application details come
 * from the parent model's workbook.
 */
using System;
using System.Linq;

using Galvator.Risk.Main;
using Galvator.DT.XLUtil;

namespace Galvator.Risk.ResultsDB
{
    public abstract class DBVariable
    {
        #region Public Properties

        /// <summary>
        /// The cell range
        /// </summary>
        public string CategoryRange
        {
            get
            {
                // The type test picks the heading source, both with user-defined headings: inputs
                // give a category name and outputs give a range name. Any other result type yields
                // null.
                if (this.m_NativeResults is SimulatedInput)
                {
                    SimulatedInput input = (SimulatedInput)this.m_NativeResults;

                    return input.get_InputCategoryName(HeadingType.UserDefined);
                }
                else if (this.m_NativeResults is SimulatedOutput)
                {
                    SimulatedOutput output = (SimulatedOutput)this.m_NativeResults;

                    return output.get_OutputRangeName(HeadingType.UserDefined);
                }
                else
                {
                    return null;
                }
            }
        }

        /// <summary>
        /// The cell address
        /// </summary>
        public string Cell
        {
            get
            {
                // The address is qualified only to cell level here, whereas Worksheet asks for a
                // workbook-qualified address so that it can be parsed back into a range.
                return this.m_NativeResults.get_ExcelCellAddressDisplayText(ExcelCellAddressQualification.Cell);
            }
        }

        public DBDataType DataType
        {
            get { return this.m_DataType; }
        }

        /// <summary>
        /// Index number of the variable
        /// </summary>
        public int Index
        {
            get
            {
                return m_NativeResults.ItemIndex;
            }
        }

        /// <summary>
        /// The cell has a date format.
        /// </summary>
        public bool IsDate
        {
            get
            {
                return m_NativeResults.FormatAsDate;
            }
        }

        public string LocalFunction
        {
            get
            {
                if (this.m_NativeResults is SimulatedOutput)
                {
                    return ((SimulatedOutput)this.m_NativeResults).FormulaLocal;
                }
                else if (this.m_NativeResults is SimulatedInput)
                {
                    SimulatedInput input = (SimulatedInput)this.m_NativeResults;

                    // Time-series inputs return their plain formula. Other inputs first try the
                    // formula the native input builds for this input's simulation index.
                    if (input.IsTimeSeriesInput == true)
                    {
                        return input.FormulaLocal;
                    }
                    else
                    {
                        try
                        {
                            // A null NativeInput or a null formula falls back to FormulaLocal,
                            // which may itself be null on this path. Only the exception path below
                            // turns a missing formula into an empty string.
                            return input.NativeInput?.PdfFormulaLocal(input.SimulationIndex) ?? input.FormulaLocal;
                        }
                        catch
                        {
                            try
                            {
                                // Reached when the native formula call throws. A second failure,
                                // or a null formula, ends in an empty string, so this path never
                                // throws to the caller.
                                return input.FormulaLocal ?? string.Empty;
                            }
                            catch
                            {
                                return string.Empty;
                            }
                        }
                    }
                }
                else
                {
                    // Any other result type must expose LocalFunction itself; because the call is
                    // dynamic, a missing member fails only at run time.
                    return this.m_NativeResults.LocalFunction;
                }
            }
        }

        public string Name
        {
            get
            {
                // Stat-function results are named after their target rather than by their own
                // name; the same true argument goes to both accessors.
                if (this.m_NativeResults is SimulatedStatFunction)
                {
                    return m_NativeResults.get_TargetName(true);
                }
                    else
                {
                    return m_NativeResults.get_Name(true);
                }
            }
        }

        /// <summary>
        /// The units
        /// </summary>
        public string Units
        {
            get
            {
                return this.m_NativeResults.UnitsLabel;
            }
        }
        /// <summary>
        /// The simulation trial that the value came from.
        /// </summary>
        public int SimIndex
        {
            get
            {
                return this.m_NativeResults.SimulationIndex;
            }
        }

        /// <summary>
        /// Gets the workbook name from the model
        /// </summary>
        public string Workbook
        {
            get
            {
                return m_Parent.Workbook.Name;
            }
        }

        /// <summary>
        /// Gets the name of the worksheet that holds the cell
        /// </summary>
        public string Worksheet
        {
            get
            {
                // The workbook-qualified address is parsed into a range within the parent's Excel
                // application, and that range's worksheet is found. A null worksheet gives an
                // empty string rather than null.
                dynamic l_Worksheet = XLRange.ParentWorksheet(XLRange.FromFullyQualifiedString(this.m_NativeResults.get_ExcelCellAddressDisplayText(ExcelCellAddressQualification.Workbook), XLApplication));
                if (l_Worksheet != null)
                {
                    return l_Worksheet.Name;
                }
                else
                {
                    return string.Empty;
                }
            }
        }
        #endregion

        #region Private Properties

        /// <summary>
        /// Supplies the Excel application from the parent workbook, which Worksheet needs to
        /// resolve address strings.
        /// </summary>
        private Microsoft.Office.Interop.Excel.Application XLApplication
        {
            get
            {
                return this.m_Parent.Workbook.Application;
            }
        }

        #endregion

        #region Constructors

        /// <summary>
        /// Only derived types can construct this class. Nothing is checked for null, so a null
        /// parent or result object fails later, at the first property that uses it.
        /// </summary>
        protected DBVariable(DBDataType p_DataType, DBModel p_Parent, object nativeResults)
        {
            this.m_DataType = p_DataType;
            this.m_Parent = p_Parent;
            this.m_NativeResults = nativeResults;
        }

        #endregion

        #region Protected Members

        /// <summary>
        /// The DataType value as an enum
        /// </summary>
        internal DBDataType m_DataType;

        /// <summary>
        /// Parent DBModel reference
        /// </summary>
        internal DBModel m_Parent;

        /// <summary>
        /// The simulated result that this variable references
        /// </summary>
        internal dynamic m_NativeResults;

        #endregion
    }
}
