using System;

namespace SolreTra.Garvevex.DataAccess.DataSourceAddressResolution
{
    /// <summary>
    /// This enum defines the various data sources that are present in our system.The DataSource name
    /// should match the Interface being exposed by those data sources.
    /// </summary>
    [Serializable]
    public enum DataSource
    {
        //Server DBs       
        
        //.Net wrapper for COM objects
        MceRequest = 0,       

        //Garvevex - FDB Server
        FdbRequest,         
        /// <summary>
        /// Names must match the DataSource and DataSourceName text in Function.xml exactly, since
        /// they are parsed by name. Values count up from MceRequest = 0, so inserting a member
        /// renumbers every later one.
        /// </summary>
        AlarmRequest,       

        //Garvevex - Audits Server
        AuditRequest,        

        //Garvevex - Events Server
        EventRequest,       

        //Garvevex - Synchronization Agent
        SynchronizationAgent,  

        //Remote Offline Server - .Net remoting
        R1Request, 
            

        //Garvevex - Device Model artifacts
        DeviceModelRequest, 

        //Mock CCT Server
        MockObjectRequest,

        //Garvevex - Subscription Server
        SubscriptionRequest,

        //Garvevex - Security Service
        SecurityRequest,

        //Garvevex - Cache Service
        CacheRequest,

        //Garvevex - Communication Service
        CommunicationRequest,

        // CCT Driver Service
        CommissioningRequest,

        //Garvevex - Simulation Service
        SimulationRequest,
    }
}
