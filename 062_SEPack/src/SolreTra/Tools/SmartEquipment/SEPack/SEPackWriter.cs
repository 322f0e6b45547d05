using SolreTra.Tools.Useful.IO;
using Nito.HashAlgorithms;
using System;
using System.Buffers;
using System.Collections.Generic;
using System.Linq;
using System.IO;
using System.IO.Compression;
using System.Runtime.CompilerServices;
using System.Text;
using crc32 = Nito.HashAlgorithms.CRC32;

namespace SolreTra.Tools.SmartEquipment.SEPack
{
  /// <summary>
  /// An SEPK writer that compresses each file into memory when it is added. It uses the file size to
  /// determine what the in-memory size will be for part of the output file, and will dispose of the
  /// compressed memory objects after writing them into the output file.
  /// </summary>
  public sealed class SEPackWriter : IDisposable
  {
    /// <summary>
    /// Create a new SEPack writer with a given header for all the partitions
    /// </summary>
    /// <param name="packageHeader">The text to write as the name of the table of contents</param>
    /// <exception cref="ArgumentNullException">When the package header is null</exception>
    /// <exception cref="ArgumentOutOfRangeException">When the package header is empty or longer than 255 characters</exception>
    public SEPackWriter(string packageHeader)
    {
      if (packageHeader == null)
        throw new ArgumentNullException(nameof(packageHeader));
      if (packageHeader.Length <= 0)
        throw new ArgumentOutOfRangeException(nameof(packageHeader), "The header cannot be empty");
      if (packageHeader.Length > MaxLabelLength)
        throw new ArgumentOutOfRangeException(nameof(packageHeader), "The header length is too long");
      PackageHeader = packageHeader;
      Files = new List<PackedFile>(DefaultListCapacity);
    }

    /// <summary>
    /// Create a new SEPack writer with a simple smart device package header made up of the common four
    /// type of label headers.
    /// </summary>
    /// <param name="device">The device type, such as JALBERIO.Actuator.Damper. Must not be null, empty, or have a '/' character</param>
    /// <param name="number">The non-address part of the device address, usually zero</param>
    /// <param name="version">The registered version, such as 1.2 or 1</param>
    /// <exception cref="ArgumentNullException">For any</exception>
    /// <exception cref="ArgumentOutOfRangeException">The resulting header is too long</exception>
    /// <exception cref="ArgumentException">For any when there's a '/' character in it, or when a version is not parsable</exception>
    public SEPackWriter(string device, uint number, string version)
    {
      if (device == null)
        throw new ArgumentNullException(nameof(device));
      if (device.Length == 0)
        throw new ArgumentOutOfRangeException(nameof(device), "The device parameter was empty");
      if (device.IndexOf('/') >= 0)
        throw new ArgumentException("The device parameter had invalid characters", nameof(device));
      if (version == null)
        throw new ArgumentNullException(nameof(version));
      if (!Version.TryParse(version, out _) && !Version.TryParse(version + ".0", out _))
        throw new ArgumentException("The version was not parsable", nameof(version));
      PackageHeader = string.Format("{0}/{1}/{2}/TOC/pkg", device, number, version);
      if (PackageHeader.Length > MaxLabelLength)
        throw new ArgumentOutOfRangeException(null, string.Format("The final {0} cannot exceed {1} characters. Given: {2}",
          nameof(PackageHeader), MaxLabelLength, PackageHeader));
      Files = new List<PackedFile>(DefaultListCapacity);
    }

    /// <summary>
    /// The value initially used to create this instance.
    /// </summary>
    public string PackageHeader { get; }
    private int _BufferSize = 4096;

    /// <summary>
    /// The size of the buffer used to read an input stream of indeterminate length.
    /// </summary>
    public int BufferSize
    {
      get => _BufferSize;
      set
      {
        if (value <= 0) throw new ArgumentOutOfRangeException();
        _BufferSize = value;
      }
    }

    /// <summary>
    /// Returns a collection of the current files added by name
    /// </summary>
    public IEnumerable<string> PartitionNames => Files.Select(f => f.Label);

