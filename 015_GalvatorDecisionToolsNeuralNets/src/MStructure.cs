/*
 * Serializes a tree of numbered records to a binary file and reads it back. Each MStructure holds
 * byte-array fields keyed by integer ID, plus an ordered MStructures collection of child
 * structures. WriteToStream writes a structure and recurses into its children, and ReadFromStream
 * rebuilds the same tree once its caller has consumed the begin byte. MStructures.SaveToFile
 * writes a fixed header of four Int32 values and then each top-level structure in insertion order.
 * LoadFromFile checks that header, then reads structures until end of file, a non-begin byte or a
 * requested count.
 */
using System;
using System.Collections;
using System.IO;

namespace Galvator.DecisionTools.NeuralNets
{
// low-level mStructure classes

internal class MStructure
{
  //byte-codes indicating the beginning and end of this structure in the bytestream.
  public const byte MSTRUCTURE_BEGIN_CODE = 0x28;
  /// <summary>
  /// The end and field markers are only used inside a structure, while the begin code is public
  /// because MStructures.LoadFromFile must recognise it before calling ReadFromStream.
  /// </summary>
  private const byte MSTRUCTURE_END_CODE = 0x29;
  private const byte MFIELD_BEGIN_CODE = 0x2a;

  internal int _mStructureID;
  /// <summary>
  /// Maps an int field ID to a non-empty byte array, and Hashtable.Add makes a repeated ID throw.
  /// </summary>
  internal Hashtable _mFields;
  internal MStructures _childStructures;

  public MStructure(int MStructureID)
  {
    _mStructureID = MStructureID;
    _mFields = new Hashtable();
    _childStructures = new MStructures();
  }

  //accessors
  public int MStructureID { get { return _mStructureID; } }
  public int FieldCount { get { return _mFields.Count; } }
  public MStructures ChildStructures { get { return _childStructures; } }

  //methods
  public void AddMField(int fieldID, byte[] byteSequence)
  {
    // Empty sequences are rejected here, so every field that WriteToStream writes has a byte count
    // of at least 1.
    if (byteSequence == null)
      throw new Exception("Null byteSequence passed to AddMField");
    if (byteSequence.Length < 1)
      throw new Exception("Zero-length byteSequence passed to AddMField");
    _mFields.Add(fieldID, byteSequence);
  }

  public byte[] GetFieldBytes(int fieldID)
  {
    // Returns null when fieldID is absent, because a Hashtable indexer yields null for a missing
    // key.
    return (byte[]) _mFields[fieldID];
  }

  public bool FieldExists(int fieldID)
  {
    return _mFields.ContainsKey(fieldID);
  }

  /// <summary>
  /// Each structure is written as a begin byte, an Int32 ID and an Int32 length, then a field byte,
  /// Int32 ID, Int32 count and the bytes for each field, then each child recursively, then the end
  /// byte; one 3-byte field and no children gives 1+4+4+(1+4+4+3)+1 = 22 bytes.
  /// </summary>
  public void WriteToStream(BinaryWriter theWriter)
  {
    //write the begin structure code
    theWriter.Write(MSTRUCTURE_BEGIN_CODE);
    //write structure ID
    theWriter.Write(_mStructureID);
    //write dummy length
    int structureLength = -1;
    // The length slot always holds -1, and ReadFromStream reads and discards it, so nothing
    // depends on its value.
    theWriter.Write(structureLength);
    //write the mfields
    foreach (DictionaryEntry de in _mFields)
    {
      // Fields come out in Hashtable enumeration order, which need not match the order they were
      // added; the reader stores them by ID, so the order does not change the result.
      int fieldId = (int) de.Key;
      byte[] fieldBytes = (byte[]) de.Value;
      int byteCount = fieldBytes.Length;
      theWriter.Write(MFIELD_BEGIN_CODE);
      theWriter.Write(fieldId);
      theWriter.Write(byteCount);
      theWriter.Write(fieldBytes);
    }
    //write the child structures
    for (int index = 0; index < _childStructures._mStructureList.Count; index++)
      ((MStructure) _childStructures._mStructureList[index]).WriteToStream(theWriter);
    //write the end structure code
    theWriter.Write(MSTRUCTURE_END_CODE);
  }

