/*
 * COM contract for a net. Train, test and predict each take their own input object and return
 * their own output, and the net also offers save, dispose and comparison.
 */
using System;
using System.Runtime.InteropServices;
using Galvator.DecisionTools.NeuralNets;

namespace Galvator.DecisionTools.NeuralNets
{
	// COM interface
	[Guid("83798D62-703E-48B8-BA8E-18A7C49D3C74")]
	public interface INeuralNet
	{
		NeuralNetInformation Information { get; }
		TrainingOutput Train(TrainingInput input);
		TestingOutput Test(TestingInput input);
		PredictionOutput Predict(PredictionInput input);
		void Dispose();
		void Save(string fileName);
        bool IsEqual(NeuralNet net);
	}

}
