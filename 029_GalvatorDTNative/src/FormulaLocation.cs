/*
 * Holds a start/end pair; Length is End minus Start, e.g. 3 and 10 give 7.
 */
namespace Galvator.DT.Native
{
	public sealed class FormulaLocation
	{
		public int Start;
		public int End;

		public FormulaLocation(int _start, int _end)
		{
			Start = _start;
			End = _end;
		}

		public int Length
		{
			get { return End - Start; }
		}
	}
}
