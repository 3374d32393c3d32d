using System;
using System.Runtime.Serialization;
using System.Collections;
using System.Runtime.CompilerServices;
using System.IO;

namespace Galvator.DecisionTools.NeuralNets
{
public abstract partial class NamedObjectList : ISerializable
{
  internal NamedObjectList(SerializationInfo info,
                           StreamingContext sc)
  //deserialization constructor
  {
    InitializeNamedObjectList(info);
  }

  public NamedObjectList()
  //need this since we defined another constructor
  {
    InitializeNamedObjectList(null);
  }

  private void InitializeNamedObjectList(SerializationInfo info)
  {
    if (info == null) //normal default construction
    {
      _arrayList = new ArrayList();
      // Names are compared ignoring case, under the culture set in GlobalItems.
      _hashtable = new Hashtable(StringComparer.Create(GlobalItems.StringComparisonCulture, true));
      return;
    }
    //deserialization: missing _arrayList case (previous .net versions) handled
    //by rebuilding arrayList from the hashtable; a missing _hashtable is created new.
    if (Utilities.NameExists(info, "_arrayList"))
      _arrayList = (ArrayList)info.GetValue("_arrayList", typeof(ArrayList));
    else
      _arrayList = new ArrayList();
    if (Utilities.NameExists(info, "_hashtable"))
      _hashtable = (Hashtable)info.GetValue("_hashtable", typeof(Hashtable));
    else
      _hashtable = new Hashtable(StringComparer.Create(GlobalItems.StringComparisonCulture, true));
    if (!Utilities.NameExists(info, "_arrayList"))
    {
      _hashtable.OnDeserialization(null); //ensure entries are restored before reading them
      _arrayList.AddRange(_hashtable.Values);
    }
  }
} //NamedObjectList class
} // end of namespace
