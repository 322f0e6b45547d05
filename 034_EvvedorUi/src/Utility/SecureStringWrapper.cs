namespace Evvedor.Ui.Utility
{
    using System;
    using System.Runtime.InteropServices;
    using System.Security;
    using System.Text;

    /// <summary>
    /// SecureString is encrypted str.. This Wrapper will convert SecureString into Byte array
    /// NEED TO DISPOSE THIS OBJECT after the use.
    /// This class follow the Dispose Pattern. 
    /// https://msdn.microsoft.com/en-us/library/b1yfkh5e(v=vs.110).aspx
    /// </summary>
    public sealed class SecureStringWrapper : IDisposable
    {
        private readonly Encoding encoding;

        private readonly SecureString secureString;

        private bool _disposed;

        private byte[] _bytes;

        /// <summary>Initializes a new instance of the SecureStringWrapper with the specified sensitive text and UTF-8 character encoding.</summary>
        /// <param name="secureString">Sensitive information that you require in unsecured string format.</param>
        /// <exception cref="T:System.ArgumentNullException">
        /// <paramref name="secureString" /> is null.</exception>
        public SecureStringWrapper(SecureString secureString)
            : this(secureString, Encoding.UTF8)
        { }

        /// <summary>Initializes a new instance of the SecureStringWrapper class with the specified sensitive text and character encoding.</summary>
        /// <param name="secureString">Sensitive information that you require in unsecured string format.</param>
        /// <param name="encoding">An encoding object that specifies the encoding applied to the string. If null, the UTF-8 encoding is used.</param>
        /// <exception cref="T:System.ArgumentNullException">
        /// <paramref name="secureString" /> is null.</exception>
        private SecureStringWrapper(SecureString secureString, Encoding encoding)
        {
            // The check sits in the private constructor so that both constructors throw
            // ArgumentNullException.
            if (secureString == null)
            {
                throw new ArgumentNullException("secureString");
            }

            // Only reachable through the private constructor, because the public one always passes
            // UTF-8.
            this.encoding = encoding ?? Encoding.UTF8;

            this.secureString = secureString;
        }

        /// <summary>Finalizes the instance and makes sure it is properly disposed of.</summary>
        ~SecureStringWrapper()
        {
            this.Dispose();
        }

        /// <summary>Extracts sensitive information from the SecureStringWrapper instance and returns it as a Byte array instead of a string.</summary>
        /// <returns>A byte array that contains the sensitive information represented by the SecureStringWrapper instance.</returns>
        public unsafe byte[] ToByteArray()
        {
            // Upper bound for the encoded size. For UTF-8 and 10 characters this is (10 + 1) * 3 =
            // 33 bytes.
            int maxByteCount = this.encoding.GetMaxByteCount(this.secureString.Length);

            IntPtr buffer = IntPtr.Zero;
            IntPtr intPtr = IntPtr.Zero;

            try
            {
                // Allocate the max we could need
                buffer = Marshal.AllocHGlobal(maxByteCount);

                // Decrypt the string into the allocated location
                intPtr = Marshal.SecureStringToBSTR(this.secureString);

                // The BSTR holds UTF-16 characters and is read directly. The SecureString length
                // is used as the character count.
                char* pointer2 = (char*)intPtr.ToPointer();
                byte* pointer = (byte*)buffer.ToPointer();
                int bytesCopied = this.encoding.GetBytes(pointer2, this.secureString.Length, pointer, maxByteCount);

                // Sized to the bytes actually encoded, not to the maximum.
                this._bytes = new byte[bytesCopied];

                for (int i = 0; i < bytesCopied; i++)
                {
                    // Copy the encrypted data to the manage memory
                    this._bytes[i] = *pointer;
                    pointer++;
                }

                // Returns the same array this instance keeps. Dispose zeroes it, so the caller's
                // reference is cleared too, and the bytes must be used before disposing.
                return this._bytes;
            }
            finally
            {
                // Clean unmanaged memory.
                if (buffer != IntPtr.Zero)
                {
                    Marshal.FreeHGlobal(buffer);
                }

                if (intPtr != IntPtr.Zero)
                {
                    Marshal.ZeroFreeBSTR(intPtr);
                }
            }
        }

        /// <summary>Performs the functions of disposing of the SecureStringWrapper instance and preventing finalization.</summary>
        public void Dispose()
        {
            // _disposed makes repeated calls, including the one from the finalizer, a no-op.
            if (!this._disposed)
            {
                this.Destroy();
                this._disposed = true;
            }

            // Stops the finalizer from running again after an explicit Dispose.
            GC.SuppressFinalize(this);
        }

        private void Destroy()
        {
            // There is nothing to clear when ToByteArray was never called.
            if (this._bytes == null)
            {
                return;
            }

            for (int i = 0; i < this._bytes.Length; i++)
            {
                this._bytes[i] = 0;
            }

            this._bytes = null;
        }
    }
}
