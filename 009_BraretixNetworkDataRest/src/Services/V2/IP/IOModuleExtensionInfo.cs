/*
 * Reads a hardware I/O module node with different field names from the base: the number comes from
 * key, the model from discovered-module-type-name, and the hardware id is always empty, while the
 * version is still read from version.
 */
using Newtonsoft.Json.Linq;

namespace Braretix.Network.Data.Rest.Services.V2.IP
{
    public class IOModuleExtensionInfo : ModuleExtensionInfo
    {
        public IOModuleExtensionInfo(JToken node) : base(node)
        {
        }

        protected override int GetNumberFromJToken(JToken node)
        {
            return (int)node.SelectToken("key");
        }

        protected override string GetModelFromJToken(JToken node)
        {
            return (string)node.SelectToken("discovered-module-type-name");
        }

        protected override string GetHardwareIdFromJToken(JToken node)
        {
            return string.Empty;
        }
    }
}
