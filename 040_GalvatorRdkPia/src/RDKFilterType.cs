using System;
using System.Runtime.InteropServices;

namespace Galvator.RdkPia
{
	/// <summary>
	/// Types of filters.
	/// Always use RDK-style names.
	/// </summary>
	[Guid("9A5B23AD-6CA7-11D5-92DE-000102610604")]
	public enum RDKFilterType
	{
		///<summary>No Filter.</summary>
		RDKFilterTypeOff,
		///<summary>Standard Filter.</summary>
		RDKFilterTypeStandard,
		///<summary>Iteration filter.</summary>
		RDKFilterTypeIteration
	}
}
