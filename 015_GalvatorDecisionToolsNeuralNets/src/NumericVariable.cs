using System;
using System.Runtime.CompilerServices;
using System.ComponentModel;
using System.Runtime.InteropServices;
using System.Runtime.Serialization;

namespace Galvator.DecisionTools.NeuralNets
{
	/// <summary>
	/// <p>This class is designed for use in TrainingInput objects.
	/// 
	/// </summary>
	[Serializable]
	[ClassInterface(ClassInterfaceType.None)]
	public sealed class NumericVariable: Variable, INumericVariable
	{
		/// <summary>
		/// <p>True overrides the neural net's setting to True or False; False overrides the neural net's
		/// setting to False (but can be overridden itself by the STANDARDIZEINPUTS=... setting).
		/// </summary>
		private bool _overrideFalseStandardizationSetting;
		private double _standardizationMean;
		private double _standardizationStdDeviation;

		internal double _linearRegressionCoefficient;
		internal NumericVariableStatistics _trainingStatistics;

		//needed for AddIns Wizard only:
		private const int _overrideFalseStandardizationSetting_id = 1001;
		private const int _standardizationMean_id = 1002;
		private const int _standardizationStdDeviation_id = 1003;
		private const int _linearRegressionCoefficient_id = 1004;

		private const int _trainingStatistics_id = 2001;

		
		internal bool InvariantNumericVariable()
		{
			InvariantVariable();
			return true;
		}

		/// <summary>
		/// For internal and testing use only.
		/// </summary>
		/// <param name="namedObject"></param>
		/// <returns></returns>
		public override bool IsEqual(INamedObject namedObject)
		{
			if (namedObject == null)
			{
				return false;
			}

			if (!GetType().Equals(namedObject.GetType()))
			{
				return false;
			}

			NumericVariable numericVariable = (NumericVariable)namedObject;

			if (!IsEqualVariable(numericVariable))
			{
				return false;
			}

			if (_overrideFalseStandardizationSetting != numericVariable._overrideFalseStandardizationSetting)
			{
				return false;
			}
			if (!_standardizationMean.Equals(numericVariable._standardizationMean))
			{
				return false;
			}
			if (!_standardizationStdDeviation.Equals(numericVariable._standardizationStdDeviation))
			{
				return false;
			}

			if (!_linearRegressionCoefficient.Equals(numericVariable._linearRegressionCoefficient))
			{
				return false;
			}

			if (!_trainingStatistics.IsEqual(numericVariable._trainingStatistics))
			{
				return false;
			}

			return true;
		}

		/// <summary>
		/// For use by the marshaler only.
		/// </summary>
		public override void GetObjectData(
			SerializationInfo info,
			StreamingContext sc)
		{
			GetObjectDataVariable(info, sc);

			Utilities.SerializeVersionInfo_PassMinimumDeserializingLibraryVersion_ErrorIfNTDK(info, 
				Utilities.GetMinimumDeserializingLibraryVersion());

			info.AddValue("_overrideFalseStandardizationSetting", _overrideFalseStandardizationSetting);
			info.AddValue("_standardizationMean", _standardizationMean);
			info.AddValue("_standardizationStdDeviation", _standardizationStdDeviation);
			info.AddValue("_linearRegressionCoefficient", _linearRegressionCoefficient);

			info.AddValue("_trainingStatistics", _trainingStatistics, typeof(NumericVariableStatistics));
		}

		internal override MStructure GetMStructure(int mStructureID)
		{
			MStructure theStructure = new MStructure(mStructureID);

			AddToMStructureFromBase(theStructure);

			theStructure.AddMField(_overrideFalseStandardizationSetting_id, Utilities.BytesFromBoolean(_overrideFalseStandardizationSetting));
			theStructure.AddMField(_standardizationMean_id, Utilities.BytesFromDouble(_standardizationMean));
			theStructure.AddMField(_standardizationStdDeviation_id, Utilities.BytesFromDouble(_standardizationStdDeviation));
			theStructure.AddMField(_linearRegressionCoefficient_id, Utilities.BytesFromDouble(_linearRegressionCoefficient));

			theStructure.ChildStructures.AddExisting(
				_trainingStatistics.GetMStructure( _trainingStatistics_id));
			
			return theStructure;
		}

