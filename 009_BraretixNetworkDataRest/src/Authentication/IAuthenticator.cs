/*
 * Adds a readable Authorization string to the RestSharp authenticator contract.
 */
using RestSharp;

namespace Braretix.Network.Data.Rest.Authentication
{
  public interface IAuthenticator : RestSharp.Authenticators.IAuthenticator
  {
    string Authorization { get; }
  }
}
