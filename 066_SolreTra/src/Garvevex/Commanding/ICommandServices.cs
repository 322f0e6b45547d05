/*
 * Fetches the command view for a reference with a Begin/End pair; End takes the IAsyncResult that
 * Begin returned and yields an XmlCommandView.
 */
using System;
using SolreTra.GarvevexIII;
using SolreTra.GarvevexIII.CoreXmlDatatypes;

namespace SolreTra.Garvevex.Commanding
{
    public interface ICommandServices
    {
        IAsyncResult BeginGetCommandView(string reference, AsyncCallback callersCallback, object callersState);
        SolreTra.GarvevexIII.CoreXmlDatatypes.XmlCommandView EndGetCommandView(IAsyncResult callersContext);
    }
}
