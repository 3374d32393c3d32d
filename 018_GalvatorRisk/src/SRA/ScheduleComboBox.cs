/*
 * Declares a callback signature taking an Excel interop Range and returning nothing.
 */
using System;
using Microsoft.Office.Interop.Excel;

namespace Galvator.Risk.SRA
{
    public delegate void UpdateColorCellsRange(Range p_Range);
}
