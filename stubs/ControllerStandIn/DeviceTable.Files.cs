// The files of the stand-in's devices, as the device service (Device.asmx) moves them for 067's
// FileTransferWeb: base64 text in pieces, written in order within a session and kept when finalized,
// read back piece by piece (as the product's FileTransfer does on a device's disk). And the tool's
// archives (071): one per site of the table, with the operation started on it.
using System;
using System.Collections.Generic;
using System.Linq;

namespace ControllerStandIn
{
    public partial class DeviceTable
    {
        /// <summary>Characters of base64 text in one piece (FileTransfer's default).</summary>
        public const int FilePieceSize = 32768;
        /// <summary>The code of a file or archive operation the table refuses.</summary>
        public const uint OperationRefused = 1;

        readonly Dictionary<(string Device, string Path), (byte[] Data, DateTime Modified)> files = new Dictionary<(string, string), (byte[], DateTime)>();
        readonly Dictionary<(string Device, string Path, string Session), List<string>> uploads = new Dictionary<(string, string, string), List<string>>();
        readonly Dictionary<string, string> archiveOperations = new Dictionary<string, string>();

        /// <summary>Adds a piece to the file being written; a piece already written is ignored, one ahead of the next is refused.</summary>
        public void PostFile(string reference, string path, int piece, string data, string session)
        {
            var key = (Find(reference).Reference, path, session);
            lock (gate)
            {
                if (!uploads.TryGetValue(key, out var pieces))
                    uploads[key] = pieces = new List<string>();
                if (piece > pieces.Count)
                    throw new DeviceTableException(OperationRefused, $"Received piece {piece}, but expected piece {pieces.Count}", reference);
                if (piece == pieces.Count)
                    pieces.Add(data);
            }
        }

        /// <summary>Stores the written pieces as the file at <paramref name="path"/>.</summary>
        public void FinalizeFile(string reference, string path, string session)
        {
            var key = (Find(reference).Reference, path, session);
            lock (gate)
            {
                if (!uploads.TryGetValue(key, out var pieces))
                    throw new DeviceTableException(OperationRefused, "Nothing written to " + path, reference);
                files[(key.Item1, path)] = (System.Convert.FromBase64String(string.Concat(pieces)), DateTime.Now);
                uploads.Remove(key);
            }
        }

        /// <summary>A file's time of change and the number of pieces it is read in.</summary>
        public (DateTime Modified, long Pieces) FileInfo(string reference, string path)
        {
            var file = File(reference, path);
            return (file.Modified, (Base64Length(file.Data) + FilePieceSize - 1) / FilePieceSize);
        }

        /// <summary>One piece of a file's base64 text.</summary>
        public string GetFile(string reference, string path, int piece)
        {
            var text = System.Convert.ToBase64String(File(reference, path).Data);
            if (piece < 0 || (long)piece * FilePieceSize >= text.Length)
                throw new DeviceTableException(OperationRefused, $"Actual File: {path}, Piece Number: {piece}", reference);
            return text.Substring(piece * FilePieceSize, Math.Min(FilePieceSize, text.Length - piece * FilePieceSize));
        }

        /// <summary>Drops what a session wrote but did not finalize; deletes the file itself on request.</summary>
        public void DoneWithTempFile(string reference, string path, bool forWriting, bool deleteOriginal, string session)
        {
            var device = Find(reference).Reference;
            lock (gate)
            {
                if (forWriting)
                    uploads.Remove((device, path, session));
                if (deleteOriginal)
                    files.Remove((device, path));
            }
        }

        (byte[] Data, DateTime Modified) File(string reference, string path)
        {
            var device = Find(reference).Reference;
            lock (gate)
                return files.TryGetValue((device, path), out var file) ? file
                    : throw new DeviceTableException(OperationRefused, "File not found: " + path, reference);
        }

        static long Base64Length(byte[] data) => (data.Length + 2) / 3 * 4;

        /// <summary>The archives: one per site that objects of the table name, with the operation started on each.</summary>
        public IEnumerable<(string Name, string Operation)> Archives()
        {
            lock (gate)
                return objects.Keys.Select(r => r.Substring(0, Math.Max(0, r.IndexOf(':')))).Where(s => s.Length > 0).Distinct()
                    .Select(s => (s, archiveOperations.TryGetValue(s, out var operation) ? operation : null)).ToList();
        }

        /// <summary>Starts an operation on an archive; one runs at a time.</summary>
        public void StartArchiveOperation(string archive, string operation)
        {
            var known = Archives().FirstOrDefault(a => a.Name == archive);
            lock (gate)
            {
                if (known.Name == null)
                    throw new DeviceTableException(OperationRefused, "Unknown archive " + archive);
                if (known.Operation != null)
                    throw new DeviceTableException(OperationRefused, $"{known.Operation} is running on archive {archive}");
                archiveOperations[archive] = operation;
            }
        }
    }
}