  // static method
  public static MStructure ReadFromStream(BinaryReader theReader)
  {
    //read structure ID
    int mStructureID = theReader.ReadInt32();
    //read structure length
    theReader.ReadInt32();
    //make new MStructure
    MStructure newMStructure = new MStructure(mStructureID);
    // The caller has already consumed this structure's begin byte, and the ID and the unused
    // length slot were read above.
    byte codeByte = 0x0;
    int fieldID;
    int byteCount;
    byte[] fieldBytes = null;
    // Reads marker bytes until this structure's end byte, and any byte that is not a known marker
    // is skipped. A begin byte recurses for a child, which consumes its own end byte, so the call
    // stack tracks the nesting. Running out of data makes ReadByte throw EndOfStreamException.
    while (true)
    {
      codeByte = theReader.ReadByte();
      if (codeByte == MSTRUCTURE_END_CODE)
        break; //default case - reached end of this MStructure
      if (codeByte == MFIELD_BEGIN_CODE)
      {
        fieldID = theReader.ReadInt32();
        byteCount = theReader.ReadInt32();
        if (byteCount == 0)
          fieldBytes = new byte[0];
        else
          fieldBytes = theReader.ReadBytes(byteCount);
        newMStructure.AddMField(fieldID, fieldBytes);
      }
      else if (codeByte == MSTRUCTURE_BEGIN_CODE)
      { //read child structure and add it
        // Child IDs must be unique within one parent, because AddExisting throws on a repeated ID.
        newMStructure.ChildStructures.AddExisting(ReadFromStream(theReader));
      }
    }
    return newMStructure;
  }
} //end of MStructure class

/// <summary>
/// Ordered, ID-indexed collection of structures, used both for a structure's children and for the
/// top level of a file.
/// </summary>
internal class MStructures
{
  //version stuff for this structure
  internal const int MFORMAT_CODE = 225522; // the code CheckFile and earlier files use
  /// <summary>
  /// Written after the format code and contents ID. LoadFromFile rejects a file whose major version
  /// is greater than this one, and it reads and ignores the minor version.
  /// </summary>
  const int MFORMAT_VERSION_MAJOR = 1;
  const int MFORMAT_VERSION_MINOR = 0;

  //internal lists - the same objects on both
  internal Hashtable _mStructures;
  /// <summary>
  /// Holds the same objects as _mStructures in insertion order. Writing follows this list, and
  /// lookups use the hashtable.
  /// </summary>
  internal ArrayList _mStructureList;

  public MStructures()
  {
    _mStructures = new Hashtable();
    _mStructureList = new ArrayList();
  }

  public void AddExisting(MStructure theStructure)
  {
    // Hashtable.Add throws on a duplicate ID before the list is touched, so the two collections
    // keep the same count.
    _mStructures.Add(theStructure.MStructureID, theStructure);
    _mStructureList.Add(theStructure);
  }

  //public methods
  public int Count { get { return _mStructures.Count; } }
  /// <summary>
  /// Returns null when no structure has that ID.
  /// </summary>
  public MStructure this [int MStructureID] { get {return (MStructure) _mStructures[MStructureID]; } }

