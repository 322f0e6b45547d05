/*
 * Declares a Begin/End asynchronous contract for listing RADIUS users, reading and setting the
 * RADIUS configuration, and fetching feature detail as XML.
 */
using System;

namespace SolreTra.GarvevexIII.WebServices.Interfaces
{
    public interface IAsyncRadiusSecurityService
    {
        IAsyncResult BeginGetRadiusUsers(AsyncCallback callback, Object asyncState);
        System.String[] EndGetRadiusUsers(IAsyncResult asyncResult);
        /// <summary>
        /// Configuration goes in as separate values rather than the RadiusConfiguration object that
        /// EndGetRadiusConfiguration returns. EndSetRadiusConfiguration returns nothing and only
        /// completes the call.
        /// </summary>
        IAsyncResult BeginSetRadiusConfiguration(int ServerPort, bool Enabled, int ClientPort, System.String Server, System.String NASIdentifier, System.String SharedSecret, System.String AuthenticationMechanism, AsyncCallback callback, Object asyncState);
        void EndSetRadiusConfiguration(IAsyncResult asyncResult);
        IAsyncResult BeginGetRadiusConfiguration(AsyncCallback callback, Object asyncState);
        SolreTra.GarvevexIII.Security.Radius.RadiusConfiguration EndGetRadiusConfiguration(IAsyncResult asyncResult);
        IAsyncResult BeginGetRadiusFeatureDetail(AsyncCallback callback, Object asyncState);
        System.Xml.XmlNode EndGetRadiusFeatureDetail(IAsyncResult asyncResult);
    }
}
