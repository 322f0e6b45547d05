/*
 * Begin/End pair that retrieves versions for a reference; the End call returns a VersionList.
 */
using SolreTra.GarvevexIII.CoreXmlDatatypes;
using System;

namespace SolreTra.GarvevexIII.WebServices.Interfaces
{
    public interface IAsyncVersionService
    {
        IAsyncResult BeginGetVersions(string reference, AsyncCallback userCallback, object userState);

        VersionList EndGetVersions(IAsyncResult userContext);
    }
}
