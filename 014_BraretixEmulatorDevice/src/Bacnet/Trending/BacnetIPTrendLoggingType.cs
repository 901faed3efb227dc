using Braretix.Network.Data.Bacnet;

namespace Braretix.Emulator.Device.Bacnet.Trending
{
    /// <summary>
    /// How a trend log obtains its samples.
    /// </summary>
    public enum BacnetIPTrendLoggingType
    {
        /// <summary>
        /// The log polls for page data. The logging device initiates content retrieval via ReadProperty.
        /// </summary>
        Polled,

        /// <summary>
        /// The log receives Change-Of-Value (COV) notifications.
        /// </summary>
        Cov,

        /// <summary>
        /// Starts or stops the internal TrendLog clock and reference time period to the logging interval.
        /// </summary>
        Triggered,

        /// <summary>
        /// Samples taken every log interval: the polled kind, named as the IP trend log names it.
        /// </summary>
        Interval = Polled
    }
}
