/*
 * Interface entry for the wireless interface, adding its mode. It reads ipv4.ip-address without
 * checking any enabled flag, and gets null when the address is absent or unparsable.
 */
using Newtonsoft.Json.Linq;
using System.Net;

namespace Braretix.Network.Data.Rest.Services.V2.IP
{
    public class NetworkWirelessInterfaceInfo : NetworkInterfaceInfo
    {
        public const string InterfaceName = "wireless";

        public string Mode
        {
            get;
        }

        public NetworkWirelessInterfaceInfo(JToken node) : base(node)
        {
            Mode = (string)node.SelectToken("mode");
        }

        protected override IPAddress GetIpAddressFromJson(JToken node)
        {
            return SelectTokenAsIpAddress(node, "ipv4.ip-address");
        }
    }
}
