/*
 * Authenticates a RestClient by probing the server and reading its answers by hand. A challenge
 * request goes out without credentials and with redirects off: 200 or 404 ends the work, 401 leads
 * to a sign-in request at the server root, and 302 is followed to find which host answers.
 * Credentials are then added to the caller's request, sent with a resent sign-in or challenge
 * request, or sent to a redirect target, which gets them only when it answers 401 over https. The
 * client's redirect setting, authenticator and BaseUrl are changed during this and restored in
 * finally blocks.
 */
using System;
using System.Linq;
using System.Net;
using System.Text.RegularExpressions;
using System.Threading.Tasks;
using NLog;
using RestSharp;
using Braretix.Network.Data.Rest.Requests;
using Braretix.Shared.Runtime;

namespace Braretix.Network.Data.Rest.Authentication
{
   public class HttpBasicWithChallengeAndCookieAuthenticator : HttpBasicWithCookieAuthenticator
   {
      #region Private fields

      /// <summary>
      /// Redirect depth limit used when client.MaxRedirects is null.
      /// </summary>
      private const int DefaultMaxRedirects = 50;
      /// <summary>
      /// Shared by every nested HandleResponseRedirection call on this instance; its depth is what
      /// the redirect limit is checked against.
      /// </summary>
      private readonly RecursionMonitor m_RedirectionMonitor = new RecursionMonitor();

      #endregion Private fields

      #region Construction

      public HttpBasicWithChallengeAndCookieAuthenticator(string authorization)
         : base(authorization)
      {
      }

      #endregion Construction

      #region BaseWithCookieAuthenticator Implementation

      /// <summary>
      /// Anything other than a concrete RestClient is rejected before any request is sent. The work
      /// below is synchronous, so an already completed task is returned and the base class's Wait
      /// returns at once.
      /// </summary>
      internal override Task AuthenticateImpl(IRestClient client, IRestRequest request)
      {
         if (!(client is RestClient restClient))
         {
            throw new ArgumentException(
               "Authenticator of type " + GetType().FullName + " is not supported on client of type " +
               client.GetType().FullName, "client");
         }

         ChallengeAuthentication(restClient, request);

         return Task.FromResult(0);
      }

      #endregion BaseWithCookieAuthenticator Implementation

      #region Private methods

      private void AddRequestAuthorization(IRestClient client, IRestRequest request)
      {
         // A case-insensitive name check stops a second Authorization header from being added when
         // the request already carries one.
         if (request.Parameters.Any(p => p.Name.Equals("Authorization", StringComparison.OrdinalIgnoreCase)) == false)
         {
            // The URI is only for the log message; with no client, the bare resource is logged
            // instead.
            var uri = client != null ? client.BuildUri(request).ToString() : request.Resource;

            Log(LogLevel.Debug, "Adding authorization header to the request " + uri);
            request.AddHeader("Authorization", Authorization);
         }
      }

      private bool SupportsBearerAuthentication(IRestResponse unauthorizedResponse)
      {
         // Only the first WWW-Authenticate header is examined; with none, the answer is false.
         var wwwAuthenticate = unauthorizedResponse.Headers.FirstOrDefault(h => h.Name.Equals("WWW-Authenticate", StringComparison.OrdinalIgnoreCase));
         if (wwwAuthenticate == null)
            return false;

         // The scheme name is matched without regard to case, so "Bearer realm=" also counts as
         // bearer.
         var pattern = @"bearer realm=""(?<Realm>.+?)""";
         // A quoted, non-empty realm is required: Bearer realm="api" matches, while Bearer
         // error="x" alone does not.
         var match = Regex.Match(wwwAuthenticate.Value.ToString(), pattern, RegexOptions.IgnoreCase);
         if (match.Success)
            return true;
         return false;
      }

      private void LogAuthenticationResult(RestClient client, IRestResponse response)
      {
         // On a 401, the error and error_description parameters of the first WWW-Authenticate
         // header are logged. These patterns are case-sensitive. When the parameters are absent,
         // the error falls back to the status name Unauthorized and the description stays empty.
         if (response.StatusCode == HttpStatusCode.Unauthorized)
         {
            var error = response.StatusCode.ToString();
            var description = string.Empty;
            var wwwAuthenticate = response.Headers.FirstOrDefault(h => h.Name.Equals("WWW-Authenticate", StringComparison.OrdinalIgnoreCase));
            if (wwwAuthenticate != null)
            {
               var pattern = @"error=""(?<Error>.+?)""";
               var match = Regex.Match(wwwAuthenticate.Value.ToString(), pattern);
               if (match.Success)
               {
                  error = match.Groups["Error"].Value;
               }

               pattern = @"error_description=""(?<Description>.+?)""";
               match = Regex.Match(wwwAuthenticate.Value.ToString(), pattern);
               if (match.Success)
               {
                  description = match.Groups["Description"].Value;
               }
            }

            Log(LogLevel.Debug, "Authentication failed with " + client.BaseUrl.GetLeftPart(UriPartial.Authority) + ". (" + error + ") " + description);
         }
         else
         {
            // Other outcomes log the code as number and name, e.g. 200-OK.
            Log(LogLevel.Debug, $"Authentication with {client.BaseUrl.GetLeftPart(UriPartial.Authority)} resulted in status code {(int)response.StatusCode}-{ response.StatusCode}.");
         }
      }

