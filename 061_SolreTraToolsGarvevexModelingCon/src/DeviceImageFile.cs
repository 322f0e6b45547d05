using System;
using System.IO;

namespace SolreTra.Tools.Garvevex.Modeling.Control
{
	/// <summary>
	/// Describes a file within a firmware image.
	/// </summary>
	public class DeviceImageFile
	{
		/// <summary>
		/// Creates a new <see cref="DeviceImageFile" /> instance.
		/// </summary>
		/// <param name="fileID">The file identifier within the device image's file name space.</param>
		/// <param name="loader">A function to create a readable stream for the file data.</param>
		/// <param name="dataLength">The length of the file data, if known.</param>
		/// <param name="version">The unparsed version from the manifest.</param>
		internal DeviceImageFile(uint fileID, Func<Stream> loader, long? dataLength, string version)
		{
			FileID = fileID;
			Loader = loader;
			DataLength = dataLength;
			// A missing or unparseable version leaves Version null instead of failing.
			if (version != null && Version.TryParse(version, out var info))
			{
				Version = info;
			}
		}

		/// <summary>
		/// Gets the file identifier within the device image's file name space.
		/// </summary>
		public uint FileID { get; }

		/// <summary>
		/// Gets a delegate to create a new stream that will be used to read the
		/// contents of the file.
		/// </summary>
		public Func<Stream> Loader { get; }

		/// <summary>
		/// Gets the length of the file when decompressed, if known.
		/// </summary>
		/// <value>
		/// The length of the file in bytes, or <c>null</c> if the size is unknown.
		/// </value>
		public long? DataLength { get; internal set; }

		/// <summary>
		/// Gets the version of the image file, when known.
		/// </summary>
		public Version Version { get; internal set; }
	}
}