  public void SaveToFile(string fileName, int fileContentsID)
  {
    // Level 0 means nothing is open, 1 means the file stream is open, and 2 means the writer
    // exists too. The catch and finally blocks close only what was opened.
    int exceptionCatchingLevel = 0; //track start of file, stream open, file open
    FileInfo fileInfo = null;
    FileStream fileStream = null;
    BinaryWriter binaryWriter = null;
    try
    {
      fileInfo = new FileInfo(fileName);
      // FileMode.Create truncates an existing file, so a failed save would leave a partial file,
      // which the catch block deletes.
      fileStream = fileInfo.Open(FileMode.Create, FileAccess.Write, FileShare.Read);
      exceptionCatchingLevel = 1;
      binaryWriter = new BinaryWriter(fileStream);
      exceptionCatchingLevel = 2;
      // The header holds the format code, the file contents ID, the major version and the minor
      // version, each a 4-byte Int32, 16 bytes in all.
      binaryWriter.Write(MFORMAT_CODE);
      binaryWriter.Write(fileContentsID);
      binaryWriter.Write(MFORMAT_VERSION_MAJOR);
      binaryWriter.Write(MFORMAT_VERSION_MINOR);
      for (int index = 0; index < _mStructureList.Count; index++)
        ((MStructure) _mStructureList[index]).WriteToStream(binaryWriter);
    }
    catch
    {
      // Once the file exists, any failure closes and deletes it, then rethrows the original
      // exception.
      if (exceptionCatchingLevel > 0)
      {
        fileStream.Close();
        fileInfo.Delete();
      }
      throw;
    }
    finally
    {
      if (exceptionCatchingLevel > 1)
        binaryWriter.Close();
      if (exceptionCatchingLevel > 0)
        fileStream.Close();
    }
    return;
  }

  // static method
  public static MStructures LoadFromFile(string fileName, int maxStructuresToLoad, ref int fileContentsID)
  {
    MStructures newMStructures = new MStructures();

    int exceptionCatchingLevel = 0; //track stream open, file open
    FileStream fileStream = null;
    BinaryReader binaryReader = null;
    try
    {
      FileInfo fileInfo = new FileInfo(fileName);
      fileStream = fileInfo.Open(FileMode.Open, FileAccess.Read, FileShare.Read);
      exceptionCatchingLevel = 1;
      binaryReader = new BinaryReader(fileStream);
      exceptionCatchingLevel = 2;
      // Only the first Int32 is guarded here. A file shorter than the 16-byte header, or one with
      // a truncated structure, makes the reader throw EndOfStreamException, which passes out after
      // the finally block closes the file.
      if (fileInfo.Length < 4)
        throw new IOException("Incorrect file format (too short to be in Galvator MFormat).");
      int mFormatCode = binaryReader.ReadInt32();
      if (mFormatCode != MFORMAT_CODE)
        throw new IOException("Incorrect file format (file does not have the expected Galvator MFormat).");
      fileContentsID = binaryReader.ReadInt32();
      int fileFormatMajorVersion = binaryReader.ReadInt32();
      // A major version equal to or older than the current one is accepted.
      if (fileFormatMajorVersion > MFORMAT_VERSION_MAJOR)
        throw new IOException("File in later incompatible MFormat version.  Galvator product may need to be upgraded to read the file.");
      binaryReader.ReadInt32();
      byte structureCode;
      int structuresLoaded = 0;
      // A maxStructuresToLoad of zero or less means no limit. With 2, the loop stops right after
      // the second structure is added, even if more follow.
      do
      {
        structureCode = 0x0;
        MStructure newMStructure = null;
        // End of file ends the list normally, and so does any byte other than a begin code.
        if (!ReadByteIfExists(binaryReader, ref structureCode))
          break; //reached end of theReader
        if (structureCode != MStructure.MSTRUCTURE_BEGIN_CODE)
          break;
        newMStructure = MStructure.ReadFromStream(binaryReader);
        newMStructures.AddExisting(newMStructure);
        structuresLoaded++;
      } while (maxStructuresToLoad <= 0 || structuresLoaded != maxStructuresToLoad);
    }
    finally
    {
      if (exceptionCatchingLevel > 1)
        binaryReader.Close();
      if (exceptionCatchingLevel > 0)
        fileStream.Close();
    }
    return newMStructures;
  }

  /// <summary>
  /// Turns any exception from ReadByte, such as end of stream, into a false result instead of
  /// letting it escape.
  /// </summary>
  private static bool ReadByteIfExists(BinaryReader br, ref byte theByte)
  {
    bool retVal = true;
    try
    {
      theByte = br.ReadByte();
    }
    catch
    {
      retVal = false;
    }
    return retVal;
  }

} // end of MStructures

// End of low-level MStructure classes
} // end of namespace
