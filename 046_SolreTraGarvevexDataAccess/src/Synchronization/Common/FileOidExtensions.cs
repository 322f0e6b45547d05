/*
 * Converts between FileOid values and file-class GarvevexBACoid identifiers, and maps file ids to
 * image-type names. ToBACoid and ToFileOid are inverses: the enum value becomes the BACoid
 * instance number and back.
 */
using SolreTra.Garvevex.DataAccess.DataTypes;
using SolreTra.GarvevexIII.Constants;

namespace SolreTra.Garvevex.DataAccess.Synchronization.Common
{
    public static class FileOidExtensions
    {
        private const ClassId FileClass = ClassId.FILE_CLASS;

        public static GarvevexBACoid ToBACoid(this FileOid fileId)
        {
            return new GarvevexBACoid(FileClass, (uint)fileId);
        }

        public static string GetProvisioningImageType(this FileOid fileId)
        {
            switch (fileId)
            {
                case FileOid.BootCode:
                    return "Boot";

                case FileOid.MainCode:
                    return "Main";

                case FileOid.RadioCode:
                    return "Radio";

                default:
                    // Ids without a short name fall back to the enum's own name, e.g.
                    // FileOid.PssStatic gives "PssStatic".
                    return fileId.ToString();
            }
        }

        public static FileOid ToFileOid(this GarvevexBACoid fileOid)
        {
            if (fileOid.ClassNumber != (ushort)FileClass)
            {
                // Any class number other than the file class is rejected before the cast, so an
                // instance of another object class is never read as a file id.
                throw new System.ArgumentException(string.Format("Expected BACoid of class '{0}' ({1}) but encountered {2}", FileClass, (ushort)FileClass, fileOid.ClassNumber));
            }

            return (FileOid)fileOid.Instance;
        }
    }
}
