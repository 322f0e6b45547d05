using System;

namespace SolreTra.GarvevexIII.CoreXmlDatatypes
{
    // Helper class to convert an @struct with a 'hostname or IP address' structure
    // into an easier-to-use format or visa versa.

    // A structure for hostname or IP address looks like this:
    //    <string primitive="true">host2</string>
    //    <array primitive="true" type="unsignedByte">
    //        <unsignedByte>203</unsignedByte>
    //        <unsignedByte>0</unsignedByte>
    //        <unsignedByte>113</unsignedByte>
    //        <unsignedByte>45</unsignedByte>
    //     </array>

    public sealed class HostNameOrIPAddress
    {
        private readonly string _value;

        public HostNameOrIPAddress()
        {
            _value = string.Empty;
        }

        public HostNameOrIPAddress(@struct hostNameOrIpAddressStruct)
        {
            _value = string.Empty;

            structStructElement[] elems = hostNameOrIpAddressStruct.structElement;
            if (elems != null)
            {
                // Both the host element and the address element must be present once the element
                // array exists, or indexing throws.
                structStructElement hostElemStruct = elems[0];
                structStructElement ipElemStruct = elems[1];

                string host = (string)hostElemStruct.Value;
                if (!string.IsNullOrEmpty(host))
                {
                    _value = host;
                }
                else
                {
                    array ipElem = (array)ipElemStruct.Value;
                    // Exactly four octets are read; a shorter byte array throws here, a longer one
                    // is cut to its first four.
                    string ip = string.Format("{0}.{1}.{2}.{3}", ipElem.Values[0], ipElem.Values[1], ipElem.Values[2], ipElem.Values[3]);
                    if (ip != "0.0.0.0")
                    {
                        _value = ip;
                    }
                }
            }
        }

        public @struct Data
        {
            get
            {
                @struct obj = new @struct(2);
                // Text with four dot-separated numeric parts is sent as an address with an empty host
                // name; any other text is sent as a host name.
                string[] parts = Value.Split('.');
                if (parts.Length == 4 && Array.TrueForAll(parts, p => { byte b; return byte.TryParse(p, out b); }))
                {
                    obj.structElement[0] = new structStructElement(string.Empty, ParmDataType.@string);

                    array address = new array(parts, ParmDataType.unsignedByte);
                    obj.structElement[1] = new structStructElement(address, ParmDataType.array);
                }
                else
                {
                    obj.structElement[0] = new structStructElement(Value, ParmDataType.@string);

                    // A host name is paired with a zero address so the struct always carries both
                    // members.
                    object[] defaultAddress = "0.0.0.0".Split('.');
                    array address = new array(defaultAddress, ParmDataType.unsignedByte);
                    obj.structElement[1] = new structStructElement(address, ParmDataType.array);
                }
                return obj;
            }
        }

        public string Value { get { return _value; } }

        public static bool TryExtract(@struct hostNameOrIp, out string deviceName)
        {
            // Only a missing struct or element array fails; a struct holding neither host nor
            // address still succeeds with an empty name.
            if (hostNameOrIp?.structElement == null)
            {
                deviceName = null;
                return false;
            }
            deviceName = new HostNameOrIPAddress(hostNameOrIp).Value;
            return true;
        }
    }
}
