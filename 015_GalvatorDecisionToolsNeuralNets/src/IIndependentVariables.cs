/*
 * Groups an input's numeric, category and tag variables; Copy returns a new IndependentVariables,
 * so a set can be duplicated between inputs.
 */
namespace Galvator.DecisionTools.NeuralNets
{
	/// <summary>
	/// Interface to independent variables sets.
	/// </summary>
	[System.Runtime.InteropServices.GuidAttribute("C9D4AD62-A279-4C35-912D-F051D89C05C6")]
	public interface IIndependentVariables
	{
		NumericVariables NumericVariables
		{
			get;
			set;
		}

		CategoryVariables CategoryVariables
		{
			get;
			set;
		}

		TagVariable TagVariable
		{
			get;
			set;
		}

		IndependentVariables Copy();
	}
}
