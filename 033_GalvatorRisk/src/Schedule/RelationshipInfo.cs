/*
 * Describes one dependency link to another task: its unique ID, link type, lag and lag unit.
 */
using Aspose.Tasks;

namespace Galvator.Risk.Schedule
{
	internal class RelationshipInfo
	{
		internal int UniqueID { get; set; }
		internal TaskLinkType LinkType { get; set; }
		internal int Lag { get; set; }
		/// <summary>
		/// Integer division truncates, so a Lag of 4805 gives 480.
		/// </summary>
		internal int LagMinutes => Lag / 10;
		internal TimeUnitType LagFormat { get; set; }
	}
}
