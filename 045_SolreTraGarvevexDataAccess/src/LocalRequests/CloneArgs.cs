/*
 * Bundles the inputs of a clone operation as internal fields that only this assembly can set or
 * read: source reference, destination parent reference, clone type and extra parameters.
 */
using System;
using System.Data.Common;
using System.Data.SqlClient;
using SolreTra.Garvevex.DataAccess.DataSourceAddressResolution;
using SolreTra.Garvevex.DataAccess.Fdb.LocalRequests;
using SolreTra.Garvevex.DataAccess.RequestManagement;
using SolreTra.Garvevex.MSIClientLib.Configuration;

namespace SolreTra.Garvevex.DataAccess.LocalRequests

{
    public class CloneArgs
    {
        internal string SourceRef;
        internal string DestinationParentRef;
        internal CloneType Type;
        internal string AdditionalParameters;
        /// <summary>
        /// Stores the arguments as given, with no null or format checks.
        /// </summary>
        internal CloneArgs(string source, string destParent, CloneType type, string additionalParams)
        {
            SourceRef = source;
            DestinationParentRef = destParent;
            Type = type;
            AdditionalParameters = additionalParams;
        }
    }
}
