namespace SolreTra.Tools.Garvevex.DeviceMessaging.Xml
{
    using SolreTra.Tools.Garvevex.DataTypes.Serializers;
    using System;
    using System.Collections.Generic;
    using System.Linq;
    using System.Xml;
    using System.Xml.Linq;
    using SolreTra.Tools.Garvevex.DeviceMessaging.Requests;

    /// <summary>
    /// Converts <see cref="SendCommand"/> request objects to XML documents and back.
    /// </summary>
    public static class CommandMarshaller
    {
        /// <summary>
        /// Builds an XML document from a <see cref="SendCommand"/> request.
        /// </summary>
        /// <param name="request">The request.</param>
        /// <returns>An XML document corresponding to the request.</returns>
        /// <exception cref="ArgumentNullException"><paramref name="request"/> null.</exception>
        public static XElement Build(SendCommand request)
        {
            if (request == null)
            {
                throw new ArgumentNullException(nameof(request));
            }

            XElement xml;
            // The attribute name depends on the request kind: user commands carry the command in
            // "userId", others in "id". Each parameter is wrapped as parameter/data, in the order
            // the request lists them.
            xml = new XElement(
                GarvevexNamespaces.Core + "command",
                new XAttribute(request.IsUserCommand ? "userId" : "id", request.Command),
                new XElement(
                        GarvevexNamespaces.Core + "parameters",
                        from x in request.Parameters
                        select new XElement(
                            GarvevexNamespaces.Core + "parameter",
                            new XElement(GarvevexNamespaces.Core + "data",
                                x.AsXml()))));

            // Priority is only written when set, so a command without one carries no priority
            // attribute at all.
            if (request.Priority.HasValue)
            {
                xml.SetAttributeValue("priority", request.Priority);
            }

            return xml;
        }

        /// <summary>
        /// Parses the command response document.
        /// </summary>
        /// <param name="command">The command response document.</param>
        /// <param name="originalRequest">The original request corresponding to the response, if any.</param>
        /// <returns>The parameter returned from the device.</returns>
        /// <exception cref="ArgumentNullException"><paramref name="command"/> null.</exception>
        /// <exception cref="UnexpectedDataException">The command response contained data not otherwise handled in the parse logic.</exception>
        /// <exception cref="CommandFailedException">An error occurred in the command response.</exception>
        public static IList<Garvevex.DataTypes.IDataTypeValue> ParseResponse(XElement command, Requests.SendCommand originalRequest = null)
        {
            if (command == null)
            {
                throw new ArgumentNullException(nameof(command));
            }

            if (command.Name.LocalName != "command")
            {
                throw new UnexpectedDataException(command, $@"Root element returned in the Command result document must be <command>");
            }

            // Only the first child element decides the outcome: an error element here means the
            // whole command failed, and any other first child must be the parameters element.
            var parameters = command.Elements().FirstOrDefault();
            if (parameters?.Name.LocalName == "error")
            {
                // A missing or non-numeric code leaves errorCode at 0, so the handler or exception
                // still fires, with code 0.
                uint.TryParse(parameters.Attribute("code")?.Value, out uint errorCode);
                var errorHandler = originalRequest?.ErrorHandler;
                // When the request supplies an error handler, the failure goes to it and the
                // caller gets an empty list instead of an exception.
                if (errorHandler != null)
                {
                    errorHandler(errorCode, originalRequest);
                    return Array.Empty<Garvevex.DataTypes.IDataTypeValue>();
                }
                else
                {
                    throw new CommandFailedException(errorCode, originalRequest);
                }
            }

            // Also catches a command element with no children, since the null-conditional yields
            // null, which is not "parameters".
            if (parameters?.Name.LocalName != "parameters")
            {
                throw new UnexpectedDataException(command, $@"Child element of the root returned in the command result document must be <parameters>");
            }

            try
            {
                // Takes the first child of each parameter's data element. A parameter without one
                // makes First throw, which the catch below reports as unexpected data for the
                // whole parameters element.
                var values = from x
                         in parameters.Elements()
                             where x.Name.LocalName == "parameter"
                             select x.Elements().Where(p => p.Name.LocalName == "data").Elements().First().ToDataTypeValue();
                // ToList forces the deferred query inside the try, so conversion errors are caught
                // here rather than surfacing later at the caller.
                return values.ToList();
            }
            catch (Exception ex)
            {
                throw new UnexpectedDataException(parameters, ex);
            }
        }
    }
}
