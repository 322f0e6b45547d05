/*
 * Asynchronous Begin/End contract for acknowledging and discarding events listed in an XML node
 * for a reference. Each Begin method has two overloads, one also taking a user name and annotation
 * text, and both overloads share one End method returning an XmlNode.
 */
using System;
using System.Xml;

namespace SolreTra.GarvevexIII.WebServices.Interfaces
{
    public interface IAsyncUserInterface
    {
        IAsyncResult BeginAcknowledgeEvents(string reference, XmlNode eventList, AsyncCallback userCallback, object userState);

        IAsyncResult BeginAcknowledgeEvents(string reference, XmlNode eventList, string userName, string annotationText, AsyncCallback userCallback, object userState);

        XmlNode EndAcknowledgeEvents(IAsyncResult userContext);

        IAsyncResult BeginDiscardEvents(string reference, XmlNode eventList, AsyncCallback userCallback, object userState);

        IAsyncResult BeginDiscardEvents(string reference, XmlNode eventList, string userName, string annotationText, AsyncCallback userCallback, object userState);

        XmlNode EndDiscardEvents(IAsyncResult userContext);
    }
}
