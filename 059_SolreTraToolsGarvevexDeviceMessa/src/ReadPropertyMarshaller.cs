/*
 * Builds an items request in the MonitoringAndCommanding namespace from a ReadPropertyMultiple
 * request and parses the device's items response into an ObjectDataContainer. Parsing walks each
 * item element and passes every object (or, failing that, the item itself) to a local function
 * that gathers per-property values or errors into a PropertyValueContainer added to the shared
 * container. Item-level error codes are recorded on the container and raised as
 * ReadFailedException only when no property section was found anywhere. Structural problems throw
 * UnexpectedDataException, while per-property data problems are stored as values instead.
 */
namespace SolreTra.Tools.Garvevex.DeviceMessaging.Xml
{
    using System;
    using System.Linq;
    using System.Xml;
    using System.Xml.Linq;
    using SolreTra.Tools.Garvevex.DataTypes.Serializers;
    using SolreTra.Tools.Garvevex.DeviceMessaging.Requests;

    /// <summary>
    /// Converts <see cref="ReadPropertyMultiple"/> request objects to XML documents and back.
    /// </summary>
    public static class ReadPropertyMarshaller
    {
        /// <summary>
        /// Builds an XML document from a <see cref="ReadPropertyMultiple"/> request.
        /// </summary>
        /// <param name="request">The request.</param>
        /// <returns>An XML document corresponding to the request.</returns>
        /// <exception cref="ArgumentNullException"><paramref name="request"/> null.</exception>
        public static XElement Build(ReadPropertyMultiple request)
        {
            if (request == null)
            {
                throw new ArgumentNullException(nameof(request));
            }

            // Each key of request.Properties becomes one item, and its propertyList joins the
            // ToString of each value entry with single spaces, so entries 85 and 77 give "85 77";
            // an empty Properties yields an empty items element.
            var xml = new XElement(
                    GarvevexNamespaces.MonitoringAndCommanding + "items",
                    from o in request.Properties
                    select new XElement(
                        GarvevexNamespaces.MonitoringAndCommanding + "item",
                        new XAttribute("reference", o.Key.FullReference),
                        new XAttribute("propertyList", string.Join(" ", from pair in o.Value select pair.ToString()))));

            return xml;
        }

