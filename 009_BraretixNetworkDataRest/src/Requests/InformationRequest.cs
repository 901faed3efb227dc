/*
 * Describes a GET of info with XML encoding and depth 2 fixed in the path.
 */
using Braretix.Network.Data.Rest.Attributes;
using RestSharp;


namespace Braretix.Network.Data.Rest.Requests
{
    [Method(Method.GET)]
    [ResourcePath("info?encode=xml&depth=2")]
    public class InformationRequest
    {
    }
}
