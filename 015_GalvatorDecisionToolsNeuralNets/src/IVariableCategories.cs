using System.Runtime.InteropServices;
using System.Collections;

namespace Galvator.DecisionTools.NeuralNets
{
	/// <summary>
	/// Interface to a collection of VariableCategory objects.
	/// </summary>
	[System.Runtime.InteropServices.GuidAttribute("8FECE1F7-3E1F-42A4-9441-016D9AEE6C56")]
	public interface IVariableCategories
	{
		/// <summary>
		/// DispId -4 makes the collection enumerable with For Each from COM clients.
		/// </summary>
		[DispId(-4)]
		IEnumerator GetEnumerator();

		/// <summary>
		/// Clear all items.
		/// </summary>
		void Clear();

		/// <summary>
		/// Is there a descriptor with the given name?
		/// </summary>
		bool Contains(string name);

		/// <summary>
		/// Number of categories in the collection.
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
		VariableCategory Add(string name);

		/// <summary>
		/// Add an already existing variable.
		/// </summary>
		VariableCategory AddExisting(VariableCategory variable);

		/// <summary>
		/// Function to get a variable category item.
		/// This is the same function as the dereferenced colclection function,
		/// but calling from C# should be unambiguous this way.
		/// </summary>
		[DispId(0)]
		VariableCategory COM_ItemNamed(string name);

		/// <summary>
		/// Function to get a variable category item.
		/// This is the same function as the dereferenced colclection function,
		/// but calling from C# should be unambiguous this way.
		/// </summary>
		VariableCategory COM_ItemAt(int index);

		/// <summary>
		/// Indicate whether the names of the variables in the categories
		/// are the same as the names in the given categories.
		/// </summary>
		/// <param name="categories">The categories to check.</param>
		bool NamesMatch(VariableCategories categories);
	}
}
