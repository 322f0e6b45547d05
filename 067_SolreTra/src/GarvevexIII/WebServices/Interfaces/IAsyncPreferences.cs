/*
 * Declares a Begin/End asynchronous contract for fetching preferences by numeric type, fetching
 * them for users named in one string, and saving a preference list, with every result returned as
 * an XML node.
 */
using System;

namespace SolreTra.GarvevexIII.WebServices.Interfaces
{
    public interface IAsyncPreferences
    {
        IAsyncResult BeginGetPreferences(int preferencesType, AsyncCallback userCallback, object userState);
        System.Xml.XmlNode EndGetPreferences(IAsyncResult userContext);
        IAsyncResult BeginGetUserPreferences(string userIdList, AsyncCallback userCallback, object userState);
        System.Xml.XmlNode EndGetUserPreferences(IAsyncResult userContext);
        IAsyncResult BeginSetPreferences(System.Xml.XmlNode preferencesListRequest, AsyncCallback userCallback, object userState);
        System.Xml.XmlNode EndSetPreferences(IAsyncResult userContext);
    }
}
