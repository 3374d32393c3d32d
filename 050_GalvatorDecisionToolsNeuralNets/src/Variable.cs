/*
 * Base class for a named data column: a name, an optional inclusive index window and a
 * one-dimensional data array. When both indices are negative, as after construction (-1, -1), the
 * whole array is used; otherwise only the range from start to stop. Subclasses call its helpers to
 * serialize under the keys _name, _dataIndexStart, _dataIndexStop and _data, to add the name and
 * window as MStructure fields 1 to 3, to compare base state and to check the array and window. The
 * MStructure form carries no data, so a variable read from one has a null array.
 */
using System;
using System.Runtime.InteropServices;
using System.Runtime.Serialization;

namespace Galvator.DecisionTools.NeuralNets
{
[Serializable]
[ComVisible(false)]
public abstract class Variable : INamedObject, ISerializable
   {
   private const int _name_id                               =     1;
   private const int _dataIndexStart_id                     =     2;
   private const int _dataIndexStop_id                      =     3;

   internal string _name;
   internal int _dataIndexStart;
   internal int _dataIndexStop;
   internal Array _data;
   
   // -- abstract methods ------------------------------------------------------
   public abstract void GetObjectData(
      SerializationInfo info, StreamingContext sc);
   public abstract bool IsEqual(INamedObject namedObject); 
   
   // -- interface
   // returns an MStructure representing this object
   internal abstract MStructure GetMStructure(int mStructureID);
   internal abstract bool Check(ref string errorReport);
   public abstract object Copy();
   internal abstract bool MissingDataValueAt(int i);
   internal abstract TypeOfVariable GetVariableType();
   
