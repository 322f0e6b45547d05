/*
 * A plain data holder with settable properties for a port number, a port type and two integer
 * object identifiers; it has no behavior.
 */
namespace SolreTra.Garvevex.DataAccess.DeviceData
{
    public class CommunicationPort
    {
        public int Number { get; set; }

        public int ObjectClassId { get; set; }

        public int ObjectIdentifierInstance { get; set; }

        public PortType PortType { get; set; }

        public CommunicationPort()
        {
        }
    }
}
