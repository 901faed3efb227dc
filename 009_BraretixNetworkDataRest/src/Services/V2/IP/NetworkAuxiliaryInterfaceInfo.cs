/*
 * Ethernet interface entry for the interface keyed auxiliary, adding its power-over-Ethernet state
 * from poe.enabled and poe.type; the bool cast needs poe.enabled to be present.
 */
using Newtonsoft.Json.Linq;

namespace Braretix.Network.Data.Rest.Services.V2.IP
{
    public class NetworkAuxiliaryInterfaceInfo
        : NetworkEthernetInterfaceInfo
    {
        public const string InterfaceName = "auxiliary";

        public bool PoeEnabled
        {
            get;
        }

        public string PoeType
        {
            get;
        }

        public NetworkAuxiliaryInterfaceInfo(JToken node) : base(node)
        {
            PoeEnabled = (bool)node.SelectToken("poe.enabled");
            PoeType = (string)node.SelectToken("poe.type");
        }
    }
}
