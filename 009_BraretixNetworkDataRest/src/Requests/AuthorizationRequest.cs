/*
 * Describes a GET of info as XML at depth 4; its Authorization header replaces any the factory
 * added from its argument.
 */
using Braretix.Network.Data.Rest.Attributes;
using RestSharp;


namespace Braretix.Network.Data.Rest.Requests
{
    [Header("Authorization", "{Authorization}")]
    [Parameter("encode", "xml")]
    [Parameter("depth", "4")]
    [Method(Method.GET)]
    [ResourcePath("info")]
    public class AuthorizationRequest
    {
        public string
            Authorization
        { get; set; }

    }
}
