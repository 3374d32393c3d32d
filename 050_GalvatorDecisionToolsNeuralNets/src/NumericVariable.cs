/*
 * Holds one numeric input column as a double array in which NaN marks a missing value, plus
 * standardization values, a linear regression coefficient and statistics of the training rows. The
 * standardization mean and standard deviation start as NaN.
 * DetermineStandardizationMeanAndStdDevIfMissing fills in only those still NaN from the rows
 * flagged for processing. DetermineTrainingStatistics writes minimum, maximum, mean and standard
 * deviation into the statistics object. GetObjectData and GetMStructure write the base Variable
 * data first, then this class's fields, and the three constructors read them back the same way.
 */
using System;
using System.Runtime.Serialization;
using System.Runtime.Serialization.Formatters.Binary;
using System.Runtime.InteropServices;
using System.ComponentModel;

namespace Galvator.DecisionTools.NeuralNets
{
	[Serializable]
	[ClassInterface(ClassInterfaceType.None)] 
	public sealed class NumericVariable: Variable, INumericVariable
	{
		private bool _overrideFalseStandardizationSetting;
		private double _standardizationMean;
		private double _standardizationStdDeviation;
		internal double _linearRegressionCoefficient;
		internal NumericVariableStatistics _trainingStatistics;

		internal bool InvariantNumericVariable()
		{
			InvariantVariable();
			return true;
		}

		/// <summary>
		/// Requires the exact same runtime type, then equal base Variable fields, then equal own
		/// fields. double.Equals treats NaN as equal to NaN, so two variables whose values are all
		/// still NaN compare equal.
		/// </summary>
		public override bool IsEqual(INamedObject namedObject)
		{
			if (namedObject == null)
				return false;
			if (!this.GetType().Equals(namedObject.GetType()))
				return false;
			NumericVariable num = (NumericVariable)namedObject;
			if (!IsEqualVariable(num))
				return false;
			if (_overrideFalseStandardizationSetting!=num._overrideFalseStandardizationSetting)
				return false;
			if (!_standardizationMean.Equals(num._standardizationMean))
				return false;
			if (!_standardizationStdDeviation.Equals(num._standardizationStdDeviation))
				return false;
			if (!_linearRegressionCoefficient.Equals(num._linearRegressionCoefficient))
				return false;
			if (!_trainingStatistics.IsEqual(num._trainingStatistics))
				return false;
			return true;

		}

		/// <summary>
		/// Base Variable data goes first, then the version stamp, then the own fields. The
		/// statistics are added with their declared type so the serialization constructor can read
		/// them as NumericVariableStatistics.
		/// </summary>
		public override void GetObjectData(SerializationInfo info, StreamingContext sc)
		{
			GetObjectDataVariable(info, sc);
			Utilities.SerializeVersionInfo_PassMinimumDeserializingLibraryVersion_ErrorIfNTDK(info, Utilities.GetMinimumDeserializingLibraryVersion());
			info.AddValue("_overrideFalseStandardizationSetting", _overrideFalseStandardizationSetting);
			info.AddValue("_standardizationMean", _standardizationMean);
			info.AddValue("_standardizationStdDeviation", _standardizationStdDeviation);
			info.AddValue("_linearRegressionCoefficient", _linearRegressionCoefficient);
			info.AddValue("_trainingStatistics", _trainingStatistics, typeof(NumericVariableStatistics));
		}


		/// <summary>
		/// The own field ids start at 1001 and the statistics child uses 2001. They share one
		/// structure with the fields AddToMStructureFromBase writes.
		/// </summary>
		const int _overrideFalseStandardizationSetting_id = 1001;
		const int _standardizationMean_id = 1002;
		const int _standardizationStdDeviation_id = 1003;
		const int _linearRegressionCoefficient_id = 1004;
		const int _trainingStatistics_id = 2001;