        /// <summary>
        /// Parses the response document.
        /// </summary>
        /// <param name="items">The read response document.</param>
        /// <param name="originalRequest">The original request, if any.</param>
        /// <exception cref="ArgumentNullException"><paramref name="items"/> null.</exception>
        /// <exception cref="UnexpectedDataException">The response document contained data that could not be handled by the internal parsing logic.</exception>
        /// <exception cref="ReadFailedException">An error occurred while parsing the device's response.</exception>
        public static ObjectDataContainer ParseResponse(XElement items, ReadPropertyMultiple originalRequest = null)
        {
            if (items == null)
            {
                throw new ArgumentNullException(nameof(items));
            }

            var odc = new ObjectDataContainer();
            if (items.Name.LocalName != "items")
            {
                throw new UnexpectedDataException(items, $@"Root element returned in the Read Properties document must be <items>");
            }

            // errorCode keeps the last item-level error code and foundProperties turns true once
            // any section is handed to GetProperties; together they decide the final throw.
            uint? errorCode = null;
            var foundProperties = false;
            // Local function capturing odc, so each object's results land in the container
            // returned by the outer method.
            void GetProperties(XElement parent, string reference) {
                var foundPropertyList = from x
                                        in parent.Elements()
                                        where x.Name.LocalName == "property"
                                        select x;
                var pvc = new PropertyValueContainer(reference);
                var abort = false;
                foreach (var property in foundPropertyList)
                {
                    // A missing or non-numeric id aborts the whole parse, unlike the data problems
                    // below, which are stored against the property id and skipped.
                    if (!uint.TryParse(property.Attribute("id")?.Value, out uint id))
                    {
                        throw new UnexpectedDataException(property, $@"property element without a valid id");
                    }

                    var error = property.Elements().FirstOrDefault(x => x.Name.LocalName == "error");
                    if (error != null)
                    {
                        // An absent or unparseable code leaves the out value at 0.
                        uint.TryParse(error.Attribute("code")?.Value, out uint objectPropertyErrorCode);
                        // Only when 33055 is the first property of an object is the whole object
                        // recorded under its reference as that code, with its remaining properties
                        // skipped; later in the list it is stored like any other property error.
                        if (objectPropertyErrorCode == 33055 && pvc.Properties.Count == 0) {
                            odc.Add(pvc.Reference, objectPropertyErrorCode);
                            abort = true;
                            break;
                        }
                        pvc.Add(id, objectPropertyErrorCode);
                        continue;
                    }

                    var data = property.Elements().FirstOrDefault(x => x.Name.LocalName == "data");
                    if (data == null)
                    {
                        pvc.Add(id, new UnexpectedDataException(property, $@"property element did not have data"));
                        continue;
                    }

                    // uniqueProp children are passed over; the first other child is taken as the
                    // value.
                    var value = data.Elements().FirstOrDefault(x => x.Name.LocalName != "uniqueProp");
                    if (value == null)
                    {
                        pvc.Add(id, new UnexpectedDataException(property, $@"property data did not have a child value element"));
                        continue;
                    }

                    try
                    {
                        pvc.Add(id, value.ToDataTypeValue());
                    }
                    catch (Exception ex)
                    {
                        // A conversion failure is stored for this id instead of ending the loop.
                        pvc.Add(id, new UnexpectedDataException(value, ex));
                    }
                }
                // Keeps an aborted object from being added a second time beside its error entry.
                if (!abort)
                {
                    odc.Add(pvc);
                }
            }
            foreach (var item in items.Elements().Where(x => x.Name.LocalName == "item"))
            {
                // First requires at least one child; an item with no children throws
                // InvalidOperationException out of this method.
                var element = item.Elements().First();
                if (element.Name.LocalName == "error")
                {
                    // The code is recorded on the container and parsing still goes on with any
                    // object elements in the same item.
                    _ = uint.TryParse(element.Attribute("code")?.Value, out uint recordErrorCode);
                    odc.AddUnknownReferenceError(recordErrorCode);
                    errorCode = recordErrorCode;
                }

                var objectList = item.Elements().Where(x => x.Name.LocalName == "object");
                foreach (var obj in objectList)
                {
                    var refAttribute = obj.Attribute("ref");
                    if (refAttribute == null)
                    {
                        throw new UnexpectedDataException(item, $@"object element without a reference");
                    }

                    // Set before parsing, so an object whose properties all failed still counts as
                    // found.
                    foundProperties = true;
                    try
                    {
                        GetProperties(obj, refAttribute.Value);
                    }
                    catch (Exception ex)
                    {
                        // Wraps anything GetProperties throws, including its own
                        // UnexpectedDataException, with the object element for context.
                        throw new UnexpectedDataException(obj, ex);
                    }
                }

                // An item with no object elements is read as holding properties directly,
                // attributed to the first reference in the original request. Without a request,
                // or when it is an error item with no property elements, such an item is skipped.
                if (objectList.Count() == 0 && originalRequest != null
                    && (element.Name.LocalName != "error" || item.Elements().Any(x => x.Name.LocalName == "property")))
                {
                    foundProperties = true;
                    try
                    {
                        // With no object wrapper, the properties are assigned to the first
                        // reference in the request.
                        GetProperties(item, originalRequest.Properties.First().Key.FullReference);
                    }
                    catch (Exception ex)
                    {
                        throw new UnexpectedDataException(item, ex);
                    }
                }
            }

            // For example, an error item with code 5 plus an item holding an object returns odc
            // with code 5 recorded; only error items and nothing parsed throws instead.
            if (!foundProperties && errorCode.HasValue)
            {
                throw new ReadFailedException(errorCode.Value, originalRequest);
            }
            else
            {
                return odc;
            }
        }
    }
}
