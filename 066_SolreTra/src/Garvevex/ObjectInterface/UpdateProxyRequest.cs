/*
 * Holds proxy connection settings, namely an address, a port, a user name and a password, and
 * converts them to and from BACnet bytes. Encode writes the four values as application-tagged
 * items in fixed order: address, port as an unsigned value, user name, password. Decode reads them
 * back by position. The same layout is embedded inside the device registration request, so both
 * sides depend on these four values staying in exactly this order. The Encoder singleton exposes
 * the pair to generic code.
 */
using System;
using SolreTra.Garvevex.BACnet;

namespace SolreTra.Garvevex.ObjectInterface
{
  public class UpdateProxyRequest : IBACnetEncodable<UpdateProxyRequest>, IEquatable<UpdateProxyRequest>
  {
    private readonly string proxyAddress;
    private readonly uint proxyPort;
    private readonly string proxyUserName;
    private readonly string proxyPassword;

    public UpdateProxyRequest(string proxyAddress, uint proxyPort, string proxyUserName, string proxyPassword)
    {
      this.proxyAddress = proxyAddress;
      this.proxyPort = proxyPort;
      this.proxyUserName = proxyUserName;
      this.proxyPassword = proxyPassword;
    }

    public string ProxyAddress
    {
      get { return proxyAddress; }
    }

    public uint ProxyPort
    {
      get { return proxyPort; }
    }

    public string ProxyUserName
    {
      get { return proxyUserName; }
    }

    public string ProxyPassword
    {
      get { return proxyPassword; }
    }
        
    public IBACnetEncoder<UpdateProxyRequest> GetEncoder()
    {
      return Encoder.Instance;
    }

    public byte[] Encode()
    {
      var writer = new BACnetWriter();

      Encode(writer);
      return writer.ToArray();
    }

    /// <summary>
    /// Writes no length or outer tag for the record as a whole, so a reader must already know that
    /// a proxy record comes next; in the registration request it follows the fifth string.
    /// </summary>
    public void Encode(BACnetWriter writer)
    {
      writer.WriteStringAP(proxyAddress);
      writer.WriteUnsignedAP(proxyPort);
      writer.WriteStringAP(proxyUserName);
      writer.WriteStringAP(proxyPassword);
    }

    public static UpdateProxyRequest Decode(byte[] payload)
    {
      var reader = new BACnetReader(payload);

      return Decode(reader);
    }

    /// <summary>
    /// Consumes exactly the four values that Encode wrote and leaves the reader after the password,
    /// so an enclosing decoder can continue from there.
    /// </summary>
    public static UpdateProxyRequest Decode(BACnetReader reader)
    {
      var address = reader.ReadStringAP();
      var port = reader.ReadUnsignedAP();
      var userName = reader.ReadStringAP();
      var password = reader.ReadStringAP();

      return new UpdateProxyRequest(address, port, userName, password);
    }

    public bool Equals(UpdateProxyRequest other)
    {
      if (other == null)
      {
        return false;
      }

      if (ReferenceEquals(this, other))
      {
        return true;
      }

      // Strings compare with static Equals, so null matches null; the port compares as a plain
      // number.
      return
        Equals(other.proxyAddress, proxyAddress) &&
        other.proxyPort == proxyPort &&
        Equals(other.proxyUserName, proxyUserName) &&
        Equals(other.proxyPassword, proxyPassword);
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

      return obj.GetType() == typeof (UpdateProxyRequest) && Equals((UpdateProxyRequest) obj);
    }

    public override int GetHashCode()
    {
      // Uses the same 397 multiply-and-XOR fold as the registration request. The port always adds
      // its hash because a uint cannot be null, while null strings add 0.
      unchecked
      {
        var result = (proxyAddress != null ? proxyAddress.GetHashCode() : 0);

        result = (result*397) ^ proxyPort.GetHashCode();
        result = (result*397) ^ (proxyUserName != null ? proxyUserName.GetHashCode() : 0);
        result = (result*397) ^ (proxyPassword != null ? proxyPassword.GetHashCode() : 0);

        return result;
      }
    }

    /// <summary>
    /// Adapter that forwards to the instance Encode and the static Decode.
    /// </summary>
    public sealed class Encoder : BACnetEncoder<UpdateProxyRequest>
    {
      public static readonly UpdateProxyRequest.Encoder Instance = new UpdateProxyRequest.Encoder();

      public override void Encode(UpdateProxyRequest data, BACnetWriter writer)
      {
        data.Encode(writer);
      }

      public override UpdateProxyRequest Decode(BACnetReader reader)
      {
        return UpdateProxyRequest.Decode(reader);
      }
    }
  }
}
