/*
 * Holds the settings sent to register a network device: a site id and key, an application key, two
 * endpoint strings and a nested proxy settings record. The values are fixed at construction. They
 * are serialized as five application-tagged strings followed by the proxy record's own fields, and
 * Decode reads them back in that same order. The nested Encoder singleton lets generic BACnet code
 * reach the same Encode and Decode pair through GetEncoder. Equality and hashing cover all six
 * values, so two requests decoded from the same bytes compare equal.
 */
using System;
using SolreTra.Garvevex.BACnet;

namespace SolreTra.Garvevex.ObjectInterface
{
  public class RegisterNetworkDeviceRequest : IBACnetEncodable<RegisterNetworkDeviceRequest>, IEquatable<RegisterNetworkDeviceRequest>
  {
    private readonly string siteId;
    private readonly string siteKey;
    private readonly string applicationKey;
    private readonly string authEndPoint;
    private readonly string enterpriseServiceEndPoint;
    /// <summary>
    /// Encoded inline after the five strings, with no tag of its own marking where the proxy fields
    /// begin.
    /// </summary>
    private readonly UpdateProxyRequest proxyData; 

    public string SiteId
    {
      get { return siteId; }
    }

    public string SiteKey
    {
      get { return siteKey; }
    }

    public string AuthEndPoint
    {
      get { return authEndPoint; }
    }

    public string EnterpriseServEndPoint
    {
      get { return enterpriseServiceEndPoint; }
    }

    public string ApplicationKey
    {
      get { return applicationKey; }
    }   

    public UpdateProxyRequest ProxyData
    {
      get { return proxyData; }
    }

    public RegisterNetworkDeviceRequest(string siteId, string siteKey, string applicationKey,
      string authEndPoint, string enterpriseServEndPoint, UpdateProxyRequest proxyData)
    {
      this.siteId = siteId;
      this.siteKey = siteKey;
      this.applicationKey = applicationKey;
      this.authEndPoint = authEndPoint;
      enterpriseServiceEndPoint = enterpriseServEndPoint;
      this.proxyData = proxyData;
    }

    /// <summary>
    /// Returns the shared encoder, which holds no state, instead of creating one per call.
    /// </summary>
    public IBACnetEncoder<RegisterNetworkDeviceRequest> GetEncoder()
    {
      return Encoder.Instance;
    }

    /// <summary>
    /// Uses a fresh writer, so the result holds only this request's bytes; to append into a larger
    /// message, call the writer overload instead.
    /// </summary>
    public byte[] Encode()
    {
      var writer = new BACnetWriter();

      Encode(writer);
      return writer.ToArray();
    }

    /// <summary>
    /// Field order here is the wire format. Decode reads the same five strings and then the proxy
    /// fields by position, so reordering or inserting a field on one side only shifts every later
    /// value. Requires proxyData to be set, since its Encode is called directly.
    /// </summary>
    public void Encode(BACnetWriter writer)
    {
      writer.WriteStringAP(siteId);
      writer.WriteStringAP(siteKey);
      writer.WriteStringAP(applicationKey);
      writer.WriteStringAP(authEndPoint);
      writer.WriteStringAP(enterpriseServiceEndPoint);
      proxyData.Encode(writer);
    }

    public static RegisterNetworkDeviceRequest Decode(byte[] payload)
    {
      var reader = new BACnetReader(payload);

      return Decode(reader);
    }

    /// <summary>
    /// Reads from the reader's current position and leaves it just after the proxy fields, so any
    /// following data in the same payload can be read next.
    /// </summary>
    public static RegisterNetworkDeviceRequest Decode(BACnetReader reader)
    {
      var siteId = reader.ReadStringAP();
      var siteKey = reader.ReadStringAP();
      var appKey = reader.ReadStringAP();
      var authEndPoint = reader.ReadStringAP();
      var entEndPoint = reader.ReadStringAP();
      var proxyData = UpdateProxyRequest.Decode(reader);

      return new RegisterNetworkDeviceRequest(siteId, siteKey, appKey, authEndPoint, entEndPoint, proxyData);
    }

    public bool Equals(RegisterNetworkDeviceRequest other)
    {
      if (other == null)
      {
        return false;
      }

      if (ReferenceEquals(this, other))
      {
        return true;
      }

      // Static object.Equals treats null on both sides as equal, so two requests with the same
      // null strings still match; proxyData compares through UpdateProxyRequest's value equality.
      return
        Equals(other.siteId, siteId) &&
        Equals(other.siteKey, siteKey) &&
        Equals(other.applicationKey, applicationKey) &&
        Equals(other.authEndPoint, authEndPoint) &&
        Equals(other.enterpriseServiceEndPoint, enterpriseServiceEndPoint) &&
        Equals(other.proxyData, proxyData);
    }

    public override bool Equals(object obj)
    {
      if (obj == null)
      {
        return false;
      }

      if (ReferenceEquals(this, obj))
      {
        return true;
      }

      // The exact type check means an instance of a derived class never equals a base instance,
      // which keeps Equals symmetric.
      return obj.GetType() == typeof (RegisterNetworkDeviceRequest) && Equals((RegisterNetworkDeviceRequest) obj);
    }

    public override int GetHashCode()
    {
      // Each step multiplies the running value by 397 and XORs in the next field, with null fields
      // adding 0; unchecked lets the multiplication wrap instead of throwing. With only siteId set
      // and hashing to h, the result is h times 397 to the fifth power, wrapped to 32 bits.
      unchecked
      {
        var result = (siteId != null ? siteId.GetHashCode() : 0);

        result = (result*397) ^ (siteKey != null ? siteKey.GetHashCode() : 0);
        result = (result*397) ^ (applicationKey != null ? applicationKey.GetHashCode() : 0);
        result = (result*397) ^ (authEndPoint != null ? authEndPoint.GetHashCode() : 0);
        result = (result*397) ^ (enterpriseServiceEndPoint != null ? enterpriseServiceEndPoint.GetHashCode() : 0);
        result = (result*397) ^ (proxyData != null ? proxyData.GetHashCode() : 0);
        
        return result;
      }
    }

    /// <summary>
    /// Adapter that forwards to the instance Encode and the static Decode, so code that only knows
    /// BACnetEncoder can handle this type.
    /// </summary>
    public sealed class Encoder : BACnetEncoder<RegisterNetworkDeviceRequest>
    {
      public static readonly RegisterNetworkDeviceRequest.Encoder Instance = new RegisterNetworkDeviceRequest.Encoder();

      public override void Encode(RegisterNetworkDeviceRequest data, BACnetWriter writer)
      {
        data.Encode(writer);
      }

      public override RegisterNetworkDeviceRequest Decode(BACnetReader reader)
      {
        return RegisterNetworkDeviceRequest.Decode(reader);
      }
    }
  }
}