      private void ChallengeAuthentication(RestClient client, IRestRequest request)
      {
         // Both settings are saved here and restored in finally, so the caller's client is left as
         // it was whether the probe succeeds or throws.
         bool previousFollowRedirections = client.FollowRedirects;
         RestSharp.Authenticators.IAuthenticator previousAuthenticator = client.Authenticator;
         try
         {
            Log(LogLevel.Debug, "Challenging " + client.BaseUrl.GetLeftPart(UriPartial.Authority) + " for authentication...");
            // Redirects must come back as 302 responses so that their targets can be inspected.
            // Clearing the authenticator keeps the client from running one on these internal
            // requests, which could re-enter this code.
            client.FollowRedirects = false;
            client.Authenticator = null;

            var response = ExecuteChallengeRequest(client);

            switch (response.StatusCode)
            {
               // A 404 is treated like 200: the probe without credentials got through, so nothing
               // more is sent.
               case HttpStatusCode.OK:
               case HttpStatusCode.NotFound:
                  OnChallengeRequestAuthorized(client);
                  break;
               case HttpStatusCode.Unauthorized:
                  OnChallengeRequestUnauthorized(client);
                  break;
               case HttpStatusCode.Found:
                  OnChallengeRequestRedirect(client, request, response);
                  break;
               // ResponseStatus separates a server that answered with another code from a
               // transport failure in which no HTTP status was received.
               default:
                  if (response.ResponseStatus == ResponseStatus.Completed)
                  {
                     throw new RestRequestException($"Unexpected authentication challenge response (StatusCode={response.StatusCode})", response);
                  }
                  throw new RestRequestException($"Server cannot be reached", response);
            }
         }
         catch (Exception ex)
         {
            Log(LogLevel.Debug,
               "Error occurred while challenging " + client.BaseUrl.GetLeftPart(UriPartial.Authority) + ": " +
               ex.Message);
            // Rethrown unchanged; the base class wraps it in AuthenticationException.
            throw;
         }
         finally
         {
            Log(LogLevel.Debug,
               "Challenge for authentication of " + client.BaseUrl.GetLeftPart(UriPartial.Authority) +
               " completed.");

            client.FollowRedirects = previousFollowRedirections;
            client.Authenticator = previousAuthenticator;
         }
      }

      private IRestResponse ExecuteChallengeRequest(RestClient client)
      {
         return ExecuteChallengeRequest(client, false, false);
      }

      private IRestResponse ExecuteChallengeRequest(RestClient client, bool addAuthorization, bool sendAuthorizationUsingPostMethod)
      {
         // Each call builds a fresh challenge request from the factory, so nothing carries over
         // between the probe and a credentialed resend. Redirects are never followed here.
         var request = RestRequestFactory.CreateRequest(new AuthenticationChallengeRequest());

         if (addAuthorization)
         {
            AddRequestAuthorization(client, request);

            if (sendAuthorizationUsingPostMethod)
            {
               // POST replaces the factory's method only when credentials are sent and the caller
               // asks for it.
               request.Method = Method.POST;
            }
         }

         var response = ExecuteRequest(client, request, false);

         if (addAuthorization)
         {
            LogAuthenticationResult(client, response);
         }

         return response;
      }

      private void OnChallengeRequestAuthorized(RestClient client)
      {
         Log(LogLevel.Debug, client.BaseUrl.GetLeftPart(UriPartial.Authority) + " doesn't require specific authentication.");
      }

      private void OnChallengeRequestUnauthorized(RestClient client)
      {
         Log(LogLevel.Debug, client.BaseUrl.GetLeftPart(UriPartial.Authority) + " requires authentication.");

         SignIn(client);
      }

