/*
 * Adds the stored Authorization value as an Authorization header unless the request already has a
 * parameter of that name, matched without regard to case, and finishes synchronously. Because of
 * the base class, this runs only while the client's cookie container is null or empty.
 */
using System.Linq;
using System.Threading.Tasks;
using RestSharp;

namespace Braretix.Network.Data.Rest.Authentication
{
   public class HttpBasicWithCookieAuthenticator : BaseWithCookieAuthenticator
   {
      #region Construction

      public HttpBasicWithCookieAuthenticator(string authorization) : base(authorization)
      {
      }

      #endregion Construction

      #region BaseWithCookieAuthenticator Implementation

      internal override Task AuthenticateImpl(IRestClient client, IRestRequest request)
      {
         Log(NLog.LogLevel.Debug, "Starting basic authentication");

         if (request.Parameters.Any(p => p.Name.Equals("Authorization", System.StringComparison.OrdinalIgnoreCase)) == false)
         {
            Log(NLog.LogLevel.Debug, "Adding authorization to the request headers");
            request.AddHeader("Authorization", Authorization);
         }

         return Task.FromResult(0);
      }

      #endregion BaseWithCookieAuthenticator Implementation

   }
}
