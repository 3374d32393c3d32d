/*
 * Base for collections of INamedObject items kept in two parallel stores. A hashtable keyed by
 * name serves lookups, and an ArrayList keeps insertion order for enumeration and positional
 * comparison; serialization saves both.
 */
using System;
using System.Runtime.Serialization;
using System.Collections;
using System.Runtime.InteropServices;
using System.Runtime.CompilerServices;

namespace Galvator.DecisionTools.NeuralNets
{
[Serializable]
[ComVisible(false)]
public abstract partial class NamedObjectList : ISerializable
{
  internal Hashtable _hashtable; //always made
  internal ArrayList _arrayList; //always made

  //******************** Public Functions ********************
  //Overridden in subclasses.
  abstract public void GetObjectData(SerializationInfo info, StreamingContext sc);

  /// <summary>
  /// The comparison depends on order, because items are compared pairwise by position, so the same
  /// items in a different order count as unequal.
  /// </summary>
  public bool IsEqual(NamedObjectList list)
  {
    if (list == null)
      return false;
    if (_hashtable.Count != list._hashtable.Count)
      return false;
    if (_hashtable.Count > 0)
    {
      for(int i=0; i < _hashtable.Count; i++)
      {
        if (!((INamedObject)_arrayList[i]).IsEqual((INamedObject)list._arrayList[i]))
          return false;
      }
    }
    return true;
  }

  //******************** Internal Functions ********************
  internal void GetObjectDataNamedObjectList(SerializationInfo info,
                                             StreamingContext sc)
  //will only be invoked by subclass's GetObjectData functions
  {
    // These names must match the ones the deserialization constructor looks up.
    info.AddValue("_hashtable", _hashtable);
    info.AddValue("_arrayList", _arrayList);
  }
} //NamedObjectList class
} // end of namespace