   // -- base methods and properties -------------------------------------------
   internal bool InvariantVariable()
      {
      return true;
      }
   internal bool IsEqualVariable(Variable theVariable)
      {
      // matrix addition, etc may result in variables that have the same name 
      // but of different size -> hence compare also size of variables
      if(String.Compare(this._name,theVariable._name)!=0) {return false;}
      if(this._dataIndexStart!=theVariable._dataIndexStart) {return false;}
      if(this._dataIndexStop!=theVariable._dataIndexStop) {return false;}
      // A null array on only one side makes them unequal; two null arrays go straight to true.
      if((this._data==null)!=(theVariable._data==null)) {return false;}
      if(this._data!=null)
         {
         Array thisData=this._data;
         Array targetData=theVariable._data;
         // Equal lengths are not enough: a different lower bound, e.g. 1..10 against 0..9, also
         // counts as unequal.
         if(thisData.GetLowerBound(0)!=targetData.GetLowerBound(0)) {return false;}
         if(thisData.GetUpperBound(0)!=targetData.GetUpperBound(0)) {return false;}

         // now compare the data
         for(int i=thisData.GetLowerBound(0); i<=thisData.GetUpperBound(0); i++)
            {
            // Elements are compared with Equals on each object returned by GetValue, so numbers
            // and strings compare by value, not by reference.
            if(!(thisData.GetValue(i).Equals(targetData.GetValue(i))))
               {return false;}
            }
         }
      return true;
      }
   internal void GetObjectDataVariable(
      SerializationInfo info, StreamingContext sc)
      {
      info.AddValue("_name",this._name);
      info.AddValue("_dataIndexStart",this._dataIndexStart);
      info.AddValue("_dataIndexStop",this._dataIndexStop);
      info.AddValue("_data",this._data);
      return;
      }
   internal void AddToMStructureFromBase(MStructure theStructure)
      {
      // Only the name and the index window are written; the data array is left out of the
      // MStructure.
      theStructure.AddMField(_name_id,Utilities.BytesFromString(this._name));
      theStructure.AddMField(_dataIndexStart_id,
         Utilities.BytesFromInt32(this._dataIndexStart));
      theStructure.AddMField(_dataIndexStop_id,
         Utilities.BytesFromInt32(this._dataIndexStop));
      return;
      }
   // -- constructors, deserializing constructors, initializers and properties
   internal Variable()
      {
      // Same default name that deserialization falls back to when the _name key is absent.
      this._name="variable";
      this.InitializeVariable(null,null);
      }
   public Variable(string name)
      {
      // check name
      if(Utilities.StringIsEmpty(name))
         {
         throw new Exception("Variable name cannot be empty");
         }
      this._name=name;
      this.InitializeVariable(null,null);
      }
   internal Variable(SerializationInfo info, StreamingContext sc)
      {
      this.InitializeVariable(info,null);
      }
   internal Variable(MStructure theStructure)
      {
      this.InitializeVariable(null,theStructure);
      }
   private void InitializeVariable(
	   SerializationInfo info,
		MStructure theStructure)
	   {
	   if((info==null) && (theStructure==null))
		   {
		   // -1 for both indices selects the whole-array mode used by RealIndexStart,
		   // RealIndexStop and CheckIndices.
		   this._dataIndexStart=-1;
		   this._dataIndexStop=-1;
		   return;
		   }
	   if(info!=null)
		   {
		   if(Utilities.NameExists(info,"_name")) {this._name=info.GetString("_name");}
		   else this._name="variable";
		   if(Utilities.NameExists(info,"_dataIndexStart")) 
		      {
		      this._dataIndexStart=info.GetInt32("_dataIndexStart");
		      }
		   else 
		      {
		      this._dataIndexStart=-1;
		      }
		   if(Utilities.NameExists(info,"_dataIndexStop")) 
		      {
		      this._dataIndexStop=info.GetInt32("_dataIndexStop");
		      }
		   else 
		      {
		      this._dataIndexStop=-1;
		      }
		   if(Utilities.NameExists(info,"_data"))
			   {
			   this._data=(Array)info.GetValue("_data",typeof(Array));
			   }
		   else
			   {
			   this._data=null;
			   }
		   }
	   else
		   {
		   this._name=Utilities.BytesToString(theStructure.GetFieldBytes(_name_id));
		   this._dataIndexStart=Utilities.BytesToInt32(
		      theStructure.GetFieldBytes(_dataIndexStart_id));
		   this._dataIndexStop=Utilities.BytesToInt32(
		      theStructure.GetFieldBytes(_dataIndexStop_id));
		   this._data=null;
		   }
	   return;
	   }
   public string Name
      {
      get
	      {
	      return this._name;
	      }
      }
   public int DataIndexStart
      {
      get
	      {
	      return this._dataIndexStart;
	      }
      set
	      {
	      // No validation here; an invalid window is reported later by CheckIndices.
	      this._dataIndexStart=value;
	      }
      }
   public int DataIndexStop
      {
      get
	      {
	      return this._dataIndexStop;
	      }
      set
	      {
	      this._dataIndexStop=value;
	      }
      }
   internal int RealIndexStart
      {
      get
	      {
	      // Whole-array mode needs both indices negative. With start -1 and stop 5 this returns
	      // -1, which CheckIndices rejects because it lies below the lower bound 0 of a 0-based
	      // array.
	      if((this._dataIndexStart<0) && (this._dataIndexStop<0))
			   {
			   // Reads the bounds of _data, so in whole-array mode the data must be set first.
			   return this._data.GetLowerBound(0);
			   }
		   else
			   {
		      return this._dataIndexStart;
			   }
         }
      }
   internal int RealIndexStop
      {
      get
	      {
	      if((this._dataIndexStart<0) && (this._dataIndexStop<0))
			   {
			   return this._data.GetUpperBound(0);
			   }
		   else
			   {
		      return this._dataIndexStop;
			   }
         }
      }
   internal int RealLength
      {
      get
         {
         // Inclusive count, e.g. a window of 2..5 gives 4, and a whole 10-element array starting
         // at index 0 gives 10.
         return this.RealIndexStop-this.RealIndexStart+1;
         }
      }
   internal void DataSetVariable(Array data)
      {
      // Null is accepted and clears the data; an empty array is refused.
      if((data!=null) && (data.Length==0)) 
         {
         throw new Exception("Zero-length array passed for data in variable "+this._name);
         }
      this._data=data;
      }
	internal bool CheckDataArrayNotNull(ref string errorReport)
		{
	   if(this._data==null)
	      {
	      errorReport="Data array null in variable "+this._name;
	      return false;
	      }
	   return true;
		}
	/// <summary>
	/// Expects _data to be non-null outside whole-array mode, so it runs after
	/// CheckDataArrayNotNull, as CategoryVariable.Check does.
	/// </summary>
	internal bool CheckIndices(ref string errorReport)
		{
		// negative indices mean that the whole data array is used
		if((this._dataIndexStart<0) && (this._dataIndexStop<0))
		   {
		   return true;
		   }
	   // Example: with bounds 0..9, a window of 3..12 fails on the upper bound and a window of
	   // 6..4 fails on order.
	   if(
         (this._dataIndexStart<this._data.GetLowerBound(0))
		   || (this._dataIndexStop>this._data.GetUpperBound(0))
		   || (this._dataIndexStart>this._dataIndexStop)
		   )
	      {
	      errorReport="Invalid index settings in variable "+this._name;
	      return false;
	      }
	   return true;
		}
   }
}
