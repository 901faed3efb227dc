using System.Net.Http.Formatting;
using System.Threading.Tasks;
using System.Web.Http;
using System.Web.Http.ExceptionHandling;
using System.Web.Http.Routing;
using System.Web.Http.Tracing;
using Braretix.Emulator.Device.Model.IoC;
using Microsoft.Owin.Hosting;
using Newtonsoft.Json;
using Ninject.Web.Common.OwinHost;
using Ninject.Web.WebApi.OwinHost;
using Owin;

namespace Braretix.Emulator.Device.Rest.Configuration
{
    class Startup
    {
        public void Configuration(IAppBuilder appBuilder)
        {
            var config = new HttpConfiguration();

            // adding annotation attribute discovery
            // this attribute browse for all controller with attr route
            config.MapHttpAttributeRoutes(new RouterProvider());
            

            // ignoring reference loops in the json formatter
            config.Formatters.JsonFormatter.SerializerSettings.ReferenceLoopHandling = ReferenceLoopHandling.Ignore;

            // remove the default xml formatter
            config.Formatters.Remove(config.Formatters.XmlFormatter);

            // add our own
            var xmlFormatter = new CustomXmlFormatter();
            // Keeps the XML declaration at the top of XML replies.
            xmlFormatter.WriterSettings.OmitXmlDeclaration = false;
            config.Formatters.Add(xmlFormatter);

            //Registering Logger
            var logger = new HttpLogger();
            // Add places this logger alongside the other exception loggers, while Replace makes it
            // the only trace writer.
            config.Services.Add(typeof(IExceptionLogger), logger);
            config.Services.Replace(typeof(ITraceWriter), logger);

            // Mono's HttpListener answers a POST or PUT sent with neither length nor chunks itself (411) and
            // closes its response, yet still hands the request on: it goes no further, and status 0 leaves
            // Mono's answer alone (a status set on the closed response fails the host, which ends the process).
            appBuilder.Use((context, next) =>
            {
                var request = context.Get<System.Net.HttpListenerContext>(typeof(System.Net.HttpListenerContext).FullName).Request;
                if ((request.HttpMethod == "POST" || request.HttpMethod == "PUT") && request.Headers["Content-Length"] == null
                    && !string.Equals(request.Headers["Transfer-Encoding"], "chunked", System.StringComparison.OrdinalIgnoreCase))
                {
                    context.Response.StatusCode = 0;
                    return Task.FromResult(0);
                }
                return next();
            });

            // Configure Owin Kernel
            appBuilder.UseNinjectMiddleware(() => IoCKernel.Instance);

            // configure owin <-> ninject -> web api
            appBuilder.UseNinjectWebApi(config);

            // configure web api
            appBuilder.UseWebApi(config);

            // Makes sure routes and services are set up before the first request; any route
            // attribute errors show here.
            config.EnsureInitialized();
        }
    }
}
