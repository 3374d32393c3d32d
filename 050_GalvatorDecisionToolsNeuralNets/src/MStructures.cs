using System;
using System.Collections;
using System.IO;

namespace Galvator.DecisionTools.NeuralNets
{
  /// <summary>
  /// MStructures: a class used for storage for model building and
  /// I/O of structured information
  /// </summary>
  internal class MStructures
  {

    /// <summary>
    /// This format code is checked first when loading, so files that are not in this format are
    /// rejected.
    /// </summary>
    internal const int MFORMAT_CODE = 225522 ;
    private const int MFORMAT_VERSION_MAJOR = 1;
    private const int MFORMAT_VERSION_MINOR = 0;

    internal Hashtable _mStructures;
    internal ArrayList _mStructureList;

    /// <summary>
    /// constructor
    /// should not be created outside assembly
    /// </summary>
    public MStructures()
    {
      _mStructures = new Hashtable();
      _mStructureList = new ArrayList();
    }

    public void AddExisting( MStructure theStructure )
    {
      // A duplicate ID makes Hashtable.Add throw before the list is touched, so the two
      // collections stay in step.
      _mStructures.Add( theStructure.MStructureID, theStructure );
      _mStructureList.Add( theStructure );
    }


    /// <summary>
    /// gets count of existing structure objects
    /// </summary>
    public int Count
    {
      get
      {
        return _mStructures.Count;
      }
    }

    /// <summary>
    /// Method of MStructures class that gets a MStructure by its MStructureID.
    /// Should not be used outside of NeuralNetEngine libraries.
    /// </summary>
    /// <param name="MStructureID"></param>
    /// <returns></returns>
    public MStructure this[ int MStructureID] 
    {
      get
      {
        return (MStructure)_mStructures[MStructureID];
      }
      
    }

    public void SaveToFile(string fileName , int fileContentsID )
    {
      int openState = 0;
      FileInfo fI = null;
      FileStream fS = null;
      BinaryWriter bW = null;
      try
      {
        fI = new FileInfo(fileName );
        // FileMode.Create truncates any existing file. The header that follows is four Int32
        // values, which take 16 bytes.
        fS = fI.Open( FileMode.Create,
          FileAccess.Write, FileShare.Read );
        openState = 1;
        bW = new BinaryWriter( fS );
        openState = 2;
        // write any header info.
        bW.Write( MFORMAT_CODE );
        bW.Write( fileContentsID );
        bW.Write( MFORMAT_VERSION_MAJOR );
        bW.Write( MFORMAT_VERSION_MINOR );

        MStructure theStructure = null;
        for ( int i = 0; i < this._mStructureList.Count; i++ )
        {
          theStructure = (MStructure)this._mStructureList[i];
          theStructure.WriteToStream( bW );
        }

      }
      catch
      {
        // On failure the partly written file is deleted, so no truncated file is left behind.
        if ( openState > 0 )
        {
          fS.Close();
          fI.Delete();
        }
        throw;
      }
      finally
      {
        // Closing the BinaryWriter also closes the underlying stream. Calling Close again on the
        // FileStream has no effect.
        if ( openState > 1 )
          bW.Close();
        if ( openState > 0 )
          fS.Close();
      }
      
        

    }

    /// <summary>
    /// Method of MStructures class that loads an MStructures object from a file.
    /// </summary>
    /// <param name="fileName">Name of the file.</param>
    /// <param name="maxStructuresToLoad">Set to nonzero to limit the number of structures to be loaded.</param>
    /// <param name="fileContentsID">Set to an integer indicating what type of object has been loaded.</param>
    public static MStructures LoadFromFile(
      string fileName, int maxStructuresToLoad, ref int fileContentsID )
    {


      MStructures retVal = new MStructures();

      int openState = 0;
      FileInfo fI = null;
      FileStream fS = null;
      BinaryReader bR = null;
      try
      {
        fI = new FileInfo(fileName );
        fS = fI.Open( FileMode.Open,
          FileAccess.Read, FileShare.Read );
        openState = 1;
        bR = new BinaryReader( fS );
        openState = 2;

        if ( fI.Length < 4 ) //need at least room for format code
        {
          throw new IOException( 
            "Incorrect file format (too short to be in Galvator MFormat)."); //should be FormatException, but no matter.
        }

        int code = bR.ReadInt32(); //int code
        if ( code != MFORMAT_CODE )
        {
          throw new IOException(
            "Incorrect file format (file does not have the expected Galvator MFormat).");
        }

        fileContentsID = bR.ReadInt32();

        int versionMajor = bR.ReadInt32();
        // Only a newer major version is rejected. The minor version is read but does not block
        // loading.
        if ( versionMajor > MFORMAT_VERSION_MAJOR )
        {
          throw new IOException(
            "File in later incompatible MFormat version.  Galvator product may need to be upgraded to read the file.");
        }
        int versionMinor = bR.ReadInt32();

        // read structures
        int structureCounter = 0;
        do
        {
          byte readByte = 0;
          MStructure newStructure = null;

          // Reaching the end of the file ends the loop normally.
          if ( !ReadByteIfExists( bR, ref readByte ) )
            break;

          // Any byte other than a begin code stops loading, and the structures read so far are
          // kept.
          if ( readByte != MStructure.MSTRUCTURE_BEGIN_CODE )
            break;

          newStructure = MStructure.ReadFromStream( bR );
          retVal.AddExisting( newStructure );
          structureCounter++;
        }
        // The limit applies only when maxStructuresToLoad is positive. Zero or a negative value
        // loads everything.
        while ( !(maxStructuresToLoad > 0 &&
          structureCounter == maxStructuresToLoad ) );


      }
      finally
      {
        if ( openState > 1 )
          bR.Close();
        if ( openState > 0 )
          fS.Close();
      }

        return retVal;

    } //end LoadFromFile

    /// <summary>
    /// Internal function
    /// </summary>
    /// <param name="br"></param>
    /// <param name="theByte"></param>
    /// <returns></returns>
    private static bool ReadByteIfExists( BinaryReader br, ref byte theByte )
    {
      bool gotByte = true;
      try
      {
        theByte = br.ReadByte();
      }
      catch
      {
        gotByte = false;
      }
      return gotByte;
    }
  }
}
