namespace SolreTra.GarvevexIII.CoreXmlDatatypes {
    using System.IO;

    public static class CoreXmlDataTypeUtility {
        #region Public Methods

        /// <summary>
        /// Writes a presence flag first so null and empty strings both round-trip through
        /// RestoreString.
        /// </summary>
        public static void SaveString( string s, BinaryWriter writer ) {
            if ( s == null ) {
                writer.Write( false );
            } else {
                writer.Write( true );
                writer.Write( s );
            }
        }

        /// <summary>
        /// Must be read in the same order SaveString wrote; a false flag yields null and reads no
        /// string.
        /// </summary>
        public static string RestoreString( BinaryReader reader ) {
            bool exists = reader.ReadBoolean();
            return exists ? reader.ReadString() : null;
        }
        #endregion

        // Optimized comparison that does not throw exceptions
        // except to return the index of the first individual
        // non-matching byte, for efficiency when creating the
        // ErrorMessage
        public static bool BytesAreEqual( byte[] expected, byte[] actual, out int badIndex ) {
            // Stays -1 when the lengths differ or all bytes match, so -1 with false means a length
            // mismatch.
            badIndex = -1;

            // Null arrays throw NullReferenceException here; two empty arrays compare equal.
            if ( expected.Length != actual.Length ) {
                return false;
            }

            for( int i = 0; i < actual.Length; ++i ) {
                if ( expected[i] != actual[i] ) {
                    // Stops at the first difference, e.g. {1,2,3} against {1,9,3} gives badIndex
                    // 1.
                    badIndex = i;
                    return false;
                }
            }

            return true;
        }
    }
}
