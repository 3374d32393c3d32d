/*
 * COM view of a name-keyed collection of category variables.
 */
using System;
using System.Collections;
using System.Runtime.InteropServices;
using Galvator.DecisionTools.NeuralNets;

namespace Galvator.DecisionTools.NeuralNets
{
	// COM interface
	[Guid("61C06DDE-B1FB-4218-A2DD-EF82496E2115")]
	public interface ICategoryVariables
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
		CategoryVariable Add(string name);
		CategoryVariable AddExisting(CategoryVariable variable); // for preexisting variable objects
		/// <summary>
		/// DispId 0 makes named lookup the default member for late-bound clients.
		/// </summary>
		[DispId(0)]
		CategoryVariable COM_ItemNamed(string name);
		CategoryVariable COM_ItemAt(int index);
        bool NamesMatch(CategoryVariables variables);
	}

}
