namespace SolreTra.Tools.Packaging.Bundles
{
    /// <summary>
    /// Describes all of the entries in a bundle as well as the signature.
    /// </summary>
    public class TableOfContents<FileEntryT> where FileEntryT : FileEntry<FileEntryT>
    {
        /// <summary>
        /// The signature of the table of contents. If there is no signature then the value is null.
        /// </summary>
        private byte[] signature;
        public byte[] Signature
        {
            get
            {
                // Null means the bundle carried no signature, so null is passed on rather than an
                // empty array.
                if(signature == null)
                {
                    return null;
                }

                // Hands out a copy so callers cannot change the stored signature; a 64-byte
                // signature gives a new 64-byte array on every read.
                byte[] sig = new byte[signature.Length];

                for(int i = 0; i < sig.Length; i++)
                {
                    sig[i] = signature[i];
                }

                return sig;
            }
        }

        /// <summary>
        /// Gets or sets the root directory of the ToC.
        /// </summary>
        public DirectoryEntry<FileEntryT> Root { get; set; }

        /// <summary>
        /// This is meant for signing bundles.
        /// </summary>
        public TableOfContents()
        {
            Root = new DirectoryEntry<FileEntryT>();
        }

        /// <summary>
        /// This is mainly used when reading a bundle. The signature is read in as part of the file stream.
        /// </summary>
        public TableOfContents(byte[] tocSignature)
        {
            // The array is kept as given, not copied, so later changes by the caller show through
            // Signature.
            signature = tocSignature;
            Root = new DirectoryEntry<FileEntryT>();
        }
    }
}
