/*
 * Declares an empty GET request to auth/signin, described only by its attributes.
 */
using RestSharp;
using Braretix.Network.Data.Rest.Attributes;

namespace Braretix.Network.Data.Rest.Requests
{
    [Attributes.Method(Method.GET)]
    [Attributes.ResourcePath("auth/signin")]
    public class AuthenticationSignInRequest
    {
    }
}
