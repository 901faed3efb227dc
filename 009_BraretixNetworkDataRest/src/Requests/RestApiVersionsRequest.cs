/*
 * Declares the bodyless GET request on the empty resource path that fetches the remotely supported
 * API versions.
 */
using System.Net;
using Braretix.Network.Data.Rest.Attributes;
using RestSharp;

namespace Braretix.Network.Data.Rest.Requests
{
    /// <summary>
    /// Only a 200 response is parsed into versions; any other status leaves DefaultApiVersions.
    /// </summary>
    [Attributes.Method(Method.GET)]
    [Attributes.ResourcePath("")]
    [Attributes.SupportedHttpStatusCode(HttpStatusCode.NotFound)]
    [Attributes.SupportedHttpStatusCode(HttpStatusCode.Forbidden)]
    [Attributes.SupportedHttpStatusCode(HttpStatusCode.Found)]
    [Attributes.ApiVersion(new uint[0])]
    public class RestApiVersionsRequest
    {
    }
}
