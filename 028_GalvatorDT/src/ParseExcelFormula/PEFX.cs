/*
 * Adds an extension method so a library context can parse a formula straight into a
 * ParsedExcelFormula.
 */
namespace Galvator.DT.ParseExcelFormula
{
    // helper class
    public static class PEFX
    {
        public static ParsedExcelFormula ParseExcelFormula(this Native.LibContext libContext, bool formulaIsLocal, string formula)
        {
            return new ParsedExcelFormula(libContext, formulaIsLocal, formula);
        }
    }
}
