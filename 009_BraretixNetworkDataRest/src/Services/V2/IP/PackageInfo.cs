/*
 * Holds a package's name, display name, version, vendor and status, read from one package JSON
 * object.
 */
using Newtonsoft.Json.Linq;
using System;

namespace Braretix.Network.Data.Rest.Services.V2.IP
{
    public class PackageInfo
    {
        public string Name
        {
            get;
        }

        public string DisplayName
        {
            get;
        }

        public string Version
        {
            get;
        }

        public string VendorName
        {
            get;
        }

        public string Status
        {
            get;
        }

        public bool Installed
        {
            get
            {
                // The comparison uses the current culture and ignores case, so "Installed" counts;
                // any other status, or null, does not.
                return string.Equals(Status, "installed", StringComparison.CurrentCultureIgnoreCase);
            }
        }

        public PackageInfo(JObject node)
        {
            Name = (string)node.SelectToken("name");
            DisplayName = (string)node.SelectToken("['display-name']");
            Version = (string)node.SelectToken("version");
            VendorName = (string)node.SelectToken("vendor");
            Status = (string)node.SelectToken("status");
        }
    }
}
