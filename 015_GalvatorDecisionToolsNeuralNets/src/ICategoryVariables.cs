using System.Runtime.InteropServices;
using System.Collections;

namespace Galvator.DecisionTools.NeuralNets
{
	/// <summary>
	/// Interface for a collection of category variables.
	/// </summary>
	[System.Runtime.InteropServices.GuidAttribute("CBEBCC85-5D3C-481A-9E00-A10BFCEE8DDE")]
	public interface ICategoryVariables
	{
		/// <summary>
		/// DispId -4 makes the collection enumerable with For Each from COM clients.
		/// </summary>
		[DispId(-4)]
		IEnumerator GetEnumerator();

		/// <summary>
		/// Clear includes variables.
		/// </summary>
		void Clear();

		/// <summary>
		/// Is there a variable descriptor with the given name?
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
		/// Remove the variable descriptor with the given name.
		/// </summary>
		void Remove(string name);

		/// <summary>
		/// Add a descriptor for the variable of the given name.
		/// </summary>
		CategoryVariable Add(string name);

		/// <summary>
		/// Use an already valid variable.
		/// </summary>
		CategoryVariable AddExisting(CategoryVariable variable);

		/// <summary>
		/// Function to get a category variable.
		/// This is the same function as the dereferenced colclection function,
		/// but calling from C# should be unambiguous this way.
		/// </summary>
		[DispId(0)]
		CategoryVariable COM_ItemNamed(string name);

		/// <summary>
		/// Function to get a category variable.
		/// This is the same function as the dereferenced colclection function,
		/// but calling from C# should be unambiguous this way.
		/// </summary>
		CategoryVariable COM_ItemAt(int index);

		/// <summary>
		/// Indicate whether the names of the variables in the categories
		/// are the same as the names in the given variables.
		/// </summary>
		bool NamesMatch(CategoryVariables variables);
	}
}
