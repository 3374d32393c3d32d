using System;
using System.Runtime.CompilerServices;
using System.Runtime.Serialization;
using System.Runtime.InteropServices;	// Needed for ClassInterface attribute and others
using System.ComponentModel;			// Needed for EditorBrowsable

namespace Galvator.DecisionTools.NeuralNets
{
/// <summary>
/// Ordered collection of CategoryVariable objects, reachable by name or by position. Check passes
/// only if every member shares one RealLength.
/// </summary>
[Serializable]
[ClassInterface(ClassInterfaceType.None)]
public sealed class CategoryVariables : NamedObjectList, ICategoryVariables
{

/// <summary>
/// Child structures take the IDs CVARS_COLLECTION_BASE_ID + index, so the third member is stored
/// under 1000000002.
/// </summary>
private const int CVARS_COLLECTION_COUNT_ID = 1;
private const int CVARS_COLLECTION_BASE_ID = 1000000000;

/// <summary>
/// The minimum library version able to read this data is written alongside the list contents.
/// </summary>
public override void GetObjectData(SerializationInfo info, StreamingContext sc)
{Utilities.SerializeVersionInfo_PassMinimumDeserializingLibraryVersion_ErrorIfNTDK(info, Utilities.GetMinimumDeserializingLibraryVersion());;
GetObjectDataNamedObjectList(info, sc);}

internal MStructure GetMStructure(int mStructureID)
{MStructure mStructure = new MStructure(mStructureID);

// The count is stored so that the reading constructor knows how many child IDs to look up.
mStructure.AddMField(CVARS_COLLECTION_COUNT_ID, Utilities.BytesFromInt32(Count));

for (int count = 0; count < Count; count ++)
{mStructure.ChildStructures.AddExisting(this[count].GetMStructure(CVARS_COLLECTION_BASE_ID + count));}

return mStructure;}

/// <summary>
/// Constructor. Creates an empty object.
/// </summary>
public CategoryVariables(){}

/// <summary>
/// Deserialization constructor. Used internally.
/// </summary>
internal CategoryVariables(SerializationInfo info, StreamingContext sc) : base(info, sc)
{Utilities.CheckBackwardForwardSerializationCompatibility_PassMinimumSerializingLibraryVersion(info, GetType().ToString(), Utilities.GetMinimumSerializingLibraryVersion());}

/// <summary>
/// Reads the layout that GetMStructure writes: first the count field, then the children at base +
/// index. Members therefore come back in their original order.
/// </summary>
internal CategoryVariables(MStructure theStructure)
{
int count = Utilities.BytesToInt32(theStructure.GetFieldBytes(CVARS_COLLECTION_COUNT_ID));
MStructure childStructure = null;

for (int index = 0; index < count; index ++)
{
childStructure = theStructure.ChildStructures[CVARS_COLLECTION_BASE_ID + index];

AddExisting(new CategoryVariable(childStructure));
}}

/// <summary>
/// Creates a new CategoryVariable object, adds it to the <c>CategoryVariables</c> collection, and returns it.
/// See also <c>AddExisting(CategoryVariable variable)</c>.
/// </summary>
/// <param name="name">The name of the new <c>CategoryVariable</c></param>
/// <returns>The newly created <c>CategoryVariable</c> variable</returns>
[MethodImpl(MethodImplOptions.Synchronized)]
public CategoryVariable Add(string name)
{CategoryVariable variable = new CategoryVariable(name);

// MethodImplOptions.Synchronized locks on this instance, so concurrent adds to one collection do
// not interleave.
AddBase(variable);

return variable;}

/// <summary>
/// Adds an existing <c>CategoryVariable</c> to the <c>CategoryVariables</c> collection,
/// and returns it.
/// </summary>
/// <param name="variable">An existing <c>CategoryVariable</c>.</param>
/// <returns>The <c>CategoryVariable</c> passed in.</returns>
[MethodImpl(MethodImplOptions.Synchronized)]
public CategoryVariable AddExisting(CategoryVariable variable)
{
AddBase(variable);

return variable;}

/// <summary>
/// Retrieves the named <c>CategoryVariable</c> from the collection.
/// </summary>
/// <param name="name">The name of the <c>CategoryVariable</c> to be retrieved.</param>
/// <returns>The <c>CategoryVariable</c> correspondint to name.</returns>
public new CategoryVariable this[string name]
{get{return (CategoryVariable)_hashtable[name];}}

/// <summary>
/// Retrieves the <c>CategoryVariable</c> at the given index from the collection.
/// </summary>
/// <param name="index">The index of the desired variable in the collection.</param>
/// <returns>The <c>CategoryVariable</c> corresponding to index.</returns>
public new CategoryVariable this[int index]
{get{return (CategoryVariable)_arrayList[index];}}

/// <summary>
/// Not intended for public use. Internal function for COM interface.
/// </summary>
[EditorBrowsable(EditorBrowsableState.Never)]
[DispId(0)]
public CategoryVariable COM_ItemNamed(string name)
{
// DispId(0) makes this the COM default member, so a COM client that indexes the collection by name
// reaches this method.
return this[name];}

/// <summary>
/// Not intended for public use. Internal function for COM interface.
/// </summary>
[EditorBrowsable(EditorBrowsableState.Never)]
public CategoryVariable COM_ItemAt(int index)
{
return this[index];}

/// <summary>
/// Tells whether the name of each variable matches the name of the corresponding variable in the given CategoryVariables.
/// </summary>
/// <param name="variables">A CategoryVariables to be compared to this one.</param>
/// <returns>True if the variable names of the two collections match, false otherwise.</returns>
public bool NamesMatch(CategoryVariables variables)
{
return NamesMatchBase(variables);}

/// <summary>
/// Check the object and its contents to see whether the information is in proper form to do a neural net run.
/// Check to see that all the CategoryVariable's are of proper form. Check that all CategoryVariable
/// objects within the collection have the same RealLength.
/// </summary>
/// <param name="errorReport">A string which, if the parameters are not well-formed, will probably contain the reason.</param>
/// <returns>True if this object is well-formed.</returns>
internal bool Check(ref string errorReport)
{
// Every member is checked first. That way errorReport carries the member's own message, and the
// length test below sees only well-formed members.
foreach (CategoryVariable variable in this)
if (! variable.Check(ref errorReport))
return false;

// -1 marks that no length has been seen yet. An empty collection passes.
int realLength = -1;

foreach (CategoryVariable variable in this)
if (realLength == -1)
realLength = variable.RealLength;
else
if (variable.RealLength != realLength)
{
errorReport = "Category variables have unequal lengths";
return false;
}

return true;}

}
}
