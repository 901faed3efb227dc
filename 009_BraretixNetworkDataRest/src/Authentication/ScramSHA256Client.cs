/*
 * Runs a SCRAM-SHA-256 login over HTTP POST, starting from the credentials in a Basic
 * authorization value. GetClientFirstMessage creates and stores a client nonce.
 * GetClientFinalMessage takes the server's first reply, checks that reply against the nonce,
 * derives the salted password and builds the proof. ValidateServerFinalMessage then checks the
 * server's signature. These steps share the nonce, bare message, salted password and
 * authentication message held in fields, so they must be called in that order on one instance.
 * SendReceiveAsync keeps the session cookie from each response and sends it with the next request,
 * so all steps run in one server session.
 */
using Braretix.Network.Data.Rest.Requests;
using Braretix.Shared.Encryption;
using NLog;
using RestSharp;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Net;
using System.Security.Cryptography;
using System.Text;
using System.Threading.Tasks;

namespace Braretix.Network.Data.Rest.Authentication
{
  public class ScramSHA256Client
  {
    private const string SessionCookie = "JSESSIONID";
    private const string UserCookie = "niagara_userid";

    /// <summary>
    /// PostScramCommandAsync sends the command names as the action value; the message names are
    /// field keys for the request body.
    /// </summary>
    internal const string ClientFirstMessage = "clientFirstMessage";
    internal const string CommandClientFirstMessage = "sendClientFirstMessage";

    internal const string ClientFinalMessage = "clientFinalMessage";
    internal const string CommandClientFinalMessage = "sendClientFinalMessage";

    private string m_Username;
    private string m_Password;
    /// <summary>
    /// Filled in step by step by the message methods and read by later steps.
    /// </summary>
    private string m_ClientNonce;
    private string m_ClientFirstMessageBare;
    private string m_SessionCookie;
    private byte[] m_SaltedPassword;
    private string m_AuthenticationMessage;
    private Logger m_Log = LogManager.GetLogger("Network.Rest.Auth");

    public ScramSHA256Client(string authorization)
    {
      SetupCredentials(authorization);
    }

    private void SetupCredentials(string authorization)
    {
      // Assumes the value starts with "Basic ". Splitting with a count of 2 keeps any colons in
      // the password, so "user:pa:ss" gives "user" and "pa:ss". A decoded value with no colon
      // leaves one element, and reading index 1 then throws.
      byte[] decoded = Convert.FromBase64String(authorization.Substring("Basic ".Length));
      string[] userAndPassword = Encoding.ASCII.GetString(decoded).Split(new[] { ':' }, 2);
      m_Username = userAndPassword[0];
      m_Password = userAndPassword[1];
    }

    /// <summary>
    /// Return a client-first message, conforming to the Niagara's 
    /// authentication flow.
    /// </summary>
    /// <remarks>
    /// Do not confuse with the client-first message denoted in RFC 7677
    /// as <b>client-first-message-bare</b>.
    /// </remarks>
    internal string GetClientFirstMessage()
    {
      // 16 random non-zero bytes encode to a 24-character Base64 nonce.
      byte[] nonce = new byte[16];
      RandomNumberGenerator rng = RandomNumberGenerator.Create();
      rng.GetNonZeroBytes(nonce);
      m_ClientNonce = Convert.ToBase64String(nonce);
      m_ClientFirstMessageBare = $"n={m_Username},r={m_ClientNonce}";
      // The "n,," prefix is the SCRAM header for no channel binding and no authorization identity.
      // Only the bare part goes into the authentication message.
      return $"n,,{m_ClientFirstMessageBare}";
    }

