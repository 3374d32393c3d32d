/*
 * Represents a data column of category labels, stored as a string array in the base data field,
 * together with the set of valid categories. It extends each base path (equality, serialization,
 * MStructure output and copying) by adding _validCategories, stored under the key
 * "_validCategories" or as child structure 1101. Check runs the base null-array and index checks,
 * then rejects null labels. CheckDataAgainstCategories separately rejects labels outside a
 * reference set for flagged cases, and an empty string marks missing data and passes both.
 */
using System;
using System.Runtime.InteropServices;
using System.Runtime.Serialization; 
using System.ComponentModel; 

using Galvator.DecisionTools.NeuralEngine;

namespace Galvator.DecisionTools.NeuralNets
{
[Serializable]
[ClassInterface(ClassInterfaceType.None)]
public sealed class CategoryVariable : Variable
   ,ICategoryVariable
   {
   /// <summary>
   /// Child-structure ID used both by GetMStructure and by the MStructure constructor; the two must
   /// agree for categories to round-trip.
   /// </summary>
   private const int _validCategories_id                       =   1101;

   internal const double DEFAULT_YES=1;
   internal const double DEFAULT_NO=0;
   
   internal VariableCategories _validCategories;

   public override bool IsEqual(INamedObject namedObject)
      {
      if(namedObject==null) return false;
      // Exact runtime types must match first, then the base name, index window and data, then the
      // categories.
      if(!this.GetType().Equals(namedObject.GetType())) {return false;}
      CategoryVariable theCategoryVariable=(CategoryVariable)namedObject;
      if(!this.IsEqualVariable(theCategoryVariable)) {return false;}
      if(!this._validCategories.IsEqual(theCategoryVariable._validCategories))
	      {
         return false;
         }
      return true;
      }
   internal bool InvariantCategoryVariable()
      {
      this.InvariantVariable();
      return true;
      }
   public override void GetObjectData(
      SerializationInfo info, StreamingContext sc)
      {
      base.GetObjectDataVariable(info, sc);
      Utilities.SerializeVersionInfo_PassMinimumDeserializingLibraryVersion_ErrorIfNTDK(
         info, Utilities.GetMinimumDeserializingLibraryVersion());
      info.AddValue("_validCategories",this._validCategories);
      return;
      }
   internal override MStructure GetMStructure(int mStructureID)
      {
      MStructure theStructure=new MStructure(mStructureID);
      this.AddToMStructureFromBase(theStructure);
      theStructure._childStructures.AddExisting(
         this._validCategories.GetMStructure(_validCategories_id));
      return theStructure;
      }

   // -- constructors, deserializing constructors and initializers -------------
   public CategoryVariable(string name)
      :base(name)
      {
      // A new variable starts with an empty category set and no data.
      this.InitializeCategoryVariable(null,null);
      }
   internal CategoryVariable(
      SerializationInfo info, StreamingContext sc)
      :base(info,sc)
      {
      Utilities.CheckBackwardForwardSerializationCompatibility_PassMinimumSerializingLibraryVersion(
	      info, this.GetType().ToString(), Utilities.GetMinimumSerializingLibraryVersion());
      this.InitializeCategoryVariable(info,null);
      }
   internal CategoryVariable(
	   MStructure theStructure
	   )
	   :base(theStructure)
      {
      this.InitializeCategoryVariable(null,theStructure);
      }
   private void InitializeCategoryVariable(
      SerializationInfo info,MStructure theStructure)
      {
      if((info==null) && (theStructure==null))
	      {
	      this._validCategories=new VariableCategories();
	      return;
	      }
      if(info!=null)
	      {
	      // Streams without this key still deserialize, with an empty category set.
	      if(Utilities.NameExists(info,"_validCategories")) 
		      {
		      this._validCategories=(VariableCategories)info.GetValue(
			      "_validCategories",typeof(VariableCategories));
			   }
	      else 
		      {
		      this._validCategories=new VariableCategories();
		      }
	      }
	   else
	      {
	      this._validCategories
		      =new VariableCategories(theStructure.ChildStructures[_validCategories_id]);
	      }

      return;
      }

   // -- public properties -----------------------------------------------------
   public static string MissingDataValue
      {
      get
         {
         return "";
         }
      }    
   public string[] Data
      {
      get
	      {
		   return (string[])this._data;
	      }
      set
	      {
	      this.DataSetVariable(value);
	      }
      }
   public VariableCategories ValidCategories
      {
      get
	      {
	      return this._validCategories;
	      }
      set
	      {
	      // Null is refused because IsEqual, Copy and GetMStructure call methods on
	      // _validCategories without checking it.
	      if(value==null)
		      {
		      throw new Exception
			      ("Null passed for Categories of CategoryVariable object");
		      }
		   this._validCategories=value;
	      }
      }
   internal bool CheckCategoryData(ref string errorReport)
      {
	   // test for non-null data
	   string categoryNow;
	   for(int i=this.RealIndexStart;i<=this.RealIndexStop;i++)
	      {
	      categoryNow=(string)this._data.GetValue(i);
	      // Only null fails; an empty string is missing data and passes. The report gives a
	      // 1-based position and the raw index, e.g. a null at index 4 reads position 5 (array
	      // index 4).
	      if(categoryNow==null)
	         { 
		      errorReport="The data array in category variable \""+this._name
			   +"\" contains no value at position "+(i+1).ToString()
			   +" (array index "+i.ToString()+")";
		      return false;
		      }
	      }
      return true;
	   }
   internal bool CheckDataAgainstCategories(
      VariableCategories refCategories, ref string errorReport,
	   bool[] toProcessFlags)
      {
	   string thisCategory;
      for(int i=this.RealIndexStart;i<=this.RealIndexStop;i++)
         {
		   // toProcessFlags is indexed with the same indices as the data, so it must cover the
		   // range from RealIndexStart to RealIndexStop.
		   if(((bool)toProcessFlags.GetValue(i)))
		      {
		      thisCategory=(string)this._data.GetValue(i);
		      // Missing values are skipped; any other label must be in refCategories, and the
		      // first one that is not ends the scan with false.
		      if((thisCategory!=MissingDataValue)
		       &&!refCategories.Contains(thisCategory)
		       ) 
		         {
			      errorReport="Invalid category \""+thisCategory
			         +"\" in variable "+this._name;
			      return false;
		         }
		      }
	      }
      return true;
      }
   internal override bool Check(ref string errorReport)
      {
      // The null-array check runs first because CheckIndices and CheckCategoryData read the bounds
      // and elements of _data.
      if(!this.CheckDataArrayNotNull(ref errorReport)) return false;
      if(!this.CheckIndices(ref errorReport)) return false;
      if(!this.CheckCategoryData(ref errorReport)) return false;
      return true;
      }
   internal override TypeOfVariable GetVariableType()
      {
      return TypeOfVariable.CategoryVariable;
      }
   public override object Copy()
      {
      // MemberwiseClone leaves the copy sharing the same data array; only the categories are
      // copied separately.
      CategoryVariable copiedObject=(CategoryVariable)
	      this.MemberwiseClone();

      // copy not-value-type elements
      copiedObject._validCategories=(VariableCategories)this.ValidCategories.Copy();
      return copiedObject;
      }
   internal override bool MissingDataValueAt(int i)
      {
      return Utilities.StringIsEmpty((string)this._data.GetValue(i));
      }
   
   // -- interface -------------------------------------------------------------
   [EditorBrowsable(EditorBrowsableState.Never)]
   public void COM_DataSet(ref string[] data)
		{
	   this.DataSetVariable(data);
		}
   [EditorBrowsable(EditorBrowsableState.Never)]
   public void COM_DataGet(ref string[] data)
		{
		// The caller must pass an unassigned array; it receives the variable's own array
		// reference, not a copy.
		if(data!=null)
			{
		   throw new Exception(
		      "The DataGet() method requires an unallocated array variable.");
			}
	   data=(string[])this._data;
		}
   }
}
