/*
 * Interface entry for wired interfaces, also used for any key not recognized elsewhere. It reports
 * an IPv4 address only when IPv4 is enabled.
 */
using Newtonsoft.Json.Linq;
using System.Net;

namespace Braretix.Network.Data.Rest.Services.V2.IP
{
    public class NetworkEthernetInterfaceInfo
        : NetworkInterfaceInfo
    {
        public const string PrimaryInterfaceName = "primary";

        public const string SecondaryInterfaceName = "secondary";

        public NetworkEthernetInterfaceInfo(JToken node) : base(node)
        {
        }

        protected override IPAddress GetIpAddressFromJson(JToken node)
        {
            // The bool cast needs ipv4.enabled to be present; when it is false, the address is
            // null even if one is listed.
            if ((bool)node.SelectToken("ipv4.enabled"))
            {
                return SelectTokenAsIpAddress(node, "ipv4.ip-address");
            }
            return null;
        }
    }
}