    /// <summary>
    /// Return a client-final message, conforming to the Niagara's 
    /// authentication flow.
    /// </summary>
    /// <remarks>
    /// Do not confuse with the client-final-message denoted in RFC 7677
    /// as <b>client-final-message-without-proof</b>
    /// </remarks>
    internal string GetClientFinalMessage(string serverFirstMessage)
    {
      var props = ToProperties(serverFirstMessage);
      // A missing i, s or r key throws KeyNotFoundException. A non-numeric count makes int.Parse
      // throw.
      int iterationCount = int.Parse(props["i"]);
      byte[] salt = Convert.FromBase64String(props["s"]);
      // SCRAM requires the server nonce to start with the client nonce. With a 24-character client
      // nonce, the first 24 characters of r are compared and the rest is the server's part. An r
      // shorter than the client nonce makes Substring throw.
      string clientNonce = props["r"].Substring(0, m_ClientNonce.Length);
      if (m_ClientNonce != clientNonce)
        throw new ScramException("Invalid Nonce");
      string serverNonce = props["r"].Substring(m_ClientNonce.Length);

      // Must come before the key math below; ValidateServerFinalMessage also needs the salted
      // password later.
      UpdateSaltedPassword(salt, iterationCount);

      string clientFinalMessageWithoutProof = $"c=biws,r={clientNonce}{serverNonce}";
      // Stored so that ValidateServerFinalMessage can sign the same text the proof was built from.
      m_AuthenticationMessage =
        $"{m_ClientFirstMessageBare}," +
        $"{serverFirstMessage}," +
        $"{clientFinalMessageWithoutProof}";

      // ClientKey is HMAC(SaltedPassword, "Client Key") and StoredKey is SHA256(ClientKey). The
      // proof is ClientKey XOR HMAC(StoredKey, AuthMessage); both inputs are 32 bytes.
      byte[] clientKey = HashMAC256(m_SaltedPassword, Encoding.UTF8.GetBytes("Client Key"));
      byte[] storedKey = Hash256(clientKey);
      byte[] clientSignature = HashMAC256(storedKey, Encoding.UTF8.GetBytes(m_AuthenticationMessage));
      string clientProof = Convert.ToBase64String(XOR(clientKey, clientSignature));

      return $"{clientFinalMessageWithoutProof},p={clientProof}";
    }

    private void UpdateSaltedPassword(byte[] salt, int iterationCount)
    {
      // NFKC normalization makes equivalent Unicode spellings of the password give the same key.
      string normalizedPassword = m_Password.Normalize(NormalizationForm.FormKC);

      using (HMACSHA256 passwordHmac = new HMACSHA256())
      {
        var pbkdf2 = new Pbkdf2(passwordHmac, Encoding.UTF8.GetBytes(normalizedPassword), salt, iterationCount);
        // 32 bytes is the SHA-256 output size used for all later keys.
        m_SaltedPassword = pbkdf2.GetBytes(32);
      }
    }

    /// <summary>
    /// Post the given message as a login command.
    /// </summary>
    /// <remarks>
    /// Requires authorization 
    /// </remarks>
    /// <returns>
    /// The response's content.
    /// </returns>
    internal async Task<string> PostScramCommandAsync(IRestClient client, string command, string message)
    {
      BaseWithCookieAuthenticator.Log(LogLevel.Debug, "Posting Scram command");
      var request = new RestRequest(Method.POST);
      request.AddHeader("Content-Type", "application/x-niagara-login-support");
      // The body is UTF-8 text of the form "action=<command>&<message>", sent with the
      // login-support content type.
      var body = Encoding.UTF8.GetBytes($"action={command}&{message}");
      request.AddParameter("application/x-niagara-login-support", body, ParameterType.RequestBody);
      var response = await SendReceiveAsync(client, request);
      return response.Content;
    }

