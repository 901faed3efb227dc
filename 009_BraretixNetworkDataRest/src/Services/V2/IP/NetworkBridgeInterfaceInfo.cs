/*
 * Ethernet interface entry for the bridge interface that also lists the names of its member
 * interfaces, taken from the interfaces array.
 */
using Newtonsoft.Json.Linq;
using System.Collections.Generic;

namespace Braretix.Network.Data.Rest.Services.V2.IP
{
    public class NetworkBridgeInterfaceInfo
        : NetworkEthernetInterfaceInfo
    {
        public const string InterfaceName = "bridge";

        public List<string> InterfaceNames
        {
            get;
        } = new List<string>();

        public NetworkBridgeInterfaceInfo(JToken node) : base(node)
        {
            JArray interfaceNames = (JArray)node.SelectToken("interfaces");
            // A missing array leaves InterfaceNames as an empty list rather than null.
            if (interfaceNames != null)
            {
                foreach (JToken item in interfaceNames)
                {
                    InterfaceNames.Add((string)item);
                }
            }
        }
    }
}
