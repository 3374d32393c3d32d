/*
 * Lets RISKOptimizer pull the samples collected so far for one cell reference function target out
 * of a running simulation as a DataSnapshot, using a library context tied to an organism id.
 */
using System.Linq;
using Galvator.DT.Native;

namespace Galvator.DT.Simulation.Excel
{
	//////////////////////////////////////////////////////////////////////////////////////////////////////
	/// <summary>
	/// This class provides methods used when @RISK is called by RISKOptimizer.
	/// </summary>
	public class RiskOptimizer
	{
		/// <summary>
		/// Carries the organism id into the ExcelSimLibContext that MakeDataSnapshot creates.
		/// </summary>
		internal class SavedOrganismInfo
		{
			internal readonly int OrganismId;
			internal SavedOrganismInfo(int OrganismId)
			{
				this.OrganismId = OrganismId;
			}
		}
		////////////////////////////////////////////////////////////////////////////////////////////////
		/// <summary>
		///     Returns a DataSnapshot from within a RUNNING @RISK for Excel RISK SIMULATION.
		/// </summary>
		public static DataSnapshot MakeDataSnapshot(int OrganismId, string SourceCell)
		{
			DataSnapshot dataSnapshot;
			using (ExcelSimLibContext ExcelSimLibContext = new ExcelSimLibContext(new SavedOrganismInfo(OrganismId)))
			{
				SampleDataType sampleDataType = SampleDataType.CellRefFuncTarget;
				int inputOrOutputIndex;
				// Resolves SourceCell on the run channel to an index; when it cannot be resolved,
				// InvalidCellReferenceFunctionTarget is thrown instead.
				if (DTOOLS_Funcs.IdentifyDataSourceNetH(ExcelSimLibContext, ChannelType.Run, SourceCell, true,
					ref sampleDataType, out inputOrOutputIndex))
				{
					int simNumber = 0;
					// Covers simulation 0, from iteration 0 up to the count of iterations that
					// already hold data.
					SimulationDataSnapshot dataFrame = new SimulationDataSnapshot(ExcelSimLibContext, SampleDataType.CellRefFuncTarget, inputOrOutputIndex, simNumber, 0, RSKLIB_Funcs.GetNumItersWithDataForSimNetH(ExcelSimLibContext, simNumber));
					double[] data = dataFrame.RawData();
					dataSnapshot = new DataSnapshot(ExcelSimLibContext, data, dataFrame.ValuesAreDiscrete ? TriBool.yes : TriBool.no, dataFrame.ValuesAreDates);
				}
				else
					throw new InvalidCellReferenceFunctionTarget(SourceCell);
			}
			return dataSnapshot;
		}

	} // class RiskOptimizer
} // namespace Galvator.DT.Simulation.Excel
