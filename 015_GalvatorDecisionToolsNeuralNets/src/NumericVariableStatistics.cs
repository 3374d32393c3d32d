using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Runtime.Serialization;


namespace Galvator.DecisionTools.NeuralNets
{
	/// <summary>
	/// Holds basic run statistics corresponding to minimum, maximum, mean and standard deviation.
	/// Information returned after runs or neural net loads.
	/// </summary>
	[Serializable]
	[ClassInterface(ClassInterfaceType.None)]
	public sealed class NumericVariableStatistics : 
		INumericVariableStatistics, ISerializable
	{
		internal double _minimum;
		internal double _maximum;
		internal double _mean;
		internal double _standardDeviation;
		//Needed for AddIns Wizard only:

		private const int _minimum_id = 1;
		private const int _maximum_id = 2;
		private const int _mean_id = 3;
		private const int _standardDeviation_id = 4;

		internal NumericVariableStatistics Copy()
		{
			return (NumericVariableStatistics)this.MemberwiseClone();
		}

		/// <summary>
		/// For internal and testing use only.
		/// </summary>
		/// <param name="statistics"></param>
		/// <returns></returns>
		public bool IsEqual(NumericVariableStatistics statistics)
		{
			if (!_minimum.Equals(statistics._minimum))
			{
				return false;
			}
			if (!_maximum.Equals(statistics._maximum))
			{
				return false;
			}
			if (!_mean.Equals(statistics._mean))
			{
				return false;
			}

			if (!_standardDeviation.Equals(statistics._standardDeviation))
			{
				return false;
			}

			return true;
		}


		/// <summary>
		/// For use by the marshaler only.
		/// </summary>
		public void GetObjectData(
			SerializationInfo info,
			StreamingContext sc)
		{
			//Set minimum DESERIALIZING library version value and check that it is <= the library version value of this minimum version
			Utilities.SerializeVersionInfo_PassMinimumDeserializingLibraryVersion_ErrorIfNTDK(info, 
				Utilities.GetMinimumDeserializingLibraryVersion());

			info.AddValue("_minimum", _minimum);
			info.AddValue("_maximum", _maximum);
			info.AddValue("_mean", _mean);
			info.AddValue("_standardDeviation", _standardDeviation);
		}

	
		internal MStructure GetMStructure(int mStructureID)
		{
			MStructure theStructure = new MStructure(mStructureID);

			theStructure.AddMField(_minimum_id, Utilities.BytesFromDouble(_minimum));
			theStructure.AddMField(_maximum_id, Utilities.BytesFromDouble(_maximum));
			theStructure.AddMField(_mean_id, Utilities.BytesFromDouble(_mean));
			theStructure.AddMField(_standardDeviation_id, Utilities.BytesFromDouble(_standardDeviation));

			return theStructure;
		}

		/// <summary>
		/// Constructs an empty instance.
		/// </summary>
		internal NumericVariableStatistics()
		{
			InitializeNumericVariableStatistics(null, null);
		}

		/// <summary>
		/// For use by the Deserializer only.  
		/// </summary>
		internal NumericVariableStatistics(
			SerializationInfo info,
			StreamingContext sc)
		{
			Utilities.CheckBackwardForwardSerializationCompatibility_PassMinimumSerializingLibraryVersion(info, GetType().ToString(), 
				Utilities.GetMinimumSerializingLibraryVersion());

			InitializeNumericVariableStatistics(info, null);
		}

		/// <summary>
		/// Internal use only.
		/// </summary>
		internal NumericVariableStatistics(MStructure theStructure)
		{
			InitializeNumericVariableStatistics(null, theStructure);
		}

		private void InitializeNumericVariableStatistics(SerializationInfo info, MStructure theStructure)
		{
			if (info == null && theStructure == null) //Does not need to be private-- can be created from User-level API
			{
				_minimum = Double.NaN;
				_maximum = Double.NaN;

				_mean = Double.NaN;
				_standardDeviation = Double.NaN;
			}
			else if (info != null)
			{
				//Created from the serialized XML (SOAP) format

				if (Utilities.NameExists(info, "_minimum"))
				{
					_minimum = (Double)info.GetDouble("_minimum");
				}
				else
				{
					_minimum = Double.NaN;
				}

				if (Utilities.NameExists(info, "_maximum"))
				{
					_maximum = (Double)info.GetDouble("_maximum");
				}
				else
				{
					_maximum = Double.NaN;
				}

				if (Utilities.NameExists(info, "_mean"))
				{
					_mean = (Double)info.GetDouble("_mean");
				}
				else
				{
					_mean = Double.NaN;
				}

				if (Utilities.NameExists(info, "_standardDeviation"))
				{
					_standardDeviation = (Double)info.GetDouble("_standardDeviation");
				}
				else
				{
					_standardDeviation = Double.NaN;
				}
			}
			else if (theStructure != null)
			{
				//Created from the binary "M" format (used in relational databases)

				_minimum = Utilities.BytesToDouble(theStructure.GetFieldBytes(_minimum_id));
				_maximum = Utilities.BytesToDouble(theStructure.GetFieldBytes(_maximum_id));
				_mean = Utilities.BytesToDouble(theStructure.GetFieldBytes(_mean_id));
				_standardDeviation = Utilities.BytesToDouble(theStructure.GetFieldBytes(_standardDeviation_id));
			}
		} 

		/// <summary>
		/// The training minimum for this variable.
		/// </summary>
		public double Minimum
		{
			get
			{
				return _minimum;
			}
		}

		/// <summary>
		/// The training maximum for this variable.
		/// </summary>
		public double Maximum
		{
			get
			{
				return _maximum;
			}
		}

		/// <summary>
		/// The training mean for this variable.
		/// </summary>
		public double Mean
		{
			get
			{
				return _mean;
			}
		}

		/// <summary>
		/// The training standard deviation for this variable.
		/// </summary>
		public double StandardDeviation
		{
			get
			{
				return _standardDeviation;
			}
		}


	} //endclass
}