		/// <summary>
		/// Constructs a NumericVariable object.
		/// </summary>
		public NumericVariable(string name)
			: base(name)
		{
			InitializeNumericVariable(null, null);
		}

		/// <summary>
		/// For use by the Deserializer only.  
		/// </summary>
		internal NumericVariable(
			SerializationInfo info,
			StreamingContext sc)
			: base(info, sc)
		{
			Utilities.CheckBackwardForwardSerializationCompatibility_PassMinimumSerializingLibraryVersion(info, GetType().ToString(), 
				Utilities.GetMinimumSerializingLibraryVersion());

			InitializeNumericVariable(info, null);

		}

		/// <summary>
		/// Internal use only.
		/// </summary>
		internal NumericVariable (MStructure theStructure)
			: base (theStructure)
		{
			InitializeNumericVariable(null, theStructure);
		}

		private void InitializeNumericVariable(SerializationInfo info, MStructure theStructure)
		{
			if (info == null && theStructure == null) //Does not need to be private-- can be created from User-level API
			{
				_overrideFalseStandardizationSetting = false;
				_standardizationMean = Double.NaN;
				_standardizationStdDeviation = Double.NaN;

				_trainingStatistics = new NumericVariableStatistics();
				_linearRegressionCoefficient = Double.NaN;
			}
			else if (info != null)
			{
				//Created from the serialized XML (SOAP) format

				//V7 added this
				if (Utilities.NameExists(info, "_overrideFalseStandardizationSetting"))
				{
					_overrideFalseStandardizationSetting = info.GetBoolean("_overrideFalseStandardizationSetting");
				}
				else
				{
					_overrideFalseStandardizationSetting = false;
				}
				//V7 added this
				if (Utilities.NameExists(info, "_standardizationMean"))
				{
					_standardizationMean = info.GetDouble("_standardizationMean");
				}
				else
				{
					_standardizationMean = Double.NaN;
				}
				//V7 added this
				if (Utilities.NameExists(info, "_standardizationStdDeviation"))
				{
					_standardizationStdDeviation = info.GetDouble("_standardizationStdDeviation");
				}
				else
				{
					_standardizationStdDeviation = Double.NaN;
				}

				if (Utilities.NameExists(info, "_linearRegressionCoefficient"))
				{
					_linearRegressionCoefficient = info.GetDouble("_linearRegressionCoefficient");
				}
				else
				{
					_linearRegressionCoefficient = Double.NaN;
				}

				if(Utilities.NameExists(info, "_trainingStatistics"))
				{
					_trainingStatistics = (NumericVariableStatistics)info.GetValue("_trainingStatistics", 
						typeof(NumericVariableStatistics) );
				}
				else
				{
					_trainingStatistics = new NumericVariableStatistics();
				}
			}
			else if (theStructure != null)
			{
				//Created from the binary "M" format (used in relational databases)

				_overrideFalseStandardizationSetting = Utilities.BytesToBoolean(
					theStructure.GetFieldBytes(_overrideFalseStandardizationSetting_id));
				_standardizationMean = Utilities.BytesToDouble(
					theStructure.GetFieldBytes(_standardizationMean_id));
				_standardizationStdDeviation = Utilities.BytesToDouble(
					theStructure.GetFieldBytes(_standardizationStdDeviation_id));

				if (theStructure.FieldExists(_linearRegressionCoefficient_id))
				{
					_linearRegressionCoefficient = Utilities.BytesToDouble(
						theStructure.GetFieldBytes(_linearRegressionCoefficient_id));
				}
				else
				{
					_linearRegressionCoefficient = Double.NaN;
				}

				_trainingStatistics = new NumericVariableStatistics(theStructure.ChildStructures[_trainingStatistics_id]);
			}
		} 

		/// <summary>
		/// This value is used in packaged data structures as a missing data value.
		/// This is equivalent to NumericVariable.GetMissingValue() in the COM interface.
		/// </summary>
		public static Double MissingDataValue
		{
			get
			{
				return Double.NaN;
			}
		}

		/// <summary>
		/// This value is used in packaged data structures as a missing data value.
		/// This is equivalent to NumericVariable.GetMissingValue() in the COM interface.
		/// </summary>
		public static bool IsMissingDataValue(double theValue)
		{
			return Double.IsNaN(theValue);
		}

