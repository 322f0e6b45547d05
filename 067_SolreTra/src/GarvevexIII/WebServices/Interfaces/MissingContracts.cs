using System;
using System.Xml.Serialization;

namespace SolreTra.GarvevexIII.WebServices.Interfaces
{
    // Service interfaces and data contracts of the supervisor's web services that the proxies
    // implement and return; only the members that callers use are given.

    public interface IAsyncLoginService
    {
    }

    public interface IAsyncAdministrationService
    {
    }

    public interface IAsyncAdAccountsService
    {
    }

    public interface IAsyncAdAdministrationService
    {
    }

    public interface IAsyncAdDomainsService
    {
    }

    public interface IAsyncAdFeatureStatusService
    {
    }

    public interface IAsyncAdLoginService
    {
    }

    public interface IAsyncFeatureStatusService
    {
    }

    public interface IAsyncHistoricalData
    {
    }

    public interface IMonitoringAndCommandingProxy : IMonitoringAndCommanding
    {
    }

    public interface ICreationProxy
    {
    }

    public interface IAckForwarderInterface
    {
    }

    /// <summary>The view ids that callers name (no numbers for them are in the repo).</summary>
    public enum Views
    {
        Home = 0,
        Hardware = 1,
    }

    /// <summary>The reply of WritePropertyMultiple.</summary>
    [XmlType(Namespace = "http://solretra.com/GarvevexIII/WebServices/Item/MonitoringAndCommanding")]
    public class WritePropertyMultipleResult
    {
        public string FailedObject;
        public int StatusCode;
        public int FailedProperty;
        public int FailedIndex;
    }

    /// <summary>The reply of CreateItem.</summary>
    public class CreateItemResult
    {
    }

    /// <summary>The input of GetReport.</summary>
    public class ReportInputWrapper
    {
    }

    /// <summary>The samples to store with StoreSamples.</summary>
    public class storeSamplesRequest
    {
    }

    /// <summary>A list of trend samples.</summary>
    [XmlRoot(Namespace = "http://solretra.com/GarvevexIII/2002/3/Core")]
    public class samples
    {
        [XmlElement("sample")]
        public samplesSample[] sample;
    }

    /// <summary>One trend sample.</summary>
    public class samplesSample
    {
    }

    /// <summary>A report table.</summary>
    public class Table
    {
    }
}

namespace SolreTra.Garvevex.WebServices.Interfaces
{
    public interface IDeviceFileServiceProxy
    {
    }

    public interface IAsyncHistoricalDataCommon
    {
    }
}

namespace SolreTra.GarvevexIII.WebServices
{
    public interface ISimpleMonitoringAndCommanding
    {
    }

    public interface ILogicConnectionTool
    {
    }
}

namespace SolreTra.GarvevexIII.Security
{
    public interface ISiteServicesProxyExtention
    {
    }
}

namespace SolreTra.GarvevexIII.WebReferences
{
    public delegate void GetFeatureStatusCompletedEventHandler(object sender, GetFeatureStatusCompletedEventArgs e);

    /// <summary>The result of an asynchronous GetFeatureStatus call.</summary>
    public class GetFeatureStatusCompletedEventArgs : System.ComponentModel.AsyncCompletedEventArgs
    {
        private readonly object[] results;

        internal GetFeatureStatusCompletedEventArgs(object[] results, Exception exception, bool cancelled, object userState)
            : base(exception, cancelled, userState)
        {
            this.results = results;
        }

        public long Result
        {
            get
            {
                RaiseExceptionIfNecessary();
                return (long)results[0];
            }
        }
    }
}