		internal override MStructure GetMStructure(int mStructureID)
		{      
			MStructure theMStructure = new MStructure(mStructureID);
			// The base fields go into the new structure first, then the flag and doubles as bytes,
			// then the statistics as a child.
			AddToMStructureFromBase(theMStructure);
			theMStructure.AddMField(_overrideFalseStandardizationSetting_id, Utilities.BytesFromBoolean(_overrideFalseStandardizationSetting));
			theMStructure.AddMField(_standardizationMean_id, Utilities.BytesFromDouble(_standardizationMean));
			theMStructure.AddMField(_standardizationStdDeviation_id, Utilities.BytesFromDouble(_standardizationStdDeviation));
			theMStructure.AddMField(_linearRegressionCoefficient_id, Utilities.BytesFromDouble(_linearRegressionCoefficient));
			theMStructure.ChildStructures.AddExisting(_trainingStatistics.GetMStructure(_trainingStatistics_id));
			return theMStructure;
		}

		public NumericVariable(string name): base(name)
		{
			InitializeNumericVariable(null, null);
		}

		internal NumericVariable(SerializationInfo info, StreamingContext sc): base(info, sc)
		{
			// The base serialization constructor has already read the Variable part when this
			// version check runs.
			Utilities.CheckBackwardForwardSerializationCompatibility_PassMinimumSerializingLibraryVersion(info, GetType().ToString(), Utilities.GetMinimumSerializingLibraryVersion());
			InitializeNumericVariable(info, null);
		}

		internal NumericVariable(MStructure theStructure): base(theStructure)
		{
			InitializeNumericVariable(null, theStructure);
		}

		/// <summary>
		/// With neither argument, a new variable gets NaN for every computed value and an empty
		/// statistics object. With info, each value falls back to that same default when its name
		/// is missing. From a structure, only the linear regression coefficient may be absent; the
		/// other fields and the statistics child are read without a fallback.
		/// </summary>
		private void  InitializeNumericVariable(SerializationInfo info, MStructure theStructure)
		{
			if (info==null && theStructure == null)
			{
				_overrideFalseStandardizationSetting = false;
				_standardizationMean = double.NaN;
				_standardizationStdDeviation = double.NaN;
				_trainingStatistics = new NumericVariableStatistics();
				_linearRegressionCoefficient = double.NaN;
			}
			else
			{
				if (info!=null)
				{
					if (Utilities.NameExists(info, "_overrideFalseStandardizationSetting"))
					{
						_overrideFalseStandardizationSetting = info.GetBoolean("_overrideFalseStandardizationSetting");
					}
					else
					{
						_overrideFalseStandardizationSetting = false;
					}
					if (Utilities.NameExists(info, "_standardizationMean"))
					{
						_standardizationMean = info.GetDouble("_standardizationMean");
					}
					else
					{
						_standardizationMean = double.NaN;
					}
					if (Utilities.NameExists(info, "_standardizationStdDeviation"))
					{
						_standardizationStdDeviation = info.GetDouble("_standardizationStdDeviation");
					}
					else
					{
						_standardizationStdDeviation = double.NaN;
					}
					if (Utilities.NameExists(info, "_linearRegressionCoefficient"))
					{
						_linearRegressionCoefficient = info.GetDouble("_linearRegressionCoefficient");
					}
					else
					{
						_linearRegressionCoefficient = double.NaN;
					}
					if (Utilities.NameExists(info, "_trainingStatistics"))
					{
						_trainingStatistics = (NumericVariableStatistics)info.GetValue("_trainingStatistics", typeof(NumericVariableStatistics));
					}
					else
					{
						_trainingStatistics = new NumericVariableStatistics();
					}
				}
				else
				{
					_overrideFalseStandardizationSetting = Utilities.BytesToBoolean(theStructure.GetFieldBytes(_overrideFalseStandardizationSetting_id));
					_standardizationMean = Utilities.BytesToDouble(theStructure.GetFieldBytes(_standardizationMean_id));
					_standardizationStdDeviation = Utilities.BytesToDouble(theStructure.GetFieldBytes(_standardizationStdDeviation_id));
					if (theStructure.FieldExists(_linearRegressionCoefficient_id))
					{
						_linearRegressionCoefficient = Utilities.BytesToDouble(theStructure.GetFieldBytes(_linearRegressionCoefficient_id));
					}
					else
					{
						_linearRegressionCoefficient = double.NaN;
					}
					_trainingStatistics = new NumericVariableStatistics(theStructure.ChildStructures[_trainingStatistics_id]);
				}
			}
		}