      private void OnChallengeRequestRedirect(RestClient client, IRestRequest originalRequest, IRestResponse response)
      {
         var serverUri = client.BaseUrl.GetLeftPart(UriPartial.Authority);

         Log(LogLevel.Debug, $"{serverUri} redirected the challenge request.");

         // The redirect chain is followed to its end without credentials; only the final
         // response's authority is compared with the server's.
         var redirectResponse = HandleResponseRedirection(client, response);
         var redirectedUri = redirectResponse.ResponseUri.GetLeftPart(UriPartial.Authority);
         if (serverUri.Equals(redirectedUri, StringComparison.OrdinalIgnoreCase))
         {
            Log(LogLevel.Debug, client.BaseUrl.GetLeftPart(UriPartial.Authority) + " uses local basic authentication.");

            // Same host: the credentials are attached to the caller's own request rather than sent
            // now.
            AddRequestAuthorization(client, originalRequest);
         }
         else
         {
            Log(LogLevel.Debug, redirectResponse.ResponseUri.GetLeftPart(UriPartial.Authority) + " handles authentication for " + client.BaseUrl.GetLeftPart(UriPartial.Authority) + ".");

            // A foreign host gets credentials only if it answered the credential-free chain with
            // 401 over https; anything else returns with nothing sent.
            if (redirectResponse.StatusCode != HttpStatusCode.Unauthorized ||
                string.Equals(redirectResponse.ResponseUri.Scheme, "https",
                              StringComparison.OrdinalIgnoreCase) == false)
            {
               Log(LogLevel.Debug, $"{redirectResponse.ResponseUri.GetLeftPart(UriPartial.Authority)} doesn't appear to be a Genuine authentication server. Preventing credentials exchange.");
               return;
            }

            // Resends to the final URI with the Authorization header by GET and follows any
            // redirects that come after.
            var challengeResponse = HandleResponseRedirection(client, redirectResponse, redirectResponse.ResponseUri.AbsoluteUri, true, false, true);
            LogAuthenticationResult(client, challengeResponse);
         }
      }

      private void SignIn(RestClient client)
      {
         try
         {
            Log(LogLevel.Debug, "Signing in with " + client.BaseUrl.GetLeftPart(UriPartial.Authority) + "...");

            // The sign-in probe carries no credentials; its status decides whether credentials are
            // sent and how.
            var response = ExecuteSignInRequest(client);

            switch (response.StatusCode)
            {
               case HttpStatusCode.Unauthorized:
                  OnSignInRequestUnauthorized(client, response);
                  break;
               case HttpStatusCode.Found:
                  OnSignInRequestRedirect(client, response);
                  break;
               case HttpStatusCode.ServiceUnavailable:
                  throw new AuthenticationServiceUnavailableException("Authentication service unavailable");
               default:
                  // Any other status, 200 included, is treated as a failure.
                  throw new RestRequestException($"Unexpected sign in response (StatusCode={response.StatusCode})", response);
            }
         }
         catch (Exception ex)
         {
            Log(LogLevel.Debug,
               "Error occurred while signing in with " + client.BaseUrl.GetLeftPart(UriPartial.Authority) +
               ": " + ex.Message);
            throw;
         }
         finally
         {
            Log(LogLevel.Debug,
               "Signing in with " + client.BaseUrl.GetLeftPart(UriPartial.Authority) + " completed.");
         }
      }

      private IRestResponse ExecuteSignInRequest(RestClient client)
      {
         return ExecuteSignInRequest(client, false, false);
      }

      private IRestResponse ExecuteSignInRequest(RestClient client, bool addAuthorization, bool sendAuthorizationUsingPostMethod)
      {
         var backupUri = client.BaseUrl;
         try
         {
            client.BaseUrl = new Uri(client.BaseUrl.GetLeftPart(UriPartial.Authority) + "/");

            var request = RestRequestFactory.CreateRequest(new AuthenticationSignInRequest());

            if (addAuthorization)
            {
               AddRequestAuthorization(client, request);

               if (sendAuthorizationUsingPostMethod)
               {
                  request.Method = Method.POST;
               }
            }

            var response = ExecuteRequest(client, request, false);

            if (addAuthorization)
            {
               LogAuthenticationResult(client, response);
            }

            return response;
         }
         finally
         {
            client.BaseUrl = backupUri;
         }
      }

      private void OnSignInRequestUnauthorized(RestClient client, IRestResponse signInResponse)
      {
         // A bearer realm in the 401 switches the credentialed resend to POST; otherwise the
         // resend keeps the factory's method. The resend's response is only logged.
         var supportsBearerAuthentication = SupportsBearerAuthentication(signInResponse);
         if (supportsBearerAuthentication)
         {
            Log(LogLevel.Debug, $"{client.BaseUrl.GetLeftPart(UriPartial.Authority)} uses local bearer authentication.");
         }
         else
         {
            Log(LogLevel.Debug, $"{client.BaseUrl.GetLeftPart(UriPartial.Authority)} uses local basic authentication.");
         }

         ExecuteSignInRequest(client, true, supportsBearerAuthentication);
      }

