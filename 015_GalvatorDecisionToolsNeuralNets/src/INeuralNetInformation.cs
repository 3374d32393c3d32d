namespace Galvator.DecisionTools.NeuralNets
{
	/// <summary>
	/// Interface for information about a neural net that is trained.
	/// </summary>
	[System.Runtime.InteropServices.GuidAttribute("FEBDBF96-C128-4D63-B4E9-98131700101B")]
	public interface INeuralNetInformation
	{
		/// <summary>
		/// The type of net that this is.
		/// </summary>
		NetType NetType
		{
			// Set when the net is constructed. The net type has no setter.
			get;
		}

		/// <summary>
		/// The name of this neural net.
		/// The name is an optional field used by a client, as needed,
		/// and is not used by the neural net routines.
		/// </summary>
		string Name
		{
			get;
			set;
		}

		/// <summary>
		/// The description of this neural net.
		/// The description is an optional field used by a client, as needed,
		/// and is not used by the neural net routines.
		/// </summary>
		string Description
		{
			get;
			set;
		}

		/// <summary>
		/// Last GUID for this net.
		/// </summary>
		string GuidOfLastTrainingSession
		{
			// Changes with each training session, so it identifies the last one.
			get;
		}

		/// <summary>
		/// For an MLFN (multi-layer funnel net), gets the number of nodes in layer 1.
		/// The number for layer 2 is calculated to be a function of the number for layer 1.
		/// This property cannot be set unless the type of net is MLFN
		/// and has no meaning unless the type of net is MLFN when set.
		/// </summary>
		int MlfnNumberOfNodesLayer1
		{
			// Meaningful only for MLFN nets. Layer 2 is derived from this value.
			get;
			set;
		}

		/// <summary>
		/// For an MLFN (multi-layer funnel net),
		/// the number of nodes in layer 2 (calculated from the number for layer 1).
		/// This property cannot be set unless the type of net is MLFN
		/// and has no meaning unless the type of net is MLFN when set.
		/// </summary>
		int MlfnNumberOfNodesLayer2
		{
			get;
			set;
		}

		/// <summary>
		/// Gets information necessary for retraining or final training of this net,
		/// as it was when originally trained, i.e. the range for standardization, etc.
		/// </summary>
		TrainingInput GetCopyOfOriginalTrainingInput();

		///<summary>
		///Checks if the passed objject is equal to the instance
		///</summary>
		///<param name="info">the net object</param>
		///<returns>true if equal, false otherwise</returns>
		bool IsEqual(NeuralNetInformation info);

		///<summary>
		///Saves the neural net information to a file.
		///</summary>
		///<param name="fileName">Fully qualified file name</param>
		void Save(string fileName);
	}
}
