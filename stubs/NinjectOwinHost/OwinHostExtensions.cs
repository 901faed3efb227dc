// Stand-in for Ninject.Web.Common.OwinHost and Ninject.Web.WebApi.OwinHost, which are not served: the two
// calls the emulator's Startup makes, over the served Owin and Web API OWIN packages. See README.md, "Stand-ins".
using System;
using System.Collections.Generic;
using System.Linq;
using System.Web.Http;
using System.Web.Http.Dependencies;
using Ninject;
using Owin;

namespace Ninject.Web.Common.OwinHost
{
    /// <summary>
    /// Stand-in for Ninject's OWIN middleware: keeps the kernel factory for the Web API glue.
    /// </summary>
    public static class OwinAppBuilderExtensions
    {
        internal const string KernelKey = "ninject.Kernel";

        public static IAppBuilder UseNinjectMiddleware(this IAppBuilder app, Func<IKernel> createKernelCallback)
        {
            app.Properties[KernelKey] = createKernelCallback();
            return app;
        }
    }
}

namespace Ninject.Web.WebApi.OwinHost
{
    /// <summary>
    /// Stand-in for Ninject's Web API OWIN glue: controllers and services are resolved from the kernel (the
    /// caller adds Web API to the pipeline).
    /// </summary>
    public static class WebApiAppBuilderExtensions
    {
        public static IAppBuilder UseNinjectWebApi(this IAppBuilder app, HttpConfiguration configuration)
        {
            configuration.DependencyResolver = new NinjectDependencyResolver((IKernel)app.Properties[Common.OwinHost.OwinAppBuilderExtensions.KernelKey]);
            return app;
        }

        private class NinjectDependencyResolver : IDependencyResolver
        {
            private readonly IKernel m_Kernel;

            public NinjectDependencyResolver(IKernel kernel)
            {
                m_Kernel = kernel;
            }

            public object GetService(Type serviceType)
            {
                return m_Kernel.TryGet(serviceType);
            }

            public IEnumerable<object> GetServices(Type serviceType)
            {
                return m_Kernel.GetAll(serviceType).ToList();
            }

            public IDependencyScope BeginScope()
            {
                return this;
            }

            public void Dispose()
            {
            }
        }
    }
}
