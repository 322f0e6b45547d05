namespace SolreTra.Tools.Garvevex.DeviceMessaging.Xml
{
    using SolreTra.Tools.Garvevex.DataTypes;
    using SolreTra.Tools.Garvevex.DataTypes.Serializers;
    using SolreTra.Tools.Garvevex.DeviceMessaging.Extensions;
    using System;
    using System.Linq;
    using System.Xml;
    using System.Xml.Linq;
    using SolreTra.Tools.Garvevex.DeviceMessaging.Requests;

    /// <summary>
    /// Converts <see cref="WritePropertyMultiple"/> request objects to XML documents and back.
    /// </summary>
    public static class WritePropertyMarshaller
    {
        /// <summary>
        /// Builds an XML document from a <see cref="WritePropertyMultiple"/> request.
        /// </summary>
        /// <param name="request">The request.</param>
        /// <returns>An XML document corresponding to the request.</returns>
        /// <exception cref="ArgumentNullException"><paramref name="request"/> null.</exception>
        public static XElement Build(WritePropertyMultiple request)
        {
            if (request == null)
            {
                throw new ArgumentNullException(nameof(request));
            }

            // One object element per reference, holding one property element per id, each wrapping
            // its value in a data element.
            return new XElement(
                GarvevexNamespaces.Core + "objects",
                    from o in request.Properties
                    select new XElement(
                        GarvevexNamespaces.Core + "object",
                        new XAttribute("ref", o.Key.FullReference),
                        from p in o.Value
                        select new XElement(GarvevexNamespaces.Core + "property",
                        new XAttribute("id", p.Key),
                        new XElement(GarvevexNamespaces.Core + "data", p.Value.AsXml()))
                ));
        }

        /// <summary>
        /// Parses the response document.
        /// </summary>
        /// <param name="response">The write response document.</param>
        /// <param name="originalRequest">The original request, if any.</param>
        /// <exception cref="ArgumentNullException"><paramref name="response"/> null.</exception>
        /// <exception cref="UnexpectedDataException">The response document contained data that could not be handled by the internal parsing logic.</exception>
        /// <exception cref="WriteFailedException">An error occurred while parsing the device's response.</exception>
        public static void ParseResponse(XElement response, WritePropertyMultiple originalRequest = null)
        {
            if (response == null)
            {
                throw new ArgumentNullException(nameof(response));
            }

            // The root name is compared without its namespace, so any namespace is accepted.
            if (response.Name.LocalName != "WritePropertyMultipleResult")
            {
                throw new UnexpectedDataException(response, $@"Root element returned in the Write Properties result document must be <WritePropertyMultipleResult>");
            }

            var status = response.Elements().FirstOrDefault(x => x.Name.LocalName == "StatusCode");
            if (status == null)
            {
                throw new UnexpectedDataException(response, $@"No <StatusCode> data on the Write Properties result document");
            }

            // A non-numeric status leaves statusCode at 0, which is treated as success.
            _ = uint.TryParse(status.Value, out uint statusCode);
            if (statusCode != 0)
            {
                uint failedProp, failedIndex;
                GarvevexReference failedObj;
                // With a nonzero status, all three failure details must be present and parse.
                // Otherwise the parse error is reported as unexpected data instead of a write
                // failure.
                try {
                    failedProp = uint.Parse(response.Elements().First(x => x.Name.LocalName == "FailedProperty").Value);
                    failedIndex = uint.Parse(response.Elements().First(x => x.Name.LocalName == "FailedIndex").Value);
                    failedObj = response.Elements().First(x => x.Name.LocalName == "FailedObject").Value.AsReference();
                }
                catch (Exception ex) {
                    throw new UnexpectedDataException(response, ex);
                }

                throw new WriteFailedException(statusCode, failedObj, failedProp, failedIndex, originalRequest);
            }
        }
    }
}
