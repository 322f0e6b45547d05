using System;
namespace SolreTra.Garvevex.DataAccess.DataSourceAddressResolution
{
    #region FileReference class
    /// <summary>
    /// This class represents a FileReference Object and clones
    /// from DataReference base class. 
    /// </summary>
    class FileReference : DataReference
    {
        internal static string Prefix = "file://";

        internal FileReference(string referenceString)
        {
            if (referenceString.StartsWith(Prefix))
            {
                referenceString = referenceString.Substring(7, referenceString.Length - 7);
                string[] parts = referenceString.Split(new char[] { '/' }, 2);
                this.host = parts[0];
                // With no slash after the prefix, Split returns a single part, and this line
                // throws IndexOutOfRangeException.
                this.path = parts[1];
            }
            else
            {
                this.host = String.Empty;
                this.path = referenceString;
            }
        }

        internal string Host
        {
            get { return this.host; }
        }

        internal string Path
        {
            get { return this.path; }
        }

        public override string ToString()
        {
            return Prefix + host + @"/" + path;
        }

        #region Private Data Members
        /// <summary>
        /// private address
        /// </summary>
        private readonly string host;
        /// <summary>
        /// Path 
        /// </summary>
        private readonly string path;
        #endregion Private Data Members
    }
    #endregion FileReference class
}
