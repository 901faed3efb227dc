using System;

using Newtonsoft.Json.Linq;

using Braretix.Shared.Json;

namespace Braretix.Network.Data.Rest.Services.V2.History
{
    /// <summary>
    /// Define an helper class to read histories.
    /// </summary>
    public class RestReadHistoryHelper
    {
        /// <summary>
        /// Private constructor: only the static method is used.
        /// </summary>
        private RestReadHistoryHelper() { }

        /// <summary>
        /// Gets the JSON request to read a history.
        /// </summary>
        /// <param name="historyName">The history path.</param>
        /// <param name="minimumDate">The minimum date.</param>
        /// <param name="maximumDate">The maximum date.</param>
        /// <param name="limit">The number of history record the server should return.</param>
        /// <returns>Return the request as a json string.</returns>
        public static string GetHistoryRequestParametersJson(string historyName, DateTime minimumDate, DateTime maximumDate, int limit)
        {
            var jContainer = new JObject();
            JsonTools.WriteElementValueFromPath(jContainer, "history", historyName);
            // Both bounds are converted to UTC and written in round-trip "O" format, joined by a
            // slash into one start/end range string. A Local or Unspecified DateTime is shifted by
            // the machine's offset first.
            JsonTools.WriteElementValueFromPath(jContainer, "time-range", minimumDate.ToUniversalTime().ToString("O") + "/" + maximumDate.ToUniversalTime().ToString("O")); //Standard parameter: "time-range": "2019-07-24T04:05:54.001+00:00/2019-07-24T08:05:54.514+00:00"
            JsonTools.WriteElementValueFromPath(jContainer, "interval", "none");
            JsonTools.WriteElementValueFromPath(jContainer, "rollup", "Default");
            JsonTools.WriteElementValueFromPath(jContainer, "delta", false);
            JsonTools.WriteElementValueFromPath(jContainer, "delta-timestamps", "Leading");
            // The limit is passed through unchecked, so zero or a negative value reaches the
            // server as it is.
            JsonTools.WriteElementValueFromPath(jContainer, "limit", limit);

            return jContainer.ToString();
        }
    }
}
