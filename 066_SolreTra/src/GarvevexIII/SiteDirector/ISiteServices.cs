/*
 * Declares the site services contract: liveness calls that return an XmlNode, and unregistering by
 * either a string or a FullyQualifiedReference. The liveness calls widen from a MAC address and
 * licence flag, with the site time passed out, to full host, network, class, item and interval
 * parameters. The widest call also takes capability flags and passes an ArrayList out. The
 * extension interface adds a call that takes a request model and passes site details out.
 */
using System;
using System.Xml;
using System.Collections;
using System.Security.Principal;
using System.Security.Permissions;

using SolreTra.GarvevexIII.CoreXmlDatatypes;
using SolreTra.Garvevex.SiteDirector.Models;

namespace SolreTra.GarvevexIII.SiteDirector
{
	/// <summary>
	/// Each capability has its own bit, so SupportUTF8 | SupportHttps is 0x30.
	/// </summary>
	[Flags]
	public enum Flags
	{
		SupportDataRefresh = 0x01,
		IsRestart = 0x02,
		SupportMulticast = 0x04,
		SupportDODBanner = 0x08,
		SupportUTF8 = 0x10,
		SupportHttps = 0x20,
		SupportAdvancedSecurity = 0x40,
		Support_GSA_FAA_Banners = 0x80,
		SupportRestApi = 0x100,
		SupportsBACnetSC = 0x200
	}

	public interface ISiteServices
	{
		XmlNode IAmLive(string macAddress, bool isLicensed, out DateTime siteDateTime);
		XmlNode IAmLiveSetParametersWithFlags(string macAddress, string hostName, string ipAddress, string ipSubnetMask, string classId, string classVersion, nodeType type, string itemName, 
										  TimeSpanWrapper checkInInterval, TimeSpanWrapper deviceGoneInterval, bool isLicensed, Flags flags, out ArrayList outputParams);
		XmlNode IAmLiveSetParameters(string macAddress, string hostName, string ipAddress, string ipSubnetMask, string classId, string classVersion, nodeType type, string itemName, 
					TimeSpanWrapper checkInInterval, TimeSpanWrapper deviceGoneInterval, bool isLicensed);
		void UnregisterDevice(string deviceReference);		
		void UnregisterDevice(FullyQualifiedReference deviceReference);		
	}

	public interface ISiteServicesExtention : ISiteServices
	{
		XmlNode IAmLiveWithRequestModel(IamAliveRequestModel iamAliveRequestModel, out SiteDirectorDetails siteDirectorDetails);
	}
}
