using System.Runtime.InteropServices;

namespace SolreTra.Garvevex.DataAccess.UIBridge
{
    /// <summary>The bridge a client (COM or .NET) starts the data layer and sends requests through.</summary>
    [ComVisible(true)]
    public interface IDataAccessBridge
    {
        string Echo(string text);

        string Start(string[] configParams);

        string Request(string requestXML);

        void Stop();
    }
}
