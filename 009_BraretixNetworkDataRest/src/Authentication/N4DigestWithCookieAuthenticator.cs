/*
 * Authenticates through the message exchange of ScramSHA256Client against the server root. The
 * client-first message is posted with sendClientFirstMessage, the server's reply is turned into
 * the client-final message posted with sendClientFinalMessage, and the server's final reply is
 * validated. One empty request is then sent through SendReceiveAsync. Each step needs the previous
 * reply, so the order is fixed.
 */
using System;
using System.Net;
using System.Security.Cryptography;
using System.Threading.Tasks;
using Braretix.Network.Data.Rest.Requests;
using NLog;
using RestSharp;

namespace Braretix.Network.Data.Rest.Authentication
{
   public class N4DigestWithCookieAuthenticator : BaseWithCookieAuthenticator
   {
      public N4DigestWithCookieAuthenticator(string authorization)
         : base(authorization)
      {
      }

      internal override async Task AuthenticateImpl(IRestClient client, IRestRequest request)
      {
         Log(LogLevel.Debug, "Starting digest authentication");

         var clientBackupUri = client.BaseUrl;

         try
         {
            client.BaseUrl = new Uri(client.BaseUrl.GetLeftPart(UriPartial.Authority));

            var scramClient = new ScramSHA256Client(Authorization);

            var clientFirstMessage = scramClient.GetClientFirstMessage();
            // The body is name=value, e.g. clientFirstMessage=<message>; no encoding is applied
            // here.
            var body = string.Format("{0}={1}", "clientFirstMessage", clientFirstMessage);
            var serverFirstMessage = await scramClient.PostScramCommandAsync(client, "sendClientFirstMessage", body);

            var clientFinalMessage = scramClient.GetClientFinalMessage(serverFirstMessage);
            body = string.Format("{0}={1}", "clientFinalMessage", clientFinalMessage);
            var serverFinalMessage = await scramClient.PostScramCommandAsync(client, "sendClientFinalMessage", body);

            scramClient.ValidateServerFinalMessage(serverFinalMessage);

            await scramClient.SendReceiveAsync(client, new RestRequest());
         }
         catch(Exception)
         {
            throw;
         }
         finally
         {
            client.BaseUrl = clientBackupUri;
         }
      }
   }
}