		// Properties
		public static double MissingDataValue
		{
			get
			{
				return double.NaN;
			}
		}

		public static bool IsMissingDataValue(double theValue)
		{
			// NaN never equals itself, so missing values must be tested with IsNaN rather than
			// compared with MissingDataValue.
			return double.IsNaN(theValue);
		}

		public double[] Data    
		{
			get
			{
				// Returns the variable's own array, not a copy.
				return (double[])_data;
			}
			set
			{
				DataSetVariable(value);
			}
		}

		public bool OverrideFalseStandardizationSetting
		{
			get
			{
				return _overrideFalseStandardizationSetting;
			}
			set
			{
				_overrideFalseStandardizationSetting = value;
			}
		}

		public double StandardizationMean
		{
			get
			{
				return _standardizationMean;
			}
			set
			{
				_standardizationMean = value;
			}
		}

		public double LinearRegressionCoefficient
		{
			get
			{
				return _linearRegressionCoefficient;
			}
		}

		public double StandardizationStdDeviation
		{
			get
			{
				return _standardizationStdDeviation;
			}
			set
			{
				// NaN passes this test because every comparison with NaN is false. Setting NaN
				// therefore lets DetermineStandardizationMeanAndStdDevIfMissing compute the value
				// again.
				if (value <=0)
					throw new Exception("Standard deviation for standardization must be > 0");
				_standardizationStdDeviation = value;
			}
		}

		public NumericVariableStatistics TrainingStatistics
		{
			get
			{
				return _trainingStatistics;
			}
		}


		// Internal stuff
		internal bool CheckNumericData(ref string errorReport, bool [] toProcessFlags)
		{
			double val;
			// Scans RealLength values starting at RealIndexStart and skips rows whose flag is
			// false, so toProcessFlags needs at least RealLength entries. NaN is accepted as
			// missing. An infinite value ends the scan and is reported with a 1-based position and
			// its 0-based index: index 4 is reported as position 5.
			for (int i=0; i<RealLength; i++)
			{
				if (toProcessFlags[i])
				{
					val = (double)_data.GetValue(RealIndexStart+i);
					if (double.IsInfinity(val))
					{
						errorReport = "There is an invalid value at position " + (i+1) + " (array index " 
							+ i + ") in numeric variable \"" + _name + "\"";
						return false;
					}
				}
			}
			return true;
		}

		internal override bool Check(ref string errorReport)
		{
			// Check valid arrays etc.
			if (!CheckDataArrayNotNull(ref errorReport))
				return false;
			// Values are not examined here; infinite values are found by CheckNumericData, which
			// needs the row flags.
			if (!CheckIndices(ref errorReport))
				return false;
			return true;
		}

		internal override TypeOfVariable GetVariableType()
		{
			return TypeOfVariable.NumericVariable;
		}

		public override object Copy()
		{
			// MemberwiseClone copies field by field, so the copy shares the data array with this
			// variable. Only the statistics are copied again, so the two can be updated
			// separately.
			NumericVariable copy = (NumericVariable) this.MemberwiseClone();
			copy._trainingStatistics = _trainingStatistics.Copy();
			return copy;
		}

		internal override bool MissingDataValueAt(int i)
		{
			// i indexes _data directly, with no RealIndexStart offset, unlike the methods below.
			return (double.IsNaN((double)_data.GetValue(i)));
		}

