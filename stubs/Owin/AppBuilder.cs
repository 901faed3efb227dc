// Stand-in for Owin (IAppBuilder) and Microsoft.Owin (AppBuilder), which are not served: holds what
// the Startup class registers, for the WebApp stand-in to host. See README.md, "Stand-ins".
using System.Collections.Generic;

namespace Owin
{
    /// <summary>
    /// Stand-in for Owin's application builder: only the properties the extension stand-ins use.
    /// </summary>
    public interface IAppBuilder
    {
        IDictionary<string, object> Properties { get; }
    }
}

namespace Microsoft.Owin.Builder
{
    /// <summary>
    /// Stand-in for Microsoft.Owin's application builder.
    /// </summary>
    public class AppBuilder : global::Owin.IAppBuilder
    {
        public IDictionary<string, object> Properties { get; } = new Dictionary<string, object>();
    }
}