      private void OnSignInRequestRedirect(RestClient client, IRestResponse response)
      {
         var serverUri = client.BaseUrl.GetLeftPart(UriPartial.Authority);

         Log(LogLevel.Debug, $"{serverUri} redirected the sign in request.");

         // As with the challenge redirect, the chain is first followed without credentials, ending
         // at its final response.
         var redirectResponse = HandleResponseRedirection(client, response);

         var followPostAuthenticationRedirections = true;

         var sendAuthorizationUsingPostMethod = false;

         var redirectedUri = redirectResponse.ResponseUri.GetLeftPart(UriPartial.Authority);
         if (serverUri.Equals(redirectedUri, StringComparison.OrdinalIgnoreCase))
         {
            // Same host: redirects after the credentialed request are not followed, and bearer
            // servers get the credentials by POST.
            followPostAuthenticationRedirections = false;
            if (SupportsBearerAuthentication(redirectResponse))
            {
               sendAuthorizationUsingPostMethod = true;
               Log(LogLevel.Debug, client.BaseUrl.GetLeftPart(UriPartial.Authority) + " uses local bearer authentication.");
            }
            else
            {
               Log(LogLevel.Debug, client.BaseUrl.GetLeftPart(UriPartial.Authority) + " uses local basic authentication.");
            }

            // If the local chain did not end in 401, the credentials go out with the challenge
            // request instead of to the redirect target, and the method returns.
            if (redirectResponse.StatusCode != HttpStatusCode.Unauthorized)
            {
               ExecuteChallengeRequest(client, true, false);
               return;
            }
         }
         else
         {
            Log(LogLevel.Debug, redirectResponse.ResponseUri.GetLeftPart(UriPartial.Authority) + " handles authentication for " + client.BaseUrl.GetLeftPart(UriPartial.Authority) + ".");

            // The same trust rule as for the challenge redirect: a foreign host must answer 401
            // over https before credentials go to it.
            if ((redirectResponse.StatusCode != HttpStatusCode.Unauthorized)
                || (string.Equals(redirectResponse.ResponseUri.Scheme, "https",
                                  StringComparison.OrdinalIgnoreCase) == false))
            {
               Log(LogLevel.Debug, $"{redirectResponse.ResponseUri.GetLeftPart(UriPartial.Authority)} doesn't appear to be a Genuine authentication server. Preventing credentials exchange.");
               return;
            }
         }

         // Handle the redirection while sending local credentials
         var signInResponse = HandleResponseRedirection(client, redirectResponse, redirectResponse.ResponseUri.AbsoluteUri, true, sendAuthorizationUsingPostMethod, followPostAuthenticationRedirections);
         LogAuthenticationResult(client, signInResponse);
      }

      private IRestResponse ExecuteRequest(RestClient client, IRestRequest request, bool followRedirections)
      {
         IRestResponse response;

         // The trace lines show the URI, whether an Authorization parameter is present and the
         // cookies the container holds for that URI. They are built only when trace logging is
         // enabled.
         if (IsLogEnabled(LogLevel.Trace))
         {
            var credentials = request.Parameters.Any(p => p.Name.Equals("Authorization", StringComparison.OrdinalIgnoreCase)) ? " with credentials" : string.Empty;
            Log(LogLevel.Trace, $">>> Sending {request.Method} {client.BuildUri(request)}{credentials}");

            foreach (Cookie cookie in client.CookieContainer.GetCookies(client.BuildUri(request)))
            {
               Log(LogLevel.Trace, ">>> Sending cookie: " + cookie.Name + "=" + cookie.Value);
            }
         }

         response = client.Execute(request);

         // Every response passes through CookieMaxAgeHelper.Apply before any redirect is followed,
         // so each hop of a chain goes through it.
         CookieMaxAgeHelper.Apply(response, client);

         if (IsLogEnabled(LogLevel.Trace))
         {
            Log(LogLevel.Trace, $"<<< Received response with status code {(int)response.StatusCode}-{response.StatusCode} from {response.ResponseUri}");
            foreach (var cookie in response.Cookies)
            {
               Log(LogLevel.Trace, $"<<< Received cookie: {cookie.Name}={cookie.Value} (Domain={cookie.Domain}, Path={cookie.Path}, Expires={cookie.Expires} [{cookie.Expires.Kind}], Expired? {cookie.Expired})");
            }
         }

         // Only 302 Found is followed; other 3xx codes are returned as they are. Following
         // recurses through HandleResponseRedirection, which applies the depth limit.
         if (followRedirections && response.StatusCode == HttpStatusCode.Found)
         {
            response = HandleResponseRedirection(client, response);
         }

         return response;
      }

