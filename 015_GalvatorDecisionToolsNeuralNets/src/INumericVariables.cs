using System.Runtime.InteropServices;
using System.Collections;

namespace Galvator.DecisionTools.NeuralNets
{
	/// <summary>
	/// Interface to a collection of numeric variables.
	/// </summary>
	[System.Runtime.InteropServices.GuidAttribute("7DA933AF-0D5D-4B1E-BA26-B7489ABD0F94")]
	public interface INumericVariables
	{
		/// <summary>
		/// DispId -4 makes the collection enumerable with For Each from COM clients.
		/// </summary>
		[DispId(-4)]
		IEnumerator GetEnumerator();

		/// <summary>
		/// Clear includes other array items.
		/// </summary>
		void Clear();

		/// <summary>
		/// Is there a descriptor with the given name?
		/// </summary>
		bool Contains(string name);

		/// <summary>
		/// Number of variables in the collection.
		/// </summary>
		int Count
		{
			get;
		}

		/// <summary>
		/// Remove the descriptor with the given name.
		/// </summary>
		void Remove(string name);

		/// <summary>
		/// Add a descriptor for the variable of the given name.
		/// </summary>
		NumericVariable Add(string name);

		/// <summary>
		/// Add an already existing variable.
		/// </summary>
		NumericVariable AddExisting(NumericVariable variable);

		/// <summary>
		/// Function to get a numeric variable.
		/// This is the same function as the dereferenced colclection function,
		/// but calling from C# should be unambiguous this way.
		/// </summary>
		[DispId(0)]
		NumericVariable COM_ItemNamed(string name);

		/// <summary>
		/// Function to get a numeric variable.
		/// This is the same function as the dereferenced colclection function,
		/// but calling from C# should be unambiguous this way.
		/// </summary>
		NumericVariable COM_ItemAt(int index);

		/// <summary>
		/// Indicate whether the names of the variables in the categories
		/// are the same as the names in the given variables.
		/// </summary>
		bool NamesMatch(NumericVariables variables);
	}
}
