/*
 * Declares the small enumerations the controllers code shares, from output formats and port
 * filters, types, directions and contexts to BACnet exposure and data types; only PortTypeFilter
 * is internal.
 */
using SolreTra.Tools.Garvevex.Constants;
using SolreTra.Tools.Useful.Xml;

namespace SolreTra.Tools.Garvevex.Applications.Controllers {
    public enum OutputFormat { Xml, Caf, ArchiveXml }

    internal enum PortTypeFilter { All, Input, Output }

    public enum IOPortType { Input, Output }

    public enum PortDirection { Incoming, Outgoing, Typical }

    public enum PortContext { Block, Diagram }

    public enum BacNetExposureType { Configurable, Always, Never }

    public enum DataType { Analog, Binary, MultiState, Unknown }
}
