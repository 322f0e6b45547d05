/*
 * Begin/End pair that fetches a command view for a reference; the End call returns it as an
 * XmlNode.
 */
using System;
using System.Xml;

namespace SolreTra.GarvevexIII.WebServices.Interfaces
{
    public interface IAsyncSupport
    {
        IAsyncResult BeginGetCommandView(string reference, AsyncCallback userCallback, object userState);

        XmlNode EndGetCommandView(IAsyncResult userContext);
    }
}
