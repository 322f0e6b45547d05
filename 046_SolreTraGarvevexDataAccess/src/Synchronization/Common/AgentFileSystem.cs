using SolreTra.Garvevex.DataAccess.Synchronization.Common.Compression;
using System;
using System.Globalization;
using System.IO;
using System.Threading;

namespace SolreTra.Garvevex.DataAccess.Synchronization.Common
{
    /// <summary>
    /// Class to handle the file related operations in Garvevex&#174; DX Site Director
    /// </summary>
    internal class AgentFileSystem
    {
        private readonly Stream stream;
        private readonly ulong blockSize;
        private readonly long totalBlocks;

        /// <summary>
        /// Initializes a new instance of the AgentFileSystem class
        /// </summary>
        /// <param name="fileName">Name of the Static.pss file to be downloaded</param>
        internal AgentFileSystem(string fileName)
        {
            try
            {
                // FileMode.Create truncates an existing file, so each upload overwrites the
                // previous copy.
                this.stream = new FileStream(fileName, FileMode.Create);
            }
            catch (Exception)
            {
                // sometimes, the FEC and the Site Director are not in sync. 
                // A delay makes them synchronize
                Thread.Sleep(50);

                // On the retry the parent folder is created and the open is tried once more; a
                // second failure is not caught and reaches the caller.
                var parent = Directory.GetParent(fileName);
                parent.Create();
                this.stream = new FileStream(fileName, FileMode.Create);
            }
        }

        /// <summary>
        /// Initializes a new instance of the AgentFileSystem class
        /// </summary>
        /// <param name="stream">Input stream</param>
        /// <param name="size">Block size</param>
        internal AgentFileSystem(Stream stream, ulong size)
        {
            this.stream = stream;
            this.blockSize = size;
            // Count of blocks, plus one. For example, 1000 bytes with size 256 gives 3 + 1 = 4
            // blocks, and 1024 bytes gives 4 + 1 = 5, where the last block is empty. A size of
            // zero throws DivideByZeroException.
            this.totalBlocks = (this.stream.Length / (long)this.blockSize) + 1;
        }

        #region Finalizer

        /// <summary>
        /// Destructor for AgentFileSystem class
        /// </summary>
        ~AgentFileSystem()
        {
            this.Close();
        }

        #endregion

        /// <summary>
        /// Converts the moz file to moi file
        /// </summary>
        /// <param name="dirName">directory name</param>
        internal static void ConvertMozToMoi(string dirName)
        {
            var dirFileSystem = new DirectoryInfo(dirName);
            if (dirFileSystem.Exists != true)
            {
                throw new AgentException(string.Format(CultureInfo.CurrentUICulture, AgentString.Get("Trace0084"), dirName));
            }

            // Exactly one .moz file must be in the folder; zero or several is an error.
            FileInfo[] files = dirFileSystem.GetFiles("*.moz");
            if (files.Length != 1)
            {
                throw new AgentException(string.Format(CultureInfo.CurrentUICulture, AgentString.Get("Trace0085"), dirName));
            }

            var mozFile = files[0].FullName;
            // Replace changes every ".moz" in the full path, including in folder names.
            var moiFile = mozFile.Replace(".moz", ".moi");

            var gzipFile = new GZipFile(mozFile);
            bool res = gzipFile.Decompress(moiFile);
            if (res != true)
            {
                throw new AgentException(string.Format(CultureInfo.CurrentUICulture, AgentString.Get("Trace0083"), dirName));
            }
        }

        /// <summary>
        /// Reads a block of data from the file
        /// </summary>
        /// <param name="blockNumber">Block Number to be read</param>
        /// <returns>Data in the block</returns>
        internal MemoryStream DataBlock(int blockNumber)
        {
            // A block number past the end closes the stream and returns null, and this reader can
            // then no longer be used.
            if (blockNumber < this.totalBlocks)
            {
                // the block number to be read in the file
                this.stream.Position = blockNumber * (long)this.blockSize;

                // this stream would contain the exact data which should be passed across
                try
                {
                    var block = new byte[this.blockSize];
                    var numRead = this.stream.Read(block, 0, block.Length);
                    // The last block can be shorter; the MemoryStream is limited to the bytes
                    // actually read.
                    return new MemoryStream(block, 0, numRead);
                }
                catch (Exception ex)
                {
                    this.stream.Close();
                    string exceptionString = string.Format(CultureInfo.CurrentUICulture, AgentString.Get("Err0141"), blockNumber);
                    AgentLog.WriteError(typeof(AgentFileSystem), "DataBlock", exceptionString);
                    // Only the inner exception of the caught error is kept, which may be null.
                    throw new AgentException(exceptionString, ex.InnerException);
                }
            }
            else
            {
                this.stream.Close();
            }

            return null;
        }

        /// <summary>
        /// The stream position is never moved, so data is appended in call order.
        /// </summary>
        internal void Write(byte[] data, int count)
        {
            // Seek not required since writes are always appended
            this.stream.Write(data, 0, count);
        }

        // Closes the underlying stream
        internal void Close()
        {
            if (this.stream != null)
            {
                this.stream.Close();
            }
        }
    }
}
