using System;
using System.Linq;
using System.Net;
using System.Text.RegularExpressions;
using Braretix.Network.Data.Rest.Requests;
using Braretix.Network.Data.Rest.Services;
using Newtonsoft.Json;
using RestSharp;

namespace Braretix.Network.Data.Rest.ApiVersion
{
    /// <summary>Helpers to manage API versions. </summary>
    public static class RestApiVersionHelper
    {
        /// <summary>Marker version that matches any. </summary>
        public const uint AnyAPIVersion = 0;
        /// <summary>
        /// Used whenever the device cannot report its versions.
        /// </summary>
        public static readonly uint[] DefaultApiVersions = {1U};

        /// <summary>
        ///     Pattern to find out if an URL is versionned. Make it find in replace and match operations. Prefer use it in a
        ///     Match operation in this module.
        /// </summary>
        private const string VersionPattern = @"^v\d+/";

        /// <summary>Get the API Versions compatible from the remote device. </summary>
        /// <param name="comm"> Communication service. </param>
        /// <returns> <see cref="DefaultApiVersions" /> if the request is not supported </returns>.
        public static uint[] GetRemotelySupportedApiVersions(IRestCommunicationService comm)
        {
            var request = new RestApiVersionsRequest();
            return ReadSupportedApiVersionsResponse(comm.SendRequest(request));
        }

        /// <summary>Parse the HTTP response to get the supported APi currions from it. </summary>
        /// <param name="response"> HTTP Response from the request. </param>
        /// <returns> The list of compatible API versions </returns>
        public static uint[] ReadSupportedApiVersionsResponse(IRestResponse response)
        {
            // Starting from the default means a non-OK status, or any parse failure, yields the
            // default list.
            uint[] remoteApiVersions = DefaultApiVersions;
            try
            {
                if (response.StatusCode == HttpStatusCode.OK)
                {
                    // Expects JSON shaped like {"Versions":[1,2]}.
                    remoteApiVersions = JsonConvert.DeserializeAnonymousType(response.Content,
                            new {Versions = new uint[] { }})
                        .Versions;
                    // Sorted ascending so the highest version is always last.
                    Array.Sort(remoteApiVersions);
                }
            }
            catch (Exception) //our removte device is old. Fallback to default.
            {
            }

            return remoteApiVersions;
        }

        /// <summary>Set a given version in a URL </summary>
        /// <param name="url"> Url to version. If is already versionned, it's changed </param>
        /// <param name="requestVersions"> Version requested </param>
        /// <param name="remoteVersions"> Versions supported by the remote Device </param>
        /// <returns> Version URL </returns>
        public static string UpsertUrlApiVersion(string url, uint[] requestVersions, uint[] remoteVersions)
        {
            // If there is no common version (null), the URL is returned unchanged.
            var selectedVersion = ResolveHighestCompatibleVersion(requestVersions, remoteVersions);
            if (selectedVersion != null)
            {
                // The pattern is anchored at the start. For example, with version 2 selected,
                // "v1/files" becomes "v2/files", and both "files" and "/files" become "v2/files".
                var match = Regex.Match(url, VersionPattern);
                if (match.Success)
                {
                    url = url.Replace(match.Value, $"v{selectedVersion}/");
                }
                else
                {
                    var separator = url.StartsWith("/") ? "" : "/";
                    url = $"v{selectedVersion}{separator}{url}";
                }
            }

            return url;
        }

        /// <summary>
        ///     Get the version used in common by the remote device and this module. We prefer to use the highest version
        ///     possible.
        /// </summary>
        /// <param name="requestVersions"> Versions requested </param>
        /// <param name="remoteVersions"> Versions supported by the remote device </param>
        /// <returns> Common Version. Return null if no version is found </returns>
        private static uint? ResolveHighestCompatibleVersion(uint[] requestVersions, uint[] remoteVersions)
        {
            uint? selectedVersion = null;
            if (requestVersions != null && requestVersions.Length > 0 &&
                remoteVersions != null && remoteVersions.Length > 0)
            {
                // These sorts reorder the caller's arrays in place.
                Array.Sort(requestVersions);
                Array.Sort(remoteVersions);
                // AnyAPIVersion is 0, so after sorting it is first whenever present; the remote's
                // highest version is then chosen. For example, request {0,3} with remote {1,2}
                // gives 2.
                if (requestVersions[0] == AnyAPIVersion)
                {
                    selectedVersion = remoteVersions[remoteVersions.Length - 1];
                }
                else
                {
                    // Intersect keeps the order of the sorted request array, so the last element
                    // is the highest common version. For example, request {1,3} with remote
                    // {1,2,3} gives 3.
                    var intersection = requestVersions.Intersect(remoteVersions).ToArray();
                    if (intersection.Length > 0)
                    {
                        selectedVersion = intersection[intersection.Length - 1];
                    }
                }
            }

            return selectedVersion;
        }
    }
}