    /// <summary>
    /// Adds a file with its stream to the output. The stream is read and compressed into memory
    /// when this method is called.
    /// </summary>
    /// <param name="device">The device type, such as JALBERIO.Actuator.Damper. Must not be null, empty, or have a '/' character</param>
    /// <param name="address">The persistent address for the device that should be here</param>
    /// <param name="version">The registered version, such as 1.2 or 1</param>
    /// <param name="name">The name for this partition. Usually the hardware file part number</param>
    /// <param name="type">The type of file. Usually it tells how to interpret or use the name.</param>
    /// <param name="stream">
    /// The readable stream with the file data. It cannot be null. It is not
    /// required to be seekable, nor does SEPackWriter seek on this stream.
    /// </param>
    /// <param name="streamSize">
    /// The expected size of the input stream in terms of bytes, or null if the library should guess the right amount of memory to
    /// hold the data.
    /// </param>
    public void AddFile(string device, UInt32 address, string version, string name, string type, Stream stream, long? streamSize)
    {
      void validate(string argValue, string argName)
      {
        if (argValue == null) throw new ArgumentNullException(argName);
        if (argValue.Length == 0) throw new ArgumentOutOfRangeException(argName, "Parameter must not be empty");
        // '/' separates the label fields and ',' separates TOC fields. A comma at index 0 is not
        // caught.
        if (argValue.IndexOf('/') >= 0 || argValue.IndexOf(',') > 0)
          throw new ArgumentException("Invalid character in value '" + argValue + "' for parameter", argName);
      }
      validate(device, nameof(device));
      validate(version, nameof(version));
      if (!Version.TryParse(version, out _) && !Version.TryParse(version + ".0", out _)) throw new ArgumentException("The version was not parsable", nameof(version));
      validate(name, nameof(name));
      validate(type, nameof(type));
      var label = string.Format("{0}/{1}/{2}/{3}/{4}", device, address, version, name, type);
      if (label.Length > MaxLabelLength)
        throw new ArgumentOutOfRangeException(null, string.Format("The final label cannot exceed {0} characters. Given: {1}",
          MaxLabelLength, label));
      AddFile(label, stream, streamSize);
    }

    /// <summary>
    /// Adds a file with its stream to the output. The stream is read and compressed into memory
    /// when this method is called.
    /// </summary>
    /// <param name="label">The partition name to use to identify this file</param>
    /// <param name="stream">
    /// The readable stream with the file data. It cannot be null. It is not
    /// required to be seekable, nor does SEPackWriter seek on this stream.
    /// </param>
    /// <param name="streamSize">
    /// The expected size of the input stream in terms of bytes, or null if the library should guess the right amount of memory to
    /// hold the data.
    /// </param>
    /// <exception cref="ArgumentNullException">When a parameter is null</exception>
    /// <exception cref="ObjectDisposedException">When the SEPackWriter has been disposed</exception>
    public void AddFile(string label, Stream stream, long? streamSize)
    {
      ThrowIfDisposed();
      if (label == null)
        throw new ArgumentNullException(nameof(label));
      if (label.Length <= 0)
        throw new ArgumentOutOfRangeException(nameof(label), "The label cannot be empty");
      if (label.Length > MaxLabelLength)
        throw new ArgumentOutOfRangeException(nameof(label), "The label length is too long");
      // A comma in the label would split its TOC line into extra fields. A comma at index 0 passes
      // this check.
      if (label.IndexOf(',') > 0)
        throw new ArgumentException("Invalid character in value '" + label + "' for parameter", nameof(label));
      int inBufferSize;
      if (streamSize.HasValue)
        inBufferSize = (int)(streamSize.Value / 3) * 2 + OffSet;
      else
        try { inBufferSize = (int)(stream.Length / 3) * 2 + OffSet; } catch { inBufferSize = AssumedCompressedStreamSize; }
      // Only a capacity hint; the MemoryStream grows if the compressed data is larger.
      var outBuffer = new MemoryStream(inBufferSize + GzipHeaderPartition.Length + sizeof(uint) + label.Length);
      WriteSEPackPartition(label, stream, outBuffer);
      // Rewinding lets CalculateStreamCrc read the entire partition, and Finish later copies it
      // from the start.
      outBuffer.Position = 0;
      Files.Add(new PackedFile
      {
        Label = label,
        Stream = outBuffer,
        PackedCrc = CalculateStreamCrc(outBuffer)
      });
      // 38 covers the fixed characters and the numbers of one entry line; the label length is
      // added because it varies.
      TocEstimate += 38 + label.Length;
    }

