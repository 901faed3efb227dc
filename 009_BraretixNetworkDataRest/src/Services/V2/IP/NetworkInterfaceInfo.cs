/*
 * Base for one network interface entry parsed from JSON. The constructor reads key, enabled and
 * mac-address, then asks the subclass for the IP address. SelectTokenAsIpAddress gives subclasses
 * a parser that returns null for a missing, empty or unparsable address instead of throwing.
 */
using Newtonsoft.Json.Linq;
using System.Net;

namespace Braretix.Network.Data.Rest.Services.V2.IP
{
    public abstract class NetworkInterfaceInfo
    {
        protected abstract IPAddress GetIpAddressFromJson(JToken node);

        public string Name
        {
            get;
        }

        public IPAddress IpAddress
        {
            get;
        }

        public string MacAddress
        {
            get;
        }

        public bool Enabled
        {
            get;
        }

        public NetworkInterfaceInfo(JToken node)
        {
            Name = (string)node.SelectToken("key");
            Enabled = (bool)node.SelectToken("enabled");
            MacAddress = (string)node.SelectToken("mac-address");
            // Called last so the common fields are set first; the override runs before the
            // subclass constructor body.
            IpAddress = GetIpAddressFromJson(node);
        }

        protected IPAddress SelectTokenAsIpAddress(JToken node, string path)
        {
            string ipString = (string)node.SelectToken(path);
            IPAddress ipAddress;
            if (!string.IsNullOrEmpty(ipString) && IPAddress.TryParse(ipString, out ipAddress))
            {
                return ipAddress;
            }
            return null;
        }
    }
}
