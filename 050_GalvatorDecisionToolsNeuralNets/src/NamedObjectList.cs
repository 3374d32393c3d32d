using System;
using System.Collections;

using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Runtime.Serialization;

namespace Galvator.DecisionTools.NeuralNets
{

[Serializable]
[ComVisible(false)]
public abstract class NamedObjectList : ISerializable
   {
   internal Hashtable _hashtable;
   internal ArrayList _arrayList;

   // -- abstract methods and properties --------------------------------------
   public abstract void GetObjectData(
      SerializationInfo info, StreamingContext sc);

   public bool IsEqual(NamedObjectList list)
      {
      if(list==null) return false;
      // Objects are compared in list order, so the same items in another order do not count as
      // equal.
      if(this._hashtable.Count!=list._hashtable.Count) return false;
      if(this._hashtable.Count>0)
         {
         for(int i=0;i<this._hashtable.Count;i++)
            {
            INamedObject namedObject=(INamedObject)this._arrayList[i];
            if(!namedObject.IsEqual((INamedObject)list._arrayList[i]))
               return false;
            }
         }
      return true;
      }
   internal void GetObjectDataNamedObjectList(
      SerializationInfo info, StreamingContext sc)
      {
      info.AddValue("_hashtable",this._hashtable);
      info.AddValue("_arrayList",this._arrayList);
      }

   // -- constructors, deserializing constructors and initializers -------------
   public NamedObjectList() 
      {
      this.InitializeNamedObjectList(null);
      }
   internal NamedObjectList(SerializationInfo info, StreamingContext sc) 
      {
      this.InitializeNamedObjectList(info);
      }
   private void InitializeNamedObjectList(SerializationInfo info) 
      {
      if(info==null)
         {
         this._arrayList=new ArrayList();
         // Names are looked up without regard to case, so names that differ only in case clash.
         this._hashtable=new Hashtable(
	         StringComparer.Create(GlobalItems.StringComparisonCulture,true));
         }
      else
         {
         if(Utilities.NameExists(info,"_arrayList")) 
               {
               this._arrayList=(ArrayList)info.GetValue(
                  "_arrayList",typeof(ArrayList));
               }
            else 
               {
               this._arrayList=new ArrayList();
               }
         if(Utilities.NameExists(info,"_hashtable"))
            {
            this._hashtable=(Hashtable)info.GetValue(
               "_hashtable",typeof(Hashtable));
            }
         else 
            {
            this._hashtable=new Hashtable(
               StringComparer.Create(GlobalItems.StringComparisonCulture,true));
            }
         if(!Utilities.NameExists(info,"_arrayList"))
            {
            // the ordered list is rebuilt from the hashtable of an older stream
            this._hashtable.OnDeserialization(null);
            this._arrayList.AddRange(this._hashtable.Values);
            }
         }
      return;
      }

   // returns an enumerator of this list
   [DispId(-4)]
   public IEnumerator GetEnumerator() 
      {
      return this._arrayList.GetEnumerator();
      }

	// adds an element to the list (the result depends on the outcome of the 
   // element's .Name field)
   internal int AddBase(INamedObject newItem) 
      {
      // The hashtable add comes first: a duplicate name throws there and leaves the array list
      // unchanged.
      this._hashtable.Add(newItem.Name,newItem);
      int index=this._arrayList.Add(newItem);
      return index;
      }
   [MethodImpl(MethodImplOptions.Synchronized)]
   public void Clear() 
      {
      this._hashtable.Clear();
      this._arrayList.Clear();
      }
   public bool Contains(string name) 
      {
      return (this._hashtable.Contains(name));
      }
   [MethodImpl(MethodImplOptions.Synchronized)]
   public void Remove(string name) 
      {
      // Removing a name that is not present changes nothing.
      this._hashtable.Remove(name);
      // cannot remove array item in a 'foreach' loop, so build up a new array
      // of variable that are contained in the hashtable
      ArrayList newArray=new ArrayList();
      int i=0;
      for(i=0;i<this._arrayList.Count;i++)
	      {
	      // Rebuilds the list from the names still in the hashtable, keeping the original order.
	      if(this._hashtable.ContainsKey(((INamedObject)this._arrayList[i]).Name))
		      {
		      newArray.Add(this._arrayList[i]);
		      }
	      }
	   // free up old array list object
	   this._arrayList.Clear();
	   this._arrayList=newArray;
      }
   public int Count 
      {
      get
	      {
	      return this._hashtable.Count;
	      }
      }
   public NamedObjectList Copy()
      {
      NamedObjectList copiedObject=(NamedObjectList)
	      this.MemberwiseClone();
      // Copy fills new collections with copies of each item, so the copy shares no items with the
      // original.
      copiedObject._hashtable=new Hashtable(
	         StringComparer.Create(GlobalItems.StringComparisonCulture,true));
      copiedObject._arrayList=new ArrayList();
      foreach(INamedObject item in this._arrayList)
	      {
	      copiedObject.AddBase((INamedObject)item.Copy());
	      }
      return copiedObject;
      }
   internal bool NamesMatchBase(NamedObjectList list)
	   {
	   // returns true if the list contains all strings of another list; 
	   // returns false if otherwise

	   // test if same size
	   if(this.Count!=list.Count) return false;
	   
	   // test if all elements of list are contained in this
	   foreach(INamedObject item in this)
		   {
		   // Together with the size test this checks the names match without regard to order.
		   if(!list.Contains(item.Name)) return false;
		   }

	   // if have reached here, return true;
	   return true;
	   }
   internal void FreeData()
      {
	   // Every item must be a Variable, or the cast throws.
	   foreach(Variable item in this)
	      {
		   item._data=null;
	      }
	   }
   internal string[] GetNames()
      {
	   if(this._arrayList.Count==0)
	      {
		   // An empty list gives null, not an empty array.
		   return null;
	      }
      else
	      {
         string[] theNames=new string[this._arrayList.Count];
         int i=0;
		   foreach(INamedObject item in this)
            {
            theNames[i]=item.Name;
		      i++;
	         }
		   return theNames;
	      }
      }
   }
}
