/*
 * Lists the data sources that can serve a function. CCTFunctionList turns each data source name
 * read from the function file into a member by Enum.Parse, so renaming a member stops the file
 * from parsing.
 */
using System;

namespace SolreTra.Garvevex.DataAccess.DataSourceAddressResolution
{
    /// <summary>
    /// The data sources that can serve a function.
    /// </summary>
    [Serializable]
    public enum DataSource
    {
        MceRequest = 0,
        FdbRequest = 1,
        AlarmRequest = 2,
        AuditRequest = 3,
        EventRequest = 4,
        SynchronizationAgent = 5,
        R1Request = 6,
        DeviceModelRequest = 7,
        MockObjectRequest = 8,
        SubscriptionRequest = 9,
        SecurityRequest = 10,
        CacheRequest = 11,
        CommunicationRequest = 12,
        CommissioningRequest = 13,
        SimulationRequest = 14,
    }
}
