/*
 * Holds the minimum, maximum, mean and standard deviation of a numeric variable's training rows.
 * All four start as NaN. NumericVariable.DetermineTrainingStatistics writes them directly through
 * the internal fields, while the public properties only read them. The object is saved by name
 * through GetObjectData and the serialization constructor, or by id through GetMStructure and the
 * structure constructor.
 */
using System;
using System.Runtime.Serialization;
using System.Runtime.Serialization.Formatters.Binary;
using System.Runtime.InteropServices;

namespace Galvator.DecisionTools.NeuralNets
{
	[Serializable]
	[ClassInterface(ClassInterfaceType.None)] 
	public sealed class NumericVariableStatistics : INumericVariableStatistics, ISerializable
	{
		internal double _minimum;
		internal double _maximum;
		internal double _mean;
		internal double _standardDeviation;

		/// <summary>
		/// Every field is a double, so the shallow MemberwiseClone already gives a fully
		/// independent copy.
		/// </summary>
		internal NumericVariableStatistics Copy()
		{
			return (NumericVariableStatistics)this.MemberwiseClone();
		}

		/// <summary>
		/// double.Equals treats NaN as equal to NaN, so two statistics objects never computed
		/// compare equal.
		/// </summary>
		public bool IsEqual(NumericVariableStatistics statistics)
		{
			if (!_minimum.Equals(statistics._minimum))
				return false;
			if (!_maximum.Equals(statistics._maximum))
				return false;
			if (!_mean.Equals(statistics._mean))
				return false;
			if (!_standardDeviation.Equals(statistics._standardDeviation))
				return false;
			return true;
		}

		public void GetObjectData(SerializationInfo info, StreamingContext sc)
		{
			// The version stamp goes first, then the four values under the names the serialization
			// constructor looks up.
			Utilities.SerializeVersionInfo_PassMinimumDeserializingLibraryVersion_ErrorIfNTDK(info, Utilities.GetMinimumDeserializingLibraryVersion());
			info.AddValue("_minimum", _minimum);
			info.AddValue("_maximum", _maximum);
			info.AddValue("_mean", _mean);
			info.AddValue("_standardDeviation", _standardDeviation);
		}

		/// <summary>
		/// Ids 1 to 4 must stay in step with the reads in InitializeNumericVariableStatistics.
		/// </summary>
		const int _minimum_id = 1;
		const int _maximum_id = 2;
		const int _mean_id = 3;
		const int _standardDeviation_id = 4;

		internal MStructure GetMStructure(int mStructureID)
		{      
			MStructure theMStructure = new MStructure(mStructureID);
			theMStructure.AddMField(_minimum_id, Utilities.BytesFromDouble(_minimum));
			theMStructure.AddMField(_maximum_id, Utilities.BytesFromDouble(_maximum));
			theMStructure.AddMField(_mean_id, Utilities.BytesFromDouble(_mean));
			theMStructure.AddMField(_standardDeviation_id, Utilities.BytesFromDouble(_standardDeviation));
			return theMStructure;
		}

		internal NumericVariableStatistics()
		{
			InitializeNumericVariableStatistics(null, null);
		}

		internal NumericVariableStatistics(SerializationInfo info, StreamingContext sc)
		{
			Utilities.CheckBackwardForwardSerializationCompatibility_PassMinimumSerializingLibraryVersion(info, GetType().ToString(), Utilities.GetMinimumSerializingLibraryVersion());
			InitializeNumericVariableStatistics(info, null);
		}

		internal NumericVariableStatistics(MStructure theStructure)
		{
			InitializeNumericVariableStatistics(null, theStructure);
		}

		/// <summary>
		/// With no argument all four values become NaN. From info, each missing name falls back to
		/// NaN. From a structure, all four ids are read with no fallback.
		/// </summary>
		private void  InitializeNumericVariableStatistics(SerializationInfo info, MStructure theStructure)
		{
			if (info==null && theStructure == null)
			{
				_minimum = double.NaN;
				_maximum = double.NaN;
				_mean = double.NaN;
				_standardDeviation = double.NaN;
			}
			else
			{
				if (info!=null)
				{
					if (Utilities.NameExists(info, "_minimum"))
					{
						_minimum = info.GetDouble("_minimum");
					}
					else
					{
						_minimum = double.NaN;
					}
					if (Utilities.NameExists(info, "_maximum"))
					{
						_maximum = info.GetDouble("_maximum");
					}
					else
					{
						_maximum = double.NaN;
					}
					if (Utilities.NameExists(info, "_mean"))
					{
						_mean = info.GetDouble("_mean");
					}
					else
					{
						_mean = double.NaN;
					}
					if (Utilities.NameExists(info, "_standardDeviation"))
					{
						_standardDeviation = info.GetDouble("_standardDeviation");
					}
					else
					{
						_standardDeviation = double.NaN;
					}
				}
				else
				{
					_minimum = Utilities.BytesToDouble(theStructure.GetFieldBytes(_minimum_id));
					_maximum = Utilities.BytesToDouble(theStructure.GetFieldBytes(_maximum_id));
					_mean = Utilities.BytesToDouble(theStructure.GetFieldBytes(_mean_id));
					_standardDeviation = Utilities.BytesToDouble(theStructure.GetFieldBytes(_standardDeviation_id));
				}
			}
		}

		// Public interface
		public double Minimum
		{
			get
			{
				return _minimum;
			}
		}

		public double Maximum
		{
			get
			{
				return _maximum;
			}
		}

		public double Mean
		{
			get
			{
				return _mean;
			}
		}

		public double StandardDeviation    
		{
			get
			{
				return _standardDeviation;
			}
		}
	}
}
