using System.Collections.Generic;
using System.Xml;
using SolreTra.Garvevex.DataAccess.DataTypes;
using SolreTra.Garvevex.DataAccess.LocalRequests;
using SolreTra.Garvevex.DataAccess.Synchronization.Common;
using SolreTra.GarvevexIII.Constants;
using SolreTra.GarvevexIII.MoiConversions;

namespace SolreTra.Garvevex.DataAccess.Synchronization.Operation
{
    public partial class Upload
    {
        /// <summary>
        /// Turns the files uploaded from a controller into its application file: the object file
        /// and the PSS files are converted to CAF XML, which is zipped into cafFile.
        /// </summary>
        internal Status FullUploadToCAF(string uploadPath, string cafFile, ushort macAddress, uint? instanceNumber, byte? deviceFamily, byte? deviceVersion)
        {
            ClassCacheManager.LoadCurrentCache();
            ExtendedVersion standardVersion = ClassCacheManager.GetLatestClassCacheVersion();
            List<AttributeWarning> warnings;
            Status status = ConstructCaf(ref doc, ref bacoidMap, uploadPath, cafFile, deviceFamily ?? 0, deviceVersion ?? 0,
                standardVersion, PssConversionMode.TryIfErrors, false, null, out warnings);
            if (status != Status.NoError)
                return status;
            return CafFileUtilities.ZipCaf(cafFile, doc);
        }
    }
}
