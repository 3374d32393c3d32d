using System;
using System.Collections;
using System.IO;

namespace Galvator.DecisionTools.NeuralNets
{
  /// <summary>
  /// MStructure: a class used for storage for model building and
  /// I/O of structured information
  /// </summary>
  internal class MStructure
  {

    // 40 - structure begin 
    //(int structure id)
    //(int fieldCount)
    // 41 - structure end
    // 42 - field begin
    //(int fieldID)
    //(int sequenceLength)
    //(byte array of length sequenceLength )



    public const byte MSTRUCTURE_BEGIN_CODE = 40;
    /// <summary>
    /// These codes must stay distinct from each other, because the reader branches on a single
    /// byte.
    /// </summary>
    private const byte MSTRUCTURE_END_CODE = 41;
    private const byte MFIELD_BEGIN_CODE = 42;

    internal int _mStructureID;
    internal Hashtable _mFields;
    internal MStructures _childStructures;
    
    /// <summary>
    /// constructor
    /// </summary>
    /// <param name="MStructureID"></param>
    public MStructure( int MStructureID )
    {
      _mStructureID = MStructureID;
      _mFields = new Hashtable();
      _childStructures = new MStructures();
    }

    public int MStructureID
    { get { return _mStructureID; } }

    public int FieldCount
    { get { return _mFields.Count; } }

    public MStructures ChildStructures
    { get { return _childStructures; } }

    /// <summary>
    /// Method of <see cref="Galvator.DecisionTools.NeuralNets.MStructure"/> object that
    /// may be used for MFormat storage and communication.
    /// This method is not intended for end-user-level programming.
    /// </summary>
    /// <param name="fieldID"></param>
    /// <param name="byteSequence"></param>
    public void AddMField( int fieldID, byte[] byteSequence )
    {

      if ( byteSequence == null)
      {
        // Null and empty byte sequences are rejected, so every stored field has at least one byte.
        throw new Exception(
          "Null byteSequence passed to AddMField");
      }
      if ( byteSequence.Length < 1 )
      {
        throw new Exception(
          "Zero-length byteSequence passed to AddMField");
      }

      // Hashtable.Add throws ArgumentException if the fieldID is already present.
      _mFields.Add( fieldID, byteSequence);
    }

    /// <summary>
    /// Method of MStructure object that should not be used outside
    /// of the NueralNetEngine libraries.
    /// </summary>
    /// <param name="fieldID"></param>
    public byte[] GetFieldBytes( int fieldID)
    {
      return (byte[])_mFields[fieldID];
    }

    public bool FieldExists( int fieldID )
    {
      return _mFields.ContainsKey( fieldID );
    }

    public void WriteToStream( BinaryWriter theWriter )
    {
      theWriter.Write( MSTRUCTURE_BEGIN_CODE );
      theWriter.Write( this._mStructureID );

      // A count of -1 is written here. The reader ignores this value and relies on the end code
      // instead.
      int fieldCount = -1;
      theWriter.Write( fieldCount );

      int fieldID ;
      byte[] fieldBytes;
      int fieldBytesSize;
      // Hashtable enumeration order is unspecified, so field order in the output may vary. The
      // reader keys fields by ID, so order does not matter.
      foreach ( DictionaryEntry id
        in this._mFields )
      {
        fieldID = (int)id.Key;
        fieldBytes = (byte[])id.Value ;
        fieldBytesSize = fieldBytes.Length;

        theWriter.Write( MFIELD_BEGIN_CODE );
        theWriter.Write( fieldID );
        theWriter.Write( fieldBytesSize );
        theWriter.Write( fieldBytes );

      }

      
      // write out child structures.
      MStructure theChildStructure = null;
      // Child structures are written after the fields and before the end code, recursively and in
      // the order they were added.
      for ( int i = 0; i < this._childStructures._mStructureList.Count;
        i++)
      {
        theChildStructure =
          (MStructure)this._childStructures._mStructureList[i];
        theChildStructure.WriteToStream( theWriter );
      }

      theWriter.Write( MSTRUCTURE_END_CODE );

    }


    /// <summary>
    /// Method of MStructure class that reads an MStructure object from a stream.  Returns the MStructure.
    /// Should not be used outside of NeuralNetEngine libraries.
    /// </summary>
    public static MStructure ReadFromStream(
      BinaryReader theReader)
    {

      // The caller must already have consumed the begin code, so the next bytes read are the ID
      // and then the count.
      int structureID = theReader.ReadInt32();
      int fieldCount = theReader.ReadInt32(); //not used
      

      MStructure newStructure = new MStructure( structureID );

      while (true)
      {
        byte readByte = 0;
        int fieldID = -1;
        int fieldSequenceLength = -1;
        byte[] fieldByteSequence = null;


        readByte = theReader.ReadByte();
        if ( readByte == MSTRUCTURE_END_CODE)
          break;

        if ( readByte == MFIELD_BEGIN_CODE )
        {

          fieldID = theReader.ReadInt32();
          fieldSequenceLength = theReader.ReadInt32();

          if ( fieldSequenceLength == 0 )
          {
            fieldByteSequence = new byte[0];
          }
          else
          {
            // ReadBytes returns fewer bytes than requested if the stream ends first.
            fieldByteSequence =
              theReader.ReadBytes( fieldSequenceLength );
          }
          newStructure.AddMField( fieldID, fieldByteSequence );

        }
        else if ( readByte == MSTRUCTURE_BEGIN_CODE)
        {
          //read child structure
          newStructure.ChildStructures
            .AddExisting( ReadFromStream( theReader ) );
        }
      } //end outer while
      return newStructure;

    }

  }

}
