using System.Xml;
using SolreTra.Garvevex.DataAccess.DataSourceAddressResolution;
using SolreTra.Garvevex.DataAccess.DataTypes;

namespace SolreTra.Garvevex.DataAccess.Fdb.LocalRequests
{
    public partial class CommissioningRequest
    {
        /// <summary>The BACnet class (event log) and instance of the object that holds the controller's events.</summary>
        private const string EventLogClass = "25";
        private const int EventLogInstance = 1;

        /// <summary>The objects a write-attributes transaction carries.</summary>
        private static ObjectInstance[] ExtractWriteAttributesParameters(object[] parameters)
        {
            return System.Linq.Enumerable.ToArray(System.Linq.Enumerable.OfType<ObjectInstance>(parameters));
        }

        /// <summary>The device reference a resolved object reference is reached under.</summary>
        private DataReference CommunicationsSetup(string objectRef)
        {
            return DataReferenceHelper.Parse(objectRef);
        }

        /// <summary>The diagram of the requested control sequence: its objects as held in the field database.</summary>
        private object ReadDiagram()
        {
            var doc = new XmlDocument();
            ushort status = this.Fdb.FDBGetArchive(reference.ToString(), doc);
            return status == 0 ? (object)new UnprocessedXml(doc.DocumentElement.OuterXml) : new StatusResult((GarvevexIII.Constants.Status)status);
        }
    }
}
