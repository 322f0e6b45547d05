// Stand-in for the Schematrix.Unrar wrapper of unrar.dll (a Windows DLL, not served). It keeps the
// wrapper's calls (Open, ReadHeader, ExtractToDirectory, Close) and hands the reading of the RAR
// archive on to SharpCompress.
using System;
using System.Collections.Generic;
using System.IO;
using SharpCompress.Archives;
using SharpCompress.Archives.Rar;
using SharpCompress.Common;

namespace Schematrix
{
    public class Unrar : IDisposable
    {
        public enum OpenMode
        {
            List = 0,
            Extract = 1
        }

        private RarArchive archive;
        private IEnumerator<RarArchiveEntry> entries;

        public string DestinationPath { get; set; } = string.Empty;

        private RarArchiveEntry CurrentFile => entries?.Current;

        public void Open(string archivePathName, OpenMode openMode)
        {
            Close();
            archive = RarArchive.Open(archivePathName);
            entries = archive.Entries.GetEnumerator();
        }

        /// <summary>Moves to the next entry of the archive; false at its end.</summary>
        public bool ReadHeader()
        {
            if (entries == null)
            {
                throw new InvalidOperationException("Archive is not open.");
            }
            return entries.MoveNext();
        }

        /// <summary>Extracts the current entry below the given folder, keeping its path.</summary>
        public void ExtractToDirectory(string destinationPath)
        {
            RarArchiveEntry entry = CurrentFile ?? throw new InvalidOperationException("No current file.");
            if (!entry.IsDirectory)
            {
                entry.WriteToDirectory(destinationPath, new ExtractionOptions { ExtractFullPath = true, Overwrite = true });
            }
        }

        public void Close()
        {
            entries?.Dispose();
            archive?.Dispose();
            entries = null;
            archive = null;
        }

        public void Dispose() => Close();
    }

    public class DataAvailableEventArgs : EventArgs { }

    public class ExtractionProgressEventArgs : EventArgs { }

    public class MissingVolumeEventArgs : EventArgs { }

    public class NewFileEventArgs : EventArgs { }

    public class NewVolumeEventArgs : EventArgs { }

    public class PasswordRequiredEventArgs : EventArgs { }
}