    internal async Task<IRestResponse> SendReceiveAsync(IRestClient client, IRestRequest request)
    {
      // Requests with no resource go to the login endpoint.
      if (string.IsNullOrEmpty(request.Resource))
      {
        request.Resource = "j_security_check/";
      }

      // A new container is built on every call. It holds the user cookie and, once known, the
      // session cookie, and it replaces any cookies the client held before.
      var cookies = new CookieContainer();
      cookies.Add(client.BaseUrl, new Cookie(UserCookie, m_Username));

      if (!string.IsNullOrEmpty(m_SessionCookie))
      {
        cookies.Add(client.BaseUrl, new Cookie(SessionCookie, m_SessionCookie));
      }

      client.CookieContainer = cookies;

      var response = await client.ExecuteTaskAsync(request);

      // The session cookie is read back from the container, matching the name without regard to
      // case.
      var sessionCookie = client.CookieContainer
        .GetCookies(client.BaseUrl)
        .OfType<Cookie>()
        .FirstOrDefault(c => string.Compare(c.Name, SessionCookie, true) == 0);

      // The stored value is only overwritten when the cookie is present, so an earlier session
      // survives a response without one.
      if (sessionCookie != null)
      {
        m_SessionCookie = sessionCookie.Value;
      }

      // The cookie is captured before this check, so even a failing response updates the session.
      // Any status other than 200 throws with the response attached.
      if (response.StatusCode != HttpStatusCode.OK)
      {
        throw new RestRequestException($"{response.ResponseUri} returned unexpected '{response.StatusCode}' status code", response);
      }

      return response;
    }

    internal void ValidateServerFinalMessage(string serverFinalMessage)
    {
      if (string.IsNullOrEmpty(serverFinalMessage))
        throw new ScramException("Invalid final message");

      var props = ToProperties(serverFinalMessage);
      if (!props.ContainsKey("v"))
        throw new ScramException("Missing server signature");

      // Depends on GetClientFinalMessage having set the salted password and authentication
      // message.
      byte[] localSignature = GetServerSignature();
      byte[] remoteSignature = Convert.FromBase64String(props["v"]);

      if (Enumerable.SequenceEqual(localSignature, remoteSignature))
      {
        BaseWithCookieAuthenticator.Log(LogLevel.Debug, "Remote signature matches");
        return;
      }

      throw new ScramException("Invalid server signature");
    }

    private byte[] GetServerSignature()
    {
      // ServerKey is HMAC(SaltedPassword, "Server Key"); the signature is HMAC(ServerKey,
      // AuthMessage).
      byte[] serverKey = HashMAC256(m_SaltedPassword, Encoding.UTF8.GetBytes("Server Key"));
      return HashMAC256(serverKey, Encoding.UTF8.GetBytes(m_AuthenticationMessage));
    }

    private byte[] Hash256(byte[] toBeHashed)
    {
      using (var sha = SHA256.Create())
      {
        return sha.ComputeHash(toBeHashed);
      }
    }

    private byte[] HashMAC256(byte[] key, byte[] toBeHashed)
    {
      using (var hmac = new HMACSHA256(key))
      {
        return hmac.ComputeHash(toBeHashed);
      }
    }

    private byte[] XOR(byte[] buffer_a, byte[] buffer_b)
    {
      // Null or empty input gives null; otherwise the result has the first buffer's length.
      if (buffer_a == null || buffer_b == null || buffer_a.Length < 1 || buffer_b.Length < 1)
        return null;

      byte[] result = new byte[buffer_a.Length];

      for (int i = 0; i < buffer_a.Length; i++)
      {
        result[i] = (byte)(buffer_a[i] ^ buffer_b[i]);
      }

      return result;
    }

    private Dictionary<string, string> ToProperties(string data)
    {
      // Splits on commas, drops tokens without "=" and cuts each token at its first "=". This
      // keeps Base64 padding, so "s=xyz==" gives key "s" and value "xyz==". Duplicate keys make
      // ToDictionary throw.
      return data
        .Split(',')
        .Where(token => !string.IsNullOrEmpty(token) && token.Contains("="))
        .Select(token =>
        {
          var separator = token.IndexOf('=');
          return new { Key = token.Substring(0, separator), Value = token.Substring(separator + 1) };
        })
        .ToDictionary(kv => kv.Key, kv => kv.Value);
    }

    private string ToHex(byte[] bytes)
    {
      // Gives two uppercase hex digits per byte, so {0x0A, 0xFF} becomes "0AFF".
      return BitConverter.ToString(bytes).Replace("-", "");
    }
  }
}
