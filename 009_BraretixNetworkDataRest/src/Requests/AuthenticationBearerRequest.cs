/*
 * Declares an empty POST request to auth/local/token, described entirely by its attributes.
 */
using RestSharp;
using Braretix.Network.Data.Rest.Attributes;

namespace Braretix.Network.Data.Rest.Requests
{
    [Attributes.Method(Method.POST)]
    [Attributes.ResourcePath("auth/local/token")]
    public class AuthenticationBearerRequest
    {
    }
}
