/*
 * Hashes a file's contents by copying them through a HashStream over Stream.Null. Also copies a
 * file's bytes into a caller's stream without disposing that stream.
 */
using System.IO;
using System.Security.Cryptography;
using SolreTra.Tools.Useful.IO;

namespace SolreTra.Tools.Useful.Extensions {
	public static class FileInfoExtensions {
		public static byte[] Hash(this FileInfo file, HashAlgorithm algorithm) {
			using (var inputStream = file.OpenRead()) {
				using (var hashStream = new HashStream(Stream.Null, algorithm, false)) {
					inputStream.CopyTo(hashStream);
					return hashStream.Hash();
				}
			}
		}

		public static void WriteTo(this FileInfo file, Stream stream) {
			using (var fileStream = file.OpenRead()) fileStream.CopyTo(stream);
		}
	}
}
