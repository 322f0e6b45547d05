using SolreTra.Tools.Useful.IO;
using System;
using System.Collections.Generic;
using System.IO;
using System.IO.Compression;
using System.Text.RegularExpressions;

namespace SolreTra.Tools.SmartEquipment.SEPack
{
  /// <summary>
  /// An SEPK reader that reads the table of contents of an SEPK file and opens each partition on demand
  /// as a decompressing stream over its part of the input.
  /// </summary>
  public sealed class SEPackReader
  {
    /// <summary>
    /// Creates a new reader for a Smart Device Package
    /// </summary>
    /// <param name="stream">A nearly-random-access stream, such as a file or seekable memory stream</param>
    /// <exception cref="InvalidDataException">Thrown when any part of the SEPK format is incorrect or unknown</exception>
    /// <exception cref="NotSupportedException">Thrown if the stream is not seekable</exception>
    public SEPackReader(Stream stream)
    {
      Dictionary<string, Func<Stream>> partitions;
      long postTOCPosition;
      void throwCorruption(string detail)
      {
        throw new InvalidDataException("Input data did not contain a valid table of contents: " + detail);
      }
      using (var tocStream = new GZipStream(stream, CompressionMode.Decompress, true))
      using (TextReader reader = new StreamReader(tocStream))
      {
        var start = reader.ReadLine();
        if (start != "## TOC Start ##") throwCorruption("No TOC Start");
        var head = TocIndexSize.Match(reader.ReadLine());
        if (!head.Success || head.Groups[1].Value != "START") throwCorruption("No Header");
        // A failed parse leaves length at zero, and the next check rejects it.
        int.TryParse(head.Groups[2].Value, out int length);
        if (length <= 0) throwCorruption("Invalid entry count");
        partitions = new Dictionary<string, Func<Stream>>(length);
        Match tp;
        var tocEntries = new (string label, long position, long length)[length];
        var lengthCheck = 0L;
        for (var i = 0; i < length; ++i)
        {
          tp = TocEntry.Match(reader.ReadLine());
          if (!tp.Success) throwCorruption("Unexpected data when reading entries");
          if (!int.TryParse(tp.Groups[1].Value, out int index) || index != i)
            throwCorruption("Unexpected entry index number");
          var label = tp.Groups[2].Value;
          // Positions must not go backwards or overlap the previous entry, so entries stay in file
          // order; a gap between entries is still accepted.
          if (!long.TryParse(tp.Groups[3].Value, out long position) || position < lengthCheck)
            throwCorruption("Unexpected entry position");
          if (!uint.TryParse(tp.Groups[4].Value, out uint crcdata))
            throwCorruption("Unexpected entry CRC Data");
          if (!long.TryParse(tp.Groups[5].Value, out long plen) || plen < 0)
            throwCorruption("Unexpected entry length");
          lengthCheck = position + plen;
          tocEntries[i] = (label, position, plen);
        }
        tp = TocIndexSize.Match(reader.ReadLine());
        if (!tp.Success || tp.Groups[1].Value != "END" || tp.Groups[2].Value != head.Groups[2].Value)
          throwCorruption("No footer or footer mismatch");
        if (reader.ReadLine() != "## TOC End ##") throwCorruption("No TOC End");
        // The writer appends a NUL after the TOC End line; anything else there means the text was
        // cut short or has extra data.
        if (reader.Peek() != 0) throwCorruption("No NUL");
        // The partitions occupy the last lengthCheck bytes of the stream, so the partition area
        // starts at Length - lengthCheck; each TOC position is relative to that point.
        postTOCPosition = stream.Length - lengthCheck;
        // The compressed TOC block before the partitions cannot be shorter than 65 bytes, so a
        // smaller start means the lengths in the TOC are inconsistent with the stream size.
        if (postTOCPosition < 65) throwCorruption("Table of contents contradiction");
        // The byte just before the partition area must be zero; the TOC block ends with the four
        // little-endian bytes of its uncompressed length, and the NUL-terminated text keeps that
        // length small enough for its high byte to be zero.
        stream.Position = postTOCPosition - 1;
        if (stream.ReadByte() != 0) throwCorruption("Table of contents contradiction");
        for (var i = 0; i < length; ++i)
        {
          // Labels are keys, so a repeated label would make an earlier partition unreachable.
          if (partitions.ContainsKey(tocEntries[i].label))
            throwCorruption("Duplicate partition: " + tocEntries[i].label);
          var (label, position, plen) = tocEntries[i];
          // Each call creates a new decompressing view over the shared input stream; two partition
          // streams read at the same time share one stream position.
          partitions[label] = () => new GZipStream(new WindowedStream(stream, postTOCPosition + position, plen, true), CompressionMode.Decompress);
        }
      }
      Partitions = partitions;
    }

    /// <summary>
    /// Gets a readable stream, which is decompressed in memory. Streams are not seekable.
    /// </summary>
    public Stream OpenPartition(string partitionName) => Partitions[partitionName]();

    /// <summary>
    /// Returns the partition names available
    /// </summary>
    public IEnumerable<string> PartitionNames => Partitions.Keys;

    private Dictionary<string, Func<Stream>> Partitions;
    private static Regex TocIndexSize = new Regex(@"#(\w+)_OF_TOC,(\d+)");
    private static Regex TocEntry = new Regex(@"#(\d+),(.*),(\d+),(\d+),(\d+)");
  }
}
