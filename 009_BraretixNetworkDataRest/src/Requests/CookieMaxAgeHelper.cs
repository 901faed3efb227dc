/*
 * Gives response cookies that carry a Max-Age attribute an absolute expiry in the client's cookie
 * container. Decompose scans the Set-Cookie headers and builds a map from cookie name to Max-Age
 * seconds. Apply looks up each of those names in response.Cookies, copies the cookie with Expires
 * set to now plus the seconds, and adds the copy under a URI built from the client's base scheme
 * with the cookie's domain and port.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Net;
using System.Text.RegularExpressions;
using RestSharp;

namespace Braretix.Network.Data.Rest.Requests
{
    internal class CookieMaxAgeHelper
    {
        public static void Apply(IRestResponse response, RestClient client)
        {
            foreach (var cookieMaxAge in Decompose(response))
            {
                // Only the first cookie with that name is used, and names missing from
                // response.Cookies are skipped.
                var cookieFound = response.Cookies.FirstOrDefault(c => c.Name == cookieMaxAge.Key);
                if (cookieFound != null)
                {
                    var cookie = new Cookie()
                    {
                        Name = cookieFound.Name,
                        Value = cookieFound.Value,
                        Path = cookieFound.Path,
                        Comment = cookieFound.Comment,
                        CommentUri = cookieFound.CommentUri,
                        Discard = cookieFound.Discard,
                        HttpOnly = cookieFound.HttpOnly,
                        Port = cookieFound.Port,
                        Secure = cookieFound.Secure,
                        Version = cookieFound.Version,
                        Expires = DateTime.Now + TimeSpan.FromSeconds(cookieMaxAge.Value),
                    };

                    if (cookieFound.Domain != client.BaseUrl.Host)
                    {
                        cookie.Domain = cookieFound.Domain; //RestSharp add dot because domain is not ip.
                    }

                    string domain = cookieFound.Domain != client.BaseUrl.Host ? cookieFound.Domain : client.BaseUrl.Host;
                    // A Port such as "80,8080" (in quotes) is stripped of its quotes and split on
                    // commas, giving 80. A null or empty Port falls back to the base URL's port,
                    // and non-numeric text makes int.Parse throw.
                    int port = string.IsNullOrEmpty(cookieFound.Port) ? client.BaseUrl.Port : int.Parse(cookieFound.Port.Trim('"').Split(',')[0]);

                    UriBuilder uriBuilder = new UriBuilder(client.BaseUrl.Scheme, domain, port, cookie.Path);

                    client.CookieContainer.Add(uriBuilder.Uri, cookie);
                }
            }
        }

        /// <summary>
        /// Decompose.
        /// </summary>
        /// <param name="response">The response.</param>
        /// <returns>Decompose result.</returns>
        public static Dictionary<string, int> Decompose(IRestResponse response)
        {
            var result = new Dictionary<string, int>();

            foreach (var header in response.Headers)
            {
                // The header name is matched without regard to case.
                if (string.Equals(header.Name, "Set-Cookie", StringComparison.OrdinalIgnoreCase))
                {
                    // For example, "sid=abc; Path=/; Max-Age=60" becomes ["sid=abc", "Path=/",
                    // "Max-Age=60"].
                    var attributes = header.Value.ToString().Split(new[] { ';' }, StringSplitOptions.RemoveEmptyEntries).Select(a => a.Trim()).ToArray();
                    if (attributes.Length > 0)
                    {
                        // The first attribute must be name=value with a token name, with no
                        // whitespace or separator characters; otherwise the whole header is
                        // ignored.
                        var nameValueMatch = Regex.Match(attributes[0], @"^(?<Name>[^\s\(\)\<\>\@\,\;\:\\\""\/\[\]\?\=\{\}]+)=(?<Value>.*)$");
                        if (nameValueMatch.Success)
                        {
                            var name = nameValueMatch.Groups["Name"].Value;
                            int? maxAge = null;

                            for (int a = 1; a < attributes.Length; ++a)
                            {
                                // Only the first matching Max-Age attribute counts because of the
                                // break. The attribute name is matched with its case, and a
                                // leading minus sign is allowed.
                                var maxAgeMatch = Regex.Match(attributes[a], @"^Max-Age\s*=\s*(?<Value>[-]?\d+)$");
                                if (maxAgeMatch.Success)
                                {
                                    int value;
                                    int.TryParse(maxAgeMatch.Groups["Value"].Value, out value);
                                    // Zero, negative values and values that overflow int (which
                                    // TryParse turns into 0) all become 0. For example, Max-Age=-5
                                    // gives 0, so the expiry is set to the current time.
                                    maxAge = value <= 0 ? 0 : value;
                                    break;
                                }
                            }

                            if (maxAge != null)
                            {
                                // Cookies without Max-Age are left out of the result, and a later
                                // header with the same name overwrites an earlier one.
                                result[name] = maxAge.Value;
                            }
                        }
                    }
                }
            }

            return result;
        }
    }
}
