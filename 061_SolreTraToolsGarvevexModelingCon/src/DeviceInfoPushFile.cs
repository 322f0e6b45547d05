namespace SolreTra.Tools.Garvevex.Modeling.Control
{
	/// <summary>
	/// Describes the information about a file that may be pushed to a device from the control engine.
	/// </summary>
	public class DeviceInfoPushFile
	{
		/// <summary>
		/// Creates a new <see cref="DeviceInfoPushFile" /> instance.
		/// </summary>
		/// <param name="fileID">The file's identifier within the device code space.</param>
		/// <param name="pushStrategy">The push strategy for the file.</param>
		/// <param name="pushCompression">The push compression for the file.</param>
		/// <param name="sizeLimit">The file size limit in bytes, if any.</param>
		internal DeviceInfoPushFile(uint fileID, FilePushStrategy pushStrategy, FileCompression pushCompression, long? sizeLimit)
		{
			FileID = fileID;
			PushStrategy = pushStrategy;
			Compression = pushCompression;
			FileSizeLimit = sizeLimit;
		}

		/// <summary>
		/// Gets the file's identifier within the device code space.
		/// </summary>
		public uint FileID { get; }

		/// <summary>
		/// Gets the strategy used to push the file to the device.
		/// </summary>
		public FilePushStrategy PushStrategy { get; }

		/// <summary>
		/// Gets the compression the device accepts for the file.
		/// </summary>
		public FileCompression Compression { get; }

		/// <summary>
		/// Gets the value in bytes of the max file size if the file has a size limit.
		/// </summary>
		public long? FileSizeLimit { get; }

		public override bool Equals(object obj)
		{
			// Two null size limits compare equal; a null and any number do not.
			return obj is DeviceInfoPushFile info
				&& FileID == info.FileID
				&& PushStrategy == info.PushStrategy
				&& Compression == info.Compression
				&& FileSizeLimit == info.FileSizeLimit;
		}

		public override int GetHashCode()
		{
			unchecked
			{
				// Same unchecked field-by-field combination as the pull file; must cover the same
				// fields that Equals compares.
				int hashCode = 1384513288;
				hashCode = hashCode * -1521134295 + FileID.GetHashCode();
				hashCode = hashCode * -1521134295 + PushStrategy.GetHashCode();
				hashCode = hashCode * -1521134295 + Compression.GetHashCode();
				// A null limit hashes to zero.
				hashCode = hashCode * -1521134295 + FileSizeLimit.GetHashCode();
				return hashCode;
			}
		}
	}
}
