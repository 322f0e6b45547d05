/*
 * Compresses a source file into a gzip file at the path given to the constructor, and restores
 * that file to a destination, holding the whole content in memory both ways. Both methods turn an
 * IOException into false and otherwise return true; other exception types reach the caller.
 */
using System.IO;
using System.IO.Compression;

namespace SolreTra.Garvevex.DataAccess.Synchronization.Common.Compression
{
    public class GZipFile
    {
        private const int BlockSize = 8192;
        private string file;

        public GZipFile(string file)
        {
            this.file = file;
        }
        public bool Compress(string source)
        {
            try
            {
                byte[] buffer = File.ReadAllBytes(source);
                byte[] zippedData;
                using (MemoryStream memoryStream = new MemoryStream())
                {
                    // The GZipStream is disposed before ToArray is called, so its final block and
                    // trailer are already in the memory stream.
                    using (GZipStream gZipStream = new GZipStream(memoryStream, CompressionMode.Compress))
                    {
                        gZipStream.Write(buffer, 0, buffer.Length);
                        gZipStream.Flush();
                    }
                    zippedData = memoryStream.ToArray();
                }

                File.WriteAllBytes(file, zippedData);

            }
            catch (IOException)
            {
                return false;
            }
            return true;
        }

        internal bool Decompress(string destination)
        {
            try
            {
                byte[] zippedData = File.ReadAllBytes(file);

                // The first two bytes 0x1f 0x8b mark gzip data. A file without them is copied to
                // the destination unchanged, so decompressing a plain file still succeeds.
                if (zippedData.Length >= 2 && zippedData[0] == 0x1f && zippedData[1] == 0x8b)
                {
                    byte[] decompressedData;
                    using (MemoryStream stream = new MemoryStream(zippedData))
                    {
                        using (GZipStream gZipStream = new GZipStream(stream, CompressionMode.Decompress))
                        {
                            MemoryStream decompressedStream = new MemoryStream();
                            gZipStream.CopyTo(decompressedStream);
                            decompressedStream.Position = 0;
                            decompressedData = decompressedStream.ToArray();
                        }
                    }

                    File.WriteAllBytes(destination, decompressedData);
                }
                else
                {
                    File.WriteAllBytes(destination, zippedData);
                }
            }
            catch (IOException)
            {
                return false;
            }
            return true;
        }
    }
}