		/// <summary>
		/// This corresponds to the COM interface data set/get.
		/// </summary>
		public double[] Data
		{
			get
			{
				return (double[]) _data;
			}
			set
			{
				DataSetVariable(value);
			}
		}

		/// <summary>
		/// True overrides the neural net's global standardization setting to True;
		/// False overrides the neural net's global standardization setting to False.
		/// <p>Standardization affects the MLFN algorithm only; because GMDH is relatively
		/// invariant to linear transformations of the inputs, it does not affect GMDH.
		/// This can be set by users in the default setting Auto, overrideTrueStandardModeSetting
		/// = False.  (True, and Auto with False, only apply if the NN global setting
		/// is true.)
		///
		/// 
		/// </summary>
		public bool OverrideFalseStandardizationSetting
		{
			get
			{
				return _overrideFalseStandardizationSetting;
			}
			set
			{
				_overrideFalseStandardizationSetting = (bool)value;
			}
		}

		/// <summary> 
		/// Externally set the standardization mean for this variable.  If it is set to Double.NaN,
		/// then it will be set to the mean of the input variable during training.
		/// 
		/// </summary>
		public double StandardizationMean
		{
			get
			{
				return _standardizationMean;
			}
			set
			{
				_standardizationMean = (double)value;
			}
		}



		/// <summary>
		/// <p>Any MLFN variable created since NTDK 8.0.0 has this, but not those
		/// from 7 and before.
		/// <p>If no variables have this, disable the speededup regression forecast approach in
		/// main forecast.
		/// </summary>
		public double LinearRegressionCoefficient
		{
			get
			{
				return _linearRegressionCoefficient;
			}
		}

		/// <summary>
		/// Externally set the standardization standard deviation, used to compute z-scores,
		/// hence this value must be > 0.0.  If it is set to Double.NaN,
		/// then it will be set to the standard deviation of the input variable during training.
		/// 
		/// </summary>
		public double StandardizationStdDeviation
		{
			get
			{
				return _standardizationStdDeviation;
			}
			set
			{
				if (value <= 0.0)
				{
					throw new Exception ("Standard deviation for standardization must be > 0");
				}
				_standardizationStdDeviation = (double)value;
			}
		}

		/// <summary> 
		/// Reports min, max, mean, and standard deviation, either during or after training.
		/// Note that during training, its is possible that the values are of variable length;
		/// even when the training has completed, the values can be replaced by an updated one if the unstandardized
		/// version of the training variable is used again.
		/// <p>If there are missing data, their value is ignored in computing these statistics.
		/// 
		/// </summary>
		public NumericVariableStatistics TrainingStatistics
		{
			get
			{
				return _trainingStatistics;
			}
		}

		/// <summary>
		/// Checks that none of the values to be processed is infinite.
		/// </summary>
		internal bool CheckNumericData(ref String errorReport, bool[] toProcessFlags)
		{
			for (int i = 0; i < RealLength; i++)
			{
				if (toProcessFlags[i] && Double.IsInfinity((double)_data.GetValue(RealIndexStart + i)))
				{
					errorReport = "There is an invalid value at position " + (i + 1).ToString() +
						" (array index " + i.ToString() + ") in numeric variable \"" + _name + "\"";

					return false;
				}
			}

			return true;
		}

		/// <summary>
		/// Includes data checking.
		/// </summary>
		internal override bool Check(ref String errorReport)
		{
			if (!CheckDataArrayNotNull(ref errorReport))
			{
				return false;
			}

			if (!CheckIndices(ref errorReport))
			{
				return false;
			}

			return true;
		}

		internal override TypeOfVariable GetVariableType()
		{
			return TypeOfVariable.NumericVariable;
		}

		/// <summary>
		/// Copies all member-wise members, with a separate copy of the training statistics.
		/// 
		/// </summary>
		/// <returns></returns>
		public override object Copy()
		{

			NumericVariable variable = (NumericVariable)this.MemberwiseClone();
			variable._trainingStatistics = _trainingStatistics.Copy();

			return variable;
		}

		internal override bool MissingDataValueAt(int i)
		{
			//M_ORDER: missing value MUST be semi-unique to work
			return Double.IsNaN((double)_data.GetValue(i));
		}

