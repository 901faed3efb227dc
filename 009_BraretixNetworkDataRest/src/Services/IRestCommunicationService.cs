using System;

using Braretix.Network.Data.Services;

using RestSharp;

namespace Braretix.Network.Data.Rest.Services
{
    /// <summary>
    /// Transport for the REST request objects, whose attributes describe the method, path,
    /// parameters and body.
    /// </summary>
    public interface IRestCommunicationService : IConnectionService
    {
        IRestResponse<T> SendRequest<T>(object resourceRequest) where T : new();
        IRestResponse<T> SendGetRequest<T>(String resourcePath) where T : new();
        IRestResponse<T> SendGetRequest<T>(String resourcePath, uint apiVersion) where T : new();
        IRestResponse SendRequest(object resourceRequest);

        void NotifyConnectionStateChanged(ConnectionStateChangedEventArgs e);

        /// <summary>
        /// Handler given the replies that are not a success; null keeps the service's own check.
        /// </summary>
        IRestRequestErrorHandler RequestErrorHandler { get; set; }
    }
}
