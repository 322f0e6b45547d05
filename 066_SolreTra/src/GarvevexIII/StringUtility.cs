/*
 * Writes a string to a BinaryWriter behind a boolean presence flag and reads it back the same way,
 * so null and empty strings survive a round trip as different values. RestoreString expects the
 * exact sequence that SaveString wrote.
 */
using System.IO;

namespace SolreTra.GarvevexIII
{
    public class StringUtility
    {
        public static void SaveString(string s, BinaryWriter writer)
        {
            if (null == s)
            {
                writer.Write(false);
                return;
            }

            writer.Write(true);
            writer.Write(s);
        }

        public static string RestoreString(BinaryReader reader)
        {
            bool hadValue = reader.ReadBoolean();
            if (!hadValue)
            {
                return null;
            }

            return reader.ReadString();
        }
    }
}
