/*
 * Holds one extension module's number, model, version and hardware id, read once from a JSON node
 * in the constructor. Each value comes from a protected virtual reader, so a subclass can map
 * other field names. The default readers use number, name, version and key.
 */
using Newtonsoft.Json.Linq;
using System;

namespace Braretix.Network.Data.Rest.Services.V2.IP
{
    public class ModuleExtensionInfo
    {
        public int Number
        {
            get;
        }

        public string Model
        {
            get;
        }

        public string Version
        {
            get;
        }

        public string HardwareId
        {
            get;
        }

        public ModuleExtensionInfo(JToken node)
        {
            // These virtual calls run a subclass's overrides before that subclass's constructor
            // body, so overrides must depend only on the node.
            Number = GetNumberFromJToken(node);
            Model = GetModelFromJToken(node);
            Version = GetVersionFromJToken(node);
            HardwareId = GetHardwareIdFromJToken(node);
        }

        protected virtual int GetNumberFromJToken(JToken node)
        {
            // The int cast throws if number is missing or null, which aborts the constructor.
            return (int)node.SelectToken("number");
        }

        protected virtual string GetModelFromJToken(JToken node)
        {
            return (string)node.SelectToken("name");
        }

        protected virtual string GetVersionFromJToken(JToken node)
        {
            return (string)node.SelectToken("version");
        }

        protected virtual string GetHardwareIdFromJToken(JToken node)
        {
            return (string)node.SelectToken("key");
        }
    }
}
