/*
 * Implements IFileSystem by handing each call straight to the static Directory, File and Path
 * members of System.IO, with no checks of its own. Exceptions from those members therefore reach
 * the caller unchanged. The class holds no state, so one instance can be shared.
 */
using System.IO;

namespace SolreTra.Garvevex.GenericArchiving.FileSystem
{
    /// <summary>
    /// The IFileSystem of the real file system, through System.IO.
    /// </summary>
    public class FileSystem : IFileSystem
    {
        public bool DirectoryExists(string path) { return Directory.Exists(path); }

        /// <summary>
        /// Directory.CreateDirectory also creates any missing parents and does nothing if the
        /// directory already exists.
        /// </summary>
        public void CreateDirectory(string path) { Directory.CreateDirectory(path); }

        public string[] GetDirectories(string path) { return Directory.GetDirectories(path); }

        public string[] GetDirectories(string path, string searchPattern) { return Directory.GetDirectories(path, searchPattern); }

        public string[] GetDirectories(string path, string searchPattern, SearchOption searchOption) { return Directory.GetDirectories(path, searchPattern, searchOption); }

        public string[] GetFiles(string path) { return Directory.GetFiles(path); }

        public string[] GetFiles(string path, string searchPattern) { return Directory.GetFiles(path, searchPattern); }

        public string[] GetFiles(string path, string searchPattern, SearchOption searchOption) { return Directory.GetFiles(path, searchPattern, searchOption); }

        /// <summary>
        /// DirectoryInfo.Name is the last path segment, so "C:\a\b" gives "b"; the directory need
        /// not exist.
        /// </summary>
        public string GetNameOfDirectory(string path) { return new DirectoryInfo(path).Name; }

        public bool FileExists(string path) { return File.Exists(path); }

        /// <summary>
        /// File.WriteAllText replaces the contents of an existing file.
        /// </summary>
        public void WriteAllText(string path, string contents) { File.WriteAllText(path, contents); }

        public void WriteAllLines(string path, string[] contents) { File.WriteAllLines(path, contents); }

        public void WriteAllBytes(string path, byte[] bytes) { File.WriteAllBytes(path, bytes); }

        public string ReadAllText(string path) { return File.ReadAllText(path); }

        public string[] ReadAllLines(string path) { return File.ReadAllLines(path); }

        public byte[] ReadAllBytes(string path) { return File.ReadAllBytes(path); }

        /// <summary>
        /// For "x\report.txt" this gives "report.txt", or "report" when includeExtension is false.
        /// </summary>
        public string GetFileName(string path, bool includeExtension)
        {
            return includeExtension ? Path.GetFileName(path) : Path.GetFileNameWithoutExtension(path);
        }

        public void DeleteFile(string path) { File.Delete(path); }

        /// <summary>
        /// If path2 is rooted, Path.Combine returns path2 and ignores path1.
        /// </summary>
        public string PathCombine(string path1, string path2) { return Path.Combine(path1, path2); }
    }
}
