using System;
using System.Collections.Generic;
using System.IO;
using SolreTra.Tools.Packaging;
using SolreTra.Tools.Packaging.Bundles;
using Microsoft.Extensions.Logging;

namespace SolreTra.Tools.Garvevex.Modeling.Control
{
	/// <summary>
	/// Represents a device type image that can be updated to a device.
	/// </summary>
	public class DeviceImageFeature : DeviceFeature
	{
		/// <summary>
		/// Backing field for Files.
		/// </summary>
		private readonly Dictionary<uint, DeviceImageFile> _Files = new Dictionary<uint, DeviceImageFile>(2);

		/// <summary>
		/// Creates a new <see cref="DeviceImageFeature" /> instance.
		/// </summary>
		/// <param name="feature">The feature that defines the relevant device type.</param>
		internal DeviceImageFeature(Feature feature, ILogger log)
			: base(feature, log)
		{
			// A feature without a readable .builds entry cannot be constructed.
			if (!(feature.Contents[".builds"] is ReadableFileEntry buildsEntry))
			{
				throw new InvalidDataException("Images feature is missing .builds");
			}

			using (var stream = buildsEntry.OpenFile())
			using (var reader = new StreamReader(stream))
			{
				string line;
				while ((line = reader.ReadLine()) != null)
				{
					// Each line is expected as fileID=version; a line with no '=' makes parts[1]
					// throw IndexOutOfRange.
					string[] parts = line.Split('=');
					if (!UInt32.TryParse(parts[0], out uint fileID))
					{
						Log.LogError("{Bundle}: invalid .builds line: {line}", Source.PackageIdentifier, line);
						// Parsing stops at the first bad line, keeping the files read so far; the
						// constructor still succeeds.
						return;
					}
					// The image entry is looked up by the raw text before '=', not by the parsed
					// number, so "07" and "7" name different entries.
					if (!(feature.Contents[parts[0]] is ReadableFileEntry imageEntry))
					{
						Log.LogError("{Bundle}: no entry corresponding to .builds {FileID}", Source.PackageIdentifier, fileID);
						return;
					}

					// The loader opens a fresh stream on each call; callers own and must dispose
					// what it returns.
					var fileDescriptor = new DeviceImageFile(
						fileID,
						loader: () => imageEntry.OpenFile(),
						imageEntry.UncompressedSize,
						parts[1]
					);
					// Add throws on a repeated file ID, which fails the constructor.
					_Files.Add(fileDescriptor.FileID, fileDescriptor);
				}
			}
		}

		/// <summary>
		/// Gets a collection of files that can be updated by this image.
		/// </summary>
		public IReadOnlyDictionary<uint, DeviceImageFile> Files
		{
			get { return _Files; }
		}
	}
}
