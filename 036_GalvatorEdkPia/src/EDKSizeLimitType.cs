/*
 * Names the kinds of size limit, numbered from 0 to 3.
 */
using System;
using System.Runtime.InteropServices;

namespace Galvator.EdkPia
{
	[Guid("F2840D76-48F8-4555-B756-ACD46A12B23F")]
	public enum EDKSizeLimitType
	{
		EDKMaxElementsInAllSubproblems = 0,
		EDKMaxElementsInSubproblem = 1,
		EDKMaxPopulationSize = 2,
		EDKMaxSubproblems = 3,
	}

}
