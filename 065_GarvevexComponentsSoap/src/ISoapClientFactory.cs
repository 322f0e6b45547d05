/*
 * Creates ISoapClient instances over a given HttpClient, optionally bound to a web service URL.
 */
using System.Net.Http;

namespace Garvevex.Components.Soap
{
    public interface ISoapClientFactory
    {
        ISoapClient CreateClient(HttpClient httpClient);
        ISoapClient CreateClient(string webServiceUrl, HttpClient httpClient);
    }
}
