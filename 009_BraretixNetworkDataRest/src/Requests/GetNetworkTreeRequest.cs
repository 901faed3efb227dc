/*
 * Describes a GET of network-trees, adding encode=xml and depth=1000 as query-string parameters.
 */
using Braretix.Network.Data.Rest.Attributes;
using RestSharp;


namespace Braretix.Network.Data.Rest.Requests
{
    [Parameter("depth", "1000")]
    [Method(Method.GET)]
    [Parameter("encode", "xml")]
    [ResourcePath("network-trees")]
    public class GetNetworkTreeRequest
    {
    }
}
