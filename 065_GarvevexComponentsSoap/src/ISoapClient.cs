/*
 * Declares an asynchronous SOAP sender that takes a SoapEnvelope and request headers and returns
 * the response as a Task of XDocument. The overloads differ in whether they take a target URL, and
 * in optional cancellation and log levels.
 */
using System.Collections.Generic;
using System.Net.Http;
using System.Threading;
using System.Threading.Tasks;
using System.Xml.Linq;
using Microsoft.Extensions.Logging;
using Garvevex.Components.Soap.Components;
using Garvevex.Components.Soap.Containers;

namespace Garvevex.Components.Soap
{
    public interface ISoapClient
    {
        /// <summary>
        /// Shortest form, with no URL, cancellation or log levels, so the address to call is not a
        /// parameter.
        /// </summary>
        Task<XDocument> Send(SoapEnvelope envelope, IEnumerable<RequestHeader> headers);
        Task<XDocument> Send(SoapEnvelope envelope, IEnumerable<RequestHeader> headers, CancellationToken? cancellationToken);
        /// <summary>
        /// The three nullable LogLevel values are named for the request, the receive and
        /// exceptions, and each may be null.
        /// </summary>
        Task<XDocument> Send(SoapEnvelope envelope, IEnumerable<RequestHeader> headers, CancellationToken? cancellationToken, LogLevel? request, LogLevel? receive, LogLevel? exception);
        Task<XDocument> Send(string webServiceUrl, SoapEnvelope envelope, IEnumerable<RequestHeader> headers);
        Task<XDocument> Send(string webServiceUrl, SoapEnvelope envelope, IEnumerable<RequestHeader> headers, CancellationToken? cancellationToken);
        Task<XDocument> Send(string webServiceUrl, SoapEnvelope envelope, IEnumerable<RequestHeader> headers, CancellationToken? cancellationToken, LogLevel? request, LogLevel? receive);
        /// <summary>
        /// Only URL overload that also takes an exception log level.
        /// </summary>
        Task<XDocument> Send(string webServiceUrl, SoapEnvelope envelope, IEnumerable<RequestHeader> headers, CancellationToken? cancellationToken, LogLevel? request, LogLevel? receive, LogLevel? exception);
    }
}
