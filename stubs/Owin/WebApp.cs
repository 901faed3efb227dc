// Stand-in for Microsoft.Owin.Hosting (WebApp), which is not served: runs the Startup class, then
// serves the Web API configuration it registered through an HttpListener handing each request to
// Web API's HttpServer. See README.md, "Stand-ins".
using System;
using System.Linq;
using System.Net;
using System.Net.Http;
using System.Threading;
using System.Threading.Tasks;
using System.Web.Http;

namespace Microsoft.Owin.Hosting
{
    /// <summary>
    /// Stand-in for Microsoft.Owin.Hosting.WebApp: only Start with a startup type and a URL.
    /// </summary>
    public static class WebApp
    {
        public static IDisposable Start<TStartup>(string url)
        {
            var app = new Builder.AppBuilder();
            var startup = Activator.CreateInstance(typeof(TStartup), true);
            typeof(TStartup).GetMethod("Configuration").Invoke(startup, new object[] { app });
            var configuration = (HttpConfiguration)app.Properties[global::Owin.WebApiAppBuilderExtensions.ConfigurationKey];
            return new ListenerHost(url, configuration);
        }

        private class ListenerHost : IDisposable
        {
            private readonly HttpListener m_Listener = new HttpListener();
            private readonly HttpMessageInvoker m_Invoker;

            public ListenerHost(string url, HttpConfiguration configuration)
            {
                m_Invoker = new HttpMessageInvoker(new HttpServer(configuration));
                m_Listener.Prefixes.Add(url.TrimEnd('/') + "/");
                m_Listener.Start();
                Task.Run(() => Listen());
            }

            private async Task Listen()
            {
                while (m_Listener.IsListening)
                {
                    HttpListenerContext context;
                    try
                    {
                        context = await m_Listener.GetContextAsync();
                    }
                    catch (Exception)
                    {
                        return;
                    }
                    var ignored = Task.Run(() => Handle(context));
                }
            }

            private async Task Handle(HttpListenerContext context)
            {
                try
                {
                    using (var request = new HttpRequestMessage(new HttpMethod(context.Request.HttpMethod), context.Request.Url))
                    {
                        if (context.Request.HasEntityBody)
                        {
                            // The whole body is read before the request is handled: a body left unread on a kept-alive
                            // connection would be taken for the next request.
                            var requestBody = new System.IO.MemoryStream();
                            await context.Request.InputStream.CopyToAsync(requestBody);
                            request.Content = new ByteArrayContent(requestBody.ToArray());
                        }
                        foreach (var name in context.Request.Headers.AllKeys)
                        {
                            var values = context.Request.Headers.GetValues(name);
                            if (!request.Headers.TryAddWithoutValidation(name, values) && request.Content != null)
                            {
                                request.Content.Headers.TryAddWithoutValidation(name, values);
                            }
                        }
                        using (var response = await m_Invoker.SendAsync(request, CancellationToken.None))
                        {
                            context.Response.StatusCode = (int)response.StatusCode;
                            foreach (var header in response.Headers.Concat(response.Content?.Headers ?? Enumerable.Empty<System.Collections.Generic.KeyValuePair<string, System.Collections.Generic.IEnumerable<string>>>()))
                            {
                                if (header.Key.Equals("Content-Type", StringComparison.OrdinalIgnoreCase))
                                {
                                    context.Response.ContentType = string.Join(",", header.Value);
                                }
                                else if (!header.Key.Equals("Content-Length", StringComparison.OrdinalIgnoreCase) && !header.Key.Equals("Transfer-Encoding", StringComparison.OrdinalIgnoreCase))
                                {
                                    context.Response.Headers[header.Key] = string.Join(",", header.Value);
                                }
                            }
                            if (response.Content != null)
                            {
                                var body = await response.Content.ReadAsByteArrayAsync();
                                context.Response.ContentLength64 = body.Length;
                                await context.Response.OutputStream.WriteAsync(body, 0, body.Length);
                            }
                        }
                    }
                }
                catch (Exception)
                {
                    context.Response.StatusCode = 500;
                }
                finally
                {
                    context.Response.Close();
                }
            }

            public void Dispose()
            {
                m_Listener.Close();
                m_Invoker.Dispose();
            }
        }
    }
}
