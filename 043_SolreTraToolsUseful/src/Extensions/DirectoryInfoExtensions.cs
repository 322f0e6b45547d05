/*
 * Computes a hash over a whole directory tree, and copies one tree into another. Hash runs the
 * tree through WriteToStream into a HashStream backed by Stream.Null, so the written bytes only
 * feed the algorithm. The serialization recurses depth-first. Each directory writes its
 * length-prefixed UTF-8 name and a start marker, then its subdirectories and its files, each group
 * sorted by invariant-culture name, then an end marker. The sorting keeps the digest independent
 * of enumeration order. CopyTo can scan for file collisions before it delegates to a recursive
 * overwriting copy.
 */
using System;
using System.IO;
using System.Linq;
using System.Security.Cryptography;
using System.Text;
using SolreTra.Tools.Useful.Extensions.Exceptions;
using SolreTra.Tools.Useful.IO;

namespace SolreTra.Tools.Useful.Extensions {
	public static class DirectoryInfoExtensions {
		public static byte[] Hash(this DirectoryInfo directory, HashAlgorithm algorithm) {
			using (var stream = new HashStream(Stream.Null, algorithm, false)) {
				WriteToStream(directory, stream);
				return stream.Hash();
			}
		}

		private static void WriteToStream(DirectoryInfo directory, Stream stream) {
			/*  write [_director-name:S8] */
			var name = Encoding.UTF8.GetBytes(directory.Name);
			// The prefix is the UTF-8 byte count, not the character count: a one-character name
			// "é" writes 2.
			stream.WriteUInt64((ulong) name.Length, Endianness.LittleEndian);
			stream.Write(name, 0, name.Length);

			/*  write [{dir-sig}] */
			stream.WriteUInt64(0x07A11401, Endianness.LittleEndian); // dir-sig

			/*  for each [directory] in [{dir-sig}] write [directory] */
			foreach (var subdir in directory.EnumerateDirectories().OrderBy(di => di.Name,
				StringComparer.InvariantCulture))
				WriteToStream(subdir, stream); // recursive

			/*  for each [file] write [name:S8][length:f][bytes:L] */
			foreach (var file in directory.EnumerateFiles().OrderBy(fi => fi.Name, StringComparer.InvariantCulture)) {
				var fileName = Encoding.UTF8.GetBytes(file.Name);

				stream.WriteUInt64((ulong) fileName.Length, Endianness.LittleEndian);
				stream.Write(fileName, 0, fileName.Length);

				// Writing the length before the contents keeps each file's bytes separable from
				// the next entry's name.
				stream.WriteUInt64((ulong) file.Length, Endianness.LittleEndian);

				file.WriteTo(stream);
			}

			/*  write end of directory */
			stream.WriteUInt64(0x07A11402, Endianness.LittleEndian);
		}

		public static DirectoryInfo CopyTo(this DirectoryInfo directory, string destination,
			DirectoryCopyOptions copyOptions) {
			if (copyOptions == DirectoryCopyOptions.MergeNoOverwrite) {
				var collisions = ListFileCollisions(directory, destination);
				// The exception is thrown before anything is copied, so a collision leaves the
				// destination unchanged.
				if (collisions.Count > 0) throw new DirectoryCopyCollisionException(collisions);
			}

			// Every option other than MergeNoOverwrite skips the check and overwrites existing
			// files.
			return CopyDirectoryWithOverwrite(directory, destination);
		}

		private static System.Collections.Generic.List<string> ListFileCollisions(DirectoryInfo directory,
			string destination) {
			var collisions = new System.Collections.Generic.List<string>();
			foreach (var file in directory.EnumerateFiles()) {
				var destFile = Path.Combine(destination, file.Name);
				if (File.Exists(destFile)) collisions.Add(destFile);
			}

			foreach (var subDir in directory.EnumerateDirectories()) {
				var destSubDir = Path.Combine(destination, subDir.Name);
				// A subdirectory that is missing at the destination cannot hold collisions, so the
				// scan does not descend into it.
				if (Directory.Exists(destSubDir)) collisions.AddRange(ListFileCollisions(subDir, destSubDir));
			}

			return collisions;
		}

		private static DirectoryInfo CopyDirectoryWithOverwrite(DirectoryInfo directory, string destination) {
			var destinationInfo = Directory.CreateDirectory(destination);
			foreach (var file in directory.EnumerateFiles()) file.CopyTo(Path.Combine(destination, file.Name), true);

			foreach (var subDir in directory.EnumerateDirectories())
				CopyDirectoryWithOverwrite(subDir, Path.Combine(destination, subDir.Name));

			return destinationInfo;
		}
	}
}
