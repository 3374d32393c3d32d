/*
 * Lists the constraint kinds that EDKScheduleConstraints takes when it adds a time-block
 * constraint or a relational constraint.
 */
using System;
using System.Runtime.InteropServices;

namespace Galvator.EdkPia
{
	[Guid("869AB3B0-283E-47F0-B418-4A8E641BFF5D")]
	public enum EDKScheduleConstraintType
	{
		/// <summary>
		/// Numbering starts at 1, so 0 names no member of this enum.
		/// </summary>
		EDKScheduleFirstAtSameTimeAsSecond = 1,
		EDKScheduleFirstNotAtSameTimeAsSecond = 2,
		EDKScheduleFirstBeforeSecond = 3,
		EDKScheduleAtTime = 4,
		EDKScheduleFirstAtSameTimeOrBeforeSecond = 5,
		EDKScheduleFirstAtSameTimeOrAfterSecond = 6,
		EDKScheduleNotAtTime = 7,
		EDKScheduleFirstAfterSecond = 8,
	}

}