    /// <summary>
    /// Finishes writing content into the output stream. This makes sure that things like crc checksums are computed.
    /// If this method is cancelled, then the output file will be corrupt and should be deleted. Does not dispose
    /// of the output stream.
    /// </summary>
    public void Finish(Stream outStream)
    {
      ThrowIfDisposed();
      if (outStream == null) throw new ArgumentNullException(nameof(outStream));
      if (Files.Count == 0) throw new InvalidOperationException("Must add at least one file");
      if (!outStream.CanWrite) throw new ArgumentException("Must provide a writable stream", nameof(outStream));
      // Room for the entry count written in both the start and end lines.
      TocEstimate += Files.Count.ToString().Length * 2;
      var tocBuilder = new StringBuilder(TocEstimate);
      tocBuilder.Append("## TOC Start ##");
      tocBuilder.Append(EndOfLine);
      tocBuilder.Append("#START_OF_TOC,");
      tocBuilder.Append(Files.Count);
      tocBuilder.Append(EndOfLine);
      var ind = 0;
      long offset = 0;
      foreach (var pcf in Files)
      {
        tocBuilder.Append('#');
        tocBuilder.Append(ind++);
        tocBuilder.Append(',');
        tocBuilder.Append(pcf.Label);
        tocBuilder.Append(',');
        tocBuilder.Append(offset);
        tocBuilder.Append(',');
        tocBuilder.Append(pcf.PackedCrc);
        tocBuilder.Append(',');
        // Length is the whole packed partition including its gzip header and trailer, which is
        // what the reader uses as the window size.
        tocBuilder.Append(pcf.Stream.Length);
        tocBuilder.Append(EndOfLine);
        // Offsets are relative to the end of the TOC block, as the reader expects.
        offset += pcf.Stream.Length;
      }
      tocBuilder.Append("#END_OF_TOC,");
      tocBuilder.Append(Files.Count);
      tocBuilder.Append(EndOfLine);
      tocBuilder.Append("## TOC End ##");
      tocBuilder.Append(EndOfLine);
      // The table of contents ends with a NUL character.
      tocBuilder.Append('\0');
      // Latin-1 keeps one byte per character, so the stored length is also the character count.
      var tocString = Latin1.GetBytes(tocBuilder.ToString()); // Latin1
      WriteSEPackIndex(PackageHeader, tocString, outStream);
      // Partitions must follow the TOC in the same order as the listed offsets.
      foreach (var pcf in Files)
        pcf.Stream.CopyTo(outStream);
      // Frees the in-memory partitions; the writer cannot be used after Finish.
      Dispose();
    }

    #region Mechanics
    private const int OffSet = sizeof(ushort);
    private const int DefaultListCapacity = 4;
    private const int MaxLabelLength = 255;
    private const int AssumedCompressedStreamSize = 20_000;
    /// <summary>
    /// Flags 0x1A set the name, comment and header-CRC bits, so WriteGZipHeader must write those
    /// three fields in that order.
    /// </summary>
    private static readonly byte[] GzipHeaderIndex = { 0x1F, 0x8B, 0x08, 0x1A, /* TOC Block */ 0x00, 0x00, 0x00, 0x00, 0x00, 0x00 };
    private static readonly byte[] GzipHeaderPartition = { 0x1F, 0x8B, 0x08, 0x1B, /* SEP Block */ 0x00, 0x00, 0x00, 0x00, 0x00, 0x7B };
    private static readonly char[] EndOfLine = { '\r', '\n' };
    private static readonly Encoding Latin1 = Encoding.GetEncoding("ISO-8859-1");
    private int TocEstimate = 63; // The static part of the TOC without any strings

    /// <summary>
    /// Writes the canonical gzip header data, followed by the Latin-1 encoded name of the partition and an empty comment,
    /// followed by the low two bytes of the header's CRC-32
    /// </summary>
    private void WriteGZipHeader(byte[] gzipHeader, string label, Stream outStream)
    {
      outStream.Write(gzipHeader, 0, gzipHeader.Length);
      // The label ends with a NUL, then an empty comment ends with a second NUL.
      var bytes = Latin1.GetBytes(label + "\0\0");
      outStream.Write(bytes, 0, bytes.Length);
      var hashAlg = new crc32();
      hashAlg.TransformBlock(gzipHeader, 0, gzipHeader.Length, null, 0);
      hashAlg.TransformFinalBlock(bytes, 0, bytes.Length);
      // The gzip header CRC keeps only the low 16 bits of the CRC-32 over all header bytes
      // written.
      outStream.Write(hashAlg.Hash, 0, 2);
    }
    private void WriteSEPackIndex(string label, byte[] data, Stream outStream)
    {
      WriteGZipHeader(GzipHeaderIndex, label, outStream);
      // leaveOpen is true so the trailer can be written after the compressed data is flushed.
      using (var ds = new DeflateStream(outStream, CompressionLevel.Optimal, true))
        ds.Write(data, 0, data.Length);
      // Remember, SEPack is little-endian!
      var hashAlg = new crc32();
      hashAlg.TransformFinalBlock(data, 0, data.Length);
      outStream.Write(hashAlg.Hash, 0, 4);
      // The gzip ISIZE field holds the uncompressed length, little-endian.
      byte[] fileLength = BitConverter.GetBytes(data.Length);
      if (!BitConverter.IsLittleEndian) Array.Reverse(fileLength);
      outStream.Write(fileLength, 0, fileLength.Length);
    }

