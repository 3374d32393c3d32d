/*
 * Holds the result of a best net search, which only BestNetFinder fills: the winning net, its
 * training and testing outputs, and whether the search produced no finished net.
 */
using System.Runtime.InteropServices;

namespace Galvator.DecisionTools.NeuralNets 
{
	/// <summary>
	/// Implements the IBestNetSearchOutput interface. Documentation on the object and its members: see interface file and/or docs.
	/// </summary>
	[ClassInterface(ClassInterfaceType.None)]
	public sealed class BestNetSearchOutput : IBestNetSearchOutput
	{
		#region Private/internal fields
		internal NeuralNet _bestNet;
		internal TrainingOutput _bestNetTrainingOutput;
		internal TestingOutput _bestNetTestingOutput;
		/// <summary>
		/// True only when no candidate net finished training, and in that case BestNet is null.
		/// </summary>
		internal bool _searchStoppedTooEarly;
		#endregion

		#region Public interface		
		
		internal BestNetSearchOutput()
		{
			_bestNet = null;
			_bestNetTrainingOutput = null;
			_bestNetTestingOutput = null;
			_searchStoppedTooEarly = false;
		}

		public NeuralNet BestNet 
		{
			get {return _bestNet;}
		}
		
		public TrainingOutput BestNetTrainingOutput 
		{
			get {return _bestNetTrainingOutput;} 
		}

		public TestingOutput BestNetTestingOutput 
		{
			get {return _bestNetTestingOutput;} 
		}
		
		public bool SearchStoppedTooEarly 
		{
			get {return _searchStoppedTooEarly;} 
		}

		#endregion
	}
}
