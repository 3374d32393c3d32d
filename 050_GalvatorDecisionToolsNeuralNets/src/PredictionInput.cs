using System;
using System.Runtime.InteropServices;
using System.Runtime.Serialization;
using System.Runtime.CompilerServices;
using Galvator.DecisionTools.NeuralEngine;

namespace Galvator.DecisionTools.NeuralNets
{
	/// <summary>
	/// Input controlling prediction neural net procedures. 
	/// </summary>
	/// <remarks>This class allows users to specify input for neural net prediction procedures.
	/// Input list of new independent variables (specify data with users's independent variables,
	/// a name for each independent variable, (names must be the same as the names
	/// of the independent variables in the training input).</remarks>
	[ClassInterface(ClassInterfaceType.None)]
	[Serializable]
	public sealed class PredictionInput : ProcedureInput, IPredictionInput
	{
		/// <summary>Returns a deep copy of PredictionInput object.</summary>
		public override ProcedureInput Copy()
		{
			return BaseCopy();
		}

		/// <summary>Returns true if current object has identical values as input object (same
		/// values for each public member variable); otherwise return false.</summary>
		public bool IsEqual(PredictionInput input)
		{
			if( !IsEqualProcedureInput(input) ) 
				return false;
			return true;
		}

		#region ISerializable code
		/// <summary>Serialize object.</summary>
		public override void GetObjectData(SerializationInfo info, StreamingContext sc)
		{
			GetObjectDataProcedureInput(info, sc);

			Utilities.SerializeVersionInfo_PassMinimumDeserializingLibraryVersion_ErrorIfNTDK(
				info, Utilities.GetMinimumDeserializingLibraryVersion() );
		}
		#endregion

		#region class functions

		/// <summary>Initializes new instance of PredictionInput class.</summary>
		public PredictionInput()
		{
		}

		/// <summary>Initializes new instance of PredictionInput class.</summary>
		internal PredictionInput(SerializationInfo info, StreamingContext sc) : base(info,sc)
		{
			Utilities.CheckBackwardForwardSerializationCompatibility_PassMinimumSerializingLibraryVersion(
				info, this.GetType().ToString(), Utilities.GetMinimumSerializingLibraryVersion() );
		}

		/// <summary>Check that neural net input is valid with respect to some neural net; check
		/// that input is compatible with data read in during training</summary>
		/// <remarks>Return CheckingOutput object that contains all relevant information</remarks>
		[MethodImpl(MethodImplOptions.Synchronized)]
		public override CheckingOutput Check( NeuralNet netForCompatibilityTest )
		{
			CheckingOutput co = new CheckingOutput();

			// Standard checks.
			CheckBase( netForCompatibilityTest, ref co );
			// Compatibility with the trained net is tested only after the basic checks pass,
			// because it needs the to-process flags they produce.
			if( co.Checks )
			{
				// Check compatible with neural net that will be doing prediction.
				if( !CheckCompatibilityWithNeuralNetForTestingOrPrediction(netForCompatibilityTest,ref co._errorReport) )
					co._checks = false;
				else
					co._checks = true;
			}			

			// Cleanup runs whether or not the checks passed, so the flag arrays do not outlive
			// Check unless keeping them was requested.
			CheckBaseCleanup();
			return co;
		}

		internal override ProcedureType ProcedureTypeGet()
		{
			return ProcedureType.Prediction;
		}
		#endregion
	}
}
