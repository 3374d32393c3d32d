/*
 * COM view of a name-keyed collection of numeric variables, with the same shape as the category
 * variable collection.
 */
using System;
using System.Collections;
using System.Runtime.InteropServices;
using Galvator.DecisionTools.NeuralNets;

namespace Galvator.DecisionTools.NeuralNets
{
	// COM interface
	[Guid("646A8F01-EE7A-41E7-8F2A-3EF89B0E1060")]
	public interface INumericVariables
	{
		/// <summary>
		/// DispId -4 is the new-enum slot, which lets scripting clients use For Each on the
		/// collection.
		/// </summary>
		[DispId(-4)]  // required by VBScript
		IEnumerator GetEnumerator();
		void Clear();
		bool Contains(string name);
		int Count {get;}
		void Remove(string name);
		NumericVariable Add(string name);
		NumericVariable AddExisting(NumericVariable variable); // for preexisting variable objects
		/// <summary>
		/// DispId 0 makes named lookup the default member for late-bound clients.
		/// </summary>
		[DispId(0)]
		NumericVariable COM_ItemNamed(string name);
		NumericVariable COM_ItemAt(int index);
        bool NamesMatch(NumericVariables variables);
	}

}
