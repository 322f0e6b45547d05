namespace SolreTra.Tools.Garvevex.Modeling.Control
{
	/// <summary>
	/// Describes the information about a file that a device may send to the control engine using "pull".
	/// </summary>
	public class DeviceInfoPullFile
	{
		/// <summary>
		/// Creates a new <see cref="DeviceInfoPullFile" /> instance.
		/// </summary>
		/// <param name="fileID">The file's identifier within the device code space.</param>
		/// <param name="pushCompression">The compression for the file.</param>
		/// <param name="filterLevel">The filter level for the file.</param>
		internal DeviceInfoPullFile(uint fileID, FileCompression pushCompression, PullFilterLevel filterLevel)
		{
			FileID = fileID;
			Compression = pushCompression;
			FilterLevel = filterLevel;
		}

		/// <summary>
		/// Gets the file's identifier within the device code space.
		/// </summary>
		public uint FileID { get; }

		/// <summary>
		/// Gets the compression used for the file.
		/// </summary>
		public FileCompression Compression { get; }

		/// <summary>
		/// Filter level
		/// </summary>
		public PullFilterLevel FilterLevel { get; }

		public override bool Equals(object obj)
		{
			// Value equality over all fields, so entries parsed from the same XML compare equal.
			return obj is DeviceInfoPullFile info &&
				FileID == info.FileID &&
				Compression == info.Compression &&
				FilterLevel == info.FilterLevel;
		}

		public override int GetHashCode()
		{
			unchecked
			{
				// Combines fields in order with unchecked multiplication so overflow wraps instead
				// of throwing.
				int hashCode = 1384513288;
				hashCode = hashCode * -1521134295 + FileID.GetHashCode();
				hashCode = hashCode * -1521134295 + Compression.GetHashCode();
				hashCode = hashCode * -1521134295 + FilterLevel.GetHashCode();
				return hashCode;
			}
		}
	}
}