      private IRestResponse HandleResponseRedirection(RestClient client, IRestResponse response)
      {
         // First throws InvalidOperationException when there is no Location header at all; an
         // empty value gets the ArgumentException below.
         var absolutePath = response.Headers.First(p => p.Name.Equals("Location", StringComparison.OrdinalIgnoreCase)).Value.ToString();
         if (string.IsNullOrEmpty(absolutePath))
            throw new ArgumentException("The specified response does not contains a location to redirect to.", nameof(response));

         return HandleResponseRedirection(client, response, absolutePath);
      }

      private IRestResponse HandleResponseRedirection(RestClient client, IRestResponse response, string location)
      {
         // No credentials, so FollowRedirections follows every further 302 until the chain ends or
         // the limit is hit.
         return HandleResponseRedirection(client, response, location, false, false, false);
      }

      private IRestResponse HandleResponseRedirection(RestClient client, IRestResponse response, string location, bool addAuthorization, bool sendAuthorizationUsingPostMethod, bool followPostAuthenticationRedirections)
      {
         location = BuildRedirectedResponseAbsoluteLocation(response, location);
         var authentication = addAuthorization ? " with authorization header" : string.Empty;
         Log(LogLevel.Trace, $"Redirecting {response.ResponseUri} to {location}" + authentication);

         // The using declaration keeps the scope open until this method returns, which covers
         // every nested hop below it. The depth is checked against client.MaxRedirects, or
         // DefaultMaxRedirects when that is null, and exceeding it throws WebException.
         using var recursionScope = new RecursionScope(m_RedirectionMonitor);
         if (recursionScope.Monitor.RecursionDepth > (client.MaxRedirects ?? DefaultMaxRedirects))
         {
            throw new WebException("Too many automatic redirections were attempted");
         }

         return FollowRedirections(client, location, addAuthorization, sendAuthorizationUsingPostMethod, followPostAuthenticationRedirections);
      }

      private string BuildRedirectedResponseAbsoluteLocation(IRestResponse response, string location)
      {
         // Absolute locations pass through unchanged.
         if (Uri.TryCreate(location, UriKind.Absolute, out var uri))
         {
            return location;
         }

         if (location.StartsWith("/"))
         {
            return $"{response.ResponseUri.Scheme}://{response.ResponseUri.Host}:{response.ResponseUri.Port}{location}";
         }

         var segments = response.ResponseUri.AbsolutePath.Split('/');
         segments = segments.Take(segments.Length - 1).ToArray();
         var baseLocation = string.Join("/", segments);
         baseLocation = string.IsNullOrEmpty(baseLocation) ? "/" : baseLocation + "/";
         return $"{response.ResponseUri.Scheme}://{response.ResponseUri.Host}:{response.ResponseUri.Port}{baseLocation}{location}";
      }

      private IRestResponse FollowRedirections(RestClient client, string location, bool addAuthorization, bool sendAuthorizationUsingPostMethod, bool followPostAuthenticationRedirections)
      {
         Uri uri = new Uri(location);
         Uri baseUri = new Uri($"{uri.Scheme}://{uri.Host}:{uri.Port}");

         Uri backupUri = null;
         try
         {
            // BaseUrl is swapped only when it differs, and it is put back in finally only if it
            // was swapped.
            if (!client.BaseUrl.AbsoluteUri.Equals(baseUri.AbsoluteUri))
            {
               backupUri = client.BaseUrl;
               client.BaseUrl = baseUri;
            }

            // Trailing slashes are trimmed from path and query, so /x/ becomes /x and a bare /
            // becomes empty.
            var request = new RestRequest { Resource = uri.PathAndQuery.TrimEnd('/') };

            var followRedirections = true;

            if (addAuthorization)
            {
               AddRequestAuthorization(client, request);

               if (sendAuthorizationUsingPostMethod)
               {
                  request.Method = Method.POST;
               }

               // Without credentials, redirects are always followed; with credentials, the caller
               // decides.
               followRedirections = followPostAuthenticationRedirections;
            }

            return ExecuteRequest(client, request, followRedirections);
         }
         finally
         {
            if (backupUri != null)
            {
               client.BaseUrl = backupUri;
            }
         }
      }

      #endregion Private methods

   }
}