		/// <summary>
		/// For use by TrainingInput.PreprocessDataAndSettingsForTraining().  
		/// </summary>
		internal void DetermineStandardizationMeanAndStdDevIfMissing(bool[] toProcessFlags)
		{
			if (Double.IsNaN(_standardizationMean) || Double.IsNaN(_standardizationStdDeviation))
			{
				double mean = 0.0;
				double sumOfSquaredDevs = 0.0;
				double dev = 0.0;
				int count = 0;
				for (int i = 0; i < toProcessFlags.Length; i++) // M_ORDER: has to be in ascending order, with "i" as first subscript
				{
					if (toProcessFlags[i])
					{
						mean += ((double[])_data)[RealIndexStart + i];
						count++;
					}
				}
				mean /= count;

				for (int i = 0; i < toProcessFlags.Length; i++) // M_ORDER: has to be in ascending order, with "i" as first subscript
				{
					if (toProcessFlags[i])
					{
						dev = ((double[])_data)[RealIndexStart + i] - mean;
						sumOfSquaredDevs += dev*dev;
					}
				}
				sumOfSquaredDevs = Math.Sqrt(sumOfSquaredDevs / (count - 1));


				//See comments in MLFN AddNode function of why this is neeede, but it was done there
				if (sumOfSquaredDevs == 0.0)
				{
					if (mean != 0.0)
					{
						//Use coefficient of variation (true standard dev / mean)
						sumOfSquaredDevs = mean;
					}
					else
					{
						sumOfSquaredDevs = 1.0;
					}
				}

				if (Double.IsNaN(_standardizationMean))
				{
					_standardizationMean = mean;
				}
				if (Double.IsNaN(_standardizationStdDeviation))
				{
					_standardizationStdDeviation = sumOfSquaredDevs;
				}
			}
		}

		/// <summary>
		/// For use by TrainingInput.PreprocessDataAndSettingsForTraining().  
		/// </summary>
		internal void DetermineTrainingStatistics(bool[] toProcessFlags)
		{
			//This is not performance-critical because it happens only once at the beginning of
			//training and analogously in the MLFNs and GMDH's.
			try
			{
				double mean = 0.0;
				double min = Double.MaxValue;
				double max = Double.MinValue;
				double sumOfSquaredDevs = 0.0;
				double dev = 0.0;
				double temp;
				int count = 0;

				for (int i = 0; i < toProcessFlags.Length; i++) // M_ORDER: has to be in ascending order, with "i" as first subscript
				{
					if (toProcessFlags[i])
					{
						temp = ((double[])_data)[RealIndexStart + i];
						mean += temp;

						//Use < , > to avoid NaN's for missing data
						if (temp < min)
						{
							min = temp;
						}
						if (temp > max)
						{
							max = temp;
						}

						count++;
					}
				}
				mean /= count;

				for (int i = 0; i < toProcessFlags.Length; i++) // M_ORDER: has to be in ascending order, with "i" as first subscript
				{
					if (toProcessFlags[i])
					{
						dev = ((double[])_data)[RealIndexStart + i] - mean;
						sumOfSquaredDevs += dev*dev;
					}
				}

				sumOfSquaredDevs = Math.Sqrt(sumOfSquaredDevs / count);

				_trainingStatistics._minimum = min;
				_trainingStatistics._maximum = max;

				_trainingStatistics._mean = mean; 
				_trainingStatistics._standardDeviation = sumOfSquaredDevs;
			}
			catch
			{
				_trainingStatistics._minimum = Double.NaN;
				_trainingStatistics._maximum = Double.NaN;

				_trainingStatistics._mean = Double.NaN;
				_trainingStatistics._standardDeviation = Double.NaN;
			}
		
		}

		/// <summary>
		/// OLD COM only ONLY -- NEVER documented
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Never)] 
		public void COM_DataSet(ref double[] data)
		{
			DataSetVariable(data);
		} 

		/// <summary>
		/// OLD COM only ONLY -- NEVER documented
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Never)] 
		public void COM_DataGet(ref double[] data)
		{
			if (data != null)
			{
				throw new Exception("The DataGet() method requires an unallocated array variable.");
			}
			data = (double[])_data;
		}
	} //end of NumericVariable
}
