using SolreTra.Garvevex.DataAccess.DataTypes;

namespace SolreTra.Garvevex.DataAccess.LocalRequests
{
    /// <summary>What the data layer asks of the way it reaches the devices (an MCE or a supervisor).</summary>
    internal interface IServiceAdapter
    {
        UnprocessedXml ReadAttributes(GarvevexItems items);

        string WriteAttributes(params ObjectInstance[] objsToWrite);

        string SendCommand(string reference, string InXml);

        string GetControllerInfo(string reference, string InXml);

        Command GetConnectionStatus();
    }
}
