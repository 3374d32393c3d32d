using System;
using System.Runtime.Serialization;
using System.Collections;
using System.Runtime.InteropServices;
using System.Runtime.CompilerServices;
using System.IO;

namespace Galvator.DecisionTools.NeuralNets
{
public abstract partial class NamedObjectList : ISerializable
{
  /// <summary>
  /// Synchronized locks on this instance, so Clear and Remove do not interleave on one list.
  /// </summary>
  [MethodImpl( MethodImplOptions.Synchronized)]
  public void Clear()
  {
    _hashtable.Clear();
    _arrayList.Clear();
  }
//****************Add is defined in subclasses***************
  public bool Contains(string name)
  {
    return _hashtable.Contains(name);
  }

  [DispId( -4)]
  public IEnumerator GetEnumerator()
  {
    return _arrayList.GetEnumerator();
  }

  [MethodImpl( MethodImplOptions.Synchronized)]
  public void Remove(string name)
  {
    // Removing a name that is not present changes nothing. The list is rebuilt from whatever names
    // are still in the hashtable.
    _hashtable.Remove(name);
    //now reload the arrayList, skipping the one deleted
    ArrayList newArrayList = new ArrayList();
    for(int i=0; i < _arrayList.Count; i++)
    {
      if (_hashtable.ContainsKey(((INamedObject)_arrayList[i]).Name))
        newArrayList.Add(_arrayList[i]);
    }
    _arrayList.Clear(); //not crucial since garbage collected, but helps
    _arrayList = newArrayList;
  }

  internal int AddBase(INamedObject newItem)
    //not for subclass use - here so subclass doesn't have to have synchro statement
  {
    // A duplicate name throws here before the arraylist changes, which keeps the two collections
    // in step.
    _hashtable.Add(newItem.Name, newItem);
    return _arrayList.Add(newItem);
  }

  //properties
  public int Count { get { return _hashtable.Count; } }

  //methods
  public NamedObjectList Copy()
  {
    NamedObjectList target;
    // After MemberwiseClone both collections are replaced, so the copy does not share them with
    // the original. Items are copied through their own Copy.
    target = (NamedObjectList)this.MemberwiseClone();
    //must redo both of these to get a copy of the list, different objects
    target._hashtable = new Hashtable(StringComparer.Create(GlobalItems.StringComparisonCulture, true));
    target._arrayList = new ArrayList();
    foreach(INamedObject item in _arrayList)
      target.AddBase((INamedObject)(item).Copy());
    return target;
  }

  internal bool NamesMatchBase(NamedObjectList list)
  {
    // Compares names only, case-insensitively. Values and order are ignored.
    if (Count != list.Count)
      return false;
    foreach(INamedObject item in this)
    {
      if (!list.Contains(item.Name))
        return false;
    }
    return true;
  }

  internal void FreeData()
  {
    // Every item must be a Variable, or the cast throws InvalidCastException.
    foreach (Variable var in this)
      var._data = null;
  }

  internal string[] GetNames()
  {
    // An empty list gives null, not an empty array.
    if (_arrayList.Count == 0)
      return null;
    string[] retVal = new string[_arrayList.Count];
    int i = 0;
    foreach (INamedObject theItem in this)
    {
      retVal[i] = theItem.Name;
      i++;
    }
    return retVal;
  }
} //NamedObjectList class
} // end of namespace
