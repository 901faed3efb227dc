using System;

namespace Braretix.Network.Data.Rest.Attributes
{
    /// <summary>
    /// Defines a timeout to set for a request.
    /// </summary>
    [AttributeUsage(AttributeTargets.Class, AllowMultiple = false)]
    public class TimeOutAttribute : Attribute
    {
        /// <summary>
        /// Gets or sets the timeout.
        /// </summary>
        public string TimeOut
        {
            // This is a string so it can hold a placeholder; after expansion it must parse as an
            // invariant-culture int, and -1 leaves the client's timeout unchanged.
            get { return m_TimeOut; }
            set { m_TimeOut = value; }
        }
        private string m_TimeOut;

        /// <summary>
        /// Initializes a new instance of the <see cref="TimeOutAttribute"/> class.
        /// </summary>
        /// <param name="timeout">The timeout.</param>
        public TimeOutAttribute(string timeout)
        {
            m_TimeOut = timeout;
        }
    }
}
