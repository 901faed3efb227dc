/*
 * Builds a version 2 history read that posts the JSON string in ParametersJson to a group-specific
 * get-history path with compact set to true.
 */
using Braretix.Network.Data.Rest.Attributes;
using Braretix.Network.Data.Rest.Enumerations;
using RestSharp;

namespace Braretix.Network.Data.Rest.Requests.V2.History
{
    /// <summary>
    /// Read histories data.
    /// </summary>
    [Method(Method.POST)]
    [Body("ParametersJson", BodyType.JsonString)]
    [ResourcePath("services/history/groups/{Group}/histories/get-history")]
    [Parameter("compact", "true")]
    [TimeOut("{TimeOut}")]
    [ApiVersion(2)]
    public class RestReadHistoryRequest
    {
        /// <summary>
        /// History group to read from.
        /// </summary>
        public string Group { get; }

        public string ParametersJson { get; set; }

        public int TimeOut { get; set; }

        /// <summary>
        /// Group is get-only, so only this constructor sets it, used as given without trimming;
        /// TimeOut starts at -1.
        /// </summary>
        public RestReadHistoryRequest(string group)
        {
            Group = group;
            TimeOut = -1;
        }
    }
}
