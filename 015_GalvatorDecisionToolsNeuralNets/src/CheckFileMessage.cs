namespace Galvator.DecisionTools.NeuralNets
{
	/// <summary>
	/// Return codes from check routines.
	/// </summary>
	/// <seealso cref="NeuralNetInformation.CheckFile"/>
	/// <seealso cref="NeuralNet.CheckFile"/>
	public enum CheckFileMessage : int
	{
		/// <summary>
		/// File was checked and all is ok
		/// </summary>
		FileOK = 0,
		/// <summary>
		/// Could not find a file of given name
		/// </summary>
		FileDoesNotExist = 1,
		/// <summary>
		/// Permissons issue, file can't be read.
		/// </summary>
		FileNotAccessible = 2,
		/// <summary>
		/// The given file is not recognized to be a valid file.
		/// </summary>
		FileInWrongFormat = 3,
		/// <summary>
		/// The version of the file is not recognized.
		/// It may have been written in a later version of <i>DecisionTools Neural Nets</i>.
		/// </summary>
		FileVersionProblem = 4,
		/// <summary>
		/// There was some other problem reading the file.
		/// </summary>
		OtherProblemReadingFile = 5,
		/// <summary>
		/// The file is in the original format and is not supported.
		/// </summary>
		OriginalFormat = 6
	}
}