		internal void DetermineStandardizationMeanAndStdDevIfMissing(bool [] toProcessFlags) 
		{
			// Does nothing once both values are set. Otherwise it computes, over the flagged rows
			// at RealIndexStart + i, the mean and the sample standard deviation (dividing by num -
			// 1). For the values 2 and 4 that gives a mean of 3 and a standard deviation of
			// sqrt(2), about 1.414.
			if (double.IsNaN(_standardizationMean) || double.IsNaN(_standardizationStdDeviation)) 
			{
				double [] vals = (double[]) _data;
				double mean = 0;
				double standardDev = 0;
				double diff = 0;
				int num = 0;
				for (int i=0; i< toProcessFlags.Length; i++) 
				{
					if (toProcessFlags[i]) 
					{
						mean += vals[RealIndexStart + i];
						num++;
					}
				}
				mean /= num;
				for (int i=0; i< toProcessFlags.Length; i++) 
				{
					if (toProcessFlags[i]) 
					{
						diff = vals[RealIndexStart + i]-mean;
						standardDev += (diff*diff);
					}
				}
				standardDev = Math.Sqrt(standardDev/(num-1));
				// A column with no spread gets its mean as the standard deviation, or 1 when the
				// mean is also 0, so the computed value is never 0. The values 3, 3, 3 give a mean
				// of 3 and a standard deviation of 3.
				if (standardDev==0) 
				{
					if (mean != 0) 
					{
						standardDev = mean;
					}
					else 
					{
						standardDev = 1;
					}
				}
				// Only a value still NaN is replaced, so a mean or standard deviation set by the
				// caller is kept. The standard deviation is still measured around the computed
				// mean, not around a mean the caller set.
				if (double.IsNaN(_standardizationMean))
					_standardizationMean = mean;
				if (double.IsNaN(_standardizationStdDeviation))
					_standardizationStdDeviation = standardDev;
			}
		}

		internal void DetermineTrainingStatistics(bool [] toProcessFlags)
		{
			try
			{
				// Unlike the method above, this divides by num, giving the population standard
				// deviation: the values 2 and 4 give a mean of 3 and a standard deviation of 1.
				// Min starts at Double.MaxValue and max at Double.MinValue, so the first flagged
				// value replaces both.
				double mean = 0;
				double min = Double.MaxValue;
				double max = Double.MinValue;
				double sumsq = 0;
				double temp = 0, standardDev;
				double value = 0;
				int num = 0;
				for (int i=0; i< toProcessFlags.Length; i++) 
				{
					if (toProcessFlags[i]) 
					{
						value = ((double[])_data)[RealIndexStart+i];
						mean += value; 
						if (value < min) min = value;
						if (value > max) max = value;
						num++;
					}
				}
				mean /= num;
				for (int i=0; i< toProcessFlags.Length; i++) 
				{
					if (toProcessFlags[i]) 
					{
						temp = ((double[])_data)[RealIndexStart+i]-mean;
						sumsq+= temp * temp;
					}
				}
				standardDev = Math.Sqrt(sumsq/num);

				_trainingStatistics._minimum = min;
				_trainingStatistics._maximum = max;
				_trainingStatistics._mean = mean;
				_trainingStatistics._standardDeviation = standardDev;

			}
			catch
			{
				// Any exception during the computation sets all four statistics to NaN, the same
				// values a new statistics object starts with.
				_trainingStatistics._minimum = double.NaN;
				_trainingStatistics._maximum = double.NaN;
				_trainingStatistics._mean = double.NaN;
				_trainingStatistics._standardDeviation = double.NaN;
			}
		}

		#region COM Methods Not For General Use
		/// <summary>
		/// Forwards to DataSetVariable, just as the Data setter does.
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Never)]
		public void COM_DataSet(ref double [] data)
		{
			DataSetVariable(data);
		}

		[EditorBrowsable(EditorBrowsableState.Never)]
		public void COM_DataGet(ref double [] data)
		{
			// The caller must pass a null array. It then receives a reference to the variable's
			// own array, not a copy.
			if (data != null)
				throw new Exception("The DataGet() method requires an unallocated array variable.");
			data = (double []) _data;
		}
		#endregion
	}
}
