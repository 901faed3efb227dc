/*
 * Declares an empty GET request to the challenge resource, described only by attributes.
 */
using RestSharp;
using Braretix.Network.Data.Rest.Attributes;

namespace Braretix.Network.Data.Rest.Requests
{
    [Attributes.Method(Method.GET)]
    [Attributes.ResourcePath("challenge")]
    public class AuthenticationChallengeRequest
    {
    }
}