    /// <summary>
    /// Writes the header, name, and compressed data of the file to the output stream, followed by the CRC-32
    /// and the length of the uncompressed data.
    /// </summary>
    /// <param name="label">The label data for the partition. It says what data is here.</param>
    /// <param name="inStream">The uncompressed input file data.</param>
    /// <param name="outStream">The output stream, to store the data.</param>
    private void WriteSEPackPartition(string label, Stream inStream, Stream outStream)
    {
      WriteGZipHeader(GzipHeaderPartition, label, outStream);
      var hashAlg = new crc32();
      int len;
      // uint matches the 32-bit gzip ISIZE field; inputs of 4 GiB or more wrap around.
      uint fileLength = 0;
      var buffer = ArrayPool<byte>.Shared.Rent(_BufferSize);
      try
      {
        using (var ds = new DeflateStream(outStream, CompressionLevel.Optimal, true))
          do
          {
            // Deflate streams do not have a checksum (the container has it, so we'll get to it later)
            len = inStream.Read(buffer, 0, buffer.Length);
            if (len > 0)
            {
              fileLength += (uint)len;
              hashAlg.TransformBlock(buffer, 0, len, null, 0);
              ds.Write(buffer, 0, len);
            }
          } while (len > 0);
      }
      finally
      {
        ArrayPool<byte>.Shared.Return(buffer);
      }
      // An empty final block finishes the hash without adding any data.
      hashAlg.TransformFinalBlock(buffer, 0, 0);
      outStream.Write(hashAlg.Hash, 0, 4); // Checksum file data.
      byte[] fileLengthBytes = BitConverter.GetBytes(fileLength);
      // Save the uncompressed file length, little-endian.
      if (!BitConverter.IsLittleEndian)
        Array.Reverse(fileLengthBytes);
      outStream.Write(fileLengthBytes, 0, fileLengthBytes.Length);
    }

    /// <summary>
    /// Computes the CRC-32 over the whole packed partition from its current position to the end,
    /// then restores the position so it can be copied later.
    /// </summary>
    private uint CalculateStreamCrc(Stream stream)
    {
      var hashAlg = new crc32();
      var initPosition = stream.Position;
      var buffer = ArrayPool<byte>.Shared.Rent(_BufferSize);
      try
      {
        int len;
        do
        {
          len = stream.Read(buffer, 0, buffer.Length);
          if (len > 0) hashAlg.TransformBlock(buffer, 0, len, null, 0);
        } while (len > 0);
      }
      finally
      {
        ArrayPool<byte>.Shared.Return(buffer);
        stream.Position = initPosition;
      }
      hashAlg.TransformFinalBlock(buffer, 0, 0);
      // Reads the hash bytes in native byte order.
      return BitConverter.ToUInt32(hashAlg.Hash, 0);
    }

    private class PackedFile
    {
      public string Label;
      public uint PackedCrc;
      public Stream Stream;
    }

    private List<PackedFile> Files;
    #endregion
    #region Disposal
    /// <summary>
    /// Disposing more than once does nothing.
    /// </summary>
    public void Dispose()
    {
      if (disposed) return;
      disposed = true;
      foreach (var pf in Files)
        pf.Stream.Dispose();
      Files.Clear();
    }

    [MethodImpl(MethodImplOptions.AggressiveInlining)]
    private void ThrowIfDisposed()
    {
      if (disposed) throw new ObjectDisposedException(nameof(SEPackWriter));
    }
    private bool disposed;
    #endregion
  }
}
