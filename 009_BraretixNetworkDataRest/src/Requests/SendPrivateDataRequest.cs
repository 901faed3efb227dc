/*
 * Posts Data to the private service numbered PrivateService; it is sent as a file part when set,
 * and as a plain parameter otherwise.
 */
using Braretix.Network.Data.Rest.Attributes;
using RestSharp;


namespace Braretix.Network.Data.Rest.Requests
{
    [Method(Method.POST)]
    [ResourcePath("/protocols/bacnet/local/private-services/{PrivateService}")]
    [File("NULL", "NULL", "{Data}")]
    [TimeOut("{TimeOut}")]
    public class SendPrivateDataRequest
    {
        /// <summary>
        /// Non-null Data must be a byte[] for the factory's file cast to succeed.
        /// </summary>
        public object Data
        {
            get;
            set;
        }

        public int PrivateService
        {
            get;
            set;
        }

        public int TimeOut
        {
            get;
            set;
        }

        public SendPrivateDataRequest()
        {
            TimeOut = -1;
        }
    }
}
