/*
 * A serializable header that records the library version that wrote a file, the oldest library
 * version allowed to read it, and the length of the engine file stream. Each Version is written as
 * four separate integer entries and rebuilt from them by the serialization constructor. IsEqual
 * compares the three values one after another.
 */
using System;
using System.Runtime.Serialization;

namespace Galvator.DecisionTools.NeuralNets 
{
	[Serializable]
	internal sealed class FileHeader : System.Runtime.Serialization.ISerializable
	{
		internal Version _serializingLibVersion;
		internal Version _minDeserializingLibVersion;
		internal long _engineFileStreamLength;

		/// <summary>
		/// Compares the writer version, then the minimum reader version, then the stream length,
		/// and returns false at the first difference.
		/// </summary>
		public bool IsEqual(FileHeader header)
		{
			if (!_serializingLibVersion.Equals(header._serializingLibVersion))
			{
				return false;
			}

			if (!_minDeserializingLibVersion.Equals(header._minDeserializingLibVersion))
			{
				return false;
			}

			if (!_engineFileStreamLength.Equals(header._engineFileStreamLength))
			{
				return false;
			}

			return true;
		}

		/// <summary>
		/// Each Version is split into Major, Minor, Build and Revision, and the entry names must
		/// match the ones read in the serialization constructor.
		/// </summary>
		public void GetObjectData(SerializationInfo info, StreamingContext sc)
		{
			info.AddValue("_serializingLibVersionMajor", _serializingLibVersion.Major);
			info.AddValue("_serializingLibVersionMinor", _serializingLibVersion.Minor);
			info.AddValue("_serializingLibVersionBuild", _serializingLibVersion.Build);
			info.AddValue("_serializingLibVersionRevision", _serializingLibVersion.Revision);
			info.AddValue("_minDeserializingLibVersionMajor", _minDeserializingLibVersion.Major);
			info.AddValue("_minDeserializingLibVersionMinor", _minDeserializingLibVersion.Minor);
			info.AddValue("_minDeserializingLibVersionBuild", _minDeserializingLibVersion.Build);
			info.AddValue("_minDeserializingLibVersionRevision", _minDeserializingLibVersion.Revision);
			info.AddValue("_engineFileStreamLength", _engineFileStreamLength);
		}

		public FileHeader(Version serializingLibVersion, Version minDeserializingLibVersion, long engineFileStreamLength)
		{
			_serializingLibVersion = serializingLibVersion;
			_minDeserializingLibVersion = minDeserializingLibVersion;
			_engineFileStreamLength = engineFileStreamLength;
		}

		internal FileHeader(SerializationInfo info, StreamingContext sc)
		{
			// The Version is rebuilt from the four integers stored by GetObjectData, in the same
			// order.
			_serializingLibVersion = new Version(info.GetInt32("_serializingLibVersionMajor"), info.GetInt32("_serializingLibVersionMinor"), info.GetInt32("_serializingLibVersionBuild"), info.GetInt32("_serializingLibVersionRevision"));
			_minDeserializingLibVersion = new Version(info.GetInt32("_minDeserializingLibVersionMajor"), info.GetInt32("_minDeserializingLibVersionMinor"), info.GetInt32("_minDeserializingLibVersionBuild"), info.GetInt32("_minDeserializingLibVersionRevision"));
			_engineFileStreamLength = info.GetInt64("_engineFileStreamLength");
		}
		
		public Version SerializingLibVersion 
		{
			get {return _serializingLibVersion;} 
		}

		public Version MinDeserializingLibVersion 
		{
			get {return _minDeserializingLibVersion;} 
		}
		
		public long EngineFileStreamLength 
		{
			get {return _engineFileStreamLength;} 
		}
	}
}
