using System;
using Galvator.DecisionTools.NeuralEngine;

namespace Galvator.DecisionTools.NeuralNets
{
	#region FileHeader

	/// <summary>
	/// Header of a serialization file, holding the version of the library that serialized the file, the minimum
	/// library version that may deserialize it, and the length of the engine file stream.
	/// The header is not serialized as a whole; instead its constituent fields are serialized one by one.
	/// </summary>
	[Serializable]
	internal sealed class FileHeader : System.Runtime.Serialization.ISerializable
	{
		internal Version _serializingLibVersion;
		internal Version _minDeserializingLibVersion;
		internal long _engineFileStreamLength;

		/// <summary>
		/// Compares all three fields by value. A null header or a null version throws.
		/// </summary>
		public bool IsEqual(FileHeader header)
		{
			if(!_serializingLibVersion.Equals(header._serializingLibVersion))
				return false;
			if(!_minDeserializingLibVersion.Equals(header._minDeserializingLibVersion))
				return false;
			if(!_engineFileStreamLength.Equals(header._engineFileStreamLength))
				return false;

			return true;
		}

		public void GetObjectData(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext sc)
		{
			// Each Version is written as four Int32 parts and rebuilt with the four-part
			// constructor, which rejects negative parts. Build and Revision read -1 when
			// undefined, so both versions need all four parts set.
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

		public FileHeader(System.Version serializingLibVersion, System.Version minDeserializingLibVersion, long engineFileStreamLength)
		{
			_serializingLibVersion = serializingLibVersion;
			_minDeserializingLibVersion = minDeserializingLibVersion;
			_engineFileStreamLength = engineFileStreamLength;
		}

		/// <summary>
		/// These keys must match those written in GetObjectData exactly. A missing key makes the
		/// SerializationInfo getter throw.
		/// </summary>
		internal FileHeader(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext sc)
		{
			_serializingLibVersion = new System.Version(
				info.GetInt32("_serializingLibVersionMajor"),
				info.GetInt32("_serializingLibVersionMinor"),
				info.GetInt32("_serializingLibVersionBuild"),
				info.GetInt32("_serializingLibVersionRevision"));
			_minDeserializingLibVersion = new System.Version(
				info.GetInt32("_minDeserializingLibVersionMajor"),
				info.GetInt32("_minDeserializingLibVersionMinor"),
				info.GetInt32("_minDeserializingLibVersionBuild"),
				info.GetInt32("_minDeserializingLibVersionRevision"));
			_engineFileStreamLength = info.GetInt64("_engineFileStreamLength");
		}	// End of special constructor to support serialization

		public System.Version SerializingLibVersion
		{get{return _serializingLibVersion;}}

		public System.Version MinDeserializingLibVersion
		{get{return _minDeserializingLibVersion;}}

		public long EngineFileStreamLength
		{get{return _engineFileStreamLength;}}

	}	// End of class FileHeader

	#endregion FileHeader

}	// End of namespace Galvator.DecisionTools.NeuralNets
