using System.Collections.Generic;
using System.Web.Http.Controllers;
using System.Web.Http.Routing;

namespace Braretix.Emulator.Device.Rest.Configuration
{
    /// <summary>
    /// Setting inherit to true lets route attributes declared on base controller actions count.
    /// </summary>
    public class RouterProvider : DefaultDirectRouteProvider
    {
        /// <summary>
        /// Get actions route factories when no route factories are given in the constructor
		/// This method is overrider to use .NET Framework4.5
		/// </summary>
		/// <param name="actionDescriptor">action descriptor</param>
        /// <returns>default route factories for the action</returns>
        protected override IReadOnlyList<IDirectRouteFactory> GetActionRouteFactories(HttpActionDescriptor actionDescriptor)
        {
            return actionDescriptor.GetCustomAttributes<IDirectRouteFactory>(true);
        }
    }
}
