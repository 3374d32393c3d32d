using System;
using System.Runtime.InteropServices;

namespace Galvator.RdkPia
{
	/// <summary>
	/// Fill pattern values for graph areas.
	/// </summary>
	[Guid("9A5B23C3-6CA7-11D5-92DE-000102610604")]
	public enum RDKFillPattern
	{
		///<summary>(-1) graph program selects pattern automatically.</summary>
		RDKFillPatternAutomatic = -1,
		///<summary>(0) area totally filled</summary>
		RDKFillPatternFilled,
		///<summary>(1) hollow</summary>
		RDKFillPatternHollow,
		///<summary>(2) horizontal line</summary>
		RDKFillPatternHorizontalLine = 2,
		///<summary>(3) vertical line</summary>
		RDKFillPatternVerticalLine = 3,
		///<summary>(4) diagonal right</summary>
		RDKFillPatternDiagonalRight,
		///<summary>(5) diagonal left</summary>
		RDKFillPatternDiagonalLeft,
		///<summary>(6) grid</summary>
		RDKFillPatternGrid,
		///<summary>(7) cross hatch</summary>
		RDKFillPatternCrossHatch
	};
}
