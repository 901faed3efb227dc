/*
 * Logs in through a form post. The stored Basic authorization value is decoded into user and
 * password, which are posted as j_username and j_password to j_security_check at the server root.
 * Only https base URLs are accepted. During the post, the client's authenticator is cleared and
 * BaseUrl is reduced to scheme, host and port; both are restored in finally. Any status other than
 * 200 raises RestRequestException.
 */
using System;
using System.Net;
using System.Text;
using System.Threading.Tasks;
using Braretix.Network.Data.Rest.Requests;
using RestSharp;

namespace Braretix.Network.Data.Rest.Authentication
{
   public class N4LdapWithCookieAuthenticator : BaseWithCookieAuthenticator
   {
      #region Construction

      public N4LdapWithCookieAuthenticator(string authorization)
         : base(authorization)
      {
      }

      #endregion Construction

      #region BaseWithCookieAuthenticator Implementation

      internal override async Task AuthenticateImpl(IRestClient client, IRestRequest request)
      {
         if (!string.Equals(client.BaseUrl.Scheme, "https", StringComparison.OrdinalIgnoreCase))
         {
            throw new InvalidOperationException("Connection is not secure");
         }

         var backupAuthenticator = client.Authenticator;
         var backupClientUrl = client.BaseUrl;
         try
         {
            // Clearing the authenticator keeps the client from running one on the login post
            // itself.
            client.Authenticator = null;
            client.BaseUrl = new Uri(client.BaseUrl.GetLeftPart(UriPartial.Authority));

            DecodeBasicCredentials(Authorization, out var user, out var password);

            var authRequest = CreateLdapAuthenticationRequest(user, password);
            await ExecuteRequestAsync(client, authRequest);
         }
         finally
         {
            client.Authenticator = backupAuthenticator;
            client.BaseUrl = backupClientUrl;
         }
      }

      #endregion BaseWithCookieAuthenticator Implementation

      #region Private methods

      private RestRequest CreateLdapAuthenticationRequest(string user, string password)
      {
   #pragma warning disable CA2000 // Dispose objects before losing scope
         var request = new RestRequest("j_security_check", Method.POST);
         request.AddHeader("Content-Type", "application/x-www-form-urlencoded");
         request.AddParameter("j_username", user);
         request.AddParameter("j_password", password);
         return request;
   #pragma warning restore CA2000 // Dispose objects before losing scope
      }

      private async Task<IRestResponse> ExecuteRequestAsync(IRestClient client, IRestRequest request)
      {
         var response = await client.ExecuteTaskAsync(request);
         // Any status other than 200 fails, including a redirect the client did not follow.
         if (response.StatusCode != HttpStatusCode.OK)
         {
            throw new RestRequestException($"{response.ResponseUri} returned unexpected '{response.StatusCode}' status code", response);
         }

         return response;
      }

      private void DecodeBasicCredentials(string basicAuthorization, out string user, out string password)
      {
         // The first six characters are dropped without checking that they read "Basic ".
         // Encoding.ASCII turns non-ASCII bytes into '?'. The split keeps at most two parts, so
         // user1:p:w gives user user1 and password p:w. A decoded value with no colon leaves one
         // part, so reading credentials[1] throws IndexOutOfRangeException.
         var base64Credentials = basicAuthorization.Substring("Basic ".Length);
         var credentials = Encoding.ASCII.GetString(Convert.FromBase64String(base64Credentials)).Split(new[] { ':' }, 2);
         user = credentials[0];
         password = credentials[1];
      }

      #endregion Private methods

   }
}
