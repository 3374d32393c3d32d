using System.Runtime.InteropServices;
using Galvator.DT.Native;

namespace Galvator.DT.Simulation.Excel
{
	/// <summary>
	/// How a normal Excel recalculation samples the distributions. Passed to and from the native
	/// side as is, so the field order and types (int, int-sized enum, double) must not change.
	/// </summary>
	[StructLayout(LayoutKind.Sequential)]
	public struct NormalExcelRecalcSettings
	{
		public int UseRandomSamples;
		public SamplingType StaticValuesSamplingType;
		public double Percentile;
	}
}
