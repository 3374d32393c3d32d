/*
 * COM view of a name-keyed collection of variable categories, which VariableCategories implements.
 */
using System;
using System.Collections;
using System.Runtime.InteropServices;
using Galvator.DecisionTools.NeuralNets;


namespace Galvator.DecisionTools.NeuralNets
{
	// COM interface
	[Guid("8BD0F8D7-D029-4420-84E9-D2B19ECB60E7")]
	public interface IVariableCategories
	{
		/// <summary>
		/// DispId -4 lets scripting clients enumerate the collection with For Each.
		/// </summary>
		[DispId(-4)]  // required by VBScript
		IEnumerator GetEnumerator();
		void Clear();
		bool Contains(string name);
		int Count {get;}
		void Remove(string name);
		VariableCategory Add(string name);
		VariableCategory AddExisting(VariableCategory variable); // for preexisting variable objects
		/// <summary>
		/// DispId 0 makes named lookup the default member.
		/// </summary>
		[DispId(0)]
		VariableCategory COM_ItemNamed(string name);
		VariableCategory COM_ItemAt(int index);
        bool NamesMatch(VariableCategories categories );
	}

}
