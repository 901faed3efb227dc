// Stand-in for the OWIN glue of Web API (Owin.WebApiAppBuilderExtensions), Ninject.Web.Common.OwinHost
// and Ninject.Web.WebApi.OwinHost, which are not served. See README.md, "Stand-ins".
using System;
using System.Collections.Generic;
using System.Linq;
using System.Web.Http;
using System.Web.Http.Dependencies;
using Ninject;

namespace Owin
{
    /// <summary>
    /// Stand-in for Web API's OWIN extension: the configuration given is the one the host serves.
    /// </summary>
    public static class WebApiAppBuilderExtensions
    {
        internal const string ConfigurationKey = "webapi.Configuration";

        public static IAppBuilder UseWebApi(this IAppBuilder builder, HttpConfiguration configuration)
        {
            builder.Properties[ConfigurationKey] = configuration;
            return builder;
        }
    }
}

namespace Ninject.Web.Common.OwinHost
{
    /// <summary>
    /// Stand-in for Ninject's OWIN middleware: keeps the kernel factory for the Web API glue.
    /// </summary>
    public static class OwinAppBuilderExtensions
    {
        internal const string KernelKey = "ninject.Kernel";

        public static global::Owin.IAppBuilder UseNinjectMiddleware(this global::Owin.IAppBuilder app, Func<IKernel> createKernelCallback)
        {
            app.Properties[KernelKey] = createKernelCallback();
            return app;
        }
    }
}

namespace Ninject.Web.WebApi.OwinHost
{
    /// <summary>
    /// Stand-in for Ninject's Web API OWIN glue: controllers and services are resolved from the kernel.
    /// </summary>
    public static class WebApiAppBuilderExtensions
    {
        public static global::Owin.IAppBuilder UseNinjectWebApi(this global::Owin.IAppBuilder app, HttpConfiguration configuration)
        {
            configuration.DependencyResolver = new NinjectDependencyResolver((IKernel)app.Properties[Common.OwinHost.OwinAppBuilderExtensions.KernelKey]);
            return global::Owin.WebApiAppBuilderExtensions.UseWebApi(app, configuration);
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
