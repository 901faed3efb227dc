/*
 * Runs a subclass's asynchronous authentication on a RestSharp client only while the client's
 * cookie container is null or empty. It blocks until that work ends and wraps any failure in an
 * AuthenticationException.
 */
using System;
using System.Security.Authentication;
using System.Threading.Tasks;
using NLog;
using RestSharp;

namespace Braretix.Network.Data.Rest.Authentication
{
   public abstract class BaseWithCookieAuthenticator : IAuthenticator, RestSharp.Authenticators.IAuthenticator
   {
      #region Abstract methods

      internal abstract Task AuthenticateImpl(IRestClient client, IRestRequest request);

      #endregion Abstract methods

      #region Construction

      public BaseWithCookieAuthenticator(string authorization)
      {
         Authorization = authorization;
      }

      #endregion Construction

      #region IAuthenticator Implementation

      public string Authorization { get; private set; }

      public virtual void Authenticate(IRestClient client, IRestRequest request)
      {
         // A null container gives a null count, and null > 0 is false, so authentication still
         // runs.
         if (client.CookieContainer?.Count > 0)
         {
            // Client already configured to use cookies
            return;
         }

         try
         {
            // Blocking on Task.Run keeps the synchronous RestSharp interface. A failure arrives as
            // an AggregateException, which becomes the inner exception below.
            Task.Run(async () => { await AuthenticateImpl(client, request); }).Wait();
         }
         catch (Exception ex)
         {
            throw new AuthenticationException("Authentication failed", ex);
         }
      }

      #endregion IAuthenticator Implementation

      #region Logging

      internal static void Log(LogLevel level, string message)
      {
      }

      internal static bool IsLogEnabled(LogLevel level)
      {
         return false;
      }

      #endregion Logging
   }
}
