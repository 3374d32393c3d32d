using System;
using System.Reflection;
using System.Runtime.Serialization;

namespace Galvator.DecisionTools.NeuralNets
{
  /// <summary>
  /// Only the library's own types and the framework types its saved objects hold are admitted;
  /// any other type a file names is refused.
  /// </summary>
  internal class NTSerializationBinder : SerializationBinder
  {
		// Version stamps, the hashtables and lists of the named-object lists, and the hashtables'
		// culture-aware key comparer with what it holds.
		private static readonly Type[] frameworkTypesInFiles = new Type[] {
			typeof(Version), typeof(System.Collections.Hashtable), typeof(System.Collections.ArrayList),
			StringComparer.Create(System.Globalization.CultureInfo.InvariantCulture, true).GetType(),
			typeof(System.Globalization.CompareInfo), typeof(System.Globalization.CompareOptions),
			typeof(System.Globalization.SortVersion), typeof(Guid) };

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

			Type type = Type.GetType(typeName  + ", " + assemblyName);
			if (type == null || !(type.Assembly == currentAssembly || Array.IndexOf(frameworkTypesInFiles, type) >= 0))
				throw new SerializationException("Type not allowed in a neural net file: " + typeName + ", " + assemblyName);
			return type;
		}
  } 
}
