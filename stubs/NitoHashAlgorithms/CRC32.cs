// Stand-in for Nito.HashAlgorithms.CRC32 (the package is not served): the standard CRC-32
// (IEEE 802.3, reflected polynomial 0xEDB88320) as a HashAlgorithm. The work is handed to
// System.IO.Hashing.Crc32, whose Hash is little-endian: the byte order gzip trailers and
// headers carry and that BitConverter.ToUInt32 reads back on a little-endian machine.
using System.Security.Cryptography;

namespace Nito.HashAlgorithms
{
    public sealed class CRC32 : HashAlgorithm
    {
        private readonly System.IO.Hashing.Crc32 crc = new System.IO.Hashing.Crc32();

        public CRC32()
        {
            HashSizeValue = 32;
        }

        public override void Initialize()
        {
            crc.Reset();
        }

        protected override void HashCore(byte[] array, int ibStart, int cbSize)
        {
            crc.Append(new System.ReadOnlySpan<byte>(array, ibStart, cbSize));
        }

        protected override byte[] HashFinal()
        {
            return crc.GetHashAndReset();
        }
    }
}
