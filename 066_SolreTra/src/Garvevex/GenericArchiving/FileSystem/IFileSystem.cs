/*
 * Wraps file and directory operations behind an interface whose overloads follow System.IO. It
 * covers directory and file listing, with an optional search pattern and SearchOption, whole-file
 * text, line and byte reads and writes, existence checks, deletion and path joining. Code written
 * against it can be given another implementation.
 */
using System.IO;

namespace SolreTra.Garvevex.GenericArchiving.FileSystem
{
    public interface IFileSystem
    {
        bool DirectoryExists(string path);
        void CreateDirectory(string path);
        string[] GetDirectories(string path);
        string[] GetDirectories(string path, string searchPattern);
        string[] GetDirectories(string path, string searchPattern, SearchOption searchOption);

        string[] GetFiles(string path);
        string[] GetFiles(string path, string searchPattern);
        string[] GetFiles(string path, string searchPattern, SearchOption searchOption);

        string GetNameOfDirectory(string path);

        bool FileExists(string path);

        void WriteAllText(string path, string contents);
        void WriteAllLines(string path, string[] contents);

        void WriteAllBytes(string path, byte[] bytes);

        string ReadAllText(string path);
        string[] ReadAllLines(string path);
        byte[] ReadAllBytes(string path);

        string GetFileName(string path, bool includeExtension);

        void DeleteFile(string path);

        string PathCombine(string path1, string path2);
    }
}
