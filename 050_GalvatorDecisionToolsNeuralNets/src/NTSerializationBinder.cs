using System;
using System.Reflection;
using System.Runtime.Serialization;

namespace Galvator.DecisionTools.NeuralNets
{
  internal class NTSerializationBinder : SerializationBinder
  {
		public override Type BindToType(string assemblyName, string typeName) 
		{
			Assembly currentAssembly = Assembly.GetExecutingAssembly();
			string currentAssemblyVersion = currentAssembly.GetName().Version.ToString();
			string currentAssemblyName = currentAssembly.GetName().Name;

			String currentCulture = "neutral"; // Language and Region - "en-US" or "fr-FR" ...
			String currentPKT = "048511af3aa46d20"; // Public Key Token (Same for all cultures).

			// If neural net being serialized or deserialized is not NTDK, set reference to Current assembly
			if(	assemblyName.StartsWith("Galvator.DecisionTools.NeuralNets") ||
				  assemblyName.StartsWith("Galvator.DecisionTools.NTDK"))
				assemblyName = currentAssemblyName + ", Version=" + currentAssemblyVersion + ", Culture=" + currentCulture + ", PublicKeyToken=" + currentPKT;

			return Type.GetType(typeName  + ", " + assemblyName);
		}
  } 
}
